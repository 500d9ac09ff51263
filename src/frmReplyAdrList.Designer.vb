<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReplyAdrList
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmReplyAdrList))
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdReplySelection = New System.Windows.Forms.Button()
        Me.cmdSelect = New System.Windows.Forms.Button()
        Me.cmdNeverReply = New System.Windows.Forms.Button()
        Me.cmdThatsMe = New System.Windows.Forms.Button()
        Me.fg = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.lblBCC = New System.Windows.Forms.Label()
        Me.FlowPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.FlowPanel2 = New System.Windows.Forms.FlowLayoutPanel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.imlGrid = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.fg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FlowPanel1.SuspendLayout()
        Me.FlowPanel2.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblMsg
        '
        Me.lblMsg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMsg.Location = New System.Drawing.Point(2, 10)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(464, 18)
        Me.lblMsg.TabIndex = 22
        Me.lblMsg.Tag = ""
        Me.lblMsg.Text = "&Name"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.AutoSize = True
        Me.cmdCancel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(377, 1)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.cmdCancel.MinimumSize = New System.Drawing.Size(84, 28)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(84, 28)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Tag = ""
        Me.cmdCancel.Text = "Abbrechen"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdReplySelection
        '
        Me.cmdReplySelection.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdReplySelection.AutoSize = True
        Me.cmdReplySelection.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdReplySelection.Location = New System.Drawing.Point(287, 1)
        Me.cmdReplySelection.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.cmdReplySelection.MinimumSize = New System.Drawing.Size(84, 28)
        Me.cmdReplySelection.Name = "cmdReplySelection"
        Me.cmdReplySelection.Size = New System.Drawing.Size(84, 28)
        Me.cmdReplySelection.TabIndex = 4
        Me.cmdReplySelection.Tag = ""
        Me.cmdReplySelection.Text = "&Senden"
        Me.cmdReplySelection.UseVisualStyleBackColor = True
        '
        'cmdSelect
        '
        Me.cmdSelect.AutoSize = True
        Me.cmdSelect.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdSelect.Location = New System.Drawing.Point(99, 1)
        Me.cmdSelect.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.cmdSelect.MinimumSize = New System.Drawing.Size(84, 28)
        Me.cmdSelect.Name = "cmdSelect"
        Me.cmdSelect.Size = New System.Drawing.Size(134, 28)
        Me.cmdSelect.TabIndex = 1
        Me.cmdSelect.Text = "Auswahl aufheben"
        Me.cmdSelect.UseVisualStyleBackColor = True
        '
        'cmdNeverReply
        '
        Me.cmdNeverReply.AutoSize = True
        Me.cmdNeverReply.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdNeverReply.Location = New System.Drawing.Point(239, 1)
        Me.cmdNeverReply.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.cmdNeverReply.MinimumSize = New System.Drawing.Size(84, 28)
        Me.cmdNeverReply.Name = "cmdNeverReply"
        Me.cmdNeverReply.Size = New System.Drawing.Size(107, 28)
        Me.cmdNeverReply.TabIndex = 2
        Me.cmdNeverReply.Text = "Nie antworten"
        Me.cmdNeverReply.UseVisualStyleBackColor = True
        '
        'cmdThatsMe
        '
        Me.cmdThatsMe.AutoSize = True
        Me.cmdThatsMe.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdThatsMe.Location = New System.Drawing.Point(352, 1)
        Me.cmdThatsMe.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.cmdThatsMe.MinimumSize = New System.Drawing.Size(84, 28)
        Me.cmdThatsMe.Name = "cmdThatsMe"
        Me.cmdThatsMe.Size = New System.Drawing.Size(109, 28)
        Me.cmdThatsMe.TabIndex = 3
        Me.cmdThatsMe.Text = "Meine Adresse"
        Me.cmdThatsMe.UseVisualStyleBackColor = True
        '
        'fg
        '
        Me.fg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fg.ColumnInfo = "10,1,0,0,0,105,Columns:"
        Me.fg.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.fg.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fg.Location = New System.Drawing.Point(2, 34)
        Me.fg.Name = "fg"
        Me.fg.NodeClosedPicture = Nothing
        Me.fg.NodeOpenPicture = Nothing
        Me.fg.OutlineCol = -1
        Me.fg.Size = New System.Drawing.Size(464, 180)
        Me.fg.StyleInfo = resources.GetString("fg.StyleInfo")
        Me.fg.TabIndex = 6
        Me.fg.TreeColor = System.Drawing.Color.DarkGray
        '
        'lblBCC
        '
        Me.lblBCC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBCC.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBCC.ForeColor = System.Drawing.Color.Red
        Me.lblBCC.Location = New System.Drawing.Point(2, 2)
        Me.lblBCC.Name = "lblBCC"
        Me.lblBCC.Size = New System.Drawing.Size(464, 23)
        Me.lblBCC.TabIndex = 21
        Me.lblBCC.Tag = ""
        Me.lblBCC.Text = "BCC"
        Me.lblBCC.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'FlowPanel1
        '
        Me.FlowPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlowPanel1.Controls.Add(Me.cmdThatsMe)
        Me.FlowPanel1.Controls.Add(Me.cmdNeverReply)
        Me.FlowPanel1.Controls.Add(Me.cmdSelect)
        Me.FlowPanel1.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.FlowPanel1.Location = New System.Drawing.Point(2, 2)
        Me.FlowPanel1.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.FlowPanel1.Name = "FlowPanel1"
        Me.FlowPanel1.Size = New System.Drawing.Size(464, 30)
        Me.FlowPanel1.TabIndex = 31
        '
        'FlowPanel2
        '
        Me.FlowPanel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlowPanel2.Controls.Add(Me.cmdCancel)
        Me.FlowPanel2.Controls.Add(Me.cmdReplySelection)
        Me.FlowPanel2.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.FlowPanel2.Location = New System.Drawing.Point(2, 2)
        Me.FlowPanel2.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.FlowPanel2.Name = "FlowPanel2"
        Me.FlowPanel2.Size = New System.Drawing.Size(464, 30)
        Me.FlowPanel2.TabIndex = 32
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
        Me.SplitContainer1.Panel2.Controls.Add(Me.fg)
        Me.SplitContainer1.Size = New System.Drawing.Size(471, 246)
        Me.SplitContainer1.SplitterDistance = 25
        Me.SplitContainer1.SplitterWidth = 1
        Me.SplitContainer1.TabIndex = 20
        Me.SplitContainer1.TabStop = False
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer2.IsSplitterFixed = True
        Me.SplitContainer2.Location = New System.Drawing.Point(8, 255)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.FlowPanel1)
        Me.SplitContainer2.Panel1MinSize = 31
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.FlowPanel2)
        Me.SplitContainer2.Panel2MinSize = 31
        Me.SplitContainer2.Size = New System.Drawing.Size(471, 67)
        Me.SplitContainer2.SplitterDistance = 33
        Me.SplitContainer2.SplitterWidth = 1
        Me.SplitContainer2.TabIndex = 30
        Me.SplitContainer2.TabStop = False
        '
        'imlGrid
        '
        Me.imlGrid.ImageStream = CType(resources.GetObject("imlGrid.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlGrid.TransparentColor = System.Drawing.Color.Transparent
        Me.imlGrid.Images.SetKeyName(0, "blue")
        Me.imlGrid.Images.SetKeyName(1, "green")
        '
        'frmReplyAdrList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(487, 322)
        Me.Controls.Add(Me.SplitContainer2)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmReplyAdrList"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = ""
        Me.Text = "Eigenschaft hinzufügen"
        CType(Me.fg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FlowPanel1.ResumeLayout(False)
        Me.FlowPanel1.PerformLayout()
        Me.FlowPanel2.ResumeLayout(False)
        Me.FlowPanel2.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdReplySelection As System.Windows.Forms.Button
    Friend WithEvents cmdSelect As System.Windows.Forms.Button
    Friend WithEvents cmdNeverReply As System.Windows.Forms.Button
    Friend WithEvents cmdThatsMe As System.Windows.Forms.Button
    Friend WithEvents fg As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents lblBCC As System.Windows.Forms.Label
    Friend WithEvents FlowPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents FlowPanel2 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents imlGrid As System.Windows.Forms.ImageList
End Class
