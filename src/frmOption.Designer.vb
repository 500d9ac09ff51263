<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOption
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOption))
        Me.lblRecipient = New System.Windows.Forms.Label()
        Me.txtMaxRecipients = New System.Windows.Forms.TextBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.fraWhen = New System.Windows.Forms.GroupBox()
        Me.optInternal = New System.Windows.Forms.RadioButton()
        Me.optExternal = New System.Windows.Forms.RadioButton()
        Me.optMixed = New System.Windows.Forms.RadioButton()
        Me.optAlways = New System.Windows.Forms.RadioButton()
        Me.fraDisplay = New System.Windows.Forms.GroupBox()
        Me.cmdCustomize = New System.Windows.Forms.Button()
        Me.chkGroupAddresses = New System.Windows.Forms.CheckBox()
        Me.optEditDlg = New System.Windows.Forms.RadioButton()
        Me.optSimpleDlg = New System.Windows.Forms.RadioButton()
        Me.fraMisc = New System.Windows.Forms.GroupBox()
        Me.cmdBlackAddressList = New System.Windows.Forms.Button()
        Me.lblBlackList = New System.Windows.Forms.Label()
        Me.cmdBCCAddressList = New System.Windows.Forms.Button()
        Me.chkBCC = New System.Windows.Forms.CheckBox()
        Me.cmdCommit = New System.Windows.Forms.Button()
        Me.fraBCC = New System.Windows.Forms.GroupBox()
        Me.chkBCCSend = New System.Windows.Forms.CheckBox()
        Me.cmdMyDomainList = New System.Windows.Forms.Button()
        Me.fraWhen.SuspendLayout()
        Me.fraDisplay.SuspendLayout()
        Me.fraMisc.SuspendLayout()
        Me.fraBCC.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblRecipient
        '
        Me.lblRecipient.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblRecipient.AutoSize = True
        Me.lblRecipient.Location = New System.Drawing.Point(8, 81)
        Me.lblRecipient.Name = "lblRecipient"
        Me.lblRecipient.Size = New System.Drawing.Size(126, 14)
        Me.lblRecipient.TabIndex = 5
        Me.lblRecipient.Tag = ""
        Me.lblRecipient.Text = "Anzahl Empfänger:"
        Me.lblRecipient.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMaxRecipients
        '
        Me.txtMaxRecipients.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMaxRecipients.Location = New System.Drawing.Point(138, 81)
        Me.txtMaxRecipients.Name = "txtMaxRecipients"
        Me.txtMaxRecipients.Size = New System.Drawing.Size(36, 22)
        Me.txtMaxRecipients.TabIndex = 6
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(333, 376)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(92, 28)
        Me.cmdCancel.TabIndex = 21
        Me.cmdCancel.Tag = ""
        Me.cmdCancel.Text = "Abbrechen"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(235, 376)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(92, 28)
        Me.cmdOK.TabIndex = 20
        Me.cmdOK.Tag = ""
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'fraWhen
        '
        Me.fraWhen.Controls.Add(Me.cmdMyDomainList)
        Me.fraWhen.Controls.Add(Me.optInternal)
        Me.fraWhen.Controls.Add(Me.optExternal)
        Me.fraWhen.Controls.Add(Me.optMixed)
        Me.fraWhen.Controls.Add(Me.lblRecipient)
        Me.fraWhen.Controls.Add(Me.txtMaxRecipients)
        Me.fraWhen.Controls.Add(Me.optAlways)
        Me.fraWhen.Location = New System.Drawing.Point(8, 8)
        Me.fraWhen.Name = "fraWhen"
        Me.fraWhen.Size = New System.Drawing.Size(416, 110)
        Me.fraWhen.TabIndex = 0
        Me.fraWhen.TabStop = False
        Me.fraWhen.Text = "Wann soll vor einer Antwort gewarnt werden?"
        '
        'optInternal
        '
        Me.optInternal.Location = New System.Drawing.Point(257, 48)
        Me.optInternal.Name = "optInternal"
        Me.optInternal.Size = New System.Drawing.Size(153, 18)
        Me.optInternal.TabIndex = 4
        Me.optInternal.TabStop = True
        Me.optInternal.Text = "&Interne Adressen"
        Me.optInternal.UseVisualStyleBackColor = True
        '
        'optExternal
        '
        Me.optExternal.Location = New System.Drawing.Point(257, 24)
        Me.optExternal.Name = "optExternal"
        Me.optExternal.Size = New System.Drawing.Size(153, 18)
        Me.optExternal.TabIndex = 3
        Me.optExternal.TabStop = True
        Me.optExternal.Text = "&Externe Adressen"
        Me.optExternal.UseVisualStyleBackColor = True
        '
        'optMixed
        '
        Me.optMixed.Location = New System.Drawing.Point(8, 48)
        Me.optMixed.Name = "optMixed"
        Me.optMixed.Size = New System.Drawing.Size(233, 18)
        Me.optMixed.TabIndex = 2
        Me.optMixed.TabStop = True
        Me.optMixed.Text = "Interne und externe Adressen"
        Me.optMixed.UseVisualStyleBackColor = True
        '
        'optAlways
        '
        Me.optAlways.Location = New System.Drawing.Point(8, 24)
        Me.optAlways.Name = "optAlways"
        Me.optAlways.Size = New System.Drawing.Size(211, 18)
        Me.optAlways.TabIndex = 1
        Me.optAlways.TabStop = True
        Me.optAlways.Text = "&Adressunabhängig"
        Me.optAlways.UseVisualStyleBackColor = True
        '
        'fraDisplay
        '
        Me.fraDisplay.Controls.Add(Me.cmdCustomize)
        Me.fraDisplay.Controls.Add(Me.chkGroupAddresses)
        Me.fraDisplay.Controls.Add(Me.optEditDlg)
        Me.fraDisplay.Controls.Add(Me.optSimpleDlg)
        Me.fraDisplay.Location = New System.Drawing.Point(8, 124)
        Me.fraDisplay.Name = "fraDisplay"
        Me.fraDisplay.Size = New System.Drawing.Size(416, 102)
        Me.fraDisplay.TabIndex = 8
        Me.fraDisplay.TabStop = False
        Me.fraDisplay.Text = "Darstellung"
        '
        'cmdCustomize
        '
        Me.cmdCustomize.Location = New System.Drawing.Point(296, 19)
        Me.cmdCustomize.Name = "cmdCustomize"
        Me.cmdCustomize.Size = New System.Drawing.Size(114, 28)
        Me.cmdCustomize.TabIndex = 12
        Me.cmdCustomize.Text = "A&npassen..."
        Me.cmdCustomize.UseVisualStyleBackColor = True
        '
        'chkGroupAddresses
        '
        Me.chkGroupAddresses.Location = New System.Drawing.Point(24, 72)
        Me.chkGroupAddresses.Name = "chkGroupAddresses"
        Me.chkGroupAddresses.Size = New System.Drawing.Size(195, 18)
        Me.chkGroupAddresses.TabIndex = 11
        Me.chkGroupAddresses.Text = "Adressen gruppieren"
        Me.chkGroupAddresses.UseVisualStyleBackColor = True
        '
        'optEditDlg
        '
        Me.optEditDlg.Location = New System.Drawing.Point(8, 48)
        Me.optEditDlg.Name = "optEditDlg"
        Me.optEditDlg.Size = New System.Drawing.Size(194, 18)
        Me.optEditDlg.TabIndex = 10
        Me.optEditDlg.TabStop = True
        Me.optEditDlg.Text = "Editierbare Adress&liste"
        Me.optEditDlg.UseVisualStyleBackColor = True
        '
        'optSimpleDlg
        '
        Me.optSimpleDlg.Location = New System.Drawing.Point(8, 24)
        Me.optSimpleDlg.Name = "optSimpleDlg"
        Me.optSimpleDlg.Size = New System.Drawing.Size(194, 18)
        Me.optSimpleDlg.TabIndex = 9
        Me.optSimpleDlg.TabStop = True
        Me.optSimpleDlg.Text = "Einfacher &Ja/Nein-Dialog"
        Me.optSimpleDlg.UseVisualStyleBackColor = True
        '
        'fraMisc
        '
        Me.fraMisc.Controls.Add(Me.cmdBlackAddressList)
        Me.fraMisc.Controls.Add(Me.lblBlackList)
        Me.fraMisc.Location = New System.Drawing.Point(9, 311)
        Me.fraMisc.Name = "fraMisc"
        Me.fraMisc.Size = New System.Drawing.Size(416, 56)
        Me.fraMisc.TabIndex = 17
        Me.fraMisc.TabStop = False
        Me.fraMisc.Text = "Sonstiges"
        '
        'cmdBlackAddressList
        '
        Me.cmdBlackAddressList.Location = New System.Drawing.Point(296, 18)
        Me.cmdBlackAddressList.Name = "cmdBlackAddressList"
        Me.cmdBlackAddressList.Size = New System.Drawing.Size(114, 28)
        Me.cmdBlackAddressList.TabIndex = 18
        Me.cmdBlackAddressList.Text = "A&dressliste..."
        Me.cmdBlackAddressList.UseVisualStyleBackColor = True
        '
        'lblBlackList
        '
        Me.lblBlackList.Location = New System.Drawing.Point(7, 25)
        Me.lblBlackList.Name = "lblBlackList"
        Me.lblBlackList.Size = New System.Drawing.Size(211, 14)
        Me.lblBlackList.TabIndex = 16
        Me.lblBlackList.Text = "Diesen Adressen nie antworten:"
        Me.lblBlackList.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdBCCAddressList
        '
        Me.cmdBCCAddressList.Location = New System.Drawing.Point(297, 40)
        Me.cmdBCCAddressList.Name = "cmdBCCAddressList"
        Me.cmdBCCAddressList.Size = New System.Drawing.Size(114, 28)
        Me.cmdBCCAddressList.TabIndex = 16
        Me.cmdBCCAddressList.Text = "A&dressliste..."
        Me.cmdBCCAddressList.UseVisualStyleBackColor = True
        '
        'chkBCC
        '
        Me.chkBCC.Location = New System.Drawing.Point(11, 46)
        Me.chkBCC.Name = "chkBCC"
        Me.chkBCC.Size = New System.Drawing.Size(211, 18)
        Me.chkBCC.TabIndex = 15
        Me.chkBCC.Text = "BCC-Warnung"
        Me.chkBCC.UseVisualStyleBackColor = True
        '
        'cmdCommit
        '
        Me.cmdCommit.Location = New System.Drawing.Point(127, 376)
        Me.cmdCommit.Name = "cmdCommit"
        Me.cmdCommit.Size = New System.Drawing.Size(101, 28)
        Me.cmdCommit.TabIndex = 19
        Me.cmdCommit.Text = "Übernehmen"
        Me.cmdCommit.UseVisualStyleBackColor = True
        '
        'fraBCC
        '
        Me.fraBCC.Controls.Add(Me.chkBCCSend)
        Me.fraBCC.Controls.Add(Me.cmdBCCAddressList)
        Me.fraBCC.Controls.Add(Me.chkBCC)
        Me.fraBCC.Location = New System.Drawing.Point(8, 232)
        Me.fraBCC.Name = "fraBCC"
        Me.fraBCC.Size = New System.Drawing.Size(416, 73)
        Me.fraBCC.TabIndex = 13
        Me.fraBCC.TabStop = False
        Me.fraBCC.Text = "BCC"
        '
        'chkBCCSend
        '
        Me.chkBCCSend.Location = New System.Drawing.Point(11, 22)
        Me.chkBCCSend.Name = "chkBCCSend"
        Me.chkBCCSend.Size = New System.Drawing.Size(274, 18)
        Me.chkBCCSend.TabIndex = 14
        Me.chkBCCSend.Text = "BCC-Empfänger dürfen allen antworten"
        Me.chkBCCSend.UseVisualStyleBackColor = True
        '
        'cmdMyDomainList
        '
        Me.cmdMyDomainList.Location = New System.Drawing.Point(296, 77)
        Me.cmdMyDomainList.Name = "cmdMyDomainList"
        Me.cmdMyDomainList.Size = New System.Drawing.Size(114, 28)
        Me.cmdMyDomainList.TabIndex = 7
        Me.cmdMyDomainList.Text = "A&dressliste..."
        Me.cmdMyDomainList.UseVisualStyleBackColor = True
        '
        'frmOption
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(437, 416)
        Me.Controls.Add(Me.fraBCC)
        Me.Controls.Add(Me.cmdCommit)
        Me.Controls.Add(Me.fraMisc)
        Me.Controls.Add(Me.fraDisplay)
        Me.Controls.Add(Me.fraWhen)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOption"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = ""
        Me.Text = "Eigenschaft hinzufügen"
        Me.fraWhen.ResumeLayout(False)
        Me.fraWhen.PerformLayout()
        Me.fraDisplay.ResumeLayout(False)
        Me.fraMisc.ResumeLayout(False)
        Me.fraBCC.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblRecipient As System.Windows.Forms.Label
    Friend WithEvents txtMaxRecipients As System.Windows.Forms.TextBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents fraWhen As System.Windows.Forms.GroupBox
    Friend WithEvents optInternal As System.Windows.Forms.RadioButton
    Friend WithEvents optExternal As System.Windows.Forms.RadioButton
    Friend WithEvents optMixed As System.Windows.Forms.RadioButton
    Friend WithEvents optAlways As System.Windows.Forms.RadioButton
    Friend WithEvents fraDisplay As System.Windows.Forms.GroupBox
    Friend WithEvents cmdCustomize As System.Windows.Forms.Button
    Friend WithEvents chkGroupAddresses As System.Windows.Forms.CheckBox
    Friend WithEvents optEditDlg As System.Windows.Forms.RadioButton
    Friend WithEvents optSimpleDlg As System.Windows.Forms.RadioButton
    Friend WithEvents fraMisc As System.Windows.Forms.GroupBox
    Friend WithEvents lblBlackList As System.Windows.Forms.Label
    Friend WithEvents chkBCC As System.Windows.Forms.CheckBox
    Friend WithEvents cmdBlackAddressList As System.Windows.Forms.Button
    Friend WithEvents cmdBCCAddressList As System.Windows.Forms.Button
    Friend WithEvents cmdCommit As System.Windows.Forms.Button
    Friend WithEvents fraBCC As System.Windows.Forms.GroupBox
    Friend WithEvents chkBCCSend As System.Windows.Forms.CheckBox
    Friend WithEvents cmdMyDomainList As System.Windows.Forms.Button

End Class
