' Fixed trace-log settings: the file trace.txt in the user's application data folder, with a size
' limit of 1000 × 1024 = 1024000.
Imports System

Partial Friend Class ThisApp
    '//----------------------------------------------------------------------------------------------------
    Friend Class Trace
        Friend Shared ReadOnly MaxFileSize As Integer = 1000 * 1024
        Friend Shared ReadOnly FileName As String = "trace.txt"
        Friend Shared ReadOnly FilePath As String = PrideTor.Folder.GetFolderUserAppData
    End Class
End Class
