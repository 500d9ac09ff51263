' Host example: a small WinForms program standing in for the mail client. It opens the sample
' mailbox in an explorer, loads ReplyAll through its connect class by ProgId and shows the add-in's
' ribbon as a tool strip. Start with --smoke to build everything, print the button ids and exit.

Friend Module Program

    <STAThread()>
    Sub Main(ByVal args() As String)
        Dim mailbox As New Outlook.Application(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample-mailbox.txt"))
        Dim explorer = mailbox.Explorers.Add()
        explorer.Display()
        ' CreateObject finds the ProgId only in loaded assemblies.
        Reflection.Assembly.Load("ReplyAll")
        Dim addin = CreateObject("ReplyAll.Connect")
        addin.OnConnection(mailbox, Extensibility.ext_ConnectMode.ext_cm_Startup, Nothing, Nothing)
        addin.OnStartupComplete(Nothing)

        Dim form As New MainWindow(explorer, addin)
        If args.Contains("--smoke") Then
            Console.WriteLine("buttons: " & String.Join(" ", form.Ribbon.Items.Cast(Of ToolStripItem).Select(Function(b) b.Name)))
            addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
            Return
        End If
        AddHandler form.FormClosed, Sub() addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        Application.Run(form)
    End Sub

End Module

''' <summary>
''' The explorer's window: the mails of its folder and the add-in's ribbon. Activating the window or
''' selecting a mail activates the explorer; each inspector that is displayed gets an InspectorWindow.
''' </summary>
Public Class MainWindow
    Inherits Form

    Private ReadOnly _explorer As Outlook.Explorer
    Private ReadOnly _addin As Object
    Public ReadOnly Mails As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .HideSelection = False, .MultiSelect = False}
    Public ReadOnly Ribbon As New ToolStrip

    ''' <summary>The ribbon control handed to the add-in's callbacks; Context is the explorer.</summary>
    Private Class RibbonControl
        Implements Microsoft.Office.Core.IRibbonControl
        Public Sub New(ByVal Id As String, ByVal Context As Object)
            Me.Id = Id
            Me.Context = Context
        End Sub
        Public ReadOnly Property Id As String Implements Microsoft.Office.Core.IRibbonControl.Id
        Public ReadOnly Property Tag As String = "" Implements Microsoft.Office.Core.IRibbonControl.Tag
        Public ReadOnly Property Context As Object Implements Microsoft.Office.Core.IRibbonControl.Context
    End Class

    Public Sub New(ByVal Explorer As Outlook.Explorer, ByVal Addin As Object)
        _explorer = Explorer
        _addin = Addin
        Text = "ReplyAll host - " & Explorer.Caption
        Width = 800
        Height = 400
        For Each col In {"Subject", "From", "To", "Cc"}
            Mails.Columns.Add(col, 190)
        Next
        For Each mail As Outlook.ItemProperties In Explorer.CurrentFolder.Items
            Mails.Items.Add(New ListViewItem({mail.Subject, mail.SenderName, mail.To, mail.CC}) With {.Tag = mail})
        Next
        AddHandler Mails.SelectedIndexChanged, Sub()
                                                   ActivateExplorer()
                                                   _explorer.SelectItems(Mails.SelectedItems.Cast(Of ListViewItem).Select(Function(i) i.Tag).ToArray())
                                               End Sub
        AddHandler Activated, Sub() ActivateExplorer()
        AddHandler Explorer.Application.Inspectors.NewInspector, AddressOf InspectorOpened

        ' One button per ribbon <button>, plus "Reply All" for the repurposed built-in command.
        Dim ui As New Xml.XmlDocument
        ui.LoadXml(_addin.GetCustomUI("Microsoft.Outlook.Explorer"))
        For Each el As Xml.XmlElement In ui.SelectNodes("//*[local-name()='command' and @idMso='ReplyAll'] | //*[local-name()='button']")
            Dim ctl As New RibbonControl(If(el.HasAttribute("idMso"), el.GetAttribute("idMso"), el.GetAttribute("id")), Explorer)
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
            Ribbon.Items.Add(btn)
        Next
        Controls.Add(Mails)
        Controls.Add(Ribbon)
    End Sub

    Private Sub ActivateExplorer()
        If _explorer.IsOpen Then _explorer.Display()
    End Sub

    ''' <summary>
    ''' The inspector's window is built once it is first displayed, after the add-in's handler has
    ''' returned, as the add-in edits the item only after Display.
    ''' </summary>
    Private Sub InspectorOpened(ByVal Inspector As Outlook.Inspector)
        Dim shown = False
        AddHandler Inspector.Activate, Sub()
                                           If shown OrElse Not IsHandleCreated Then Return
                                           shown = True
                                           BeginInvoke(New MethodInvoker(Sub() If Inspector.IsOpen Then Call New InspectorWindow(Inspector).Show()))
                                       End Sub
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
        If response IsNot Nothing Then response.Display()
    End Sub

End Class

''' <summary>
''' An inspector's window: the item's subject, recipients and body. Activating it activates the
''' inspector; closing it closes the inspector.
''' </summary>
Public Class InspectorWindow
    Inherits Form

    Public ReadOnly Content As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical}

    Public Sub New(ByVal Inspector As Outlook.Inspector)
        Dim item = Inspector.CurrentItem
        Text = Inspector.Caption
        Width = 500
        Height = 350
        Content.Text = "Subject: " & item.Subject & vbCrLf & "To: " & item.To & vbCrLf & "Cc: " & item.CC & vbCrLf & vbCrLf & item.Body
        Controls.Add(Content)
        AddHandler Shown, Sub() Content.Select(0, 0)
        AddHandler Activated, Sub() If Inspector.IsOpen Then Inspector.Display()
        AddHandler FormClosed, Sub() Inspector.CloseWindow()
    End Sub

End Class
