''' <summary>
''' Collects Recipient objects for one mail and keeps running tallies as they are appended: each
''' recipient goes into the main list, and then either into the blacklist or is counted as internal
''' (IsExchange) or external. Append, Clear and both Remove overloads set Changed. The Remove
''' overloads update only the main list, so the counts and the blacklist keep their values.
''' </summary>
Friend Class Recipients
    Private _Changed As Boolean = False
    Private _List As New Collection
    Private _BlackList As New Collection
    ''' <summary>
    ''' The counts exclude blacklisted entries. For example, appending two Exchange recipients, one
    ''' external and one blacklisted gives Count 4, CountInternalRecipients 2,
    ''' CountExternalRecipients 1 and Blacklist.Count 1.
    ''' </summary>
    Private _CountInternalRecipients As Integer
    Private _CountExternalRecipients As Integer
    Friend Sub Append(child As Recipient)
        _List.Add(child)
        Changed = True
        If Not child.IsOnBlackList Then
            If child.IsExchange Then
                _CountInternalRecipients += 1
            Else
                _CountExternalRecipients += 1
            End If
        Else
            _BlackList.Add(child)
        End If
    End Sub
    Friend Sub Clear()
        ' Clearing an empty list does nothing, so Changed is not touched in that case.
        If _List.Count > 0 Then
            _List.Clear()
            _BlackList.Clear()
            _CountExternalRecipients = 0
            _CountInternalRecipients = 0
            Changed = True
        End If
    End Sub

    Friend ReadOnly Property Count As Integer
        Get
            Return _List.Count
        End Get
    End Property
    Friend ReadOnly Property CountExternalRecipients As Integer
        Get
            CountExternalRecipients = _CountExternalRecipients
        End Get
    End Property
    Friend ReadOnly Property CountInternalRecipients As Integer
        Get
            CountInternalRecipients = _CountInternalRecipients
        End Get
    End Property

    Friend ReadOnly Property Blacklist As Collection
        Get
            Return _BlackList
        End Get
    End Property
    Friend ReadOnly Property Contains(key As String) As Boolean
        Get
            Contains = _List.Contains(key)
        End Get
    End Property
    Friend ReadOnly Property Item(index As Integer) As Recipient
        Get
            ' VB Collection indices start at 1. An index greater than Count returns Nothing
            ' instead of raising an exception.
            If _List.count >= index Then Item = _List.Item(index)
        End Get
    End Property
    Friend ReadOnly Property Item(key As String) As Recipient
        Get
            If _List.Contains(key) Then Item = _List.Item(key)
        End Get
    End Property
    Friend Sub Remove(index As Integer)
        ' An index above Count is ignored, and Changed stays as it was.
        If _List.count >= index Then
            _List.Remove(index)
            Changed = True
        End If
    End Sub
    Friend Sub Remove(key As String)
        If _List.Contains(key) Then
            _List.Remove(key)
            Changed = True
        End If
    End Sub
    Friend Property Changed As Boolean
        Get
            Return _Changed
        End Get
        Set(value As Boolean)
            _Changed = value
        End Set
    End Property
End Class
