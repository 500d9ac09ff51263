' Describes one party of an Outlook mail item, either its sender or one of its recipients, as a
' name, a raw address, a display address and an internal flag. InitBySender and InitByRecipient
' prefer the party's address entry and fall back to the plain sender or recipient strings. Both
' then widen the internal flag through MyDomainList and set the blacklist flag through BlackList,
' both taken from ThisApp.Settings. Errors during initialisation are logged and leave the fields
' as far as they were filled. For distribution lists the entry's Members object is kept until
' Dispose drops it.
#Region "Imports..."

Imports System.Text
Imports ReplyAll.Recipient

#End Region

Friend Class Recipient
    Implements IDisposable

    Friend Name As String
    Friend Address As String = ""
    Friend DisplayAddress As String
    Friend IsExchange As Boolean
    Friend RemoveThisAddress As Boolean
    Friend RecipientType As Microsoft.Office.Interop.Outlook.OlMailRecipientType
    Private _IsOnBlackList As Boolean

    Friend Enum raEmailAddressType As Integer
        raFrom = 0
        raTO = 1
        raCC = 2
        raReplyAddress = 3
    End Enum

    Friend EmailAddressType As raEmailAddressType

    Private _SafeMembers As Object
    Friend ReadOnly Property SafeMembers() As Object
        Get
            Return _SafeMembers
        End Get
    End Property

    Friend ReadOnly Property IsOnBlackList() As Boolean
        Get
            Return _IsOnBlackList
        End Get
    End Property

    ''' <summary>
    ''' The party is blacklisted if either the raw address or the display address matches an exact
    ''' entry or a domain pattern. AddressExists returns False for Nothing, so a field that was
    ''' never filled simply does not match.
    ''' </summary>
    Private Sub CheckBlackList()
        Dim BlackList As AddressList = ThisApp.Settings.BlackList

        If BlackList.AddressExists(Address) = True Then
            _IsOnBlackList = True
        ElseIf BlackList.AddressExists(DisplayAddress) = True Then
            _IsOnBlackList = True
        Else
            _IsOnBlackList = False
        End If
    End Sub

    ''' <summary>
    ''' Can only switch IsExchange on, never off, so an entry already marked internal by its type
    ''' keeps that mark.
    ''' </summary>
    Private Sub CheckMyDomainList()
        If Me.IsExchange = False Then
            Dim MyDomainList As AddressList = ThisApp.Settings.MyDomainList

            If MyDomainList.AddressExists(DisplayAddress) = True Then
                Me.IsExchange = True
            ElseIf MyDomainList.AddressExists(Address) = True Then
                Me.IsExchange = True
            End If
        End If
    End Sub

    Friend Sub InitBySender(ByVal Item As Object)
        Try
            RecipientType = Microsoft.Office.Interop.Outlook.OlMailRecipientType.olOriginator
            RemoveThisAddress = False

            ' When the sender's entry fails validation, the item's own SenderEmailAddress and
            ' SenderName are used instead.
            Dim ae As Object = Item.Sender
            If PrideTor.Dimdo.ValidateAddressEntry(ae) = True Then
                GetAeProps(ae)
            Else
                IsExchange = False
                GetItemProps(Item)
            End If

            ' Runs after the fields are filled because both checks read Address and
            ' DisplayAddress.
            CheckMyDomainList()
            CheckBlackList()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    Friend Sub InitByRecipient(ByVal sRecip As Object)
        Try
            RecipientType = sRecip.Type
            RemoveThisAddress = False
            Dim ae As Object = sRecip.AddressEntry

            If PrideTor.Dimdo.ValidateAddressEntry(ae) = True Then
                ' Only a validated entry can yield distribution-list members. On the fallback path
                ' _SafeMembers keeps its previous value.
                GetAeProps(ae)

                ' checken ob List oder ContactGroup:
                Select Case ae.DisplayType
                    Case Microsoft.Office.Interop.Outlook.OlDisplayType.olDistList, _
                        Microsoft.Office.Interop.Outlook.OlDisplayType.olPrivateDistList
                        _SafeMembers = ae.Members
                    Case Else
                        _SafeMembers = Nothing
                End Select
            Else
                IsExchange = False
                GetRecipProps(sRecip)
            End If

            CheckMyDomainList()
            CheckBlackList()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    Private Sub GetAeProps(ByVal ae As Object)
        ' Only an address entry of type "ex", in any case, counts as internal here.
        ' CheckMyDomainList can still add more.
        If String.Equals(CStr(ae.Type), "ex", StringComparison.OrdinalIgnoreCase) Then
            IsExchange = True
        Else
            IsExchange = False
        End If

        Name = PrideTor.Convert.GetStringValue(ae.Name)
        Address = PrideTor.Convert.GetStringValue(ae.Address)
        DisplayAddress = PrideTor.Convert.GetStringValue(ae.SmtpAddress)

        ' Without an SMTP address, an internal entry is shown by its name and an external one by
        ' its raw address.
        If DisplayAddress.Length = 0 Then
            If IsExchange = True Then
                DisplayAddress = Name
            Else
                DisplayAddress = Address
            End If
        End If
    End Sub

    Private Sub GetItemProps(ByVal Item As Object)
        ' Each property is read in its own Try, so a failing read leaves only that field unset.
        ' Address starts as an empty string, so the length test below still works when its read
        ' fails.
        Try
            Me.Address = PrideTor.Convert.GetStringValue(Item.SenderEmailAddress)
        Catch exGetProps As Exception
            ' ignore
        End Try

        Try
            Me.Name = PrideTor.Convert.GetStringValue(Item.SenderName)
        Catch exGetProps As Exception
            ' ignore
        End Try

        If Me.Address.Length > 0 Then
            Me.DisplayAddress = Me.Address
        Else
            Me.DisplayAddress = Me.Name
        End If
    End Sub

    ''' <summary>
    ''' Unlike GetItemProps, this has no Try, so a failing read goes to the Catch in InitByRecipient
    ''' and skips both list checks.
    ''' </summary>
    Private Sub GetRecipProps(ByVal sRecip As Object)
        Me.Address = PrideTor.Convert.GetStringValue(sRecip.Address)
        Me.Name = PrideTor.Convert.GetStringValue(sRecip.Name)

        If Me.Address.Length > 0 Then
            Me.DisplayAddress = Me.Address
        Else
            Me.DisplayAddress = Me.Name
        End If
    End Sub

    Protected disposed As Boolean = False

    ' Protected implementation of Dispose pattern.
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' The disposed flag makes repeated calls harmless. Disposing only clears the reference to
        ' the members object.
        If disposed = False Then

            If disposing Then
                ' Deallocates any other managed objects and --> call the Dispose() of other objects.

                Try
                    _SafeMembers = Nothing
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                End Try
            End If
        End If
        disposed = True
    End Sub

    Friend Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
