' Stand-in for the mail client's interop assembly Microsoft.Office.Interop.Outlook: only the members ReplyAll calls.
' Plain in-memory .NET code, no COM. A host builds an Application (empty, or from a mailbox file, see
' sample-mailbox.txt), adds Explorers/Inspectors, selects items, and the add-in sees the usual events.
'
' Items: MailItem, MeetingItem, PostItem, SharingItem and TaskItem are interfaces here, because ReplyAll
' is both an event (handled with WithEvents/Handles) and a method (called late-bound on the item).
' The event lives on ItemEvents, the item data on ItemProperties; the objects are the classes in
' Microsoft.Office.Interop.Outlook.Impl (class names MailItem etc., so TypeName() is "MailItem"), whose
' public ReplyAll() method raises the event and returns the response.
'
' Explorer/Inspector: Activate and Close are events only (ReplyAll never calls such methods); the host
' activates a window with Display() and closes it with CloseWindow().

Imports Microsoft.Office.Interop.Outlook.Impl

Namespace Microsoft.Office.Interop.Outlook

#Region "Enums"
    Public Enum OlMailRecipientType
        olOriginator = 0
        olTo = 1
        olCC = 2
        olBCC = 3
    End Enum

    Public Enum OlDisplayType
        olUser = 0
        olDistList = 1
        olForum = 2
        olAgent = 3
        olOrganization = 4
        olPrivateDistList = 5
        olRemoteUser = 6
    End Enum

    Public Enum OlDefaultFolders
        olFolderDeletedItems = 3
        olFolderOutbox = 4
        olFolderSentMail = 5
        olFolderInbox = 6
        olFolderDrafts = 16
    End Enum

    Public Enum OlItemType
        olMailItem = 0
        olTaskItem = 3
        olPostItem = 6
    End Enum

    Public Enum OlInspectorClose
        olSave = 0
        olDiscard = 1
        olPromptForSave = 2
    End Enum

    Public Enum OlBodyFormat
        olFormatUnspecified = 0
        olFormatPlain = 1
        olFormatHTML = 2
        olFormatRichText = 3
    End Enum

    Public Enum OlNavigationModuleType
        olModuleMail = 0
        olModuleCalendar = 1
        olModuleContacts = 2
        olModuleTasks = 3
    End Enum

    Public Enum OlGroupType
        olCustomFoldersGroup = 0
        olMyFoldersGroup = 1
        olPeopleFoldersGroup = 2
        olOtherFoldersGroup = 3
        olFavoriteFoldersGroup = 4
    End Enum
#End Region

