' Host example: a small WinForms program standing in for the mail client. It opens the sample
' mailbox in an explorer, loads ReplyAll through its connect class by ProgId and shows the add-in's
' ribbon as a tool strip. Start with --smoke to build everything, print the button ids and exit.

Friend Module Program

    Private _addin As Object
    Private _explorer As Outlook.Explorer

    ''' <summary>The ribbon control handed to the add-in's callbacks; Context is the explorer.</summary>
    Private Class RibbonControl
        Implements Microsoft.Office.Core.IRibbonControl
        Public Sub New(ByVal Id As String)
            Me.Id = Id
        End Sub
        Public ReadOnly Property Id As String Implements Microsoft.Office.Core.IRibbonControl.Id
        Public ReadOnly Property Tag As String = "" Implements Microsoft.Office.Core.IRibbonControl.Tag
        Public ReadOnly Property Context As Object Implements Microsoft.Office.Core.IRibbonControl.Context
            Get
                Return _explorer
            End Get
        End Property
    End Class

    <STAThread()>
    Sub Main(ByVal args() As String)
        Dim mailbox As New Outlook.Application(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample-mailbox.txt"))
        _explorer = mailbox.Explorers.Add()
        _explorer.Display()
        ' CreateObject finds the ProgId only in loaded assemblies.
        Reflection.Assembly.Load("ReplyAll")
        _addin = CreateObject("ReplyAll.Connect")
        _addin.OnConnection(mailbox, Extensibility.ext_ConnectMode.ext_cm_Startup, Nothing, Nothing)
        _addin.OnStartupComplete(Nothing)

        Dim form As New Form With {.Text = "ReplyAll host - " & _explorer.Caption, .Width = 800, .Height = 400}
        Dim list As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .HideSelection = False}
        For Each col In {"Subject", "From", "To", "Cc"}
            list.Columns.Add(col, 190)
        Next
        For Each mail As Outlook.ItemProperties In _explorer.CurrentFolder.Items
            list.Items.Add(New ListViewItem({mail.Subject, mail.SenderName, mail.To, mail.CC}) With {.Tag = mail})
        Next
        AddHandler list.SelectedIndexChanged, Sub() _explorer.SelectItems(list.SelectedItems.Cast(Of ListViewItem).Select(Function(i) i.Tag).ToArray())

        ' One button per ribbon <button>, plus "Reply All" for the repurposed built-in command.
        Dim bar As New ToolStrip
        Dim ui As New Xml.XmlDocument
        ui.LoadXml(_addin.GetCustomUI("Microsoft.Outlook.Explorer"))
        For Each el As Xml.XmlElement In ui.SelectNodes("//*[local-name()='command' and @idMso='ReplyAll'] | //*[local-name()='button']")
            Dim ctl As New RibbonControl(If(el.HasAttribute("idMso"), el.GetAttribute("idMso"), el.GetAttribute("id")))
            Dim btn As New ToolStripButton(If(el.LocalName = "command", "Reply All", el.GetAttribute("label"))) With {.Name = ctl.Id}
            If el.HasAttribute("getImage") Then
                Try
                    btn.Image = TryCast(CallByName(_addin, el.GetAttribute("getImage"), CallType.Method, ctl), Image)
                Catch ex As Exception
                    Console.Error.WriteLine("getImage " & ctl.Id & ": " & If(ex.InnerException, ex).Message)
                End Try
            End If
            Dim onAction = el.GetAttribute("onAction")
            AddHandler btn.Click, Sub() ButtonClick(onAction, ctl)
            bar.Items.Add(btn)
        Next
        form.Controls.Add(list)
        form.Controls.Add(bar)

        If args.Contains("--smoke") Then
            Console.WriteLine("buttons: " & String.Join(" ", bar.Items.Cast(Of ToolStripItem).Select(Function(b) b.Name)))
            _addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
            Return
        End If
        AddHandler form.FormClosed, Sub() _addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        Application.Run(form)
    End Sub

    ''' <summary>
    ''' Calls the onAction callback. A repurposed built-in command takes (control, ByRef cancelDefault);
    ''' when the add-in leaves cancelDefault False the host runs its own reply to all.
    ''' </summary>
    Private Sub ButtonClick(ByVal onAction As String, ByVal ctl As RibbonControl)
        Try
            Dim method = _addin.GetType().GetMethod(onAction)
            Dim args(method.GetParameters().Length - 1) As Object
            args(0) = ctl
            If args.Length > 1 Then args(1) = False
            method.Invoke(_addin, args)
            If args.Length > 1 AndAlso Not CBool(args(1)) Then BuiltInReplyAll()
        Catch ex As Exception
            MsgBox(If(ex.InnerException, ex).Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>The mail client's own reply to all on the selected mail.</summary>
    Private Sub BuiltInReplyAll()
        Dim selected = _explorer.Selection.Cast(Of Object).ToArray()
        If selected.Length = 0 Then Return
        ' The callback unhooks the add-in from the selected item (ClickHandler.SetFirstSelected(Nothing)).
        ' Selecting again raises SelectionChange, so the add-in handles the item's ReplyAll event and
        ' edits the response before it is shown.
        _explorer.SelectItems(selected)
        Dim response = selected(0).ReplyAll()
        If response Is Nothing Then Return
        response.Display()
        MsgBox("To: " & response.To & vbCrLf & "Cc: " & response.CC, MsgBoxStyle.Information, response.Subject)
    End Sub

End Module
