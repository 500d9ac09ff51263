' Holds application-wide helpers: a ClickHandler created on first use, normalisation of
' address-book entries into wildcard patterns, the options dialog gated by a license check,
' opening the PDF help, and copying button configuration onto WinForms buttons. The two numbered
' init regions and Release are hooks with empty bodies; InitAfterOutlookWindows only queries
' ThisApp.AppError.
Imports ReplyAll.PrideTor
Imports ReplyAll.PrideTorLicense

Friend Class Application
    Private _ClickHandler As ClickHandler
    Friend ReadOnly Property ClickHandler As ClickHandler
        Get
            ' The ClickHandler is built on the first read, and every later read returns that same
            ' instance.
            If _ClickHandler Is Nothing Then _ClickHandler = New ClickHandler
            Return _ClickHandler
        End Get
    End Property
    ''' <param name="Adr">Adresse aus dem Adressbuch</param>
    ''' <returns>String</returns>
    Friend Function ValidateAddress(Adr As String) As String
        Try
            If Adr IsNot Nothing Then
                Adr = Adr.Trim
                Adr = Adr.Replace("%", "*")
                If Adr.StartsWith("@") Then Adr = "*" & Adr
                Return Adr
            End If
        Catch ex As Exception
            Log.WriteMsg(ex)
        End Try
        Return ""
    End Function
    Friend Function DisplaySettings(Optional Owner As System.Windows.Forms.Form = Nothing) As DialogResult
        Dim dlg As frmOption = Nothing

        Dim result As DialogResult = DialogResult.None
        Try
            ' The dialog is opened only when the license check returns False. Otherwise result
            ' stays DialogResult.None and the caller gets None.
            If License.IsDemoStillExpiredOrLocked(True, False, True) = False Then
                dlg = New frmOption
                result = dlg.Display(Owner, Nothing)
            End If
            Return result
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, vbInformation)
            ' If Display threw, result is still None. The dialog is closed only when it had
            ' already been created.
            If dlg IsNot Nothing Then dlg.Close()
            Return result
        End Try
    End Function
    Friend Sub DisplayHelp()
        Try
            Dim path As String = Folder.GetFolderCommonAppData()
            ' The file name is appended with no separator, so the folder string must already end
            ' with one.
            path = path & "ReplyAll Dokumentation.pdf"

            PrideTor.Process.OpenFile(path, ProcessWindowStyle.Normal)
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message)
        End Try
    End Sub
    Friend Sub SetButtonProps(btn As ButtonList.Button, cmd As Windows.Forms.Button, tp As Windows.Forms.ToolTip)

        ' A hidden button keeps its old caption and tooltip. When ShowTooltip is False, an
        ' existing tooltip is left unchanged rather than cleared.
        cmd.Visible = btn.Display
        If btn.Display Then
            cmd.Text = btn.Caption
            If btn.ShowTooltip Then tp.SetToolTip(cmd, btn.Tooltip)
        End If
    End Sub

    Friend Sub New()
    End Sub

#Region "1) Before Outlook windows"
    ''' <summary>
    ''' 1 Before Outlook windows
    ''' </summary>
    Friend Sub InitBeforeOutlookWindows()
        Try
        Finally
        End Try
    End Sub
#End Region

#Region "2) After Outlook windows"
    ''' <summary>
    ''' 2) After Outlook windows
    ''' </summary>
    Friend Sub InitAfterOutlookWindows()
        Dim locked As Boolean = ThisApp.AppError(False)
    End Sub
#End Region

    Friend Sub Release()
        Try
        Catch ex As Exception
        Finally
        End Try
    End Sub
End Class
