' Fixed settings for the error log: the file error.txt in the user's application data folder, with
' a size limit of 100 × 1024 = 102400, written to the file but not to a debug window.
Imports System

Partial Friend Class ThisApp
    '//----------------------------------------------------------------------------------------------------
    Friend Class Log
        Friend Shared ReadOnly MaxFileSize As Integer = 100 * 1024
        Friend Shared ReadOnly FileName As String = "error.txt"
        Friend Shared ReadOnly FilePath As String = PrideTor.Folder.GetFolderUserAppData
        Friend Shared ReadOnly DebugFile As Boolean = True
        Friend Shared ReadOnly DebugWindow As Boolean = False
    End Class
End Class
