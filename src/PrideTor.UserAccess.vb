Partial Class PrideTor

    ''' <summary>
    ''' The rights of the current user on a file or a folder, found by trying the action: a file
    ''' opened for writing, a file or a folder created and removed again in the folder.
    ''' </summary>
    Friend Class UserAccessRights
        Private ReadOnly _Path As String

        Friend Sub New(ByVal Path As String)
            _Path = Path
        End Sub

        ''' <summary>True when the file can be opened for appending.</summary>
        Friend ReadOnly Property CanAppendData() As Boolean
            Get
                Try
                    Using fs As New System.IO.FileStream(_Path, System.IO.FileMode.Open, System.IO.FileAccess.Write)
                    End Using
                    Return True
                Catch
                    Return False
                End Try
            End Get
        End Property

        ''' <summary>True when a new file can be created in the folder.</summary>
        Friend ReadOnly Property CanCreateFiles() As Boolean
            Get
                Try
                    Dim probe As String = System.IO.Path.Combine(_Path, System.IO.Path.GetRandomFileName())
                    Using fs As New System.IO.FileStream(probe, System.IO.FileMode.CreateNew, System.IO.FileAccess.Write, System.IO.FileShare.None, 1, System.IO.FileOptions.DeleteOnClose)
                    End Using
                    Return True
                Catch
                    Return False
                End Try
            End Get
        End Property

        ''' <summary>True when a new folder can be created in the folder.</summary>
        Friend ReadOnly Property CanCreateDirectories() As Boolean
            Get
                Try
                    Dim probe As String = System.IO.Path.Combine(_Path, System.IO.Path.GetRandomFileName())
                    System.IO.Directory.CreateDirectory(probe)
                    System.IO.Directory.Delete(probe)
                    Return True
                Catch
                    Return False
                End Try
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Turns a folder path into the path used to reach it; a local folder is its own path. The
    ''' result ends with a backslash, so a file name can be appended.
    ''' </summary>
    Friend Class UNCPath
        Friend Shared Function GetUncPath(ByVal Path As String) As String
            If Not Path.EndsWith("\") Then Path &= "\"
            Return Path
        End Function
    End Class

    Partial Friend Class Registry
        ''' <summary>Key of the machine-wide part of the settings database.</summary>
        Friend Class LocalMachine
            Friend Shared ReadOnly Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine
        End Class
    End Class

End Class
