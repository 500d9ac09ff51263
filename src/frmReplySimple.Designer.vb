<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReplySimple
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmReplySimple))
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdReplySender = New System.Windows.Forms.Button()
        Me.cmdReplyAll = New System.Windows.Forms.Button()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.lblBCC = New System.Windows.Forms.Label()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.cmdDummy = New System.Windows.Forms.Button()
        Me.FlowPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.FlowPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.AutoSize = True
        Me.cmdCancel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(189, 3)
        Me.cmdCancel.MinimumSize = New System.Drawing.Size(84, 28)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(84, 28)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Tag = ""
        Me.cmdCancel.Text = "Abbrechen"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdReplySender
        '
        Me.cmdReplySender.AutoSize = True
        Me.cmdReplySender.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdReplySender.Location = New System.Drawing.Point(9, 3)
        Me.cmdReplySender.MinimumSize = New System.Drawing.Size(84, 28)
        Me.cmdReplySender.Name = "cmdReplySender"
        Me.cmdReplySender.Size = New System.Drawing.Size(84, 28)
        Me.cmdReplySender.TabIndex = 1
        Me.cmdReplySender.Text = "Sender"
        Me.cmdReplySender.UseVisualStyleBackColor = True
        '
        'cmdReplyAll
        '
        Me.cmdReplyAll.AutoSize = True
        Me.cmdReplyAll.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdReplyAll.Location = New System.Drawing.Point(99, 3)
        Me.cmdReplyAll.MinimumSize = New System.Drawing.Size(84, 28)
        Me.cmdReplyAll.Name = "cmdReplyAll"
        Me.cmdReplyAll.Size = New System.Drawing.Size(84, 28)
        Me.cmdReplyAll.TabIndex = 2
        Me.cmdReplyAll.Text = "Allen"
        Me.cmdReplyAll.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.IsSplitterFixed = True
        Me.SplitContainer1.Location = New System.Drawing.Point(8, 8)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.lblBCC)
        Me.SplitContainer1.Panel1MinSize = 23
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.lblMsg)
        Me.SplitContainer1.Panel2.Controls.Add(Me.cmdDummy)
        Me.SplitContainer1.Size = New System.Drawing.Size(276, 55)
        Me.SplitContainer1.SplitterDistance = 25
        Me.SplitContainer1.SplitterWidth = 1
        Me.SplitContainer1.TabIndex = 10
        Me.SplitContainer1.TabStop = False
        '
        'lblBCC
        '
        Me.lblBCC.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBCC.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBCC.ForeColor = System.Drawing.Color.Red
        Me.lblBCC.Location = New System.Drawing.Point(2, 2)
        Me.lblBCC.Name = "lblBCC"
        Me.lblBCC.Size = New System.Drawing.Size(271, 21)
        Me.lblBCC.TabIndex = 11
        Me.lblBCC.Tag = ""
        Me.lblBCC.Text = "BCC"
        Me.lblBCC.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMsg
        '
        Me.lblMsg.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMsg.Location = New System.Drawing.Point(2, 2)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(271, 27)
        Me.lblMsg.TabIndex = 12
        Me.lblMsg.Tag = ""
        Me.lblMsg.Text = "&Name"
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdDummy
        '
        Me.cmdDummy.Location = New System.Drawing.Point(36, 10)
        Me.cmdDummy.Name = "cmdDummy"
        Me.cmdDummy.Size = New System.Drawing.Size(28, 16)
        Me.cmdDummy.TabIndex = 0
        Me.cmdDummy.Text = "Button1"
        Me.cmdDummy.UseVisualStyleBackColor = True
        '
        'FlowPanel1
        '
        Me.FlowPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlowPanel1.Controls.Add(Me.cmdCancel)
        Me.FlowPanel1.Controls.Add(Me.cmdReplyAll)
        Me.FlowPanel1.Controls.Add(Me.cmdReplySender)
        Me.FlowPanel1.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.FlowPanel1.Location = New System.Drawing.Point(8, 69)
        Me.FlowPanel1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.FlowPanel1.Name = "FlowPanel1"
        Me.FlowPanel1.Size = New System.Drawing.Size(276, 34)
        Me.FlowPanel1.TabIndex = 13
        '
        'frmReplySimple
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(294, 108)
        Me.Controls.Add(Me.FlowPanel1)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(300, 108)
        Me.Name = "frmReplySimple"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = ""
        Me.Text = "Eigenschaft hinzufügen"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.FlowPanel1.ResumeLayout(False)
        Me.FlowPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdReplySender As System.Windows.Forms.Button
    Friend WithEvents cmdReplyAll As System.Windows.Forms.Button
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents lblBCC As System.Windows.Forms.Label
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents FlowPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents cmdDummy As System.Windows.Forms.Button
End Class
