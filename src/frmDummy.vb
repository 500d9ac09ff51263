''' <summary>
''' Shows a short-lived modal form and reads Outlook's ribbon display setting from the current
''' user's registry. DisplayDummyForm opens the form with ShowDialog, and that call blocks until the
''' form closes itself. On Load the form moves off-screen and starts a timer; when the timer
''' elapses, the form closes. ShowRibbonSetting returns None when the value is missing, cannot be
''' parsed, or reading it throws.
''' </summary>
Friend Class frmDummy

#Region "Declarations - Properties - Enums"

    Private WithEvents _Timer As PrideTorTask.Timer

    Friend Enum ShowRibbonEnum As Integer
        None = 0
        AutoHide = 28
        Minimized = 20
        Visible = 16
    End Enum

#End Region

#Region "Public methods"

    Friend Shared Function ShowRibbonSetting() As ShowRibbonEnum
        Try
            Dim strSubKey As String
            Dim strValueName As String
            ' The version fills the key path, so version 16 reads
            ' "Software\Microsoft\Office\16.0\Common\Toolbars\Outlook".
            Dim intVersion As Integer = PrideTor.Outlook.Version
            Dim myValue As Object

            Dim intValue As Integer

            ' Lesen des Ribbon-Einstellung
            strSubKey = String.Format("Software\Microsoft\Office\{0}.0\Common\Toolbars\Outlook", intVersion)
            strValueName = "QuickAccessToolbarStyleExplorer"
            myValue = PrideTor.Registry.CurrentUser.GetValue(strSubKey, strValueName)
            If myValue IsNot Nothing AndAlso Integer.TryParse(myValue.ToString, intValue) Then
                ' The cast is unchecked, so an integer matching no member passes through
                ' unchanged.
                Return CType(intValue, ShowRibbonEnum)
            End If
            Return ShowRibbonEnum.None

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            Return ShowRibbonEnum.None
        End Try
    End Function

    Friend Shared Sub DisplayDummyForm()
        Try
            Dim frm As New frmDummy
            frm.ShowDialog()
            ' A form shown modally is not disposed on close, so it is disposed here.
            frm.Dispose()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

#End Region

#Region "Wireup Events"

    Private Sub frmDummy_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            If _Timer IsNot Nothing Then
                _Timer.Stopp()
                _Timer = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub frmDummy_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Sets the form's left edge to -20000.
            Me.Left = -20000
            _Timer = New PrideTorTask.Timer
            _Timer.Start(200, False, False)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub _Timer_Elapsed() Handles _Timer.Elapsed
        Try
            ' The field is cleared before Close, so FormClosing skips calling Stopp again.
            _Timer = Nothing
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
