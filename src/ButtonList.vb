''' <summary>
''' Keeps an ordered, name-keyed set of dialog buttons with their captions, tooltips, visibility and
''' default flag. Each nested Button holds a back-reference to its list. Setting a button's
''' IsDefault to True asks that list for the current default and clears it, so at most one button is
''' default as long as flags change through that property. The order is the insertion order of the
''' underlying Collection, and only SetOrder changes it, by removing and reinserting a button.
''' Append, Clear and SetOrder set the Changed flag, which stays set until a caller resets it.
''' </summary>
Friend Class ButtonList

    Friend Class Button

        Private _Name As String
        Private _Caption As String
        Private _Tooltip As String
        Private _ShowTooltip As Boolean
        Private _Display As Boolean
        Private _IsDefault As Boolean
        Private _Parent As ButtonList

        Friend ReadOnly Property Name() As String
            Get
                Return _Name
            End Get
        End Property

        ''' <summary>
        ''' Strips every ampersand, the access-key marker, so "&amp;Cancel" shows as "Cancel".
        ''' Concatenating "" turns an unset caption into an empty string instead of Nothing.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return (Me.Caption & "").Replace("&", "")
        End Function

        ''' <summary>
        ''' Picks the German text when the language id is 1031 and the English text otherwise. A
        ''' button name that is not listed in the matching Select yields an empty string.
        ''' </summary>
        Friend ReadOnly Property ControlDescription() As String
            Get
                Dim controlDesc As String = ""

                If PrideTor.Language.LangId = 1031 Then
                    Select Case Me.Name

                        Case "cmdSelect"
                            controlDesc = "Kehrt die Adressauswahl um. Der Absender bleibt ausgewählt."
                        Case "cmdNeverReply"
                            controlDesc = "Speichert die ausgewählten Adressen. An diese Adressen sollen nie Antworten geschickt werden."
                        Case "cmdThatsMe"
                            controlDesc = "Speichert die ausgewählten Adressen. Anhand der Liste wird erkannt, ob Sie eine Email als versteckter Empfänger erhalten haben."
                        Case "cmdReplySelection"
                            controlDesc = "Erstellt die Antwort an die ausgewählten Adressen."
                        Case "cmdReplySender"
                            controlDesc = "Erstellt die Antwort nur an den Absender."
                        Case "cmdReplyAll"
                            controlDesc = "Erstellt die Antwort an alle Empfänger."
                        Case "cmdCancel"
                            controlDesc = "Bricht die Aktion ab, es wird keine Antwort erstellt."

                    End Select
                Else
                    Select Case Me.Name

                        Case "cmdSelect"
                            controlDesc = "Inverts the selection of the addresses. The sender remains selected."
                        Case "cmdNeverReply"
                            controlDesc = "Stores the selected addresses. These addresses should never get a reply."
                        Case "cmdThatsMe"
                            controlDesc = "Stores the selected addresses. This list is necessary to identify whether you´ve received an email as a hidden recipient."
                        Case "cmdReplySelection"
                            controlDesc = "Creates the reply for the selected addresses."
                        Case "cmdReplySender"
                            controlDesc = "Creates the reply for the sender only."
                        Case "cmdReplyAll"
                            controlDesc = "Creates the reply for all recipients."
                        Case "cmdCancel"
                            controlDesc = "Cancels the reply."

                    End Select
                End If

                Return controlDesc
            End Get
        End Property

        ''' <summary>
        ''' Nothing and empty strings are ignored, so a caption can be replaced but never cleared.
        ''' The constructor's empty assignment therefore leaves the caption Nothing.
        ''' </summary>
        Friend Property Caption() As String
            Get
                Return _Caption
            End Get
            Set(ByVal value As String)
                If value IsNot Nothing Then
                    If value.Length > 0 Then
                        _Caption = value
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Uses the same guard as Caption: the constructor's empty value leaves the tooltip Nothing
        ''' until a non-empty text is set.
        ''' </summary>
        Friend Property Tooltip() As String
            Get
                Return _Tooltip
            End Get
            Set(ByVal value As String)
                If value IsNot Nothing Then
                    If value.Length > 0 Then
                        _Tooltip = value
                    End If
                End If
            End Set
        End Property

        Friend Property ShowTooltip() As Boolean
            Get
                Return _ShowTooltip
            End Get
            Set(ByVal value As Boolean)
                _ShowTooltip = value
            End Set
        End Property

        ''' <summary>
        ''' The button named cmdCancel is forced visible whatever value is assigned.
        ''' </summary>
        Friend Property Display() As Boolean
            Get
                Return _Display
            End Get
            Set(ByVal value As Boolean)
                If Me.Name = "cmdCancel" Then
                    _Display = True
                Else
                    _Display = value
                End If
            End Set
        End Property

        Friend Property IsDefault() As Boolean
            Get
                Return _IsDefault
            End Get
            Set(ByVal value As Boolean)
                ' Only turning the flag on consults the list. The previous default is switched off
                ' through this same setter, which does not recurse further when given False. A
                ' button not yet appended can still become default and clear the one in the list.
                If value = True Then
                    Dim btn As Button = Parent.GetDefaultButton()
                    If btn IsNot Nothing Then
                        If btn Is Me = False Then
                            btn.IsDefault = False
                        End If
                    End If
                End If

                _IsDefault = value
            End Set
        End Property

        Friend ReadOnly Property Parent() As ButtonList
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' _Name is assigned before the property setters run because the Display setter checks it.
        ''' Setting IsDefault to False does not touch the parent, so construction works before the
        ''' button is appended.
        ''' </summary>
        Friend Sub New(ByVal NameValue As String, ByVal myParent As ButtonList)
            Me._Name = NameValue
            Me._Parent = myParent
            Me.ShowTooltip = True
            Me.Display = True
            Me.IsDefault = False
            Me.Caption = ""
            Me.Tooltip = ""
        End Sub
    End Class

    Private _Changed As Boolean = False
    Private _List As New Collection()

    Friend Function GetDefaultButton() As Button
        For i As Integer = 1 To Me.Count
            Dim btn As Button = Me.Item(i)
            If btn.IsDefault = True Then
                Return btn
            End If
        Next

        ' not found
        Return Nothing
    End Function

    ''' <summary>
    ''' Removes the button and reinserts it so that it ends up at position newOrder among the
    ''' remaining buttons. Example: with four buttons, moving one to 3 leaves three, so it is added
    ''' after item 2 and becomes third. Any value above the remaining count appends the button at
    ''' the end.
    ''' </summary>
    Friend Sub SetOrder(ByVal btn As Button, ByVal newOrder As Integer)
        Me.Remove(btn.Name)

        Select Case newOrder
            Case Is > Me.Count
                _List.Add(btn, btn.Name)
            Case 1
                _List.Add(btn, btn.Name, 1)
            Case Else
                _List.Add(btn, btn.Name, , newOrder - 1)
        End Select

        Me.Changed = True
    End Sub

    ''' <summary>
    ''' The button name is the key, so a second button with the same name makes Add throw, and this
    ''' method does not catch that.
    ''' </summary>
    Friend Sub Append(ByVal child As Button)
        _List.Add(child, child.Name)
        Me.Changed = True
    End Sub

    Friend Sub Clear()
        If _List.Count > 0 Then
            _List.Clear()
            Me.Changed = True
        End If
    End Sub

    Friend ReadOnly Property Count() As Integer
        Get
            Return _List.Count()
        End Get
    End Property

    Friend ReadOnly Property Contains(ByVal key As String) As Boolean
        Get
            Return _List.Contains(key)
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when the index exceeds the count. As default properties, these two overloads
    ''' allow list(i) and list("cmdCancel").
    ''' </summary>
    Default Friend ReadOnly Property Item(ByVal index As Integer) As Button
        Get
            If _List.Count >= index Then
                Return CType(_List.Item(index), Button)
            End If
        End Get
    End Property

    Default Friend ReadOnly Property Item(ByVal key As String) As Button
        Get
            If _List.Contains(key) Then
                Return CType(_List.Item(key), Button)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Used only by SetOrder, which reinserts the button right after removing it.
    ''' </summary>
    Private Sub Remove(ByVal key As String)
        If _List.Contains(key) Then
            _List.Remove(key)
            Me.Changed = True
        End If
    End Sub

    Friend Property Changed() As Boolean
        Get
            Return _Changed
        End Get
        Set(ByVal Status As Boolean)
            _Changed = Status
        End Set
    End Property


End Class
