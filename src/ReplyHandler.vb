' Decides whether replying to all needs the user's confirmation, and strips unwanted recipients
' from the reply. Construction runs Init, which checks the license, reads the settings, collects
' sender, To/CC and reply-to addresses of the original mail into Recipients, then sets DoPrompt
' from the count rules and optional BCC detection. In button mode (no original item) the mail
' comes from the active Outlook window. In event mode it uses the original and response items
' supplied to the constructor. After a ReplyDialog passes its choices to SetRecipientsToBeRemoved,
' EditReplyMessage deletes those and the blacklisted addresses from the reply.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports Microsoft.Office.Interop
Imports ReplyAll.PrideTorLicense
Imports Log = ReplyAll.PrideTor.Log
Partial Friend Class ReplyHandler
    Implements IDisposable

    Private _Item As Object   ' aktuelle E-Mail (Antwort)
    Private _Reply As Object    ' initial erzeugte Antwort-E-Mail
    Private _Recipients As Recipients
    Private _RemoveRecipients As Collection = Nothing    ' Liste der Empfänger, die entfernt werden sollen

    Private _OriginalItem As Object = Nothing        ' Item der Ursprungs-E-Mail
    Private _ResponseItem As Object = Nothing        ' Item der Antwort-E-Mail

    ''' <summary>
    ''' Starts as True, so the parameterless constructor always runs in button mode.
    ''' </summary>
    Private _CalledByButtonClick As Boolean = True
    Private _doPrompt As Boolean        ' legt fest, ob dem Benutzer das Dialogfenster angezeigt werden soll
    Private _Locked As Boolean        ' hier wird deklariert ob das Addin bereitsteht
    Private _promptBCC As Boolean       ' im BCC Modus wird im Steuerelement ReplyForm  die entsprechende Achtung angezeigt

    Friend ReadOnly Property Recipients As Recipients
        Get
            Return _Recipients
        End Get
    End Property
    Friend ReadOnly Property CalledByButtonClick As Boolean
        Get
            Return _CalledByButtonClick
        End Get
    End Property
    Friend ReadOnly Property DoPrompt As Boolean
        Get
            Return _doPrompt
        End Get
    End Property

    Friend ReadOnly Property Locked As Boolean
        Get
            Return _Locked
        End Get
    End Property

    Friend ReadOnly Property PromptBCC As Boolean
        Get
            Return _promptBCC
        End Get
    End Property
    Friend Function GetReplyDialog() As ReplyDialog

        Dim dlg As ReplyDialog

        ' Both forms implement ReplyDialog, so callers do not depend on which one the setting
        ' picks.
        If ThisApp.Settings.DisplayAddressList Then
            dlg = New frmReplyAdrList
        Else
            dlg = New frmReplySimple
        End If
        Return dlg

    End Function
    Friend Sub EditReplyMessage()

        Dim n As Integer
        If _RemoveRecipients IsNot Nothing Then
            n = _RemoveRecipients.Count
        End If
        ' n adds chosen and blacklisted entries, so 0 chosen and 2 blacklisted still gives 2 and
        ' editing runs. Blacklisted addresses are removed before the chosen ones.
        n = n + _Recipients.Blacklist.Count
        If n > 0 Then
            ' In button mode _Reply has to be looked up first because RemoveRecipients reads it.
            ' Event mode uses _ResponseItem instead.
            If _CalledByButtonClick = True Then
                SetRefReplyItem()
            End If

            RemoveRecipients(_Recipients.Blacklist)

            If _RemoveRecipients IsNot Nothing Then
                RemoveRecipients(_RemoveRecipients)
            End If
        End If

    End Sub
    Friend Sub SetRefReplyItem()
        Dim olx As Outlook.Explorer
        Dim oli As Outlook.Inspector
        ' Below version 15 the reply is taken from the active inspector. From 15 on, when the
        ' active window is not an inspector, the first item selected in the explorer is used as
        ' the reply.
        If PrideTor.Outlook.Version < 15 Then
            ' Antwort im Inspector Modus
            oli = PrideTor.Outlook.MsOutlook.ActiveInspector
            If oli IsNot Nothing Then
                _Reply = oli.CurrentItem
            End If
        Else
            If TypeOf PrideTor.Outlook.MsOutlook.ActiveWindow Is Outlook.Inspector Then
                oli = PrideTor.Outlook.MsOutlook.ActiveInspector
                If oli IsNot Nothing Then
                    _Reply = oli.CurrentItem
                End If
            Else

                olx = PrideTor.Outlook.MsOutlook.ActiveExplorer
                If olx.Selection.Count > 0 Then
                    _Reply = olx.Selection.Item(1)
                End If
            End If
        End If
    End Sub
    Private Sub GetRecipients()
        Dim ObjCounter As Integer
        Dim Win As Object = Nothing
        Dim sel As Outlook.Selection
        Dim tmp As Object
        Dim o As Object
        Dim mi As Outlook.MailItem
        Dim R As Recipient

        ' A fresh Recipients object per call keeps the counts from accumulating across calls.
        _Recipients = New Recipients()

        ' In button mode an explorer window yields its first selected item, and any other window
        ' yields its CurrentItem.
        If _CalledByButtonClick = True Then
            If PrideTor.Outlook.MsOutlook IsNot Nothing Then
                Win = PrideTor.Outlook.MsOutlook.ActiveWindow
            End If
            If Win IsNot Nothing Then
                If TypeOf Win Is Outlook.Explorer Then
                    sel = PrideTor.Outlook.GetExplorerSelection(Win)
                    If sel IsNot Nothing Then
                        If sel.Count <> 0 Then
                            _Item = sel.Item(1)
                        End If
                    End If
                Else
                    _Item = Win.CurrentItem
                End If
            End If
        Else
            _Item = _OriginalItem
        End If
        If _Item IsNot Nothing Then


            Dim mx As Object = PrideTor.Dimdo.CreateSafeObject(_Item)
            tmp = mx.Recipients
            If TypeOf _Item Is Outlook.MailItem Then mi = _Item
            R = New Recipient
            ' The sender is appended first as raFrom, so it is item 1 and counts toward the
            ' internal or external totals used by Init.
            R.EmailAddressType = Recipient.raEmailAddressType.raFrom
            R.InitBySender(mx)
            _Recipients.Append(R)
            For ObjCounter = 1 To tmp.Count
                R = New Recipient
                o = tmp.Item(ObjCounter)
                ' Every type other than olTo, including BCC entries, is recorded as raCC.
                If o.Type = Outlook.OlMailRecipientType.olTo Then
                    R.EmailAddressType = Recipient.raEmailAddressType.raTO
                Else
                    R.EmailAddressType = Recipient.raEmailAddressType.raCC
                End If
                R.InitByRecipient(o)
                _Recipients.Append(R)
            Next

            ' die Reply Recipients sind nur für die E-mail verfügbar
            If mi IsNot Nothing Then
                ' mi is set only for a MailItem, so for other item types ReplyRecipients is
                ' skipped.
                tmp = mx.ReplyRecipients
                For ObjCounter = 1 To tmp.Count
                    R = New Recipient
                    o = tmp.Item(ObjCounter)
                    R.EmailAddressType = Recipient.raEmailAddressType.raReplyAddress
                    R.InitByRecipient(o)
                    _Recipients.Append(R)
                Next
            End If
        End If

    End Sub
    Friend Sub SetRecipientsToBeRemoved(c As Collection)
        _RemoveRecipients = c
    End Sub
    ''' <summary>
    ''' Returns False at once when the BCC list is empty. A match means an address from the list
    ''' appears among the collected recipients or inside their distribution lists, and then the
    ''' result is False. True therefore means no listed address was visible as a recipient.
    ''' </summary>
    Private Function ReceivedAsBCC() As Boolean
        Dim bccList As AddressList
        Dim found As Boolean
        Dim i As Integer

        bccList = ThisApp.Settings.BccList
        If bccList.Count = 0 Then Return False

        Dim R As Recipient

        For i = 1 To _Recipients.Count
            R = _Recipients.Item(i)
            If bccList.AddressExists(R.DisplayAddress) Then
                found = True
                Exit For
            End If
        Next
        If found = False Then
            For i = 1 To _Recipients.Count
                R = _Recipients.Item(i)
                ' Untersuchen, ob eine Verteilerliste auf der BCCliste steht
                If R.SafeMembers Is Nothing = False Then
                    If ReceivedAsBCC_DistList(R) = False Then
                        found = True
                        Exit For
                    End If
                End If

            Next
        End If
        ' found means a match was found, so the result is inverted.
        Return Not found
    End Function
    ''' <summary>
    ''' Checks a list's direct members first, preferring SmtpAddress and falling back to Address
    ''' when it is empty. Members that are themselves lists are collected and checked afterwards,
    ''' one level deeper only.
    ''' </summary>
    Private Function ReceivedAsBCC_DistList(R As Recipient) As Boolean

        Dim o As Object = Nothing
        Dim found As Boolean
        Dim Temp As String = ""
        Dim bccList As AddressList
        Dim memberCount As Integer
        Dim Container As Object
        Dim DistLists As Collection = Nothing

        bccList = ThisApp.Settings.BccList
        If bccList.Count <> 0 Then
            Container = R.SafeMembers
            DistLists = New Collection
            memberCount = Container.Count
            For i = 1 To memberCount
                Try
                    o = Container(i)
                    Temp = o.SmtpAddress
                    If Temp Is Nothing OrElse Temp.Length = 0 Then
                        Temp = o.Address
                    End If
                Catch ex As Exception
                    Log.WriteMsg(ex)
                End Try
                If bccList.AddressExists(Temp) Then
                    found = True
                    Exit For
                Else
                    Try
                        Select Case o.DisplayType
                            Case Outlook.OlDisplayType.olDistList, Outlook.OlDisplayType.olPrivateDistList
                                DistLists.Add(o)
                        End Select
                    Catch ex As Exception
                        Log.WriteMsg(ex)
                    End Try
                End If
            Next
        End If

        ' Only reached from ReceivedAsBCC after its early return for an empty BCC list, so
        ' DistLists has been created. A nonzero Count converts to True.
        If found = False AndAlso DistLists.Count Then
            For i = 1 To DistLists.Count
                o = DistLists.Item(i)
                If Not ReceivedAsBCC_DistListEmbedded(o) Then
                    found = True
                    Exit For
                End If
            Next
        End If

        Return Not found
    End Function
    Private Function ReceivedAsBCC_DistListEmbedded(DL As Object) As Boolean
        Dim bccList As AddressList
        Dim memberCount As Integer
        Dim found As Boolean
        Dim Temp As String = ""
        Dim o As Object
        Dim Container As Object

        bccList = ThisApp.Settings.BccList
        ' An empty BCC list means nothing can match, so "not found" is returned.
        If bccList.Count = 0 Then Return True

        Container = DL.Members
        memberCount = Container.count
        For i = 1 To memberCount
            Try
                o = Container(i)
                Temp = o.SmtpAddress
                If Temp Is Nothing OrElse Temp.Length = 0 Then
                    Temp = o.Address
                End If
            Catch ex As Exception
                Log.WriteMsg(ex)
            End Try
            If bccList.AddressExists(Temp) Then
                found = True
                Exit For
            End If
        Next
        Return Not found

    End Function
    ''' <summary>
    ''' Addresses are compared case-insensitively. Only the first matching entry is removed per
    ''' address; for example, two entries with the same address lose only the first. The inner loop
    ''' has to exit right after Remove because the indices shift and its upper bound was fixed when
    ''' the loop started.
    ''' </summary>
    Private Sub RemoveRecipients(RemoveThis As Collection)
        Dim s As String
        Dim tRecipient As Recipient
        Dim RecipientsContainer As Object
        If RemoveThis.Count = 0 Then Exit Sub
        If _CalledByButtonClick Then
            RecipientsContainer = _Reply.Recipients
        Else
            RecipientsContainer = _ResponseItem.Recipients
        End If
        For i As Integer = 1 To RemoveThis.Count
            tRecipient = RemoveThis(i)
            s = tRecipient.Address.ToLower
            For o As Integer = 1 To RecipientsContainer.Count
                If RecipientsContainer(o).Address.tolower = s Then
                    RecipientsContainer.Remove(o)
                    Exit For
                End If
            Next

        Next
    End Sub
    Friend ReadOnly Property ReplyItem As Object
        Get
            Return _Item
        End Get
    End Property
    Private Sub Init()
        Dim appSettings As Settings = ThisApp.Settings

        ' When locked, Init stops before settings are read and recipients are collected, so
        ' Recipients stays Nothing and DoPrompt stays False.
        If License.IsDemoExpiredOrLocked(False, False) Then
            _Locked = True
            Exit Sub
        End If
        appSettings.Read()
        Dim cntInternal As Integer
        Dim cntExternal As Integer
        Dim MaxCount As Integer

        ' die Anzahl der Empfängen zählen
        GetRecipients()

        cntExternal = _Recipients.CountExternalRecipients
        cntInternal = _Recipients.CountInternalRecipients

        Dim cntAll As Integer = cntExternal + cntInternal
        MaxCount = appSettings.MaxRecipients

        ' Example: with MaxRecipients 5, 4 internal and 6 external recipients, raExternal prompts
        ' (6 > 5), raInternal does not (4 ≤ 5), and raAlways prompts (10 > 5). raMixed ignores
        ' MaxRecipients and prompts whenever both kinds are present. Blacklisted recipients never
        ' count.
        Select Case appSettings.PromptForAddressType
            Case Settings.raAddressType.raAlways
                _doPrompt = cntAll > MaxCount
            Case Settings.raAddressType.raExternal
                _doPrompt = cntExternal > MaxCount
            Case Settings.raAddressType.raInternal
                _doPrompt = cntInternal > MaxCount
            Case Settings.raAddressType.raMixed
                _doPrompt = (cntExternal > 0 And cntInternal > 0)
        End Select

        ' prompt bei BCC Eintrag 
        If appSettings.PromptForBCC Then
            If Me.ReceivedAsBCC Then
                _doPrompt = True
                _promptBCC = True
            End If
        End If

    End Sub
    Friend Sub New()
        Init()
    End Sub
    Friend Sub New(OriginalItem As Object, ResponseItem As Object)
        _OriginalItem = OriginalItem
        _ResponseItem = ResponseItem
        ' A Nothing original item falls back to button mode even when a response item is given.
        _CalledByButtonClick = _OriginalItem Is Nothing
        Init()
    End Sub
    Protected disposed As Boolean = False
    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        ' The disposed flag makes repeated calls skip the work. Disposal only drops the references
        ' to the Outlook items.
        If Not Me.disposed Then
            If disposing Then
                Try
                    _Item = Nothing
                    _Reply = Nothing
                    _OriginalItem = Nothing
                    _ResponseItem = Nothing
                Catch ex As Exception
                    Log.WriteMsg(ex)
                End Try
            End If

        End If
        disposed = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Both overloads receive the handler and return Cancel by reference. The second overload also
    ''' returns ReSend by reference.
    ''' </summary>
    Friend Interface ReplyDialog
        Sub Display(ByVal rh As ReplyHandler, ByRef Cancel As Boolean)
        Sub Display(ByVal rh As ReplyHandler, ByRef ReSend As Boolean, ByRef Cancel As Boolean)
    End Interface
End Class
