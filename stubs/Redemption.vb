' Stand-in for the Redemption MAPI library: only the members ReplyAll calls.
' No COM: the classes carry the ProgIds ReplyAll passes to CreateObject ("dimdo.*").
' A session attached (MAPIOBJECT) to the mail client's namespace reads stores, folders and
' items late-bound from it; a session logged on without one keeps everything in memory.
' Values nobody can compute here (most MAPI properties) come back as Nothing.
Option Strict Off
Option Explicit On

Namespace Redemption

    Public Enum rdoDefaultFolders
        olFolderDeletedItems = 3
        olFolderOutbox = 4
        olFolderSentMail = 5
        olFolderInbox = 6
        olFolderCalendar = 9
        olFolderContacts = 10
        olFolderJournal = 11
        olFolderNotes = 12
        olFolderTasks = 13
        olFolderDrafts = 16
    End Enum

    Public Enum TxStoreKind
        skUnknown = 0
        skPstAnsi = 1
        skPstUnicode = 2
        skPrimaryExchangeMailbox = 3
        skDelegateExchangeMailbox = 4
        skPublicFolders = 5
        skIMAP4 = 6
        skHotmail = 7
        skEAS = 8
        skBCM = 9
    End Enum

    Public Enum rdoAccountType
        atMAPI = 0
        atPOP3 = 1
        atIMAP = 2
        atHTTP = 3
        atLDAP = 4
        atEAS = 5
        atOther = 6
    End Enum

    ''' <summary>Shared helpers of this stand-in (not part of the library's surface).</summary>
    Friend Module RdoHelper
        Friend Function NewId() As String
            Return Guid.NewGuid().ToString("N").ToUpperInvariant()
        End Function

        ''' <summary>Normalises an Integer tag or a ".../proptag/0x..." name to "0xXXXXXXXX".</summary>
        Friend Function PropKey(ByVal PropTag As Object) As String
            If PropTag Is Nothing Then Return ""
            If TypeOf PropTag Is String Then
                Dim s As String = CStr(PropTag)
                Dim i As Integer = s.LastIndexOf("/0x", StringComparison.OrdinalIgnoreCase)
                If i >= 0 Then Return "0x" & s.Substring(i + 3).ToUpperInvariant()
                Return s.ToUpperInvariant()
            End If
            Return "0x" & CInt(PropTag).ToString("X8")
        End Function

        ''' <summary>Reads a MAPI property late-bound through the object's PropertyAccessor.</summary>
        Friend Function ReadProp(ByVal Item As Object, ByVal PropTag As Object) As Object
            If Item Is Nothing Then Return Nothing
            Dim key As String = PropKey(PropTag)
            If Not key.StartsWith("0x") Then Return Nothing
            Try
                Return Item.PropertyAccessor.GetProperty("http://schemas.microsoft.com/mapi/proptag/" & key)
            Catch
                Return Nothing
            End Try
        End Function

        Friend Function TryGet(ByVal getter As Func(Of Object)) As Object
            Try
                Return getter()
            Catch
                Return Nothing
            End Try
        End Function

        Friend Function Str(ByVal value As Object) As String
            If value Is Nothing Then Return ""
            Return CStr(value)
        End Function
    End Module

    ''' <summary>Property bag behind the Fields of every object here.</summary>
    Public MustInherit Class RDOPropBase
        Private ReadOnly _Props As New Dictionary(Of String, Object)
        ''' <summary>Late-bound client object whose properties back Fields; may be Nothing.</summary>
        Protected Friend Wrapped As Object

        ''' <summary>
        ''' Setting a value only stores it in this object's own table, under the normalised tag.
        ''' Nothing is written to the wrapped client object, unlike the library, which sets the MAPI
        ''' property on the object itself. A tag that was never set is read from the client object,
        ''' or gives Nothing when there is none.
        ''' </summary>
        Public Property Fields(ByVal PropTag As Object) As Object
            Get
                Dim key As String = PropKey(PropTag)
                If _Props.ContainsKey(key) Then Return _Props(key)
                Return ReadProp(Wrapped, PropTag)
            End Get
            Set(ByVal value As Object)
                _Props(PropKey(PropTag)) = value
            End Set
        End Property
    End Class

    Public Interface IRDOSession
        Sub Logon(Optional ByVal ProfileName As Object = Nothing, Optional ByVal Password As Object = Nothing,
                  Optional ByVal ShowDialog As Object = Nothing, Optional ByVal NewSession As Object = Nothing,
                  Optional ByVal ParentWindowHandle As Object = Nothing, Optional ByVal NoMailbox As Object = Nothing)
    End Interface

    <System.Runtime.InteropServices.ProgId("dimdo.dimdosession")>
    Public Class RDOSession
        Implements IRDOSession

        Private _LoggedOn As Boolean
        Private _MapiObject As Object
        Private _Ns As Object
        Private _Stores As RDOStores
        Private ReadOnly _Folders As New Dictionary(Of String, RDOFolder2)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly Messages As New Dictionary(Of String, RDOMail)(StringComparer.OrdinalIgnoreCase)

        Public Function LoggedOn() As Boolean
            Return _LoggedOn
        End Function

        ''' <summary>Attaching the client namespace (or any client object with a Session) logs on.</summary>
        Public Property MAPIOBJECT() As Object
            Get
                Return _MapiObject
            End Get
            Set(ByVal value As Object)
                _MapiObject = value
                _Ns = value
                If value IsNot Nothing AndAlso TryGet(Function() value.Folders) Is Nothing Then
                    Dim ns As Object = TryGet(Function() value.Session)
                    If ns IsNot Nothing Then _Ns = ns
                End If
                _Stores = Nothing
                _Folders.Clear()
                _LoggedOn = value IsNot Nothing
            End Set
        End Property

        ''' <summary>Client namespace this session is attached to, Nothing when in memory.</summary>
        Friend ReadOnly Property Ns() As Object
            Get
                Return _Ns
            End Get
        End Property

        ''' <summary>
        ''' In this stub, every argument except a string ProfileName is ignored, and no MAPI profile
        ''' is opened: only the logged-on flag is set. The library logs on to the named profile and
        ''' can show its dialog.
        ''' </summary>
        Public Sub Logon(Optional ByVal ProfileName As Object = Nothing, Optional ByVal Password As Object = Nothing,
                         Optional ByVal ShowDialog As Object = Nothing, Optional ByVal NewSession As Object = Nothing,
                         Optional ByVal ParentWindowHandle As Object = Nothing, Optional ByVal NoMailbox As Object = Nothing) Implements IRDOSession.Logon
            If TypeOf ProfileName Is String Then _ProfileName = CStr(ProfileName)
            _LoggedOn = True
        End Sub

        Public Sub Logoff()
            _LoggedOn = False
            _MapiObject = Nothing
            _Ns = Nothing
            _Stores = Nothing
            _Folders.Clear()
        End Sub

        Private _ProfileName As String = "Default"
        Public ReadOnly Property ProfileName() As String
            Get
                If _Ns IsNot Nothing Then
                    Dim p As Object = TryGet(Function() _Ns.CurrentProfileName)
                    If p IsNot Nothing Then Return CStr(p)
                End If
                Return _ProfileName
            End Get
        End Property

        ''' <summary>
        ''' This stub gives a fixed text, unlike the library, which reports its own version number.
        ''' </summary>
        Public ReadOnly Property Version() As String
            Get
                Return "stand-in"
            End Get
        End Property

        Public ReadOnly Property ExchangeMailboxServerVersion() As String
            Get
                If _Ns Is Nothing Then Return ""
                Return Str(TryGet(Function() _Ns.ExchangeMailboxServerVersion))
            End Get
        End Property

        ''' <summary>
        ''' When no client namespace is attached, this stub builds an entry from the Windows user
        ''' name with an empty address. The library reads the current user from the logged-on
        ''' profile.
        ''' </summary>
        Public ReadOnly Property CurrentUser() As RDOAddressEntry
            Get
                If _Ns Is Nothing Then Return New RDOAddressEntry(Environment.UserName, "", "SMTP")
                Dim r As Object = TryGet(Function() _Ns.CurrentUser)
                If r Is Nothing Then Return Nothing
                Dim ae As Object = TryGet(Function() r.AddressEntry)
                If ae IsNot Nothing Then Return New RDOAddressEntry(ae)
                Return New RDOAddressEntry(Str(TryGet(Function() r.Name)), Str(TryGet(Function() r.Address)), "SMTP")
            End Get
        End Property

        Public ReadOnly Property Stores() As RDOStores
            Get
                If _Stores Is Nothing Then _Stores = New RDOStores(Me)
                Return _Stores
            End Get
        End Property

        ''' <summary>
        ''' Without an attached namespace, or when the client call fails, this stub compares the two
        ''' IDs as text, ignoring case. The library compares them through MAPI. So two different IDs
        ''' for the same object can count as equal there but not here.
        ''' </summary>
        Public Function CompareEntryIDs(ByVal EntryID1 As String, ByVal EntryID2 As String) As Boolean
            If _Ns IsNot Nothing Then
                Try
                    Return CBool(_Ns.CompareEntryIDs(EntryID1, EntryID2))
                Catch
                End Try
            End If
            Return String.Equals(EntryID1, EntryID2, StringComparison.OrdinalIgnoreCase)
        End Function

        Public Function GetStoreFromID(ByVal StoreID As String) As RDOStore
            For i As Integer = 1 To Stores.Count
                If CompareEntryIDs(Stores.Item(i).EntryID, StoreID) Then Return Stores.Item(i)
            Next
            If _Ns IsNot Nothing Then
                Dim st As Object = TryGet(Function() _Ns.GetStoreFromID(StoreID))
                If st IsNot Nothing Then Return Stores.AddStore(New RDOStore(Me, StoreID, Nothing, st))
            End If
            Return Nothing
        End Function

        Public Function GetDefaultFolder(ByVal FolderType As rdoDefaultFolders) As RDOFolder
            If _Ns IsNot Nothing Then
                Dim f As Object = TryGet(Function() _Ns.GetDefaultFolder(CInt(FolderType)))
                Return WrapFolder(f, Nothing)
            End If
            Return Stores.DefaultStore.GetDefaultFolder(FolderType)
        End Function

        ''' <summary>
        ''' In this stub, an ID that is neither registered nor found through an attached namespace
        ''' gives Nothing. The library raises an error instead.
        ''' </summary>
        Public Function GetFolderFromID(ByVal EntryID As String, Optional ByVal StoreID As Object = Nothing) As RDOFolder
            If String.IsNullOrEmpty(EntryID) Then Return Nothing
            If _Folders.ContainsKey(EntryID) Then Return _Folders(EntryID)
            If _Ns Is Nothing Then Return Nothing
            Dim f As Object
            If StoreID Is Nothing OrElse Str(StoreID).Length = 0 Then
                f = _Ns.GetFolderFromID(EntryID)
            Else
                f = _Ns.GetFolderFromID(EntryID, Str(StoreID))
            End If
            Return WrapFolder(f, Nothing)
        End Function

        Public Function GetMessageFromID(ByVal EntryID As String, Optional ByVal StoreID As Object = Nothing) As RDOMail
            If String.IsNullOrEmpty(EntryID) Then Return Nothing
            If Messages.ContainsKey(EntryID) Then Return Messages(EntryID)
            If _Ns Is Nothing Then Return Nothing
            Dim item As Object
            If StoreID Is Nothing OrElse Str(StoreID).Length = 0 Then
                item = _Ns.GetItemFromID(EntryID)
            Else
                item = _Ns.GetItemFromID(EntryID, Str(StoreID))
            End If
            If item Is Nothing Then Return Nothing
            Return New RDOMail(Me, Nothing, item)
        End Function

        ''' <summary>One RDOFolder2 per client folder entry ID, so its in-memory state is kept.</summary>
        Friend Function WrapFolder(ByVal OlFolder As Object, ByVal Store As RDOStore) As RDOFolder2
            If OlFolder Is Nothing Then Return Nothing
            Dim id As String = Str(TryGet(Function() OlFolder.EntryID))
            If id.Length > 0 AndAlso _Folders.ContainsKey(id) Then Return _Folders(id)
            Dim f As New RDOFolder2(Me, Store, OlFolder)
            If id.Length > 0 Then _Folders(id) = f
            Return f
        End Function

        Friend Sub RegisterFolder(ByVal Folder As RDOFolder2)
            _Folders(Folder.EntryID) = Folder
        End Sub
    End Class

    Public Class RDOStores
        Private ReadOnly _Session As RDOSession
        Private ReadOnly _List As New List(Of RDOStore)
        Private _Default As RDOStore

        Friend Sub New(ByVal Session As RDOSession)
            _Session = Session
            Dim ns As Object = Session.Ns
            If ns Is Nothing Then
                _Default = AddStore(New RDOStore(Session, NewId(), "Personal Folders", Nothing))
                _Default.SetKind(TxStoreKind.skPstUnicode)
                Return
            End If
            ' Each top-level folder of the client namespace is the root of one store.
            Dim defaultId As String = Str(TryGet(Function() ns.GetDefaultFolder(CInt(rdoDefaultFolders.olFolderInbox)).StoreID))
            Dim roots As Object = TryGet(Function() ns.Folders)
            If roots IsNot Nothing Then
                For i As Integer = 1 To CInt(roots.Count)
                    Dim root As Object = roots.Item(i)
                    Dim st As New RDOStore(Session, Str(TryGet(Function() root.StoreID)), root, TryGet(Function() root.Store))
                    AddStore(st)
                    If _Default Is Nothing AndAlso defaultId.Length > 0 AndAlso
                       String.Equals(st.EntryID, defaultId, StringComparison.OrdinalIgnoreCase) Then _Default = st
                Next
            End If
            If _Default Is Nothing AndAlso _List.Count > 0 Then _Default = _List(0)
        End Sub

        Friend Function AddStore(ByVal Store As RDOStore) As RDOStore
            _List.Add(Store)
            Return Store
        End Function

        Public ReadOnly Property Count() As Integer
            Get
                Return _List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As RDOStore
            Get
                Return _List(Index - 1)
            End Get
        End Property

        Public ReadOnly Property DefaultStore() As RDOStore
            Get
                Return _Default
            End Get
        End Property
    End Class

    Public Class RDOStore
        Inherits RDOPropBase
        Private ReadOnly _Session As RDOSession
        Private ReadOnly _EntryID As String
        Private ReadOnly _Name As String
        Private ReadOnly _Root As Object
        Private _Kind As Nullable(Of TxStoreKind)
        Private ReadOnly _Defaults As New Dictionary(Of rdoDefaultFolders, RDOFolder2)

        ''' <summary>Root is the client's top-level folder, OlStore the client's store; either may be Nothing.</summary>
        Friend Sub New(ByVal Session As RDOSession, ByVal EntryID As String, ByVal Root As Object, ByVal OlStore As Object)
            _Session = Session
            _EntryID = EntryID
            _Root = Root
            Wrapped = OlStore
            If TypeOf Root Is String Then
                _Name = CStr(Root)
                _Root = Nothing
            Else
                _Name = Str(TryGet(Function() Root.Name))
                If _Name.Length = 0 Then _Name = Str(TryGet(Function() OlStore.DisplayName))
            End If
        End Sub

        Friend Sub SetKind(ByVal Kind As TxStoreKind)
            _Kind = Kind
        End Sub

        Public ReadOnly Property EntryID() As String
            Get
                Return _EntryID
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return _Name
            End Get
        End Property

        Default Public Property Item(ByVal PropTag As Object) As Object
            Get
                Return Fields(PropTag)
            End Get
            Set(ByVal value As Object)
                Fields(PropTag) = value
            End Set
        End Property

        ''' <summary>From the client store: data file path (.pst), Exchange store type, else unknown.</summary>
        Public ReadOnly Property StoreKind() As TxStoreKind
            Get
                If _Kind.HasValue Then Return _Kind.Value
                Dim kind As TxStoreKind = TxStoreKind.skUnknown
                If Wrapped IsNot Nothing Then
                    Dim path As String = Str(TryGet(Function() Wrapped.FilePath))
                    Dim exType As Object = TryGet(Function() Wrapped.ExchangeStoreType)
                    If path.EndsWith(".pst", StringComparison.OrdinalIgnoreCase) Then
                        kind = TxStoreKind.skPstUnicode
                    ElseIf exType IsNot Nothing Then
                        ' Client store types: 0 primary, 1 delegate, 2 public folders, 4 additional mailbox.
                        Select Case CInt(exType)
                            Case 0 : kind = TxStoreKind.skPrimaryExchangeMailbox
                            Case 1, 4 : kind = TxStoreKind.skDelegateExchangeMailbox
                            Case 2 : kind = TxStoreKind.skPublicFolders
                        End Select
                    End If
                End If
                _Kind = kind
                Return kind
            End Get
        End Property

        ''' <summary>The client account whose delivery store is this store, or Nothing.</summary>
        Public ReadOnly Property StoreAccount() As RDOAccount
            Get
                Dim ns As Object = _Session.Ns
                If ns Is Nothing Then Return Nothing
                Dim accounts As Object = TryGet(Function() ns.Accounts)
                If accounts Is Nothing Then Return Nothing
                Try
                    For i As Integer = 1 To CInt(accounts.Count)
                        Dim acc As Object = accounts.Item(i)
                        Dim sid As String = Str(TryGet(Function() acc.DeliveryStore.StoreID))
                        If sid.Length > 0 AndAlso _Session.CompareEntryIDs(sid, _EntryID) Then Return New RDOAccount(acc)
                    Next
                Catch
                End Try
                Return Nothing
            End Get
        End Property

        Public Function GetDefaultFolder(ByVal FolderType As rdoDefaultFolders) As RDOFolder
            If _Defaults.ContainsKey(FolderType) Then Return _Defaults(FolderType)
            Dim f As RDOFolder2 = Nothing
            If _Session.Ns IsNot Nothing Then
                Dim ol As Object = TryGet(Function() Wrapped.GetDefaultFolder(CInt(FolderType)))
                If ol Is Nothing AndAlso Me Is _Session.Stores.DefaultStore Then
                    ol = TryGet(Function() _Session.Ns.GetDefaultFolder(CInt(FolderType)))
                End If
                f = _Session.WrapFolder(ol, Me)
            Else
                f = New RDOFolder2(_Session, Me, Nothing)
                f.SetName(FolderType.ToString().Substring(8))
                _Session.RegisterFolder(f)
            End If
            If f IsNot Nothing Then _Defaults(FolderType) = f
            Return f
        End Function

        Public Function GetFolderFromID(ByVal EntryID As String) As RDOFolder
            Return _Session.GetFolderFromID(EntryID, _EntryID)
        End Function

        Public Function GetMessageFromID(ByVal EntryID As String) As RDOMail
            Return _Session.GetMessageFromID(EntryID, _EntryID)
        End Function
    End Class

    Public Class RDOFolder
        Inherits RDOPropBase
        Protected ReadOnly Session As RDOSession
        Private _Store As RDOStore
        Private _EntryID As String
        Private _Name As String = ""

        ''' <summary>OlFolder is the client folder read late-bound, Nothing for an in-memory folder.</summary>
        Friend Sub New(ByVal Session As RDOSession, ByVal Store As RDOStore, ByVal OlFolder As Object)
            Me.Session = Session
            _Store = Store
            Wrapped = OlFolder
            If OlFolder Is Nothing Then _EntryID = NewId()
        End Sub

        Friend Sub SetName(ByVal Name As String)
            _Name = Name
        End Sub

        Public ReadOnly Property EntryID() As String
            Get
                If Wrapped IsNot Nothing Then Return Str(Wrapped.EntryID)
                Return _EntryID
            End Get
        End Property

        Public ReadOnly Property StoreID() As String
            Get
                If Wrapped IsNot Nothing Then Return Str(Wrapped.StoreID)
                If _Store Is Nothing Then Return ""
                Return _Store.EntryID
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                If Wrapped IsNot Nothing Then Return Str(Wrapped.Name)
                Return _Name
            End Get
        End Property

        Public ReadOnly Property Store() As RDOStore
            Get
                If _Store Is Nothing Then _Store = Session.GetStoreFromID(StoreID)
                Return _Store
            End Get
        End Property
    End Class

    ''' <summary>Every folder here is an RDOFolder2; its hidden items are kept in memory.</summary>
    Public Class RDOFolder2
        Inherits RDOFolder
        Private _HiddenItems As RDOItems

        Friend Sub New(ByVal Session As RDOSession, ByVal Store As RDOStore, ByVal OlFolder As Object)
            MyBase.New(Session, Store, OlFolder)
        End Sub

        ''' <summary>
        ''' In this stub this is always an in-memory list that starts empty, even for a folder read
        ''' from the client. The library returns the folder's associated contents, which are stored
        ''' in the folder itself.
        ''' </summary>
        Public ReadOnly Property HiddenItems() As RDOItems
            Get
                If _HiddenItems Is Nothing Then _HiddenItems = New RDOItems(Session, Me)
                Return _HiddenItems
            End Get
        End Property
    End Class

    Public Class RDOItems
        Private ReadOnly _Session As RDOSession
        Private ReadOnly _Folder As RDOFolder
        Private ReadOnly _List As New List(Of RDOMail)

        Friend Sub New(ByVal Session As RDOSession, ByVal Folder As RDOFolder)
            _Session = Session
            _Folder = Folder
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return _List.Count
            End Get
        End Property

        ''' <summary>A number is a 1-based position, a string a subject; Nothing when not found.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As RDOMail
            Get
                If TypeOf Index Is String Then
                    For Each m As RDOMail In _List
                        If String.Equals(m.Subject, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return m
                    Next
                    Return Nothing
                End If
                Dim i As Integer = CInt(Index)
                If i < 1 OrElse i > _List.Count Then Return Nothing
                Return _List(i - 1)
            End Get
        End Property

        ''' <summary>
        ''' The Type argument is ignored in this stub, and the new message exists only in memory;
        ''' its Save does nothing. The library creates the message in the folder, using the given
        ''' type, and Save commits it to the store.
        ''' </summary>
        Public Function Add(Optional ByVal Type As Object = Nothing) As RDOMail
            Dim m As New RDOMail(_Session, _Folder, Nothing)
            _List.Add(m)
            _Session.Messages(m.EntryID) = m
            Return m
        End Function
    End Class

    Public Class RDOMail
        Inherits RDOPropBase
        Private ReadOnly _Session As RDOSession
        Private ReadOnly _Folder As RDOFolder
        Private ReadOnly _EntryID As String
        Private _Subject As String = ""
        Private _Attachments As RDOAttachments

        ''' <summary>OlItem is the client item read late-bound, Nothing for an in-memory message.</summary>
        Friend Sub New(ByVal Session As RDOSession, ByVal Folder As RDOFolder, ByVal OlItem As Object)
            _Session = Session
            _Folder = Folder
            Wrapped = OlItem
            If OlItem Is Nothing Then _EntryID = NewId()
        End Sub

        Public ReadOnly Property EntryID() As String
            Get
                If Wrapped IsNot Nothing Then Return Str(Wrapped.EntryID)
                Return _EntryID
            End Get
        End Property

        Public Property Subject() As String
            Get
                If Wrapped IsNot Nothing Then Return Str(Wrapped.Subject)
                Return _Subject
            End Get
            Set(ByVal value As String)
                If Wrapped IsNot Nothing Then Wrapped.Subject = value Else _Subject = value
            End Set
        End Property

        Public ReadOnly Property Store() As RDOStore
            Get
                If _Folder IsNot Nothing Then Return _Folder.Store
                Dim sid As String = Str(TryGet(Function() Wrapped.Parent.StoreID))
                If sid.Length = 0 Then Return Nothing
                Return _Session.GetStoreFromID(sid)
            End Get
        End Property

        Public ReadOnly Property Attachments() As RDOAttachments
            Get
                If _Attachments Is Nothing Then _Attachments = New RDOAttachments()
                Return _Attachments
            End Get
        End Property

        ''' <summary>Client items are saved through the client; in-memory messages need nothing.</summary>
        Public Sub Save()
            If Wrapped IsNot Nothing Then Wrapped.Save()
        End Sub
    End Class

    Public Class RDOAttachments
        Private ReadOnly _List As New List(Of RDOAttachment)

        Public ReadOnly Property Count() As Integer
            Get
                Return _List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As RDOAttachment
            Get
                Return _List(Index - 1)
            End Get
        End Property

        ''' <summary>Source is the data as an array, or the path of a file to read.</summary>
        Public Function Add(ByVal Source As Object) As RDOAttachment
            Dim a As New RDOAttachment()
            If TypeOf Source Is String Then
                Dim path As String = CStr(Source)
                a.FileName = System.IO.Path.GetFileName(path)
                a.DisplayName = a.FileName
                If System.IO.File.Exists(path) Then
                    Dim bytes As Byte() = System.IO.File.ReadAllBytes(path)
                    Dim data(bytes.Length - 1) As Object
                    For i As Integer = 0 To bytes.Length - 1
                        data(i) = CInt(bytes(i))
                    Next
                    a.AsArray = data
                End If
            Else
                a.AsArray = Source
            End If
            _List.Add(a)
            Return a
        End Function
    End Class

    Public Class RDOAttachment
        Public Property FileName As String = ""
        Public Property DisplayName As String = ""
        ''' <summary>The attachment data, element by element.</summary>
        Public Property AsArray As Object
    End Class

    Public Class RDOAccount
        Private ReadOnly _Account As Object

        Friend Sub New(ByVal Account As Object)
            _Account = Account
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return Str(TryGet(Function() _Account.DisplayName))
            End Get
        End Property

        ''' <summary>From the client account type: 0 Exchange, 1 IMAP, 2 POP3, 3 HTTP, 4 EAS.</summary>
        Public ReadOnly Property AccountType() As rdoAccountType
            Get
                Dim t As Object = TryGet(Function() _Account.AccountType)
                If t Is Nothing Then Return rdoAccountType.atOther
                Select Case CInt(t)
                    Case 0 : Return rdoAccountType.atMAPI
                    Case 1 : Return rdoAccountType.atIMAP
                    Case 2 : Return rdoAccountType.atPOP3
                    Case 3 : Return rdoAccountType.atHTTP
                    Case 4 : Return rdoAccountType.atEAS
                    Case Else : Return rdoAccountType.atOther
                End Select
            End Get
        End Property
    End Class

    ''' <summary>An address entry: either fixed values or a client address entry read late-bound.</summary>
    Public Class RDOAddressEntry
        Inherits RDOPropBase
        Private ReadOnly _Name As String
        Private ReadOnly _Address As String
        Private ReadOnly _Type As String

        Friend Sub New(ByVal Name As String, ByVal Address As String, ByVal Type As String)
            _Name = Name : _Address = Address : _Type = Type
        End Sub

        Friend Sub New(ByVal OlAddressEntry As Object)
            Wrapped = OlAddressEntry
        End Sub

        Public ReadOnly Property Name() As String
            Get
                If Wrapped IsNot Nothing Then Return Str(Wrapped.Name)
                Return _Name
            End Get
        End Property

        Public ReadOnly Property Address() As String
            Get
                If Wrapped IsNot Nothing Then Return Str(Wrapped.Address)
                Return _Address
            End Get
        End Property

        Public ReadOnly Property Type() As String
            Get
                If Wrapped IsNot Nothing Then Return Str(Wrapped.Type)
                Return _Type
            End Get
        End Property

        ''' <summary>The address itself for SMTP entries, else the Exchange user's primary SMTP address.</summary>
        Public ReadOnly Property SMTPAddress() As String
            Get
                If String.Equals(Type, "SMTP", StringComparison.OrdinalIgnoreCase) Then Return Address
                If Wrapped Is Nothing Then Return ""
                Dim s As String = Str(TryGet(Function() Wrapped.GetExchangeUser().PrimarySmtpAddress))
                If s.Length = 0 Then s = Str(ReadProp(Wrapped, &H39FE001F))
                Return s
            End Get
        End Property

        Public ReadOnly Property DisplayType() As Integer
            Get
                If Wrapped Is Nothing Then Return 0
                Dim t As Object = TryGet(Function() Wrapped.DisplayType)
                If t Is Nothing Then Return 0
                Return CInt(t)
            End Get
        End Property

        ''' <summary>Members of a distribution list; Nothing for anything else.</summary>
        Public ReadOnly Property Members() As RDOAddressEntries
            Get
                If Wrapped Is Nothing Then Return Nothing
                Dim m As Object = TryGet(Function() Wrapped.Members)
                If m Is Nothing Then Return Nothing
                Return New RDOAddressEntries(m)
            End Get
        End Property
    End Class

    Public Class RDOAddressEntries
        Private ReadOnly _Entries As Object

        Friend Sub New(ByVal OlAddressEntries As Object)
            _Entries = OlAddressEntries
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return CInt(_Entries.Count)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As RDOAddressEntry
            Get
                Dim ae As Object = _Entries.Item(Index)
                If ae Is Nothing Then Return Nothing
                Return New RDOAddressEntry(ae)
            End Get
        End Property
    End Class

    ''' <summary>Recipients of a client item, each handed on as a SafeRecipient.</summary>
    Public Class RDORecipients
        Private ReadOnly _Recipients As Object

        Friend Sub New(ByVal OlRecipients As Object)
            _Recipients = OlRecipients
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return CInt(_Recipients.Count)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As SafeRecipient
            Get
                Return SafeRecipient.Wrap(_Recipients.Item(Index))
            End Get
        End Property

        Public Function Add(ByVal Name As String) As SafeRecipient
            Return SafeRecipient.Wrap(_Recipients.Add(Name))
        End Function

        Public Sub Remove(ByVal Index As Integer)
            _Recipients.Remove(Index)
        End Sub

        Public Function ResolveAll() As Boolean
            Return CBool(_Recipients.ResolveAll())
        End Function
    End Class

    ''' <summary>A client recipient whose AddressEntry is handed on as an RDOAddressEntry.</summary>
    <System.Runtime.InteropServices.ProgId("dimdo.sfRecipient")>
    Public Class SafeRecipient
        Inherits RDOPropBase

        Friend Shared Function Wrap(ByVal OlRecipient As Object) As SafeRecipient
            If OlRecipient Is Nothing Then Return Nothing
            Dim r As New SafeRecipient()
            r.Item = OlRecipient
            Return r
        End Function

        Public Property Item() As Object
            Get
                Return Wrapped
            End Get
            Set(ByVal value As Object)
                Wrapped = value
            End Set
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return Str(Wrapped.Name)
            End Get
        End Property

        Public ReadOnly Property Address() As String
            Get
                Return Str(Wrapped.Address)
            End Get
        End Property

        Public Property Type() As Integer
            Get
                Return CInt(Wrapped.Type)
            End Get
            Set(ByVal value As Integer)
                Wrapped.Type = value
            End Set
        End Property

        Public ReadOnly Property AddressEntry() As RDOAddressEntry
            Get
                Dim ae As Object = TryGet(Function() Wrapped.AddressEntry)
                If ae Is Nothing Then Return Nothing
                Return New RDOAddressEntry(ae)
            End Get
        End Property

        Public Function Resolve() As Boolean
            Return CBool(Wrapped.Resolve())
        End Function

        Public ReadOnly Property Resolved() As Boolean
            Get
                Return CBool(Wrapped.Resolved)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Safe wrapper of a client item (set through Item); what it reads is handed on late-bound
    ''' from that item.
    ''' </summary>
    Public MustInherit Class SafeItem
        Inherits RDOPropBase

        Public Property Item() As Object
            Get
                Return Wrapped
            End Get
            Set(ByVal value As Object)
                Wrapped = value
            End Set
        End Property

        Public ReadOnly Property Recipients() As RDORecipients
            Get
                Dim r As Object = TryGet(Function() Wrapped.Recipients)
                If r Is Nothing Then Return Nothing
                Return New RDORecipients(r)
            End Get
        End Property

        Public ReadOnly Property ReplyRecipients() As RDORecipients
            Get
                Dim r As Object = TryGet(Function() Wrapped.ReplyRecipients)
                If r Is Nothing Then Return Nothing
                Return New RDORecipients(r)
            End Get
        End Property

        ''' <summary>The item's sender address entry, Nothing when the item has none.</summary>
        Public ReadOnly Property Sender() As RDOAddressEntry
            Get
                Dim ae As Object = TryGet(Function() Wrapped.Sender)
                If ae Is Nothing Then Return Nothing
                Return New RDOAddressEntry(ae)
            End Get
        End Property

        Public ReadOnly Property SenderName() As String
            Get
                Return Str(TryGet(Function() Wrapped.SenderName))
            End Get
        End Property

        Public ReadOnly Property SenderEmailAddress() As String
            Get
                Return Str(TryGet(Function() Wrapped.SenderEmailAddress))
            End Get
        End Property
    End Class

    <System.Runtime.InteropServices.ProgId("dimdo.sfMail")>
    Public Class SafeMailItem
        Inherits SafeItem
    End Class

    <System.Runtime.InteropServices.ProgId("dimdo.sfPost")>
    Public Class SafePostItem
        Inherits SafeItem
    End Class

    <System.Runtime.InteropServices.ProgId("dimdo.sfMeeting")>
    Public Class SafeMeetingItem
        Inherits SafeItem
    End Class

    <System.Runtime.InteropServices.ProgId("dimdo.sfAppointment")>
    Public Class SafeAppointmentItem
        Inherits SafeItem
    End Class

    <System.Runtime.InteropServices.ProgId("dimdo.sfContact")>
    Public Class SafeContactItem
        Inherits SafeItem
    End Class

    <System.Runtime.InteropServices.ProgId("dimdo.sfTask")>
    Public Class SafeTaskItem
        Inherits SafeItem
    End Class

    ''' <summary>
    ''' Row reader over a raw table set through Item: an array (or other enumerable) of rows, or
    ''' a client table read late-bound with GetNextRow().GetValues(). GetRows continues from
    ''' where the previous call stopped.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("dimdo.sfTable")>
    Public Class MAPITable
        Private _Item As Object
        Private _Rows As New List(Of Object)
        Private _Position As Integer

        Public Property Item() As Object
            Get
                Return _Item
            End Get
            Set(ByVal value As Object)
                _Item = value
                _Rows = New List(Of Object)
                _Position = 0
                If value Is Nothing Then Return
                If TypeOf value Is System.Collections.IEnumerable AndAlso Not TypeOf value Is String Then
                    For Each row As Object In CType(value, System.Collections.IEnumerable)
                        _Rows.Add(row)
                    Next
                Else
                    Try
                        Do Until CBool(value.EndOfTable)
                            _Rows.Add(value.GetNextRow().GetValues())
                        Loop
                    Catch
                    End Try
                End If
            End Set
        End Property

        Public ReadOnly Property RowCount() As Integer
            Get
                Return _Rows.Count
            End Get
        End Property

        Public Function GetRows(ByVal Count As Integer) As Object
            Dim n As Integer = Math.Max(0, Math.Min(Count, _Rows.Count - _Position))
            Dim result(n - 1) As Object
            For i As Integer = 0 To n - 1
                result(i) = _Rows(_Position + i)
            Next
            _Position += n
            Return result
        End Function

        Public Sub GoToFirst()
            _Position = 0
        End Sub
    End Class

    <System.Runtime.InteropServices.ProgId("dimdo.sfUtils")>
    Public Class MAPIUtils
        ''' <summary>Binary value (bytes or numbers) as an upper-case hex string; text is returned as is.</summary>
        Public Function HrArrayToString(ByVal Value As Object) As String
            If Value Is Nothing Then Return ""
            If TypeOf Value Is String Then Return CStr(Value)
            Dim sb As New System.Text.StringBuilder()
            If TypeOf Value Is Array Then
                For Each b As Object In CType(Value, Array)
                    sb.Append(CInt(b).ToString("X2"))
                Next
            End If
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' This stub's body is empty. The library releases the MAPI objects it holds when Cleanup
        ''' is called.
        ''' </summary>
        Public Sub Cleanup()
        End Sub
    End Class

End Namespace
