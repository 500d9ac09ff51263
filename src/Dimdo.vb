Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Partial Class PrideTor
    Partial Class Dimdo
        ''' <summary>
        ''' Prefix for every ProgID this class creates late-bound; each factory below appends a
        ''' class name to it, so changing it redirects all of them at once.
        ''' </summary>
        Private Const PROG_ID As String = "dimdo."
        ''' <summary>
        ''' Integer that a table cell or property holds in place of a value when that property is
        ''' missing; GetRowValueString, GetRowValueArray, GetTableRows and TableValueIsValid all
        ''' test cells against it.
        ''' </summary>
        Friend Const PropDoesNotExist As Integer = -2147221233

        Private Shared _Session As Redemption.RDOSession
        ''' <summary>
        ''' Late-bound client namespace used by GetOutlookItem and GetOutlookFolder; while it is
        ''' Nothing, both of those lookups return Nothing.
        ''' </summary>
        Friend Shared MsSession As Object

        ''' <summary>
        ''' Fills the ByRef session, creating it through the ProgID when it is Nothing, then logs it
        ''' on and records in _LogoffSession whether LogOff may later close it.
        ''' </summary>
        Private Shared Sub Logon(ByRef Session As Redemption.RDOSession, Optional ByVal olNs As Object = Nothing)
            If Session Is Nothing Then
                Session = CType(CreateObject(PROG_ID & "dimdosession"), Redemption.RDOSession)
            End If

            ' A session that is already logged on returns early and keeps whatever logoff flag it
            ' had.
            If Session.LoggedOn() Then Exit Sub

            If Not olNs Is Nothing Then
                ' Attaching the client namespace's MAPIOBJECT makes this session share the
                ' client's existing logon, so it must never be logged off from here.
                Session.MAPIOBJECT = olNs.MAPIOBJECT
                _LogoffSession = False

            Else
                CType(Session, Redemption.IRDOSession).Logon(Type.Missing, Type.Missing, Type.Missing, False, Type.Missing, Type.Missing)
                ' Only in standalone mode does this class own the new logon; otherwise it is left
                ' open when LogOff runs.
                If ThisApp.IsRedemptionStandAlone Then
                    _LogoffSession = True
                Else
                    _LogoffSession = False
                End If
            End If
        End Sub

        ''' <summary>
        ''' Logs off only a session that Logon flagged as owned, then clears the flag so a second
        ''' call does nothing. With Dispose True it also drops both session references so later use
        ''' starts afresh, while False keeps them for reuse. Any exception is swallowed.
        ''' </summary>
        Friend Shared Sub LogOff(Optional ByVal Dispose As Boolean = True)
            Try
                If _LogoffSession AndAlso Not _Session Is Nothing Then
                    _Session.Logoff()
                    _LogoffSession = False
                End If

                If Dispose Then
                    _Session = Nothing
                    MsSession = Nothing
                End If

            Catch
            End Try
        End Sub

        Private Shared _Utils As Redemption.MAPIUtils
        ''' <summary>
        ''' Creates the utilities object on first access and returns that same shared instance on
        ''' every later call.
        ''' </summary>
        Friend Shared ReadOnly Property Utils() As Redemption.MAPIUtils
            Get
                If _Utils Is Nothing Then _Utils = PrideTor.Dimdo.CreateMapiUtils()
                Return _Utils
            End Get
        End Property

        ''' <summary>
        ''' Builds a wrapper whose ProgID comes from the item's type name: "ContactItem" loses its
        ''' case-insensitive "item" suffix to give "Contact", then becomes "sfContact" after
        ''' PROG_ID. A type without that suffix, such as "Recipient", gives "sfRecipient". Nothing
        ''' in gives Nothing out.
        ''' </summary>
        Friend Shared Function CreateSafeObject(ByVal oItem As Object) As Object
            Dim Result As Object = Nothing
            Dim ItemClass As String = ""

            If oItem Is Nothing Then Return Nothing

            ItemClass = TypeName(oItem)
            If ItemClass.EndsWith("item", StringComparison.OrdinalIgnoreCase) Then
                ItemClass = ItemClass.Substring(0, ItemClass.Length - 4)
            End If
            ItemClass = "sf" & ItemClass

            Result = CreateObject(PROG_ID & ItemClass)
            ' The item is handed over late-bound through an Item property, so every created
            ' wrapper class must expose one.
            Result.Item = oItem

            Return Result
        End Function

        ''' <summary>
        ''' Wraps a raw table by assigning it to the new object's Item property, in the same way
        ''' that CreateSafeObject wraps items.
        ''' </summary>
        Friend Shared Function CreateMapiTable(ByVal RawTable As Object) As Redemption.MAPITable
            Dim Table As Object = CreateObject(PROG_ID & "sfTable")
            Table.Item = RawTable
            CreateMapiTable = Table
        End Function
        ''' <summary>
        ''' Returns an unattached table wrapper for callers that set its contents themselves.
        ''' </summary>
        Friend Shared Function CreateMapiTable() As Redemption.MAPITable
            CreateMapiTable = CreateObject(PROG_ID & "sfTable")
        End Function
        Friend Shared Function CreateMapiUtils() As Redemption.MAPIUtils
            CreateMapiUtils = CreateObject(PROG_ID & "sfUtils")
        End Function


        ''' <summary>
        ''' Reads the access flags of a folder, accepting either a library folder or a client folder
        ''' converted through GetRdoFolder. It returns False for Nothing, for a missing property or
        ''' on any exception, because the function's default result is never set on those paths.
        ''' </summary>
        Friend Shared Function FolderIsReadOnly(ByVal Folder As Object) As Boolean
            Try
                Dim PropFolderFlags As Integer
                Dim FolderFlags As Integer
                Dim RDOItem As Redemption.RDOFolder = Nothing
                PropFolderFlags = &HFF40003   'PR_ACCESS
                If Not Folder Is Nothing Then
                    If TypeOf Folder Is Redemption.RDOFolder Then
                        RDOItem = CType(Folder, Redemption.RDOFolder)
                    Else
                        RDOItem = PrideTor.Dimdo.GetRdoFolder(Folder)
                    End If

                    If Not RDOItem.Fields(PropFolderFlags) Is Nothing Then
                        FolderFlags = CInt(RDOItem.Fields(PropFolderFlags))

                        ' The folder counts as read-only when bit 1 is clear: flags 6 give 6 Or 1
                        ' = 7, which differs from 6, so the result is True. Flags 7 stay 7, so the
                        ' result is False.
                        If (FolderFlags Or &H1) <> FolderFlags Then
                            Return True
                        End If
                    End If
                End If
            Catch e As Exception
                ' After logging, control falls through to the function's default result of False.
                PrideTor.Log.WriteMsg(e)
            End Try
        End Function

        Friend Shared Function FolderIsOutbox(ByVal Folder As Redemption.RDOFolder, Optional ByVal DefaultStoreOnly As Boolean = True) As Boolean
            FolderIsOutbox = FolderIsDefaultFolder(Folder, Redemption.rdoDefaultFolders.olFolderOutbox, DefaultStoreOnly)
        End Function
        ''' <summary>
        ''' Decides whether the folder is the default folder of the given type. With
        ''' DefaultStoreOnly True, it is compared against the default store's folder, so an Outbox
        ''' in a secondary store yields False. With False, it is compared against its own store's
        ''' folder.
        ''' </summary>
        Friend Shared Function FolderIsDefaultFolder(ByVal Folder As Redemption.RDOFolder, ByVal FolderType As Redemption.rdoDefaultFolders, Optional ByVal DefaultStoreOnly As Boolean = True) As Boolean
            Try
                If Not Folder Is Nothing Then
                    Dim DefaultFolder As Redemption.RDOFolder
                    Dim MsgStore As Redemption.RDOStore = Nothing

                    'Verify whether the folder passed is the default folder of this type
                    If DefaultStoreOnly Then
                        MsgStore = Dimdo.Session.Stores.DefaultStore
                    Else
                        MsgStore = Folder.Store
                    End If
                    DefaultFolder = MsgStore.GetDefaultFolder(FolderType)
                    ' Entry IDs are lower-cased before comparing, so hex strings that differ only
                    ' in case still match.
                    Return (Folder.EntryID.ToLower = DefaultFolder.EntryID.ToLower)
                End If
            Catch e As Exception
                PrideTor.Log.WriteMsg(e)
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Does the same access-flag test as FolderIsReadOnly, but reads the flags through a
        ''' CreateSafeObject wrapper around the item. It returns False for Nothing, for a missing
        ''' property or on failure.
        ''' </summary>
        Friend Shared Function ItemIsReadOnly(ByVal Item As Object) As Boolean
            Try
                Dim ItemFlags As Integer
                Dim PropItemFlags As Integer
                Dim RDOItem As Object = Nothing
                PropItemFlags = &HFF40003   'PR_ACCESS
                If Not Item Is Nothing Then
                    RDOItem = Dimdo.CreateSafeObject(Item)
                    If Not RDOItem.Fields(PropItemFlags) Is Nothing Then
                        ItemFlags = CInt(RDOItem.Fields(PropItemFlags))

                        If (ItemFlags Or &H1) <> ItemFlags Then
                            Return True
                        End If
                    End If
                End If
            Catch e As Exception
                PrideTor.Log.WriteMsg(e)
            End Try
        End Function

        ''' <summary>
        ''' Collects the user's addresses and, when the direct SMTP address is empty, falls back to
        ''' the first proxy entry flagged as the default SMTP address. If no proxy entry is flagged,
        ''' the result stays empty.
        ''' </summary>
        Friend Shared Sub GetCurrentUserDefaultSmtpAdr(ByRef Name As String, ByRef Address As String, ByRef DefaultSmtpAddress As String, ByRef HasProxyAddresses As Boolean, ByRef ProxyAddresses As Microsoft.VisualBasic.Collection)
            Dim ProxyAddress As PrideTor.Dimdo.ProxyAddress
            GetCurrentUserAddresses(Name, Address, DefaultSmtpAddress, HasProxyAddresses, ProxyAddresses)
            If DefaultSmtpAddress.Length = 0 Then
                If HasProxyAddresses Then
                    For Each ProxyAddress In ProxyAddresses
                        If ProxyAddress.IsDefaultSmtpAddress Then
                            DefaultSmtpAddress = ProxyAddress.Address
                            Exit For
                        End If
                    Next
                End If
            End If
        End Sub
        Friend Shared Sub GetCurrentUserAddresses(ByRef Name As String, ByRef Address As String, ByRef SmtpAddress As String, ByRef HasProxyAddresses As Boolean, ByRef ProxyAddresses As Microsoft.VisualBasic.Collection)
            'This proc retrieves the current user's address based on Redemption's complex address object
            'Useful when needing to user Redemption to access Exchange address objects

            Dim Proxy As Object
            Dim CurUser As Redemption.RDOAddressEntry
            Dim i As Integer
            Dim Session As Redemption.RDOSession = Dimdo.Session
            Dim ProxyAddress As PrideTor.Dimdo.ProxyAddress

            ' The string outputs start empty so that any property that cannot be read is reported
            ' as "". HasProxyAddresses and ProxyAddresses are changed only when a proxy array is
            ' found.
            CurUser = Nothing : ProxyAddress = Nothing : Proxy = Nothing : Name = "" : Address = "" : SmtpAddress = ""
            If Not Session Is Nothing Then CurUser = Session.CurrentUser

            If Not CurUser Is Nothing Then

                ' Each property read has its own Try, so one failing read is logged and does not
                ' stop the reads after it.
                Try
                    If Not CurUser.Name Is Nothing Then Name = CurUser.Name
                Catch e As Exception
                    PrideTor.Log.WriteMsg(e)
                End Try

                Try
                    If Not CurUser.Address Is Nothing Then Address = CurUser.Address
                Catch e As Exception
                    PrideTor.Log.WriteMsg(e)
                End Try

                Try
                    If Not CurUser.SMTPAddress Is Nothing Then SmtpAddress = CurUser.SMTPAddress
                Catch e As Exception
                    PrideTor.Log.WriteMsg(e)
                End Try

                Try
                    Proxy = CurUser.Fields("http://schemas.microsoft.com/mapi/proptag/0x800F101E")
                    ' A new collection replaces the caller's only when the field returns an array;
                    ' any other result leaves both proxy outputs as they were.
                    If IsArray(Proxy) Then
                        ProxyAddresses = New Microsoft.VisualBasic.Collection
                        HasProxyAddresses = True
                        For i = 0 To UBound(Proxy, 1)
                            ProxyAddress = New PrideTor.Dimdo.ProxyAddress(Proxy(i))
                            ' Entries are keyed by address, so entries without a colon (empty
                            ' address) and repeated addresses are skipped. Collection keys compare
                            ' case-insensitively, so two addresses that differ only in case are
                            ' also treated as repeats.
                            If ProxyAddress.Address.Length > 0 AndAlso Not ProxyAddresses.Contains(ProxyAddress.Address) Then
                                ProxyAddresses.Add(ProxyAddress, ProxyAddress.Address)
                            End If
                        Next
                    End If
                Catch e As Exception
                    PrideTor.Log.WriteMsg(e)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Maps a library item back to the client item by its entry ID, scoped to the parent
        ''' folder's StoreID when one is available. It returns Nothing when MsSession or the item is
        ''' Nothing, or when the entry ID is empty.
        ''' </summary>
        Friend Shared Function GetOutlookItem(ByVal Item As Object) As Object
            Dim sEntryId As String = ""
            Dim oFolder As Object
            Dim sStore As String = ""
            oFolder = Nothing

            If Not Dimdo.MsSession Is Nothing AndAlso Not Item Is Nothing Then
                sEntryId = Item.EntryID
                oFolder = Item.Parent
                If Not oFolder Is Nothing Then sStore = oFolder.StoreID
                If sEntryId.Length > 0 Then
                    If sStore.Length > 0 Then
                        Return Dimdo.MsSession.GetItemFromID(sEntryId, sStore)
                    Else
                        Return Dimdo.MsSession.GetItemFromID(sEntryId)
                    End If
                End If
            End If
        End Function
        ''' <summary>
        ''' Converts a library folder to the client folder through MsSession, and falls back to an
        ''' unscoped lookup when the folder has no StoreID.
        ''' </summary>
        Friend Shared Function GetOutlookFolder(ByVal Item As Redemption.RDOFolder) As Object
            Dim EntryId As String = ""
            Dim StoreId As String = ""

            If Not Dimdo.MsSession Is Nothing AndAlso Not Item Is Nothing Then
                EntryId = Item.EntryID
                StoreId = Item.StoreID
                If EntryId.Length > 0 Then
                    If StoreId.Length > 0 Then
                        Return Dimdo.MsSession.GetFolderFromID(EntryId, StoreId)
                    Else
                        Return Dimdo.MsSession.GetFolderFromID(EntryId)
                    End If
                End If
            End If
        End Function
        ''' <summary>
        ''' Resolves a client folder by its EntryId and StoreID through the shared Session. Unlike
        ''' the string overload, it passes the store ID even when that ID is empty.
        ''' </summary>
        Friend Shared Function GetRdoFolder(ByVal OLFolder As Object) As Redemption.RDOFolder
            Dim Id As String = ""
            Dim StoreId As String = ""

            If Not OLFolder Is Nothing Then
                With OLFolder
                    Id = .EntryId
                    StoreId = .StoreID
                End With
                Return Dimdo.Session.GetFolderFromID(Id, StoreId)
            End If
        End Function
        ''' <summary>
        ''' When a store ID is given, the store is opened first and the folder is looked up inside
        ''' it; otherwise the folder is looked up session-wide. An empty entry ID gives Nothing.
        ''' </summary>
        Friend Shared Function GetRdoFolder(ByVal EntryId As String, Optional ByVal StoreId As String = "") As Redemption.RDOFolder
            If Not String.IsNullOrEmpty(EntryId) Then
                If Not String.IsNullOrEmpty(StoreId) Then
                    Dim FolderStore As Redemption.RDOStore = Session.GetStoreFromID(StoreId)
                    Return FolderStore.GetFolderFromID(EntryId)
                Else
                    Return Session.GetFolderFromID(EntryId)
                End If
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Opens the library message that matches a client item, using the parent folder's StoreID
        ''' when the parent exists. An empty entry ID or a Nothing item gives Nothing.
        ''' </summary>
        Friend Shared Function GetRdoMessage(ByVal Item As Object) As Redemption.RDOMail
            Dim Id As String = ""
            Dim oParent As Object = Nothing
            Dim sStore As String = ""

            If Not Item Is Nothing Then
                Id = Item.EntryId
                oParent = Item.Parent
                If Not oParent Is Nothing Then
                    sStore = oParent.StoreID
                End If
                If Id.Length > 0 Then
                    If sStore.Length > 0 Then
                        Return Dimdo.Session.GetMessageFromID(Id, sStore)
                    Else
                        Return Dimdo.Session.GetMessageFromID(Id)
                    End If
                End If
            End If
        End Function
        Friend Shared Function GetRdoMessage(ByVal EntryId As String, Optional ByVal StoreID As String = "") As Redemption.RDOMail
            If Not String.IsNullOrEmpty(EntryId) Then
                If Not String.IsNullOrEmpty(StoreID) Then
                    Dim MsgStore As Redemption.RDOStore = Dimdo.Session.GetStoreFromID(StoreID)
                    Return MsgStore.GetMessageFromID(EntryId)
                Else
                    Return Dimdo.Session.GetMessageFromID(EntryId)
                End If
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Returns a row cell as text, giving "" for a Nothing row, a Nothing cell or a cell that
        ''' holds the missing-property marker.
        ''' </summary>
        Friend Shared Function GetRowValueString(ByVal Row As Object, ByVal Index As Integer) As String
            If Row Is Nothing Then Return String.Empty
            If (Row.Length < Index) Then Return String.Empty

            If TypeOf Row(Index) Is Integer Then
                If Row(Index) = Dimdo.PropDoesNotExist Then Return String.Empty
            End If

            If Row(Index) Is Nothing Then Return String.Empty
            Return CStr(Row(Index))
        End Function

        ''' <summary>
        ''' Array counterpart of GetRowValueString: a missing or Nothing cell becomes an empty
        ''' Object array, and any present cell is returned as it is.
        ''' </summary>
        Friend Shared Function GetRowValueArray(ByVal Row As Object, ByVal Index As Integer) As Object
            If Row Is Nothing Then Return String.Empty
            If (Row.Length < Index) Then Return String.Empty

            If TypeOf Row(Index) Is Integer Then
                If Row(Index) = Dimdo.PropDoesNotExist Then Return Array.CreateInstance(GetType(Object), 0)
            End If

            If Row(Index) Is Nothing Then Return Array.CreateInstance(GetType(Object), 0)
            Return Row(Index)
        End Function

        ''' <summary>
        ''' Prefers the entry ID taken from the table. Because of AndAlso, a valid first value stops
        ''' the check with Value already set, and the fallback EID is tested only when the first
        ''' value is invalid. If both are invalid, the result is "". Otherwise the binary value is
        ''' converted to a hex string.
        ''' </summary>
        Friend Shared Function GetValidEntryId(ByVal EIDFromTable As Object, ByVal EID As Object) As String
            Dim Value As Object = Nothing

            If Not Dimdo.TableValueIsValid(EIDFromTable, Value) _
            AndAlso Not Dimdo.TableValueIsValid(EID, Value) Then Return String.Empty
            Return Utils.HrArrayToString(Value)
        End Function

        ''' <summary>
        ''' Probes the address entry by reading its Type; any exception means the reference can no
        ''' longer be used, so the result is False.
        ''' </summary>
        Friend Shared Function ValidateAddressEntry(ByVal Ae As Object) As Boolean
            If Ae Is Nothing Then Return False 'Can't validate AE reference

            Try
                Dim Test As String = Ae.Type
                Return True
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Finds the item's store through its library message; an item that cannot be resolved is
        ''' reported as not IMAP.
        ''' </summary>
        Friend Shared Function IsImapStore(ByVal Item As Object) As Boolean
            Dim RdoItem As Redemption.RDOMail = Dimdo.GetRdoMessage(Item)
            If RdoItem Is Nothing Then Return False

            Dim MsgStore As Redemption.RDOStore = RdoItem.Store
            Return Dimdo.IsImapStore(MsgStore)
        End Function
        ''' <summary>
        ''' Any failure while reading StoreKind is logged and reported as False.
        ''' </summary>
        Friend Shared Function IsImapStore(ByVal Store As Redemption.RDOStore) As Boolean
            Try
                If Not Store Is Nothing Then
                    Return (Store.StoreKind = Redemption.TxStoreKind.skIMAP4)
                Else
                    Return False
                End If
            Catch e As Exception
                PrideTor.Log.WriteMsg(e)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Reads all table rows and returns Nothing when the table is Nothing or empty. Tables of
        ''' at most 30 rows are read in one call, and larger ones are read in blocks.
        ''' </summary>
        Friend Shared Function GetTableRows(ByVal Table As Redemption.MAPITable) As Object()
            Dim RowsPerBlock As Integer = 30
            Dim CountFetched As Integer = 0
            Dim ReturnArray As Object() = Nothing

            If Not Table Is Nothing AndAlso Table.RowCount > 0 Then
                Dim RowCount As Integer = Table.RowCount

                If RowCount <= RowsPerBlock Then
                    ReturnArray = CType(Table.GetRows(RowCount), Object())

                Else
                    ' For 75 rows the loop fetches 30 (30 fetched, 45 left), then 30 (60 fetched,
                    ' 15 left, block shrinks to 15), then 15 (75 fetched, 0 left) and stops. Each
                    ' block is copied at CountFetched, so GetRows must continue from the previous
                    ' position.
                    ReDim ReturnArray(RowCount - 1)
                    Do
                        Dim ReturnArrayBlock As Object() = CType(Table.GetRows(RowsPerBlock), Object())
                        Array.Copy(ReturnArrayBlock, 0, ReturnArray, CountFetched, ReturnArrayBlock.Length)
                        CountFetched += ReturnArrayBlock.Length
                        RowCount = RowCount - RowsPerBlock
                        If RowCount < RowsPerBlock Then RowsPerBlock = RowCount
                    Loop Until RowCount <= 0
                End If
            End If

            Try
                Dim EmptyValue As Integer = PropDoesNotExist
                Dim ni As Integer
                Dim nj As Integer
                Dim AdrRow As Object()
                ' Cells holding the missing-property marker are replaced with Nothing in place, so
                ' callers can test for Nothing instead of the marker.
                For ni = 0 To ReturnArray.Length - 1
                    AdrRow = CType(ReturnArray(ni), Object())
                    If Not AdrRow Is Nothing Then
                        For nj = 0 To AdrRow.Length - 1
                            If Not AdrRow(nj) Is Nothing AndAlso TypeOf AdrRow(nj) Is Integer AndAlso AdrRow(nj) = EmptyValue Then
                                AdrRow(nj) = Nothing
                            End If
                        Next
                    End If
                Next

            Catch e As Exception
                PrideTor.Log.WriteMsg(e)
            End Try

            GetTableRows = ReturnArray
        End Function

        ''' <summary>
        ''' Returns True and sets Value for any non-Nothing cell except the missing-property marker.
        ''' For the marker or Nothing, it clears Value and returns the default False.
        ''' </summary>
        Friend Shared Function TableValueIsValid(ByVal Data As Object, ByRef Value As Object) As Boolean
            If TypeOf Data Is Integer Then
                If Data = PropDoesNotExist Then
                Else
                    Value = Data
                    Return True
                End If
            ElseIf Not Data Is Nothing Then
                Value = Data
                Return True
            End If
            Value = Nothing
        End Function

        ''' <summary>
        ''' One entry from the user's proxy address list, split into the type and the address on
        ''' either side of the first colon.
        ''' </summary>
        Friend Class ProxyAddress
            Private _Type As String
            Private _Address As String
            Private _IsDefaultSmtpAddress As Boolean
            Friend ReadOnly Property AdrType() As String
                Get
                    Return _Type
                End Get
            End Property
            Friend ReadOnly Property Address() As String
                Get
                    Return _Address
                End Get
            End Property
            Friend ReadOnly Property IsDefaultSmtpAddress() As Boolean
                Get
                    Return _IsDefaultSmtpAddress
                End Get
            End Property
            Friend Sub New(ByVal value As String)
                Dim Index As Integer
                _Type = ""
                _Address = ""
                If value.Length > 0 Then
                    ' With no colon, both type and address stay empty, so GetCurrentUserAddresses
                    ' skips the entry.
                    Index = value.IndexOf(":")
                    If Index > -1 Then
                        _Type = value.Substring(0, Index)
                        ' Only the upper-case prefix SMTP marks the default SMTP address; other
                        ' addresses of the user carry it in lower case.
                        If _Type = "SMTP" Then
                            _IsDefaultSmtpAddress = True
                            _Type = _Type.Replace("""", "")
                        End If
                        _Address = value.Substring(Index + 1)
                    End If
                End If
            End Sub
        End Class

    End Class
End Class
