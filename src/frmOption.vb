' Runs the options dialog for the shared ThisApp.Settings object: it loads the stored values into
' radio buttons, check boxes and a text box, and writes them back on OK or Apply. Display first
' tags each control with numeric text ids and calls ControlsTT.LabelControls; GetResource turns an
' id plus the language offset into German or English text. While Display fills the controls,
' _ignoreEvent stops the change handlers from running. EnableControls then decides which controls
' are usable from the license state and the settings' Disable flags, and every change handler
' calls it again. The Customize and address-list sub-dialogs work on the same Settings object.
Imports System.Windows.Forms

Friend Class frmOption
    Implements PrideTor.IControlResource

    Private _owner As IWin32Window = Nothing
    ''' <summary>
    ''' Object passed to Display; MyParent returns it.
    ''' </summary>
    Private _parent As Object = Nothing
    ''' <summary>
    ''' True from the Load event until FormClosed; IsLoaded returns it.
    ''' </summary>
    Private _isLoaded As Boolean = False
    ''' <summary>
    ''' Set while Display copies settings into the controls, so that the CheckedChanged handlers
    ''' return early and EnableControls runs only once, after loading is done.
    ''' </summary>
    Private _ignoreEvent As Boolean = False


    ''' <summary>
    ''' Fills the form from the stored settings and shows it modally, returning the ShowDialog
    ''' result; any exception on the way closes the form and is rethrown unchanged to the caller.
    ''' </summary>
    Friend Function Display(Optional ByVal parent As Object = Nothing, Optional ByVal owner As IWin32Window = Nothing) As DialogResult
        Try

            _owner = owner
            _parent = parent

            ' Each Tag holds one or two text ids that GetResource resolves; the labelling call
            ' below reads them, so every Tag must be set before it.
            Me.Tag = New PrideTor.ControlsTT.ControlDescription(2000)
            cmdOK.Tag = New PrideTor.ControlsTT.ControlDescription(2001)
            cmdCancel.Tag = New PrideTor.ControlsTT.ControlDescription(2002)
            cmdCommit.Tag = New PrideTor.ControlsTT.ControlDescription(2300)

            fraDisplay.Tag = New PrideTor.ControlsTT.ControlDescription(2003)
            optSimpleDlg.Tag = New PrideTor.ControlsTT.ControlDescription(2004)
            optEditDlg.Tag = New PrideTor.ControlsTT.ControlDescription(2005)
            chkGroupAddresses.Tag = New PrideTor.ControlsTT.ControlDescription(2006, 2007) ' Two text strings
            cmdCustomize.Tag = New PrideTor.ControlsTT.ControlDescription(2008)

            fraWhen.Tag = New PrideTor.ControlsTT.ControlDescription(2100)
            ' optAlways and lblRecipient share description 2103 because both refer to the
            ' recipient limit.
            optAlways.Tag = New PrideTor.ControlsTT.ControlDescription(2102, 2103)
            lblRecipient.Tag = New PrideTor.ControlsTT.ControlDescription(2104, 2103)
            optMixed.Tag = New PrideTor.ControlsTT.ControlDescription(2106, 2107)
            optExternal.Tag = New PrideTor.ControlsTT.ControlDescription(2108, 2109)
            optInternal.Tag = New PrideTor.ControlsTT.ControlDescription(2110, 2111)
            ' The three list buttons share caption 2204.
            cmdMyDomainList.Tag = New PrideTor.ControlsTT.ControlDescription(2204)

            chkBCC.Tag = New PrideTor.ControlsTT.ControlDescription(2206, 2207)
            cmdBCCAddressList.Tag = New PrideTor.ControlsTT.ControlDescription(2204)
            chkBCCSend.Tag = New PrideTor.ControlsTT.ControlDescription(2208, 2209)

            fraMisc.Tag = New PrideTor.ControlsTT.ControlDescription(2200)
            lblBlackList.Tag = New PrideTor.ControlsTT.ControlDescription(2202)
            cmdBlackAddressList.Tag = New PrideTor.ControlsTT.ControlDescription(2204)

            PrideTor.ControlsTT.LabelControls(Me, New ToolTip)

            With ThisApp.Settings

                ' Reloads from storage, so the dialog shows saved values rather than unsaved edits
                ' left in the shared object.
                .Read()

                _ignoreEvent = True

                Select Case .PromptForAddressType
                    Case Settings.raAddressType.raAlways
                        optAlways.Checked = True
                    Case Settings.raAddressType.raMixed
                        optMixed.Checked = True
                    Case Settings.raAddressType.raExternal
                        optExternal.Checked = True
                    ' Any value other than the three named ones, including raInternal, selects
                    ' optInternal.
                    Case Else
                        optInternal.Checked = True
                End Select

                txtMaxRecipients.Text = CStr(.MaxRecipients)
                If .DisplayAddressList Then
                    optEditDlg.Checked = True
                Else
                    optSimpleDlg.Checked = True
                End If

                chkGroupAddresses.Checked = .GroupAddresses

                chkBCCSend.Checked = .BCCSendAllowed
                chkBCC.Checked = .PromptForBCC

                _ignoreEvent = False

            End With

            ' Called after _ignoreEvent is cleared, so enabled states match the loaded values.
            EnableControls()

            Return Me.ShowDialog(owner)

        Catch ex As Exception
            Me.Close()
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Shared by OK and Apply: both copy every control into ThisApp.Settings and write it, but only
    ''' OK closes the form, so Apply leaves the dialog open for more edits.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click, cmdCommit.Click
        Dim sett As Settings

        Try

            Me.Cursor = Cursors.WaitCursor

            sett = ThisApp.Settings
            sett.DisplayAddressList = optEditDlg.Checked
            sett.GroupAddresses = chkGroupAddresses.Checked
            ' The first checked radio button in this order decides the address type; if none is
            ' checked, raInternal is stored.
            Select Case True
                Case optAlways.Checked
                    sett.PromptForAddressType = Settings.raAddressType.raAlways
                Case optMixed.Checked
                    sett.PromptForAddressType = Settings.raAddressType.raMixed
                Case optExternal.Checked
                    sett.PromptForAddressType = Settings.raAddressType.raExternal
                Case Else
                    sett.PromptForAddressType = Settings.raAddressType.raInternal
            End Select
            ' Non-numeric text stores 1, e.g. "abc" becomes 1. Numeric text goes through CInt,
            ' which rounds: "12.6" gives 13. A value too large for Integer throws, the handler
            ' below reports it, and Write is skipped. At that point the settings assigned above
            ' are already changed in memory.
            If IsNumeric(txtMaxRecipients.Text) Then
                sett.MaxRecipients = CInt(txtMaxRecipients.Text)
            Else
                sett.MaxRecipients = 1
            End If
            ' Shows the stored value back in the box, so the user sees what was really saved.
            txtMaxRecipients.Text = CStr(sett.MaxRecipients)
            sett.PromptForBCC = chkBCC.Checked
            sett.BCCSendAllowed = chkBCCSend.Checked
            sett.Write()

            Me.Cursor = Cursors.Default

            If sender Is cmdOK Then
                Me.Close()
            End If

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            Me.Cursor = Cursors.Default
            ' Err.Description holds the message of the exception just caught.
            MsgBox(Err.Description, MsgBoxStyle.Information)
        End Try

    End Sub

    ''' <summary>
    ''' Only refreshes enabled states; ignored while Display is loading values.
    ''' </summary>
    Private Sub chkBCC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBCC.CheckedChanged
        Try

            If _ignoreEvent Then
                Exit Sub
            End If

            EnableControls()

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

    End Sub

    Private Sub chkBCCSend_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBCCSend.CheckedChanged
        Try

            If _ignoreEvent Then
                Exit Sub
            End If

            ' Turning off "BCC recipients can reply all" forces the BCC warning on; EnableControls
            ' then disables chkBCC, so the user cannot turn it off while chkBCCSend is unchecked.
            If chkBCCSend.Checked = False Then
                chkBCC.Checked = True
            End If

            EnableControls()

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

    End Sub
    ''' <summary>
    ''' The sub-dialog edits the shared settings directly. OK persists them at once; any other
    ''' result reloads from storage, discarding its changes. The Read also discards unsaved settings
    ''' changes made here, but the controls on this form keep showing their current values.
    ''' </summary>
    Private Sub cmdCustomize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCustomize.Click
        Dim dialog As frmDlgConfig

        Try

            dialog = New frmDlgConfig

            ' This form is passed as the sub-dialog's parent.
            If dialog.Display(Me, Nothing) = DialogResult.OK Then
                ThisApp.Settings.Write()
            Else
                ThisApp.Settings.Read()
            End If

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

    End Sub

    Private Sub optAlways_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optAlways.CheckedChanged, optInternal.CheckedChanged, optExternal.CheckedChanged, optMixed.CheckedChanged
        Try

            If _ignoreEvent Then
                Exit Sub
            End If

            EnableControls()

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

    End Sub

    Private Sub optEditDlg_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optEditDlg.CheckedChanged, optSimpleDlg.CheckedChanged
        Try

            If _ignoreEvent Then
                Exit Sub
            End If

            EnableControls()

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

    End Sub

    Private Sub cmdBCCAddressList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBCCAddressList.Click
        Dim frm As frmAddressList

        Try

            frm = New frmAddressList
            ' The BCC list object from the settings is handed to the list editor; this handler
            ' writes nothing itself.
            frm.Display(ThisApp.Settings.BccList, Nothing, Nothing)

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

    End Sub

    Private Sub cmdBlackAddressList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBlackAddressList.Click
        Dim frm As frmAddressList

        Try

            frm = New frmAddressList
            ' Same pattern as the BCC list, for the never-reply addresses.
            frm.Display(ThisApp.Settings.BlackList, Nothing, Nothing)

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

    End Sub

    Private Sub cmdMyDomainList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMyDomainList.Click
        Dim frm As frmAddressList

        Try

            frm = New frmAddressList
            ' Same pattern, for the domain list used by the address-type choices.
            frm.Display(ThisApp.Settings.MyDomainList, Nothing, Nothing)

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

    End Sub

    Friend ReadOnly Property IsLoaded() As Boolean
        Get
            Return _isLoaded
        End Get
    End Property

    Friend ReadOnly Property MyParent() As Object
        Get
            Return _parent
        End Get
    End Property

    ''' <summary>
    ''' Computes every control's Enabled state from the Settings Disable flags, the license state
    ''' and the current check states. With disableAll, or when the demo has expired or is locked, it
    ''' disables every top-level control except Cancel and skips the rest. Any exception is
    ''' swallowed, so a failure can leave the states partly updated.
    ''' </summary>
    Private Sub EnableControls(Optional ByVal disableAll As Boolean = False)
        Dim control As Control
        Dim enable As Boolean
        Dim sett As Settings

        Try

            sett = ThisApp.Settings

            If PrideTorLicense.License.IsDemoExpiredOrLocked() Then
                disableAll = True
            End If

            If disableAll Then
                ' Only direct children of the form are visited; controls inside a disabled frame
                ' appear disabled through their container.
                For Each control In Me.Controls
                    control.Enabled = False
                Next
                cmdCancel.Enabled = True
                Exit Sub
            End If

            ' With "when" options allowed, the count box is disabled while optMixed is checked,
            ' and the domain-list button is disabled while optAlways is checked. Otherwise the
            ' whole group is off.
            enable = Not sett.DisableWhenOptions
            fraWhen.Enabled = enable
            optAlways.Enabled = enable
            optMixed.Enabled = enable
            optExternal.Enabled = enable
            optInternal.Enabled = enable
            If enable Then
                txtMaxRecipients.Enabled = Not optMixed.Checked
            Else
                txtMaxRecipients.Enabled = False
            End If

            If enable Then
                cmdMyDomainList.Enabled = Not optAlways.Checked()
            Else
                cmdMyDomainList.Enabled = False
            End If

            ' DisablePromptOptions also governs the Customize button. chkGroupAddresses is usable
            ' only with the editable-list display.
            enable = Not sett.DisablePromptOptions
            fraDisplay.Enabled = enable
            optSimpleDlg.Enabled = enable
            optEditDlg.Enabled = enable
            If enable Then
                chkGroupAddresses.Enabled = optEditDlg.Checked
            Else
                chkGroupAddresses.Enabled = False
            End If

            cmdCustomize.Enabled = enable

            ' Even when the BCC options are allowed, chkBCC stays disabled while chkBCCSend is
            ' unchecked, matching the forced check in chkBCCSend_CheckedChanged.
            enable = Not sett.DisableTurnOffBccOption
            chkBCC.Enabled = enable
            chkBCCSend.Enabled = enable
            If enable Then
                If chkBCCSend.Checked = False Then
                    chkBCC.Enabled = False
                End If
            End If

            ' The BCC list button has its own flag, independent of the check boxes.
            cmdBCCAddressList.Enabled = Not sett.DisableBCCAddressOption

            ' The BCC frame is disabled only when both check boxes and the list button are
            ' disabled.
            If chkBCCSend.Enabled = False AndAlso cmdBCCAddressList.Enabled = False Then
                fraBCC.Enabled = False
            Else
                fraBCC.Enabled = True
            End If

            ' One flag governs both the never-reply list button and the whole Misc frame.
            enable = Not sett.DisableNeverReplyOptions
            cmdBlackAddressList.Enabled = enable
            fraMisc.Enabled = enable

        Catch
            ' do nothing
        End Try

    End Sub

    Private Sub Dialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Marks the form as no longer shown, for IsLoaded.
        _isLoaded = False
    End Sub

    Private Sub Dialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Set once the form has loaded inside ShowDialog.
        _isLoaded = True
    End Sub

    ''' <summary>
    ''' Gives the labelling code access to this form as a Form.
    ''' </summary>
    Public ReadOnly Property Formular() As System.Windows.Forms.Form Implements PrideTor.IControlResource.Formular
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' A Tag of 0 returns an empty string. Otherwise the language offset is added and the sum is
    ''' looked up. English entries sit exactly 10000 above their German counterparts, so an offset
    ''' of 0 yields German and 10000 yields English. For example, Tag 2103 with offset 10000 gives
    ''' 12103, "Warning if the set limit for recipients is exceeded".
    ''' </summary>
    Public Function GetResource(ByVal Tag As Integer) As String Implements PrideTor.IControlResource.GetResource
        Dim id As Integer = 0
        Dim text As String = ""

        If Tag <> 0 Then

            id = Tag + PrideTor.Language.Offset
            Select Case id

                Case Is = 2000
                    text = " Optionen - PrideTor ReplyAll"
                Case Is = 2001
                    text = "&OK"
                Case Is = 2002
                    text = "Abbrechen"
                Case Is = 2300
                    text = "&Übernehmen"

                Case Is = 2003
                    text = "Darstellung"
                Case Is = 2004
                    text = "Einfacher &Ja/Nein Dialog"
                Case Is = 2005
                    text = "Editierbare Adress&liste"
                Case Is = 2006
                    text = "Adressen &gruppieren"
                Case Is = 2007
                    text = "Adressen nach internen und externen gruppieren"
                Case Is = 2008
                    text = "A&npassen..."

                Case Is = 2100
                    text = "Wann soll gewarnt werden?"
                Case Is = 2102
                    text = "&Adressunabhängig"
                Case Is = 2103
                    text = "Warnung, wenn die angegebene Anzahl an Empfängern überschritten wird"
                Case Is = 2104
                    text = "Anzahl Em&pfänger:"
                Case Is = 2106
                    text = "Interne und e&xterne Adressen"
                Case Is = 2107
                    text = "Warnung, wenn interne und externe Adressen gemischt sind"
                Case Is = 2108
                    text = "&Externe Adressen"
                Case Is = 2109
                    text = "Warnung, wenn die Adressliste zu viele externe Empfänger enthält"
                Case Is = 2110
                    text = "&Interne Adressen"
                Case Is = 2111
                    text = "Warnung, wenn die Adressliste zu viele interne Empfänger enthält"

                Case Is = 2200
                    text = "Sonstiges"
                Case Is = 2202
                    text = "Diesen Adressen nie antworten:"
                Case Is = 2204
                    text = "A&dressliste..."

                Case Is = 2206
                    text = "BCC-Warnung"
                Case Is = 2207
                    text = "Warnung, wenn Sie als versteckter Empfänger allen antworten"
                Case Is = 2208
                    text = "BCC-Empfänger dürfen allen antworten"
                Case Is = 2209
                    text = "Wenn diese Option nicht gewählt ist, können versteckte Empfänger nur dem Absender antworten."

                    ' English:

                Case Is = 12000
                    text = " Settings - PrideTor ReplyAll"
                Case Is = 12001
                    text = "&OK"
                Case Is = 12002
                    text = "Cancel"
                Case Is = 12300
                    text = "&Apply"

                Case Is = 12003
                    text = "Display"
                Case Is = 12004
                    text = "Simple &Yes/No dialog"
                Case Is = 12005
                    text = "Editable address &list"
                Case Is = 12006
                    text = "&Group addresses"
                Case Is = 12007
                    text = "Group addresses by internal and external ones"
                Case Is = 12008
                    text = "Customize..."

                Case Is = 12100
                    text = "When to warn before replying to all?"
                Case Is = 12102
                    text = "In&dependent of address"
                Case Is = 12103
                    text = "Warning if the set limit for recipients is exceeded"
                Case Is = 12104
                    text = "Limit recipients"
                Case Is = 12106
                    text = "Internal and external addresses"
                Case Is = 12107
                    text = "Warning if internal and external addresses are mixed"
                Case Is = 12108
                    text = "&External addresses"
                Case Is = 12109
                    text = "Warning if the list of recipients contains too many external recipients"
                Case Is = 12110
                    text = "&Internal addresses"
                Case Is = 12111
                    text = "Warning if the list of recipients contains too many internal recipients"

                Case Is = 12200
                    text = "Misc"
                Case Is = 12202
                    text = "Never reply to these addresses:"
                Case Is = 12204
                    text = "Add&ress list..."

                Case Is = 12206
                    text = "BCC warning"
                Case Is = 12207
                    text = "Warning if you as a &hidden recipient are going to reply all"
                Case Is = 12208
                    text = "BCC recipients can reply all"
                Case Is = 12209
                    text = "If this option is not selected, a hidden recipient can reply only to the sender."

            End Select

        End If

        ' A sum matching no case, for example 2101, falls through every Case and returns the empty
        ' string.
        Return text
    End Function

End Class