#Region "Application"
    ''' <summary>
    ''' The host. New() gives an empty mailbox with a current user; New(mailboxFile) reads a mailbox file.
    ''' Current holds the most recently created instance.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("Outlook.Application")>
    Public Class Application
        Private ReadOnly _session As [NameSpace]
        Private _activeWindow As Object
        Private _lastExplorer As Explorer
        Private _lastInspector As Inspector

        ''' <summary>The most recently created Application (what a GetObject fallback would want).</summary>
        Public Shared Property Current As Application

        Public Sub New()
            Me.New("Current User", "current.user@example.com")
        End Sub

        Public Sub New(ByVal UserName As String, ByVal UserAddress As String)
            _session = New [NameSpace](Me, UserName, UserAddress)
            Explorers = New Explorers(Me)
            Inspectors = New Inspectors(Me)
            COMAddIns = New Microsoft.Office.Core.COMAddIns()
            LanguageSettings = New Microsoft.Office.Core.LanguageSettings()
            Current = Me
        End Sub

        ''' <summary>Reads the mailbox file (format: see sample-mailbox.txt).</summary>
        Public Sub New(ByVal mailboxPath As String)
            Me.New()
            MailboxFile.Load(Me, mailboxPath)
        End Sub

        Public ReadOnly Property Name As String = "Outlook"
        ''' <summary>Version string such as "16.0.0.0"; set it to e.g. "12.0.0.0" to make ReplyAll use command bars.</summary>
        Public Property Version As String = "16.0.0.0"
        Public ReadOnly Property Explorers As Explorers
        Public ReadOnly Property Inspectors As Inspectors
        Public ReadOnly Property COMAddIns As Microsoft.Office.Core.COMAddIns
        Public ReadOnly Property LanguageSettings As Microsoft.Office.Core.LanguageSettings

        Public ReadOnly Property Session As [NameSpace]
            Get
                Return _session
            End Get
        End Property

        ''' <summary>Only "MAPI" is known.</summary>
        Public Function GetNamespace(ByVal Type As String) As [NameSpace]
            If Not String.Equals(Type, "MAPI", StringComparison.OrdinalIgnoreCase) Then Throw New ArgumentException("Unknown namespace '" & Type & "'.")
            Return _session
        End Function

        ''' <summary>A new unsaved item (no folder yet).</summary>
        Public Function CreateItem(ByVal ItemType As OlItemType) As Object
            Select Case ItemType
                Case OlItemType.olMailItem : Return New Impl.MailItem(Me)
                Case OlItemType.olPostItem : Return New Impl.PostItem(Me)
                Case OlItemType.olTaskItem : Return New Impl.TaskItem(Me)
            End Select
            Throw New ArgumentException("Unsupported item type " & ItemType.ToString)
        End Function

        ''' <summary>The active window (Explorer or Inspector), or Nothing.</summary>
        Public Function ActiveWindow() As Object
            If _activeWindow IsNot Nothing Then
                If TypeOf _activeWindow Is Explorer AndAlso Not DirectCast(_activeWindow, Explorer).IsOpen Then _activeWindow = Nothing
                If TypeOf _activeWindow Is Inspector AndAlso Not DirectCast(_activeWindow, Inspector).IsOpen Then _activeWindow = Nothing
            End If
            Return _activeWindow
        End Function

        ''' <summary>The last activated open explorer, else the first open one, else Nothing.</summary>
        Public Function ActiveExplorer() As Explorer
            If _lastExplorer IsNot Nothing AndAlso _lastExplorer.IsOpen Then Return _lastExplorer
            If Explorers.Count > 0 Then Return Explorers.Item(1)
            Return Nothing
        End Function

        ''' <summary>The last activated open inspector, else the last opened one, else Nothing.</summary>
        Public Function ActiveInspector() As Inspector
            If _lastInspector IsNot Nothing AndAlso _lastInspector.IsOpen Then Return _lastInspector
            If Inspectors.Count > 0 Then Return Inspectors.Item(Inspectors.Count)
            Return Nothing
        End Function

        Friend Sub SetActive(ByVal Window As Object)
            Dim old = ActiveWindow()
            If old Is Window Then Return
            _activeWindow = Window
            If TypeOf Window Is Explorer Then _lastExplorer = DirectCast(Window, Explorer)
            If TypeOf Window Is Inspector Then _lastInspector = DirectCast(Window, Inspector)
            If TypeOf old Is Explorer Then DirectCast(old, Explorer).RaiseDeactivate()
            If TypeOf old Is Inspector Then DirectCast(old, Inspector).RaiseDeactivate()
            If TypeOf Window Is Explorer Then DirectCast(Window, Explorer).RaiseActivate()
            If TypeOf Window Is Inspector Then DirectCast(Window, Inspector).RaiseActivate()
        End Sub

        Friend Sub WindowClosed(ByVal Window As Object)
            If _activeWindow Is Window Then _activeWindow = Nothing
            If _lastExplorer Is Window Then _lastExplorer = Nothing
            If _lastInspector Is Window Then _lastInspector = Nothing
        End Sub

        Private Shared _nextId As Integer
        Friend Shared Function NewEntryID() As String
            _nextId += 1
            Return "00000000" & _nextId.ToString("X8")
        End Function
    End Class
#End Region

#Region "NameSpace, stores, folders"
    Public Class [NameSpace]
        Private ReadOnly _app As Application

        Friend Sub New(ByVal App As Application, ByVal UserName As String, ByVal UserAddress As String)
            _app = App
            CurrentUser = New Recipient(Nothing, UserName, UserAddress, OlMailRecipientType.olOriginator)
            Stores = New Stores()
            Dim st As New Store(Me, "Mailbox - " & UserName)
            Stores.Add(st)
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return _app
            End Get
        End Property
        Public ReadOnly Property Type As String = "MAPI"
        Public ReadOnly Property CurrentUser As Recipient
        Public ReadOnly Property Stores As Stores
        Public Property Offline As Boolean
        ''' <summary>Stand-in for the raw session handle; here the namespace itself.</summary>
        Public ReadOnly Property MAPIOBJECT As Object
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property DefaultStore As Store
            Get
                Return Stores.Item(1)
            End Get
        End Property

        ''' <summary>The top folder of each store.</summary>
        Public ReadOnly Property Folders As Folders
            Get
                Dim f As New Folders(Nothing)
                For Each s As Store In Stores
                    f.AddExisting(s.GetRootFolder())
                Next
                Return f
            End Get
        End Property

        Friend Sub SetCurrentUser(ByVal Name As String, ByVal Address As String)
            CurrentUser.Name = Name
            CurrentUser.Address = Address
            DefaultStore.Name = "Mailbox - " & Name
        End Sub

        Public Function GetDefaultFolder(ByVal FolderType As OlDefaultFolders) As Folder
            Return DefaultStore.GetDefaultFolder(FolderType)
        End Function

        Public Function CreateRecipient(ByVal RecipientName As String) As Recipient
            Dim r = Recipient.Parse(Nothing, RecipientName, OlMailRecipientType.olTo)
            r.Resolve()
            Return r
        End Function

        Public Function GetFolderFromID(ByVal EntryIDFolder As String, Optional ByVal EntryIDStore As Object = Nothing) As Folder
            For Each s As Store In Stores
                If Given(EntryIDStore) AndAlso Not String.Equals(s.StoreID, CStr(EntryIDStore), StringComparison.OrdinalIgnoreCase) Then Continue For
                For Each f In s.AllFolders()
                    If String.Equals(f.EntryID, EntryIDFolder, StringComparison.OrdinalIgnoreCase) Then Return f
                Next
            Next
            Throw New ArgumentException("Folder not found: " & EntryIDFolder)
        End Function

        Public Function GetItemFromID(ByVal EntryIDItem As String, Optional ByVal EntryIDStore As Object = Nothing) As Object
            For Each s As Store In Stores
                If Given(EntryIDStore) AndAlso Not String.Equals(s.StoreID, CStr(EntryIDStore), StringComparison.OrdinalIgnoreCase) Then Continue For
                For Each f In s.AllFolders()
                    For Each it As OutlookItem In f.Items
                        If String.Equals(it.EntryID, EntryIDItem, StringComparison.OrdinalIgnoreCase) Then Return it
                    Next
                Next
            Next
            Throw New ArgumentException("Item not found: " & EntryIDItem)
        End Function

        Friend Shared Function Given(ByVal o As Object) As Boolean
            Return o IsNot Nothing AndAlso Not TypeOf o Is System.Reflection.Missing AndAlso CStr(o) <> ""
        End Function
    End Class

    Public Class Stores
        Implements IEnumerable
        Private ReadOnly _list As New List(Of Store)

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property
        ''' <summary>1-based index or store name.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Store
            Get
                ' An unknown store name gives Nothing in this stub, because List.Find finds no
                ' match, whereas Outlook raises an error for a name it cannot find.
                If TypeOf Index Is String Then Return _list.Find(Function(s) String.Equals(s.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                Return _list(CInt(Index) - 1)
            End Get
        End Property
        Friend Sub Add(ByVal s As Store)
            _list.Add(s)
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class Store
        Private ReadOnly _root As Folder
        Private ReadOnly _session As [NameSpace]

        Friend Sub New(ByVal Session As [NameSpace], ByVal Name As String)
            _session = Session
            Me.Name = Name
            StoreID = "5354" & Application.NewEntryID()
            _root = New Folder(Me, Nothing, Name)
            _root.Folders.Add("Inbox").DefaultFolderType = OlDefaultFolders.olFolderInbox
            _root.Folders.Add("Outbox").DefaultFolderType = OlDefaultFolders.olFolderOutbox
            _root.Folders.Add("Sent Items").DefaultFolderType = OlDefaultFolders.olFolderSentMail
            _root.Folders.Add("Drafts").DefaultFolderType = OlDefaultFolders.olFolderDrafts
            _root.Folders.Add("Deleted Items").DefaultFolderType = OlDefaultFolders.olFolderDeletedItems
        End Sub

        Public Property Name As String
        Public ReadOnly Property StoreID As String
        Public ReadOnly Property Session As [NameSpace]
            Get
                Return _session
            End Get
        End Property
        ''' <summary>The folders directly below the store's top folder.</summary>
        Public ReadOnly Property Folders As Folders
            Get
                Return _root.Folders
            End Get
        End Property
        Public Function GetRootFolder() As Folder
            Return _root
        End Function
        Public Function GetDefaultFolder(ByVal FolderType As OlDefaultFolders) As Folder
            For Each f In AllFolders()
                If f.DefaultFolderType.HasValue AndAlso f.DefaultFolderType.Value = FolderType Then Return f
            Next
            Throw New ArgumentException("No default folder " & FolderType.ToString)
        End Function
        ''' <summary>Folder by path below the root, e.g. "Inbox/Projects"; missing folders are created.</summary>
        Public Function GetOrCreateFolder(ByVal Path As String) As Folder
            Dim f = _root
            For Each part In Path.Replace("\", "/").Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
                Dim child = f.Folders.Find(part.Trim())
                If child Is Nothing Then child = f.Folders.Add(part.Trim())
                f = child
            Next
            Return f
        End Function
        Friend Function AllFolders() As List(Of Folder)
            Dim result As New List(Of Folder)
            Dim todo As New Queue(Of Folder)
            todo.Enqueue(_root)
            While todo.Count > 0
                Dim f = todo.Dequeue()
                result.Add(f)
                For Each c As Folder In f.Folders
                    todo.Enqueue(c)
                Next
            End While
            Return result
        End Function
    End Class

    Public Class Folder
        Private ReadOnly _store As Store
        Private ReadOnly _parent As Folder

        Friend Sub New(ByVal Store As Store, ByVal Parent As Folder, ByVal Name As String)
            _store = Store
            _parent = Parent
            Me.Name = Name
            EntryID = "4546" & Application.NewEntryID()
            Folders = New Folders(Me)
            Items = New Items(Me)
        End Sub

        Public Property Name As String
        Public ReadOnly Property EntryID As String
        Public ReadOnly Property Folders As Folders
        Public ReadOnly Property Items As Items
        Public Property DefaultMessageClass As String = "IPM.Note"
        Friend Property DefaultFolderType As OlDefaultFolders?
        Public ReadOnly Property Store As Store
            Get
                Return _store
            End Get
        End Property
        Public ReadOnly Property StoreID As String
            Get
                Return _store.StoreID
            End Get
        End Property
        ''' <summary>The parent folder (Nothing for a store's top folder).</summary>
        Public ReadOnly Property Parent As Object
            Get
                Return _parent
            End Get
        End Property
        Public ReadOnly Property FolderPath As String
            Get
                If _parent Is Nothing Then Return "\\" & Name
                Return _parent.FolderPath & "\" & Name
            End Get
        End Property
    End Class

    Public Class Folders
        Implements IEnumerable
        Private ReadOnly _owner As Folder
        Private ReadOnly _list As New List(Of Folder)

        Friend Sub New(ByVal Owner As Folder)
            _owner = Owner
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property
        ''' <summary>1-based index or folder name; an unknown name throws.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Folder
            Get
                If TypeOf Index Is String Then
                    Dim f = Find(CStr(Index))
                    If f Is Nothing Then Throw New ArgumentException("No folder named '" & CStr(Index) & "'.")
                    Return f
                End If
                Return _list(CInt(Index) - 1)
            End Get
        End Property
        Public Function Add(ByVal Name As String, Optional ByVal Type As Object = Nothing) As Folder
            If _owner Is Nothing Then Throw New InvalidOperationException("Cannot add a folder here.")
            Dim f As New Folder(_owner.Store, _owner, Name)
            _list.Add(f)
            Return f
        End Function
        Friend Sub AddExisting(ByVal f As Folder)
            _list.Add(f)
        End Sub
        Friend Function Find(ByVal Name As String) As Folder
            Return _list.Find(Function(f) String.Equals(f.Name, Name, StringComparison.OrdinalIgnoreCase))
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class Items
        Implements IEnumerable
        Private ReadOnly _folder As Folder
        Private ReadOnly _list As New List(Of Object)

        Friend Sub New(ByVal Folder As Folder)
            _folder = Folder
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property
        ''' <summary>1-based index, or an item's Subject.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Object
            Get
                ' A subject that matches no item gives Nothing in this stub, whereas Outlook
                ' raises an error when no item in the collection matches.
                If TypeOf Index Is String Then Return _list.Find(Function(i) String.Equals(DirectCast(i, OutlookItem).Subject, CStr(Index)))
                Return _list(CInt(Index) - 1)
            End Get
        End Property
        ''' <summary>Creates a new item in this folder (mail by default).</summary>
        Public Function Add(Optional ByVal Type As Object = Nothing) As Object
            Dim t As OlItemType = OlItemType.olMailItem
            ' Only an OlItemType value is understood here. Outlook also accepts a message-class
            ' string as Type, but in this stub such a string fails the conversion to OlItemType.
            If Type IsNot Nothing AndAlso Not TypeOf Type Is System.Reflection.Missing Then t = CType(Type, OlItemType)
            Dim it = DirectCast(_folder.Store.Session.Application.CreateItem(t), OutlookItem)
            it.MoveTo(_folder)
            Return it
        End Function
        Public Sub Remove(ByVal Index As Integer)
            DirectCast(_list(Index - 1), OutlookItem).MoveTo(Nothing)
        End Sub
        Friend Sub AddExisting(ByVal it As Object)
            _list.Add(it)
        End Sub
        Friend Sub RemoveExisting(ByVal it As Object)
            _list.Remove(it)
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToArray().GetEnumerator()
        End Function
    End Class
#End Region

#Region "Recipients, address entries, attachments"
    Public Class Recipient
        Private ReadOnly _parent As Recipients

        Friend Sub New(ByVal Parent As Recipients, ByVal Name As String, ByVal Address As String, ByVal Type As OlMailRecipientType)
            _parent = Parent
            Me.Name = Name
            Me.Address = Address
            Me.Type = Type
        End Sub

        ''' <summary>"Name &lt;address&gt;" or a plain address.</summary>
        Friend Shared Function Parse(ByVal Parent As Recipients, ByVal Text As String, ByVal Type As OlMailRecipientType) As Recipient
            Dim name As String = Text.Trim(), address As String = Text.Trim()
            Dim lt = Text.IndexOf("<"c), gt = Text.LastIndexOf(">"c)
            If lt >= 0 AndAlso gt > lt Then
                address = Text.Substring(lt + 1, gt - lt - 1).Trim()
                name = Text.Substring(0, lt).Trim().Trim(""""c)
                If name = "" Then name = address
            End If
            Return New Recipient(Parent, name, address, Type)
        End Function

        Public Property Name As String
        Public Property Address As String
        Public Property Type As OlMailRecipientType
        Public ReadOnly Property Resolved As Boolean
            Get
                Return Address IsNot Nothing AndAlso Address.Contains("@")
            End Get
        End Property
        Public ReadOnly Property Parent As Object
            Get
                Return _parent
            End Get
        End Property
        Public ReadOnly Property AddressEntry As AddressEntry
            Get
                Return New AddressEntry(Name, Address)
            End Get
        End Property
        Public Function Resolve() As Boolean
            ' No address book is consulted. The result only says whether Address contains "@", so
            ' any text with "@" counts as resolved. Outlook checks the name against its address
            ' lists and can fail or fill in the entry.
            Return Resolved
        End Function
        Public Sub Delete()
            If _parent IsNot Nothing Then _parent.RemoveRecipient(Me)
        End Sub
        Public Overrides Function ToString() As String
            If String.Equals(Name, Address, StringComparison.OrdinalIgnoreCase) Then Return Address
            Return Name & " <" & Address & ">"
        End Function
    End Class

    Public Class AddressEntry
        Friend Sub New(ByVal Name As String, ByVal Address As String)
            Me.Name = Name
            Me.Address = Address
        End Sub
        Public ReadOnly Property Name As String
        Public ReadOnly Property Address As String
        ''' <summary>Address type; always "SMTP" here (no Exchange entries).</summary>
        Public ReadOnly Property Type As String = "SMTP"
        Public ReadOnly Property DisplayType As OlDisplayType = OlDisplayType.olUser
        ''' <summary>Read late-bound by ReplyAll; same as Address here.</summary>
        Public ReadOnly Property SmtpAddress As String
            Get
                Return Address
            End Get
        End Property
        ''' <summary>Members of a distribution list; Nothing (only single users exist here).</summary>
        Public ReadOnly Property Members As Object
            Get
                Return Nothing
            End Get
        End Property
    End Class

    Public Class Recipients
        Implements IEnumerable
        Private ReadOnly _list As New List(Of Recipient)

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property
        ''' <summary>1-based index, or a name/address.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Recipient
            Get
                ' A name or address that matches no recipient gives Nothing in this stub, whereas
                ' Outlook raises an error for an index it cannot find.
                If TypeOf Index Is String Then Return _list.Find(Function(r) String.Equals(r.Address, CStr(Index), StringComparison.OrdinalIgnoreCase) OrElse String.Equals(r.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                Return _list(CInt(Index) - 1)
            End Get
        End Property
        ''' <summary>Adds a To recipient from "Name &lt;address&gt;" or an address; change Type for CC/BCC.</summary>
        Public Function Add(ByVal Name As String) As Recipient
            Dim r = Recipient.Parse(Me, Name, OlMailRecipientType.olTo)
            _list.Add(r)
            Return r
        End Function
        Friend Function Add(ByVal Name As String, ByVal Type As OlMailRecipientType) As Recipient
            Dim r = Add(Name)
            r.Type = Type
            Return r
        End Function
        Public Sub Remove(ByVal Index As Integer)
            _list.RemoveAt(Index - 1)
        End Sub
        Friend Sub RemoveRecipient(ByVal r As Recipient)
            _list.Remove(r)
        End Sub
        Public Function ResolveAll() As Boolean
            ' Like Resolve, this only checks each address for "@" and looks nothing up. Outlook
            ' resolves every recipient against the address lists.
            Return _list.TrueForAll(Function(r) r.Resolved)
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToArray().GetEnumerator()
        End Function
        ''' <summary>"; "-joined names of the recipients of one type (as shown in To/CC/BCC).</summary>
        Friend Function Joined(ByVal Type As OlMailRecipientType) As String
            Return String.Join("; ", _list.FindAll(Function(r) r.Type = Type).ConvertAll(Function(r) r.Name))
        End Function
        Friend Sub SetType(ByVal Type As OlMailRecipientType, ByVal Text As String)
            _list.RemoveAll(Function(r) r.Type = Type)
            If Text Is Nothing Then Return
            For Each part In Text.Split(";"c)
                If part.Trim() <> "" Then Add(part, Type)
            Next
        End Sub
    End Class

    Public Class Attachment
        Public Property FileName As String = ""
        Public Property DisplayName As String = ""
        Public Property PathName As String = ""
    End Class

    Public Class Attachments
        Implements IEnumerable
        Private ReadOnly _list As New List(Of Attachment)
        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal Index As Object) As Attachment
            Get
                Return _list(CInt(Index) - 1)
            End Get
        End Property
        ''' <summary>Attaches a file by path (the file is only referenced).</summary>
        Public Function Add(ByVal Source As Object, Optional ByVal Type As Object = Nothing, Optional ByVal Position As Object = Nothing, Optional ByVal DisplayName As Object = Nothing) As Attachment
            ' The path is neither checked nor read, so a missing file is accepted. Outlook fails
            ' when it cannot read the source file it is asked to attach.
            Dim path = CStr(Source)
            Dim a As New Attachment With {.PathName = path, .FileName = System.IO.Path.GetFileName(path), .DisplayName = System.IO.Path.GetFileName(path)}
            If DisplayName IsNot Nothing AndAlso Not TypeOf DisplayName Is System.Reflection.Missing Then a.DisplayName = CStr(DisplayName)
            _list.Add(a)
            Return a
        End Function
        Public Sub Remove(ByVal Index As Integer)
            _list.RemoveAt(Index - 1)
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToArray().GetEnumerator()
        End Function
    End Class
#End Region

#Region "Items (interfaces)"
    Public Delegate Sub ItemEvents_ReplyAllEventHandler(ByVal Response As Object, ByRef Cancel As Boolean)

    ''' <summary>Item events. ReplyAll is raised by the item's ReplyAll() method before the response is returned; Cancel suppresses it.</summary>
    Public Interface ItemEvents
        Event ReplyAll As ItemEvents_ReplyAllEventHandler
    End Interface

    ''' <summary>Item data and actions (ReplyAll() is on the Impl classes, see file header).</summary>
    Public Interface ItemProperties
        ReadOnly Property Application As Application
        ReadOnly Property Session As [NameSpace]
        ReadOnly Property Parent As Object
        ReadOnly Property EntryID As String
        Property MessageClass As String
        Property Subject As String
        Property Body As String
        Property BodyFormat As OlBodyFormat
        Property SenderName As String
        Property SenderEmailAddress As String
        ReadOnly Property Sender As AddressEntry
        Property [To] As String
        Property CC As String
        Property BCC As String
        ReadOnly Property Recipients As Recipients
        ReadOnly Property ReplyRecipients As Recipients
        ReadOnly Property Attachments As Attachments
        ReadOnly Property Sent As Boolean
        ReadOnly Property Saved As Boolean
        Sub Display(Optional ByVal Modal As Object = Nothing)
        Sub Close(ByVal SaveMode As OlInspectorClose)
        Sub Save()
        Sub Send()
        Sub Delete()
        Function GetInspector() As Inspector
    End Interface

    Public Interface MailItem
        Inherits ItemProperties, ItemEvents
    End Interface
    Public Interface MeetingItem
        Inherits ItemProperties, ItemEvents
    End Interface
    Public Interface PostItem
        Inherits ItemProperties, ItemEvents
    End Interface
    Public Interface SharingItem
        Inherits ItemProperties, ItemEvents
    End Interface
    Public Interface TaskItem
        Inherits ItemProperties, ItemEvents
    End Interface
#End Region

#Region "Explorers, Inspectors, Selection"
    Public Class Explorers
        Implements IEnumerable
        Private ReadOnly _app As Application
        Private ReadOnly _list As New List(Of Explorer)

        Public Event NewExplorer(ByVal Explorer As Explorer)

        Friend Sub New(ByVal App As Application)
            _app = App
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal Index As Object) As Explorer
            Get
                Return _list(CInt(Index) - 1)
            End Get
        End Property
        ''' <summary>Opens an explorer on a folder (default: Inbox) and raises NewExplorer. Call Display() to activate it.</summary>
        Public Function Add(Optional ByVal Folder As Object = Nothing, Optional ByVal DisplayMode As Object = Nothing) As Explorer
            Dim f As Folder = TryCast(Folder, Folder)
            If f Is Nothing Then f = _app.Session.GetDefaultFolder(OlDefaultFolders.olFolderInbox)
            Dim e As New Explorer(_app, f)
            _list.Add(e)
            RaiseEvent NewExplorer(e)
            Return e
        End Function
        Friend Sub Remove(ByVal e As Explorer)
            _list.Remove(e)
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class Explorer
        Private ReadOnly _app As Application
        Private ReadOnly _selection As New List(Of Object)
        Private _folder As Folder

        Public Event Activate()
        Public Event Deactivate()
        Public Event Close()
        Public Event SelectionChange()
        Public Event FolderSwitch()

        Friend Sub New(ByVal App As Application, ByVal Folder As Folder)
            _app = App
            _folder = Folder
            IsOpen = True
            CommandBars = StandardBars.Create(Function() If(_selection.Count > 0, _selection(0), Nothing))
            NavigationPane = New NavigationPane()
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return _app
            End Get
        End Property
        Public ReadOnly Property Session As [NameSpace]
            Get
                Return _app.Session
            End Get
        End Property
        Public ReadOnly Property CommandBars As Microsoft.Office.Core.CommandBars
        Public ReadOnly Property NavigationPane As NavigationPane
        Public ReadOnly Property IsOpen As Boolean

        Public ReadOnly Property Caption As String
            Get
                Return _folder.Name & " - Outlook"
            End Get
        End Property

        ''' <summary>The folder shown; setting it clears the selection and raises FolderSwitch and SelectionChange.</summary>
        Public Property CurrentFolder As Folder
            Get
                Return _folder
            End Get
            Set(ByVal value As Folder)
                If value Is _folder Then Return
                _folder = value
                RaiseEvent FolderSwitch()
                ClearSelection()
            End Set
        End Property

        ''' <summary>A snapshot of the selected items.</summary>
        Public ReadOnly Property Selection As Selection
            Get
                Return New Selection(_selection)
            End Get
        End Property

        Public Sub AddToSelection(ByVal Item As Object)
            If Item Is Nothing OrElse _selection.Contains(Item) Then Return
            _selection.Add(Item)
            RaiseEvent SelectionChange()
        End Sub
        Public Sub RemoveFromSelection(ByVal Item As Object)
            If _selection.Remove(Item) Then RaiseEvent SelectionChange()
        End Sub
        Public Sub ClearSelection()
            If _selection.Count = 0 Then Return
            _selection.Clear()
            RaiseEvent SelectionChange()
        End Sub
        ''' <summary>Replaces the selection with the given items (one SelectionChange).</summary>
        Public Sub SelectItems(ByVal ParamArray Items() As Object)
            _selection.Clear()
            For Each it In Items
                If it IsNot Nothing AndAlso Not _selection.Contains(it) Then _selection.Add(it)
            Next
            RaiseEvent SelectionChange()
        End Sub

        ''' <summary>Shows and activates the window (Deactivate on the previously active window, then Activate).</summary>
        Public Sub Display()
            If Not IsOpen Then Throw New InvalidOperationException("The explorer is closed.")
            _app.SetActive(Me)
        End Sub

        ''' <summary>Closes the window: raises Close, then removes it from Explorers.</summary>
        Public Sub CloseWindow()
            If Not IsOpen Then Return
            _IsOpen = False
            _app.WindowClosed(Me)
            _app.Explorers.Remove(Me)
            RaiseEvent Close()
        End Sub

        Friend Sub RaiseActivate()
            RaiseEvent Activate()
        End Sub
        Friend Sub RaiseDeactivate()
            RaiseEvent Deactivate()
        End Sub
    End Class

    Public Class Selection
        Implements IEnumerable
        Private ReadOnly _list As List(Of Object)
        Friend Sub New(ByVal Items As List(Of Object))
            _list = New List(Of Object)(Items)
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal Index As Object) As Object
            Get
                Return _list(CInt(Index) - 1)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class Inspectors
        Implements IEnumerable
        Private ReadOnly _app As Application
        Private ReadOnly _list As New List(Of Inspector)

        Public Event NewInspector(ByVal Inspector As Inspector)

        Friend Sub New(ByVal App As Application)
            _app = App
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal Index As Object) As Inspector
            Get
                Return _list(CInt(Index) - 1)
            End Get
        End Property
        ''' <summary>Opens an inspector on an item and raises NewInspector. Call Display() to activate it.</summary>
        Public Function Add(ByVal Item As Object) As Inspector
            If Item Is Nothing Then Throw New ArgumentNullException(NameOf(Item))
            Dim i As New Inspector(_app, Item)
            _list.Add(i)
            RaiseEvent NewInspector(i)
            Return i
        End Function
        Friend Sub Remove(ByVal i As Inspector)
            _list.Remove(i)
        End Sub
        Friend Function FindFor(ByVal Item As Object) As Inspector
            Return _list.Find(Function(i) i.CurrentItem Is Item)
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class Inspector
        Private ReadOnly _app As Application
        Private ReadOnly _item As Object

        Public Event Activate()
        Public Event Deactivate()
        Public Event Close()

        Friend Sub New(ByVal App As Application, ByVal Item As Object)
            _app = App
            _item = Item
            IsOpen = True
            CommandBars = StandardBars.Create(Function() _item)
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return _app
            End Get
        End Property
        Public ReadOnly Property Session As [NameSpace]
            Get
                Return _app.Session
            End Get
        End Property
        Public ReadOnly Property CurrentItem As Object
            Get
                Return _item
            End Get
        End Property
        Public ReadOnly Property CommandBars As Microsoft.Office.Core.CommandBars
        Public ReadOnly Property IsOpen As Boolean
        Public ReadOnly Property Caption As String
            Get
                Dim s = TryCast(_item, ItemProperties)
                If s Is Nothing OrElse String.IsNullOrEmpty(s.Subject) Then Return "Untitled"
                Return s.Subject
            End Get
        End Property

        ''' <summary>Shows and activates the window.</summary>
        Public Sub Display()
            If Not IsOpen Then Throw New InvalidOperationException("The inspector is closed.")
            _app.SetActive(Me)
        End Sub

        ''' <summary>Closes the window: raises Close, then removes it from Inspectors. Saves the item if SaveMode is olSave.</summary>
        Public Sub CloseWindow(Optional ByVal SaveMode As OlInspectorClose = OlInspectorClose.olDiscard)
            If Not IsOpen Then Return
            _IsOpen = False
            ' olPromptForSave acts like olDiscard here: nothing is asked and nothing is saved. In
            ' Outlook, that mode asks the user whether to save changes.
            If SaveMode = OlInspectorClose.olSave AndAlso TypeOf _item Is ItemProperties Then DirectCast(_item, ItemProperties).Save()
            _app.WindowClosed(Me)
            _app.Inspectors.Remove(Me)
            RaiseEvent Close()
        End Sub

        Friend Sub RaiseActivate()
            RaiseEvent Activate()
        End Sub
        Friend Sub RaiseDeactivate()
            RaiseEvent Deactivate()
        End Sub
    End Class

    ''' <summary>Builds a window's built-in bar "Standard" with the "Reply to All" button (Id 355).</summary>
    Friend Module StandardBars
        Public Const ReplyAllButtonId As Integer = 355
        Function Create(ByVal GetItem As Func(Of Object)) As Microsoft.Office.Core.CommandBars
            Dim bars As New Microsoft.Office.Core.CommandBars()
            Dim bar = bars.Add("Standard", Microsoft.Office.Core.MsoBarPosition.msoBarTop)
            bar.Visible = True
            Dim btn = bar.Controls.Add(Microsoft.Office.Core.MsoControlType.msoControlButton, ReplyAllButtonId)
            btn.Caption = "Reply to All"
            ' The built-in action: reply to all on the window's (first selected / current) item and show the response.
            btn.DefaultAction = Sub()
                                    Dim it = TryCast(GetItem(), OutlookItem)
                                    If it Is Nothing Then Return
                                    Dim resp = it.ReplyAll()
                                    If resp IsNot Nothing Then DirectCast(resp, ItemProperties).Display()
                                End Sub
            Return bars
        End Function
    End Module

    Public Class NavigationPane
        Public ReadOnly Property Modules As New NavigationModules()
    End Class

    Public Class NavigationModules
        Private ReadOnly _mail As New MailModule()
        Public Function GetNavigationModule(ByVal ModuleType As OlNavigationModuleType) As NavigationModule
            If ModuleType = OlNavigationModuleType.olModuleMail Then Return _mail
            Return New NavigationModule(ModuleType, ModuleType.ToString().Substring(8))
        End Function
    End Class

    Public Class NavigationModule
        Friend Sub New(ByVal Type As OlNavigationModuleType, ByVal Name As String)
            NavigationModuleType = Type
            Me.Name = Name
        End Sub
        Public ReadOnly Property NavigationModuleType As OlNavigationModuleType
        Public ReadOnly Property Name As String
    End Class

    Public Class MailModule
        Inherits NavigationModule
        Friend Sub New()
            MyBase.New(OlNavigationModuleType.olModuleMail, "Mail")
        End Sub
        Public ReadOnly Property NavigationGroups As New NavigationGroups()
    End Class

    Public Class NavigationGroups
        Private ReadOnly _groups As New Dictionary(Of OlGroupType, NavigationGroup)
        Public Function GetDefaultNavigationGroup(ByVal DefaultFolderGroup As OlGroupType) As NavigationGroup
            If Not _groups.ContainsKey(DefaultFolderGroup) Then _groups(DefaultFolderGroup) = New NavigationGroup(DefaultFolderGroup)
            Return _groups(DefaultFolderGroup)
        End Function
    End Class

    Public Class NavigationGroup
        Friend Sub New(ByVal Type As OlGroupType)
            GroupType = Type
            Name = If(Type = OlGroupType.olFavoriteFoldersGroup, "Favorites", Type.ToString().Substring(2))
        End Sub
        Public ReadOnly Property GroupType As OlGroupType
        Public ReadOnly Property Name As String
    End Class
