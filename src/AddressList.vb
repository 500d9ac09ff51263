' Holds one configurable list of e-mail addresses, names and domain patterns, and tells whether a
' given address is covered by it. Entries that contain "*" are lowercased and kept as Like
' patterns in a second collection. All other entries are kept verbatim as keys of the first
' collection. AddressExists first tries an exact key lookup, then reduces the address to a
' "*@domain" form and tests it against each pattern. Every change sets the Changed flag, which
' stays set until a caller resets it.
#Region "Imports..."


#End Region

Friend Enum AddressListEnum
    Blacklist
    BccList
    MyDomainList
End Enum

Friend Class AddressList

    Private _IsStart As Boolean = False
    Private _Changed As Boolean = False
    Private _List As New Collection
    Private _ListSubstring As New Collection
    Private _Type As AddressListEnum

    Friend ReadOnly Property Type() As AddressListEnum
        Get
            Return _Type
        End Get
    End Property

    Friend Sub New(ByVal ListType As AddressListEnum)
        _Type = ListType
    End Sub

    Friend Function AddressExists(ByVal Adr As String) As Boolean
        Try
            ' trim
            Adr = Adr.Trim

            ' return false if empty
            If Adr.Length = 0 Then
                Return False
            End If

            ' check if email address or name is in list
            If Me.Contains(Adr) = True Then
                Return True
            End If

            ' lowercase
            ' strip off everything before "@" - e.g. @a1.net
            GetDomainFromEmailAddress(Adr)

            ' An address without "@" was reduced to an empty string, so only real domains reach
            ' the pattern loop.
            If Adr.Length > 0 Then
                ' check if enough remains to compare
                For i As Integer = 1 To _ListSubstring.Count
                    If Adr Like ItemSubstring(i) Then
                        Return True
                    End If
                Next
            End If
        Catch ex As Exception
            ' ignore
        End Try

        Return False
    End Function

    Friend Sub GetDomainFromEmailAddress(ByRef Adr As String)
        Dim iDomainPos As Integer
        iDomainPos = Adr.IndexOf("@")

        If iDomainPos > -1 Then
            ' extract the domain part including the @
            Adr = Adr.Substring(iDomainPos)

            ' pattern
            Adr = "*" & Adr.ToLower
        Else
            Adr = ""
        End If
    End Sub


    ''' <summary>
    ''' The value is also its own key, so appending a duplicate throws inside Add. The Catch then
    ''' skips the Changed flag, which leaves both the list and the flag unchanged. Patterns are
    ''' lowercased so they compare with the lowercased domain.
    ''' </summary>
    Friend Sub Append(ByVal value As String)
        Try
            If value.IndexOf("*") > -1 Then
                value = value.ToLower
                _ListSubstring.Add(value, value)
            Else
                _List.Add(value, value)
            End If
            Changed = True
        Catch ex As Exception
            ' ignore
        End Try
    End Sub

    ''' <summary>
    ''' Sets Changed only when something was actually removed.
    ''' </summary>
    Friend Sub Clear()
        If _List.Count > 0 Then
            _List.Clear()
            Changed = True
        End If
        If _ListSubstring.Count > 0 Then
            _ListSubstring.Clear()
            Changed = True
        End If
    End Sub

    ''' <summary>
    ''' Counts plain entries only; patterns are counted by CountSubstring.
    ''' </summary>
    Friend ReadOnly Property Count() As Integer
        Get
            Return _List.Count()
        End Get
    End Property

    Friend ReadOnly Property CountSubstring() As Integer
        Get
            Return _ListSubstring.Count()
        End Get
    End Property

    Friend ReadOnly Property Contains(ByVal key As String) As Boolean
        Get
            Return _List.Contains(key)
        End Get
    End Property

    ''' <summary>
    ''' Falls through and returns Nothing when the index exceeds the count.
    ''' </summary>
    Friend ReadOnly Property Item(ByVal index As Integer) As String
        Get
            If _List.Count >= index Then
                Return _List.Item(index)
            End If
        End Get
    End Property

    Friend ReadOnly Property Item(ByVal key As String) As String
        Get
            If _List.Contains(key) Then
                Return _List.Item(key)
            End If
        End Get
    End Property

    Friend ReadOnly Property ItemSubstring(ByVal index As Integer) As String
        Get
            If _ListSubstring.Count >= index Then
                Return _ListSubstring.Item(index)
            End If
        End Get
    End Property

    ''' <summary>
    ''' The index runs over the plain entries first and goes on into the patterns, so one call
    ''' removes one entry.
    ''' </summary>
    Friend Sub Remove(ByVal index As Integer)
        If _List.Count >= index Then
            _List.Remove(index)
            Changed = True
        ElseIf _ListSubstring.Count >= index - _List.Count Then
            _ListSubstring.Remove(index - _List.Count)
            Changed = True
        End If
    End Sub

    ''' <summary>
    ''' The key is looked up in both collections, so a stored pattern is removed the same way as a
    ''' plain entry.
    ''' </summary>
    Friend Sub Remove(ByVal key As String)
        If _List.Contains(key) Then
            _List.Remove(key)
            Changed = True
        End If

        If _ListSubstring.Contains(key) Then
            _ListSubstring.Remove(key)
            Changed = True
        End If
    End Sub

    Friend Property IsStart() As Boolean
        Get
            Return _IsStart
        End Get
        Set(ByVal value As Boolean)
            _IsStart = value
        End Set
    End Property

    Friend Property Changed() As Boolean
        Get
            Return _Changed
        End Get
        Set(ByVal Status As Boolean)
            _Changed = Status
        End Set
    End Property

End Class
