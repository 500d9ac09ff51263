' Defines the exception raised when the application version is locked. Its message is picked from
' the current language ID while the exception is being built, and it names the application passed
' in.
Partial Friend Class ThisApp
    '...........................................................................
    Friend Class Exceptions
        '.......................................................................
        Friend Class AppVersionLockedException : Inherits System.ApplicationException

            Private Shared Function GetMsg(ByVal value As String) As String
                Dim sMsg As String
                Select Case PrideTor.Language.LangId
                    ' Any language ID other than this one falls back to the English text.
                    Case 1031 'German
                        sMsg = "Fehler beim Start der Anwendung {0}. Bitte wenden Sie sich an den Support."
                    Case Else
                        sMsg = "Cannot start the application {0}. Please contact the support."
                End Select
                ' The value fills the {0} placeholder. For example, value "X" under a non-German
                ' ID gives "Cannot start the application X. Please contact the support.".
                Return String.Format(sMsg, value)
            End Function

            Friend Sub New(ByVal value As String)
                ' The message must exist before the base constructor runs, which is why GetMsg is
                ' Shared.
                MyBase.New(GetMsg(value))
            End Sub
        End Class

    End Class
End Class