#End Region

End Namespace

Namespace Microsoft.Office.Interop.Outlook.Impl

    ''' <summary>Shared implementation of all item kinds.</summary>
    Public MustInherit Class OutlookItem
        Implements ItemProperties, ItemEvents

        Private ReadOnly _app As Application
        Private _folder As Folder

        ''' <summary>The ReplyAll event (declared on ItemEvents; named differently here because ReplyAll() is the method).</summary>
        Public Event ReplyAllEvent As ItemEvents_ReplyAllEventHandler Implements ItemEvents.ReplyAll

        Protected Sub New(ByVal App As Application, ByVal MessageClass As String)
            _app = App
            Me.MessageClass = MessageClass
            EntryID = "4954" & Application.NewEntryID()
            Recipients = New Recipients()
            ReplyRecipients = New Recipients()
            Attachments = New Attachments()
        End Sub

        Public ReadOnly Property Application As Application Implements ItemProperties.Application
            Get
                Return _app
            End Get
        End Property
        Public ReadOnly Property Session As [NameSpace] Implements ItemProperties.Session
            Get
                Return _app.Session
            End Get
        End Property
        ''' <summary>The folder holding the item (Nothing while unsaved).</summary>
        Public ReadOnly Property Parent As Object Implements ItemProperties.Parent
            Get
                Return _folder
            End Get
        End Property
        Public ReadOnly Property EntryID As String Implements ItemProperties.EntryID
        Public Property MessageClass As String Implements ItemProperties.MessageClass
        Public Property Subject As String = "" Implements ItemProperties.Subject
        Public Property Body As String = "" Implements ItemProperties.Body
        Public Property BodyFormat As OlBodyFormat = OlBodyFormat.olFormatPlain Implements ItemProperties.BodyFormat
        Public Property SenderName As String = "" Implements ItemProperties.SenderName
        Public Property SenderEmailAddress As String = "" Implements ItemProperties.SenderEmailAddress
        Public ReadOnly Property Recipients As Recipients Implements ItemProperties.Recipients
        Public ReadOnly Property ReplyRecipients As Recipients Implements ItemProperties.ReplyRecipients
        Public ReadOnly Property Attachments As Attachments Implements ItemProperties.Attachments
        Public Property Sent As Boolean Implements ItemProperties.Sent
        Public ReadOnly Property Saved As Boolean Implements ItemProperties.Saved

        ''' <summary>The sender's address entry, or Nothing when no sender is set.</summary>
        Public ReadOnly Property Sender As AddressEntry Implements ItemProperties.Sender
            Get
                If String.IsNullOrEmpty(SenderEmailAddress) Then Return Nothing
                Return New AddressEntry(If(SenderName = "", SenderEmailAddress, SenderName), SenderEmailAddress)
            End Get
        End Property

        ''' <summary>Names of the To recipients, "; "-separated; setting replaces them.</summary>
        Public Property [To] As String Implements ItemProperties.To
            Get
                Return Recipients.Joined(OlMailRecipientType.olTo)
            End Get
            Set(ByVal value As String)
                Recipients.SetType(OlMailRecipientType.olTo, value)
            End Set
        End Property
        Public Property CC As String Implements ItemProperties.CC
            Get
                Return Recipients.Joined(OlMailRecipientType.olCC)
            End Get
            Set(ByVal value As String)
                Recipients.SetType(OlMailRecipientType.olCC, value)
            End Set
        End Property
        Public Property BCC As String Implements ItemProperties.BCC
            Get
                Return Recipients.Joined(OlMailRecipientType.olBCC)
            End Get
            Set(ByVal value As String)
                Recipients.SetType(OlMailRecipientType.olBCC, value)
            End Set
        End Property

        ''' <summary>
        ''' Builds the response (subject "RE: ...", To = sender, To and CC of this item, without the current
        ''' user and without duplicates), raises ReplyAll with it, and returns it unless a handler cancelled.
        ''' </summary>
        Public Function ReplyAll() As Object
            Dim resp As New MailItem(_app)
            resp.Subject = If(Subject.StartsWith("RE: ", StringComparison.OrdinalIgnoreCase), Subject, "RE: " & Subject)
            resp.Body = vbCrLf & vbCrLf & "-----Original Message-----" & vbCrLf & "From: " & SenderName & vbCrLf & "Subject: " & Subject & vbCrLf & vbCrLf & Body
            resp.SenderName = Session.CurrentUser.Name
            resp.SenderEmailAddress = Session.CurrentUser.Address
            Dim me_ = Session.CurrentUser.Address
            Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim addOne = Sub(name As String, address As String, type As OlMailRecipientType)
                             If String.IsNullOrEmpty(address) OrElse String.Equals(address, me_, StringComparison.OrdinalIgnoreCase) OrElse Not seen.Add(address) Then Return
                             resp.Recipients.Add(If(String.IsNullOrEmpty(name) OrElse name = address, address, name & " <" & address & ">"), type)
                         End Sub
            If ReplyRecipients.Count > 0 Then
                For Each r As Recipient In ReplyRecipients
                    addOne(r.Name, r.Address, OlMailRecipientType.olTo)
                Next
            Else
                addOne(SenderName, SenderEmailAddress, OlMailRecipientType.olTo)
            End If
            For Each r As Recipient In Recipients
                If r.Type = OlMailRecipientType.olTo Then addOne(r.Name, r.Address, OlMailRecipientType.olTo)
            Next
            For Each r As Recipient In Recipients
                If r.Type = OlMailRecipientType.olCC Then addOne(r.Name, r.Address, OlMailRecipientType.olCC)
            Next
            Dim cancel As Boolean = False
            RaiseEvent ReplyAllEvent(resp, cancel)
            If cancel Then Return Nothing
            Return resp
        End Function

        ''' <summary>Opens (or reuses) an inspector on the item and activates it.</summary>
        Public Sub Display(Optional ByVal Modal As Object = Nothing) Implements ItemProperties.Display
            ' Modal is ignored and the call returns at once. In Outlook, Display(True) blocks
            ' until the inspector is closed.
            Dim insp = GetInspector()
            insp.Display()
        End Sub

        Public Function GetInspector() As Inspector Implements ItemProperties.GetInspector
            Dim insp = _app.Inspectors.FindFor(Me)
            If insp Is Nothing Then insp = _app.Inspectors.Add(Me)
            Return insp
        End Function

        ''' <summary>Closes the item's inspector(s); olSave saves first.</summary>
        Public Sub Close(ByVal SaveMode As OlInspectorClose) Implements ItemProperties.Close
            ' olPromptForSave is treated as olDiscard in this stub: no prompt is shown and nothing
            ' is saved. In Outlook, that mode asks the user.
            If SaveMode = OlInspectorClose.olSave Then Save()
            Dim insp = _app.Inspectors.FindFor(Me)
            While insp IsNot Nothing
                insp.CloseWindow(OlInspectorClose.olDiscard)
                insp = _app.Inspectors.FindFor(Me)
            End While
        End Sub

        ''' <summary>Stores the item (unsaved items go to Drafts).</summary>
        Public Sub Save() Implements ItemProperties.Save
            If _folder Is Nothing Then MoveTo(Session.GetDefaultFolder(OlDefaultFolders.olFolderDrafts))
            _Saved = True
        End Sub

        ''' <summary>Marks the item sent, files it in Sent Items and closes its inspector. Needs at least one recipient.</summary>
        Public Sub Send() Implements ItemProperties.Send
            If Recipients.Count = 0 Then Throw New InvalidOperationException("There must be at least one name or contact group in the To, Cc, or Bcc box.")
            ' The item is marked sent and filed in Sent Items at once, and it stays usable
            ' afterwards. In Outlook, the message goes through the Outbox, the copy in Sent Items
            ' is a different item, and the sent object cannot be used after Send.
            Sent = True
            MoveTo(Session.GetDefaultFolder(OlDefaultFolders.olFolderSentMail))
            _Saved = True
            Close(OlInspectorClose.olDiscard)
        End Sub

        ''' <summary>Moves the item to Deleted Items (or removes it if already there).</summary>
        Public Sub Delete() Implements ItemProperties.Delete
            Dim deleted = Session.GetDefaultFolder(OlDefaultFolders.olFolderDeletedItems)
            If _folder Is deleted Then MoveTo(Nothing) Else MoveTo(deleted)
        End Sub

        ''' <summary>Moves the item into a folder (Nothing: out of any folder).</summary>
        Friend Sub MoveTo(ByVal Folder As Folder)
            If _folder IsNot Nothing Then _folder.Items.RemoveExisting(Me)
            _folder = Folder
            If _folder IsNot Nothing Then _folder.Items.AddExisting(Me)
        End Sub
    End Class

    Public Class MailItem
        Inherits OutlookItem
        Implements Outlook.MailItem
        Public Sub New(ByVal App As Application)
            MyBase.New(App, "IPM.Note")
        End Sub
    End Class

    Public Class MeetingItem
        Inherits OutlookItem
        Implements Outlook.MeetingItem
        Public Sub New(ByVal App As Application)
            MyBase.New(App, "IPM.Schedule.Meeting.Request")
        End Sub
    End Class

    Public Class PostItem
        Inherits OutlookItem
        Implements Outlook.PostItem
        Public Sub New(ByVal App As Application)
            MyBase.New(App, "IPM.Post")
        End Sub
    End Class

    Public Class SharingItem
        Inherits OutlookItem
        Implements Outlook.SharingItem
        Public Sub New(ByVal App As Application)
            MyBase.New(App, "IPM.Sharing")
        End Sub
    End Class

    Public Class TaskItem
        Inherits OutlookItem
        Implements Outlook.TaskItem
        Public Sub New(ByVal App As Application)
            MyBase.New(App, "IPM.Task")
        End Sub
    End Class

    ''' <summary>Reads the sample mailbox text format (see sample-mailbox.txt).</summary>
    Friend Module MailboxFile
        Sub Load(ByVal App As Application, ByVal Path As String)
            Dim item As OutlookItem = Nothing
            Dim folder As String = "Inbox"
            Dim store = App.Session.DefaultStore
            Dim lineNo = 0
            Dim finish = Sub()
                             If item IsNot Nothing Then item.MoveTo(store.GetOrCreateFolder(folder)) : item.Sent = True
                             item = Nothing
                         End Sub
            For Each raw In System.IO.File.ReadAllLines(Path)
                lineNo += 1
                Dim line = raw.Trim()
                If line = "" OrElse line.StartsWith("#") Then Continue For
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    finish()
                    folder = "Inbox"
                    Select Case line.Substring(1, line.Length - 2).Trim().ToLowerInvariant()
                        Case "mail" : item = New MailItem(App)
                        Case "meeting" : item = New MeetingItem(App)
                        Case "post" : item = New PostItem(App)
                        Case "sharing" : item = New SharingItem(App)
                        Case "task" : item = New TaskItem(App)
                        Case Else : Throw New FormatException(Path & "(" & lineNo & "): unknown section " & line)
                    End Select
                    Continue For
                End If
                Dim colon = line.IndexOf(":"c)
                If colon <= 0 Then Throw New FormatException(Path & "(" & lineNo & "): expected 'key: value'")
                Dim key = line.Substring(0, colon).Trim().ToLowerInvariant()
                Dim value = line.Substring(colon + 1).Trim()
                If item Is Nothing Then
                    If key = "user" Then
                        Dim r = Recipient.Parse(Nothing, value, OlMailRecipientType.olOriginator)
                        App.Session.SetCurrentUser(r.Name, r.Address)
                        Continue For
                    End If
                    Throw New FormatException(Path & "(" & lineNo & "): '" & key & "' outside a [mail] section")
                End If
                Select Case key
                    Case "folder" : folder = value
                    Case "subject" : item.Subject = value
                    Case "from"
                        Dim r = Recipient.Parse(Nothing, value, OlMailRecipientType.olOriginator)
                        item.SenderName = r.Name
                        item.SenderEmailAddress = r.Address
                    Case "to" : item.To = value
                    Case "cc" : item.CC = value
                    Case "bcc"
                        ' A received mail carries no Bcc recipients: the line only says who got it hidden.
                    Case "replyto" : For Each part In value.Split(";"c)
                            If part.Trim() <> "" Then item.ReplyRecipients.Add(part)
                        Next
                    Case "body" : item.Body = If(item.Body = "", "", item.Body & vbCrLf) & value.Replace("\n", vbCrLf)
                    Case Else : Throw New FormatException(Path & "(" & lineNo & "): unknown key '" & key & "'")
                End Select
            Next
            finish()
        End Sub
    End Module

End Namespace
