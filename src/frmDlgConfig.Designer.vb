<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDlgConfig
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDlgConfig))
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.txtCaption = New System.Windows.Forms.TextBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.txtMsg = New System.Windows.Forms.TextBox()
        Me.lblButton = New System.Windows.Forms.Label()
        Me.cboControl = New System.Windows.Forms.ComboBox()
        Me.gbButton = New System.Windows.Forms.GroupBox()
        Me.chkTooltip = New System.Windows.Forms.CheckBox()
        Me.cboOrder = New System.Windows.Forms.ComboBox()
        Me.chkDefault = New System.Windows.Forms.CheckBox()
        Me.chkDisplay = New System.Windows.Forms.CheckBox()
        Me.lblOrder = New System.Windows.Forms.Label()
        Me.lblButtonText = New System.Windows.Forms.Label()
        Me.txtTooltip = New System.Windows.Forms.TextBox()
        Me.txtControlCaption = New System.Windows.Forms.TextBox()
        Me.cmdTest = New System.Windows.Forms.Button()
        Me.txtBCC = New System.Windows.Forms.TextBox()
        Me.lblBCC = New System.Windows.Forms.Label()
        Me.gbDialog = New System.Windows.Forms.GroupBox()
        Me.gbButton.SuspendLayout()
        Me.gbDialog.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Location = New System.Drawing.Point(6, 32)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(33, 14)
        Me.lblTitle.TabIndex = 1
        Me.lblTitle.Tag = ""
        Me.lblTitle.Text = "T&itel"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCaption
        '
        Me.txtCaption.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCaption.Location = New System.Drawing.Point(63, 32)
        Me.txtCaption.Name = "txtCaption"
        Me.txtCaption.Size = New System.Drawing.Size(245, 22)
        Me.txtCaption.TabIndex = 2
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(530, 218)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(92, 28)
        Me.cmdCancel.TabIndex = 20
        Me.cmdCancel.Tag = ""
        Me.cmdCancel.Text = "Abbrechen"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(432, 218)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(92, 28)
        Me.cmdOK.TabIndex = 19
        Me.cmdOK.Tag = ""
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'lblMsg
        '
        Me.lblMsg.AutoSize = True
        Me.lblMsg.Location = New System.Drawing.Point(6, 64)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(34, 14)
        Me.lblMsg.TabIndex = 3
        Me.lblMsg.Tag = ""
        Me.lblMsg.Text = "T&ext"
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMsg
        '
        Me.txtMsg.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMsg.Location = New System.Drawing.Point(63, 64)
        Me.txtMsg.Multiline = True
        Me.txtMsg.Name = "txtMsg"
        Me.txtMsg.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMsg.Size = New System.Drawing.Size(245, 87)
        Me.txtMsg.TabIndex = 4
        '
        'lblButton
        '
        Me.lblButton.AutoSize = True
        Me.lblButton.Location = New System.Drawing.Point(6, 32)
        Me.lblButton.Name = "lblButton"
        Me.lblButton.Size = New System.Drawing.Size(87, 14)
        Me.lblButton.TabIndex = 8
        Me.lblButton.Tag = ""
        Me.lblButton.Text = "Schalt&fläche:"
        Me.lblButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboControl
        '
        Me.cboControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboControl.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboControl.FormattingEnabled = True
        Me.cboControl.Location = New System.Drawing.Point(108, 32)
        Me.cboControl.Name = "cboControl"
        Me.cboControl.Size = New System.Drawing.Size(190, 22)
        Me.cboControl.TabIndex = 9
        '
        'gbButton
        '
        Me.gbButton.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbButton.Controls.Add(Me.chkTooltip)
        Me.gbButton.Controls.Add(Me.cboOrder)
        Me.gbButton.Controls.Add(Me.chkDefault)
        Me.gbButton.Controls.Add(Me.chkDisplay)
        Me.gbButton.Controls.Add(Me.cboControl)
        Me.gbButton.Controls.Add(Me.lblOrder)
        Me.gbButton.Controls.Add(Me.lblButtonText)
        Me.gbButton.Controls.Add(Me.lblButton)
        Me.gbButton.Controls.Add(Me.txtTooltip)
        Me.gbButton.Controls.Add(Me.txtControlCaption)
        Me.gbButton.Location = New System.Drawing.Point(324, 12)
        Me.gbButton.Name = "gbButton"
        Me.gbButton.Size = New System.Drawing.Size(304, 191)
        Me.gbButton.TabIndex = 7
        Me.gbButton.TabStop = False
        Me.gbButton.Text = "Schaltflächen konfigurieren"
        '
        'chkTooltip
        '
        Me.chkTooltip.Location = New System.Drawing.Point(6, 157)
        Me.chkTooltip.Name = "chkTooltip"
        Me.chkTooltip.Size = New System.Drawing.Size(96, 18)
        Me.chkTooltip.TabIndex = 16
        Me.chkTooltip.Text = "&Hinweis:"
        Me.chkTooltip.UseVisualStyleBackColor = True
        '
        'cboOrder
        '
        Me.cboOrder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboOrder.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOrder.FormattingEnabled = True
        Me.cboOrder.Location = New System.Drawing.Point(258, 66)
        Me.cboOrder.Name = "cboOrder"
        Me.cboOrder.Size = New System.Drawing.Size(40, 22)
        Me.cboOrder.TabIndex = 13
        '
        'chkDefault
        '
        Me.chkDefault.Location = New System.Drawing.Point(6, 88)
        Me.chkDefault.Name = "chkDefault"
        Me.chkDefault.Size = New System.Drawing.Size(96, 18)
        Me.chkDefault.TabIndex = 11
        Me.chkDefault.Text = "&Standard"
        Me.chkDefault.UseVisualStyleBackColor = True
        '
        'chkDisplay
        '
        Me.chkDisplay.Location = New System.Drawing.Point(6, 64)
        Me.chkDisplay.Name = "chkDisplay"
        Me.chkDisplay.Size = New System.Drawing.Size(96, 18)
        Me.chkDisplay.TabIndex = 10
        Me.chkDisplay.Text = "An&zeigen"
        Me.chkDisplay.UseVisualStyleBackColor = True
        '
        'lblOrder
        '
        Me.lblOrder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblOrder.AutoSize = True
        Me.lblOrder.Location = New System.Drawing.Point(163, 66)
        Me.lblOrder.Name = "lblOrder"
        Me.lblOrder.Size = New System.Drawing.Size(86, 14)
        Me.lblOrder.TabIndex = 12
        Me.lblOrder.Tag = ""
        Me.lblOrder.Text = "&Reihenfolge:"
        Me.lblOrder.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblButtonText
        '
        Me.lblButtonText.AutoSize = True
        Me.lblButtonText.Location = New System.Drawing.Point(6, 125)
        Me.lblButtonText.Name = "lblButtonText"
        Me.lblButtonText.Size = New System.Drawing.Size(90, 14)
        Me.lblButtonText.TabIndex = 14
        Me.lblButtonText.Tag = ""
        Me.lblButtonText.Text = "&Beschriftung:"
        Me.lblButtonText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtTooltip
        '
        Me.txtTooltip.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTooltip.Location = New System.Drawing.Point(108, 153)
        Me.txtTooltip.Name = "txtTooltip"
        Me.txtTooltip.Size = New System.Drawing.Size(190, 22)
        Me.txtTooltip.TabIndex = 17
        '
        'txtControlCaption
        '
        Me.txtControlCaption.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtControlCaption.Location = New System.Drawing.Point(108, 125)
        Me.txtControlCaption.Name = "txtControlCaption"
        Me.txtControlCaption.Size = New System.Drawing.Size(190, 22)
        Me.txtControlCaption.TabIndex = 15
        '
        'cmdTest
        '
        Me.cmdTest.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdTest.Location = New System.Drawing.Point(226, 218)
        Me.cmdTest.Name = "cmdTest"
        Me.cmdTest.Size = New System.Drawing.Size(92, 28)
        Me.cmdTest.TabIndex = 18
        Me.cmdTest.Text = "&Test..."
        Me.cmdTest.UseVisualStyleBackColor = True
        '
        'txtBCC
        '
        Me.txtBCC.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBCC.Location = New System.Drawing.Point(63, 163)
        Me.txtBCC.Name = "txtBCC"
        Me.txtBCC.Size = New System.Drawing.Size(245, 22)
        Me.txtBCC.TabIndex = 6
        '
        'lblBCC
        '
        Me.lblBCC.AutoSize = True
        Me.lblBCC.Location = New System.Drawing.Point(6, 163)
        Me.lblBCC.Name = "lblBCC"
        Me.lblBCC.Size = New System.Drawing.Size(38, 14)
        Me.lblBCC.TabIndex = 5
        Me.lblBCC.Tag = ""
        Me.lblBCC.Text = "B&CC:"
        Me.lblBCC.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'gbDialog
        '
        Me.gbDialog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbDialog.Controls.Add(Me.lblTitle)
        Me.gbDialog.Controls.Add(Me.txtBCC)
        Me.gbDialog.Controls.Add(Me.txtCaption)
        Me.gbDialog.Controls.Add(Me.lblBCC)
        Me.gbDialog.Controls.Add(Me.lblMsg)
        Me.gbDialog.Controls.Add(Me.txtMsg)
        Me.gbDialog.Location = New System.Drawing.Point(4, 12)
        Me.gbDialog.Name = "gbDialog"
        Me.gbDialog.Size = New System.Drawing.Size(314, 191)
        Me.gbDialog.TabIndex = 0
        Me.gbDialog.TabStop = False
        Me.gbDialog.Text = "Dialog-Meldungen"
        '
        'frmDlgConfig
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(634, 255)
        Me.Controls.Add(Me.gbDialog)
        Me.Controls.Add(Me.cmdTest)
        Me.Controls.Add(Me.gbButton)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(560, 283)
        Me.Name = "frmDlgConfig"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = ""
        Me.Text = "Eigenschaft hinzufügen"
        Me.gbButton.ResumeLayout(False)
        Me.gbButton.PerformLayout()
        Me.gbDialog.ResumeLayout(False)
        Me.gbDialog.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents txtCaption As System.Windows.Forms.TextBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents txtMsg As System.Windows.Forms.TextBox
    Friend WithEvents lblButton As System.Windows.Forms.Label
    Friend WithEvents cboControl As System.Windows.Forms.ComboBox
    Friend WithEvents gbButton As System.Windows.Forms.GroupBox
    Friend WithEvents chkDisplay As System.Windows.Forms.CheckBox
    Friend WithEvents lblButtonText As System.Windows.Forms.Label
    Friend WithEvents txtControlCaption As System.Windows.Forms.TextBox
    Friend WithEvents cmdTest As System.Windows.Forms.Button
    Friend WithEvents chkDefault As System.Windows.Forms.CheckBox
    Friend WithEvents lblOrder As System.Windows.Forms.Label
    Friend WithEvents cboOrder As System.Windows.Forms.ComboBox
    Friend WithEvents chkTooltip As System.Windows.Forms.CheckBox
    Friend WithEvents txtTooltip As System.Windows.Forms.TextBox
    Friend WithEvents txtBCC As System.Windows.Forms.TextBox
    Friend WithEvents lblBCC As System.Windows.Forms.Label
    Friend WithEvents gbDialog As GroupBox
End Class
