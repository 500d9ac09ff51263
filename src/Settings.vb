''' <summary>
''' Holds the add-in's reply-prompt settings in memory and moves them between disk and the rest of
''' the program. New fills in defaults and seeds the three address lists from the current user's
''' addresses. Read then loads the shared settings.xml through the loader chosen by its version
''' attribute (Version1 or Version2), and replaces the lists from semicolon-separated text files.
''' Write always saves in the Version2 layout. Setters of user-editable values, including those on
''' the nested DlgAdrList and DlgSimple objects, raise the shared Changed flag, and New, Read and
''' Write clear it when they finish. The Disable flags have no setters and change only in New and
''' the loaders.
''' </summary>
Friend Class Settings
  ''' <summary>
  ''' Names of the semicolon-separated list files. The blacklist and my-addresses files live in the
  ''' per-user application data folder, while the domains file and settings.xml live in the common
  ''' one. Domains and settings are therefore shared, and the two address lists are kept per user.
  ''' </summary>
  Private Const BLACKLIST_NAME As String = "blacklist.txt"
  Private Const BCCLIST_NAME As String = "myaddresses.txt"
  Private Const MYDOMAINS_NAME As String = "mydomains.txt"

#Region "File I/O"
  Private _Path As String = PrideTor.Folder.GetFolderCommonAppData
  ''' <summary>
  ''' _Doc, _Root and _Childs carry the parsed settings.xml from GetRootChilds to the version
  ''' loaders. _Root is Nothing when the document has no top-level Settings element, and the loaders
  ''' then change nothing.
  ''' </summary>
  Private _Doc As System.Xml.XmlDocument = Nothing
  Private _Root As System.Xml.XmlNode = Nothing
  Private _Childs As System.Xml.XmlNodeList = Nothing
  ''' <summary>
  ''' Version number taken from the root's version attribute. ReadSettings_Common resets it to 0
  ''' before parsing, so a document without a Settings root keeps 0 and no loader runs.
  ''' </summary>
  Private _Version As Integer

  ''' <summary>
  ''' Stamped into the root's version attribute by Version2.Write. ReadSettings_Common only maps 1
  ''' to Version1 and 2 to Version2, so raising this value also needs a matching loader case there.
  ''' </summary>
  Private Const CurrentVersion As Integer = 2
  Private Const ROOT_NAME As String = "Settings"

#End Region
#Region "Declarations"
  ''' <summary>
  ''' The Disable flags and _DisplayExtRecipsFirst have no setters. New sets all of them except
  ''' _DisableLicenseManagement to False, and the version loaders assign the fields directly, so
  ''' none of them raises Changed.
  ''' </summary>
  Private _DisableLicenseManagement As Boolean
  ''' <summary>
  ''' Disable licence button and info control.
  ''' No need to set Changed property.
  ''' </summary>
  ''' <remarks></remarks>
  Friend ReadOnly Property DisableLicenseManagement() As Boolean
    Get
      Return Me._DisableLicenseManagement
    End Get
  End Property

  Private _DisableWhenOptions As Boolean
  ''' <summary>
  ''' Disable the <c>when option</c> group in the addin options control.
  ''' No need to set Changed property.
  ''' </summary>
  ''' <remarks></remarks>
  Friend ReadOnly Property DisableWhenOptions() As Boolean
    Get
      Return Me._DisableWhenOptions
    End Get
  End Property

  Private _DisablePromptOptions As Boolean
  ''' <summary>
  ''' Disable the <c>Prompt Options</c> group in the addin options control.
  ''' No need to set Changed property.
  ''' </summary>
  ''' <remarks>All options from the prompt dialog will be disabled.</remarks>
  Friend ReadOnly Property DisablePromptOptions() As Boolean
    Get
      Return Me._DisablePromptOptions
    End Get
  End Property

  Private _DisableNeverReplyOptions As Boolean
  ''' <summary>
  ''' Disable the <c>Never reply to these senders</c> group in the addin options control.
  ''' <c>True</c> Disable, User is not allowed to add addresses to the blacklist.
  ''' <c>False</c> User can add addresses to the blacklist.
  ''' No need to set Changed property.
  ''' </summary>
  ''' <remarks></remarks>
  Friend ReadOnly Property DisableNeverReplyOptions() As Boolean
    Get
      Return Me._DisableNeverReplyOptions
    End Get
  End Property

  Private _DisableTurnOffBccOption As Boolean
  ''' <summary>
  ''' Disable <c>Turn off bcc sending</c> option in the addin options control.
  ''' Also disables the <c>My addresses</c> group completely.
  ''' <c>True</c> Disable, User is not allowed to add addresses to the BccList.
  ''' <c>False</c> User can add addresses to the BccList.
  ''' No need to set Changed property.
  ''' </summary>
  ''' <remarks>Mainly needed for Outlook encryption add-ins that must send all mails to an outside address.</remarks>
  Friend ReadOnly Property DisableTurnOffBccOption() As Boolean
    Get
      Return Me._DisableTurnOffBccOption
    End Get
  End Property

  Private _DisableBCCAddressOption As Boolean
  ''' <summary>
  ''' Disable the <c>BCC Address</c> group only in the addin options control.
  ''' <c>True</c> Disable, User is not allowed to add addresses to the BccList.
  ''' <c>False</c> User can add addresses to the BccList.
  ''' No need to set Changed property.
  ''' </summary>
  ''' <remarks>Needed if all messages must send with a BCC copy.</remarks>
  Friend ReadOnly Property DisableBCCAddressOption() As Boolean
    Get
      Return Me._DisableBCCAddressOption
    End Get
  End Property

  Private _DisplayExtRecipsFirst As Boolean
  ''' <summary>
  ''' Default display external recipients in the listview first.
  ''' No need to set Changed property.
  ''' </summary>
  ''' <remarks></remarks>
  Friend ReadOnly Property DisplayExtRecipsFirst() As Boolean
    Get
      Return Me._DisplayExtRecipsFirst
    End Get
  End Property

  Private _DisplayAddressList As Boolean
  ''' <summary>
  ''' Default display the recipient list or hide it.
  ''' </summary>
  ''' <remarks></remarks>
  Friend Property DisplayAddressList() As Boolean
    Get
      Return Me._DisplayAddressList
    End Get
    Set(ByVal value As Boolean)
      Me._DisplayAddressList = value
      ' Marks an unsaved edit. New and the loaders run this setter too, and New and Read clear
      ' Changed at their end, so defaults and loaded values do not count as edits.
      Me.Changed = True
    End Set
  End Property

  Private _GroupAddresses As Boolean
  ''' <summary>
  ''' Default to use groups in the recipient grid or just use names.
  ''' </summary>
  ''' <remarks></remarks>
  Friend Property GroupAddresses() As Boolean
    Get
      Return Me._GroupAddresses
    End Get
    Set(ByVal value As Boolean)
      Me._GroupAddresses = value
      Me.Changed = True
    End Set
  End Property

  Private _PromptForAddressType As Settings.raAddressType
  ''' <summary>
  ''' Specifies the condition for replacing the recipient list.
  ''' </summary>
  ''' <value></value>
  ''' <returns> raAddressType.raAlways, always show prompt form to user
  ''' <para>.raMixed, only show prompt form if external and internal recipients are over the limit</para>
  ''' <para>.raExternal, show prompt only if extrenal recipients are over the limit</para>
  ''' <para>.raInternal, show prompt only if internal recipients are over the limit</para>
  ''' </returns>
  ''' <remarks>PromptIfLimitExceeded must be set to true.</remarks>
  Friend Property PromptForAddressType() As Settings.raAddressType
    Get
      Return Me._PromptForAddressType
    End Get
    Set(ByVal value As Settings.raAddressType)
      ' Values outside the enum fall back to raAlways. For example, a file holding 7 for
      ' PromptForAddressType loads as raAlways (0). Changed is raised either way.
      Select Case value
        Case Settings.raAddressType.raAlways, _
             Settings.raAddressType.raMixed, _
             Settings.raAddressType.raExternal, _
             Settings.raAddressType.raInternal
          Me._PromptForAddressType = value
        Case Else
          Me._PromptForAddressType = Settings.raAddressType.raAlways
      End Select
      Me.Changed = True
    End Set
  End Property

  Friend ReadOnly Property PromptIfLimitExceeded() As Boolean
    Get
      ' Derived, not stored. MaxRecipients 0 turns the limit check off (False), and any positive
      ' count such as 1 turns it on.
      Return Me._MaxRecipients > 0
    End Get
  End Property

  Private _MaxRecipients As Integer
  ''' <summary>
  ''' Default maximum number of recipients in the recipient list.
  ''' <para>If the number of recipients exceeds the value of the <c>MaxRecipients</c> property, 
  ''' all recipients wil be removed and the default reply button will run automatically.</para>
  ''' </summary>
  ''' <remarks></remarks>
  Friend Property MaxRecipients() As Integer
    Get
      Return Me._MaxRecipients
    End Get
    Set(ByVal value As Integer)
      ' Zero and positive values are stored as given, and negatives become 1. Setting -3 stores 1,
      ' so PromptIfLimitExceeded stays True; only an explicit 0 switches it off.
      If value > -1 Then
        Me._MaxRecipients = value
      Else
        Me._MaxRecipients = 1
      End If
      Me.Changed = True
    End Set
  End Property

  Private _PromptForBCC As Boolean
  ''' <summary>
  ''' By default add the current user to the Bcc list for all messages
  ''' so no need to prompt for him.
  ''' </summary>
  ''' <remarks></remarks>
  Friend Property PromptForBCC() As Boolean
    Get
      Return Me._PromptForBCC
    End Get
    Set(ByVal value As Boolean)
      Me._PromptForBCC = value
      ' Turning the prompt off forces BCC sending on, so the pair can never end up as "no prompt
      ' and no BCC allowed". Assigning True to BCCSendAllowed does not call back into this setter,
      ' so the coupling stops after one step.
      If Not Me._PromptForBCC Then
        Me.BCCSendAllowed = True
      End If
      Me.Changed = True
    End Set
  End Property

  Private _BCCSendAllowed As Boolean
  ''' <summary>
  ''' Are we allowed to send a message with the <c>bcc property</c> filled.
  ''' To allow this option we must set the PromptForBCC option to <c>True</c> also.
  ''' </summary>
  ''' <remarks>It may be pointless to prompt <c>PromptForBCC</c> if <c>BCCSendAllowed</c> is false.</remarks>
  Friend Property BCCSendAllowed() As Boolean
    Get
      Return Me._BCCSendAllowed
    End Get
    Set(ByVal value As Boolean)
      Me._BCCSendAllowed = value
      ' Mirror of PromptForBCC: disallowing BCC forces the prompt on. PromptForBCC = True leaves
      ' BCCSendAllowed alone, so there is no recursion. When both are set to False in turn, the
      ' one assigned last keeps its False value and the other is forced back to True.
      If Not Me._BCCSendAllowed Then
        Me.PromptForBCC = True
      End If
      Me.Changed = True
    End Set
  End Property

  ''' <summary>
  ''' The three lists are created once in New and never replaced. Callers get the same instance and
  ''' edit it in place; SaveBlackList, SaveBccList and SaveMyDomainList write it out. Read clears
  ''' and refills a list only when its file exists.
  ''' </summary>
  Private _BlackList As AddressList
  Friend ReadOnly Property BlackList() As AddressList
    Get
      Return Me._BlackList
    End Get
  End Property

  Private _BccList As AddressList
  Friend ReadOnly Property BccList() As AddressList
    Get
      Return Me._BccList
    End Get
  End Property

  Private _MyDomainList As AddressList
  Friend ReadOnly Property MyDomainList() As AddressList
    Get
      Return Me._MyDomainList
    End Get
  End Property


  ''' <summary>
  ''' Both dialog objects are built in New with this Settings as parent. Their text setters raise
  ''' its Changed flag, and Changed = False resets their button lists.
  ''' </summary>
  Private _ReplyDlgSimple As DlgSimple
  Friend ReadOnly Property ReplyDlgSimple() As DlgSimple
    Get
      Return Me._ReplyDlgSimple
    End Get
  End Property

  Private _ReplyDlgAdrList As DlgAdrList
  Friend ReadOnly Property ReplyDlgAdrList() As DlgAdrList
    Get
      Return Me._ReplyDlgAdrList
    End Get
  End Property

  ''' <summary>
  ''' Plain fields, True by default. Both loaders set them together from a single ShowRibbon value,
  ''' and Version2.Write stores only ShowExplorerCommandbar, so ShowInspectorCommandbar follows it
  ''' on the next load.
  ''' </summary>
  Friend ShowExplorerCommandbar As Boolean
  Friend ShowInspectorCommandbar As Boolean

#End Region
#Region "ListView Properties"
  ''' <summary>
  ''' Despite its name it writes rather than reads. It applies a fixed look and behaviour to the
  ''' given grid: system window colours, single-column sorting, list-box selection mode, no focus
  ''' rectangle and word wrap. Nothing here depends on the stored settings, so it can be applied to
  ''' any grid before it is filled.
  ''' </summary>
  Friend Sub GetGridDefaultValues(ByVal fg As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic)
    With fg
      .AllowBigSelection = False
      .AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.Both
      .AllowSelection = True
      .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.SingleColumn
      .BackColor = System.Drawing.SystemColors.Window
      .BackColorAlternate = System.Drawing.SystemColors.Window
      .BackColorBkg = System.Drawing.SystemColors.Window
      .BackColorFixed = System.Drawing.SystemColors.ActiveCaption
      .BackColorSel = System.Drawing.SystemColors.GradientActiveCaption
      .ExplorerBar = C1.Win.C1FlexGrid.Classic.ExplorerBarSettings.SortShow
      .FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
      .ForeColor = System.Drawing.SystemColors.WindowText
      .ForeColorFixed = System.Drawing.SystemColors.ActiveCaptionText
      .ForeColorSel = System.Drawing.SystemColors.WindowText
      .GridColor = System.Drawing.Color.Transparent
      .GridColorFixed = System.Drawing.Color.SteelBlue
      .HighLight = C1.Win.C1FlexGrid.HighLightEnum.Always
      .ScrollOptions = C1.Win.C1FlexGrid.ScrollFlags.DelayedScroll
      .SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.ListBox
      .TabBehavior = C1.Win.C1FlexGrid.Classic.TabBehaviorSettings.Controls
      .WordWrap = True
    End With
  End Sub

#End Region
#Region "Read / Write"
  ''' <summary>
  ''' These numbers are what settings.xml stores: Version2.Write writes the enum as text, and the
  ''' loaders parse it with IsNumeric and CInt. Renumbering a member therefore changes the meaning
  ''' of existing files.
  ''' </summary>
  Friend Enum raAddressType
    raAlways = 0
    raMixed = 1
    raExternal = 2
    raInternal = 3
  End Enum

  Private Const SETTINGS_NAME As String = "settings.xml"

  Private _changed As Boolean
  Friend Property Changed() As Boolean
    Get
      Return Me._changed
    End Get
    Set(ByVal value As Boolean)
      ' Clearing Changed also clears the Changed flag of both dialogs' button lists, so one
      ' Changed = False marks the whole settings tree as saved. Setting True touches only this
      ' flag.
      Me._changed = value
      If value = False Then
        If Me.ReplyDlgAdrList IsNot Nothing Then
          Me.ReplyDlgAdrList.Buttons.Changed = False
        End If
        If Me.ReplyDlgSimple IsNot Nothing Then
          Me.ReplyDlgSimple.Buttons.Changed = False
        End If
      End If
    End Set
  End Property

  Private _DebugMode As Boolean = False
  Friend ReadOnly Property DebugMode() As Boolean
    Get
      Return Me._DebugMode
    End Get
  End Property

  ''' <summary>
  ''' Starts at 100. Unlike the user settings, its setter does not raise Changed and Version2.Write
  ''' does not save it, so a new value lasts only for this instance.
  ''' </summary>
  Private _ChunkSize As Integer = 100
  Friend Property ChunkSize() As Integer
    Get
      Return Me._ChunkSize
    End Get
    Set(ByVal Value As Integer)
      Me._ChunkSize = Value
    End Set
  End Property
  ''' <summary>
  ''' Checks the same settings.xml path in the common application data folder that Read and Write
  ''' use.
  ''' </summary>
  Friend Function IsReadOnly() As Boolean
    Return Me.IsReadOnly(PrideTor.Folder.GetFolderCommonAppData() & SETTINGS_NAME)
  End Function
  ''' <summary>
  ''' True when Folder.UserCanCreateOrEditFile reports that the current user cannot create or edit
  ''' the file in its folder. An empty path returns False without being checked.
  ''' </summary>
  Friend Function IsReadOnly(ByVal Fullname As String) As Boolean
    If Fullname.Length > 0 Then
      Dim File As PrideTor.File = New PrideTor.File(Fullname)
      Return Not PrideTor.Folder.UserCanCreateOrEditFile(File.Directory.FullName, File.Name)
    Else
      Return False
    End If
  End Function
  ''' <summary>
  ''' Common settings load before the user lists. Any exception is logged and swallowed. A failure
  ''' in the common part skips the user lists, and it also skips the Changed reset at the end, so
  ''' Changed keeps whatever the partial load left.
  ''' </summary>
  Friend Sub Read()
    Try
      Me.ReadSettings_Common()
      Me.ReadSettings_User()
      Me.Changed = False
    Catch ex As Exception
      PrideTor.Log.WriteMsg(ex)
    End Try
  End Sub
#Region "Settings File"
  ''' <summary>
  ''' Parses settings.xml, hands it to the loader for its version, then reloads the domain list.
  ''' When settings.xml does not exist nothing happens here, including the domains file, so the
  ''' values from New stay.
  ''' </summary>
  Private Sub ReadSettings_Common()
    Dim Value As String
    Dim FileName As String
    Dim File As PrideTor.File
    Dim AppDataFolder = PrideTor.Folder.GetFolderCommonAppData
    FileName = AppDataFolder & SETTINGS_NAME
    File = New PrideTor.File(FileName)
    Value = ""
    Dim Temp As String = ""
    Dim Array() As String
    Dim i As Integer
    If PrideTor.File.Exists(FileName) Then
      Me._Doc = New System.Xml.XmlDocument
      ' With no resolver, DTDs and external entities referenced in the file are not fetched during
      ' Load.
      Me._Doc.XmlResolver = Nothing
      Me._Doc.Load(FileName)
      ' Reset before GetRootChilds so that a document without a Settings root ends at 0 and
      ' matches no loader case, instead of keeping the version from an earlier read.
      Me._Version = 0
      Me.GetRootChilds()
      Dim Version As ISettings = Nothing
      ' An unknown version leaves Version as Nothing, so the file is parsed but nothing from it is
      ' applied. Exceptions from a loader propagate to Read, which logs them.
      Select Case Me._Version
        Case 1
          Version = New Version1(Me)
        Case 2
          Version = New Version2(Me)
      End Select
      If Version IsNot Nothing Then
        Version.Load()
      End If

      'Get MyDomains
      FileName = AppDataFolder & MYDOMAINS_NAME
      If PrideTor.File.Exists(FileName) Then
        File = New PrideTor.File(FileName)
        Value = File.Read(True)
        ' The list is cleared only when the file exists. In that case the domain seeded by
        ' InitAddressLists is replaced by the file's contents, even when the file is empty.
        Me._MyDomainList.Clear()
        If Value.Length > 0 Then
          ' Entries are split on ';' and each one passes through ValidateAddress; results that
          ' come back empty are dropped. A saved file ends with ';', so "one.test;two.test;"
          ' splits into three parts, and the last, empty part goes through the same check.
          Array = Value.Split(";"c)
          For i = 0 To Array.Length - 1
            Temp = ThisApp.Application.ValidateAddress(Array(i))
            If Temp.Length > 0 Then Me._MyDomainList.Append(Temp)
          Next
        End If
      End If
    End If
  End Sub
  ''' <summary>
  ''' Reads the two per-user lists from the user application data folder. Each file is optional: a
  ''' missing file leaves the addresses seeded by InitAddressLists in place, and an existing file
  ''' replaces them.
  ''' </summary>
  Private Sub ReadSettings_User()
    Dim Value As String
    Dim FileName As String
    Dim File As PrideTor.File
    Dim AppDataFolder = PrideTor.Folder.GetFolderUserAppData
    FileName = AppDataFolder & BLACKLIST_NAME
    File = New PrideTor.File(FileName)
    Value = ""
    Dim Temp As String = ""
    Dim Array() As String
    Dim i As Integer
    'Get BlackList
    If PrideTor.File.Exists(FileName) Then
      Value = File.Read(True)
      ' Cleared only after the file is known to exist, which drops the seeded addresses in favour
      ' of the file's contents. The BCC list below follows the same rule.
      Me._BlackList.Clear()
      If Value.Length > 0 Then
        Array = Value.Split(";"c)
        For i = 0 To Array.Length - 1
          Temp = ThisApp.Application.ValidateAddress(Array(i))
          If Temp.Length > 0 Then Me._BlackList.Append(Temp)
        Next
      End If
    End If
    'Get BccList
    FileName = AppDataFolder & BCCLIST_NAME
    If PrideTor.File.Exists(FileName) Then
      File = New PrideTor.File(FileName)
      Value = File.Read(True)
      Me._BccList.Clear()
      If Value.Length > 0 Then
        Array = Value.Split(";"c)
        For i = 0 To Array.Length - 1
          Temp = ThisApp.Application.ValidateAddress(Array(i))
          If Temp.Length > 0 Then Me._BccList.Append(Temp)
        Next
      End If
    End If
  End Sub
  ''' <summary>
  ''' Sets the built-in caption and tooltip of a button by its name. Both dialogs' CreateButtons
  ''' call it before the loaders may override these values from settings.xml. A name not listed here
  ''' keeps its caption unchanged.
  ''' </summary>
  Friend Shared Sub InitButton(ByVal btn As ButtonList.Button)
    Const cmdSelect As String = "cmdSelect"
    Const cmdNeverReply As String = "cmdNeverReply"
    Const cmdThatsMe As String = "cmdThatsMe"
    Const cmdReplySelection As String = "cmdReplySelection"
    Const cmdReplySender As String = "cmdReplySender"
    Const cmdReplyAll As String = "cmdReplyAll"
    Const cmdCancel As String = "cmdCancel"

    ' The tooltip always starts as the button's ControlDescription; Cancel additionally has its
    ' tooltip turned off.
    btn.Tooltip = btn.ControlDescription
    ' Language id 1031 selects the first caption set, and every other id selects the English one.
    ' The '&' in each caption precedes that button's access-key letter.
    If PrideTor.Language.LangId = 1031 Then
      Select Case btn.Name
        Case cmdSelect : btn.Caption = "Aus&wahl umkehren"
        Case cmdNeverReply : btn.Caption = "&Nie antworten"
        Case cmdThatsMe : btn.Caption = "&Meine Adresse"
        Case cmdReplySelection : btn.Caption = "Au&swahl antworten"
        Case cmdReplySender : btn.Caption = "Ab&sender antworten"
        Case cmdReplyAll : btn.Caption = "&Allen antworten"
        Case cmdCancel
          btn.Caption = "Abbrechen"
          btn.ShowTooltip = False
      End Select
    Else
      Select Case btn.Name
        Case cmdSelect : btn.Caption = "&Invert selection"
        Case cmdNeverReply : btn.Caption = "&Never reply"
        Case cmdThatsMe : btn.Caption = "&My address"
        Case cmdReplySelection : btn.Caption = "Reply se&lection"
        Case cmdReplySender : btn.Caption = "Reply &sender"
        Case cmdReplyAll : btn.Caption = "Reply &all"
        Case cmdCancel
          btn.Caption = "Cancel"
          btn.ShowTooltip = False
      End Select
    End If
  End Sub

  ''' <summary>
  ''' Returns the first direct child whose attribute Name equals Value, or Nothing. The comparison
  ''' is case-insensitive because both sides are lower-cased, and a child without the attribute
  ''' compares as an empty string. A child that is not an element makes the cast throw; the
  ''' exception is logged and Nothing is returned.
  ''' </summary>
  Private Shared Function GetNodeValueByAttr( _
    ByVal Node As System.Xml.XmlElement, _
    ByVal Name As String, _
    ByVal Value As String) _
    As System.Xml.XmlElement
    Dim MyElement As System.Xml.XmlElement = Nothing
    Dim MyAttribute As System.Xml.XmlAttribute
    Dim MyNode As System.Xml.XmlElement
    Dim MyList As System.Xml.XmlNodeList
    Dim i As Integer
    Try
      MyList = Node.ChildNodes
      MyAttribute = Nothing
      MyNode = Nothing
      Value = Value.ToLower()
      For i = 0 To MyList.Count - 1
        MyNode = CType(MyList(i), System.Xml.XmlElement)
        If MyNode.GetAttribute(Name).ToLower() = Value Then
          MyElement = MyNode
          Exit For
        End If
      Next
    Catch ex As System.Exception
      PrideTor.Log.WriteMsg(ex)
    End Try
    Return MyElement
  End Function
  ''' <summary>
  ''' Searches all descendants of Node, not just its direct children, for elements with the exact,
  ''' case-sensitive tag Name. It returns the element only when exactly one exists. Zero or several
  ''' matches give Nothing, so callers treat a duplicated setting the same as a missing one.
  ''' </summary>
  Private Shared Function GetNodeValueByName( _
    ByVal Node As System.Xml.XmlElement, _
    ByVal Name As String) _
    As System.Xml.XmlElement
    Dim MyList As System.Xml.XmlNodeList

    Try
      MyList = Node.GetElementsByTagName(Name)
      If MyList.Count = 1 Then
        Return CType(MyList.Item(0), System.Xml.XmlElement)
      End If
    Catch ex As System.Exception
      PrideTor.Log.WriteMsg(ex)
    End Try
    Return Nothing
  End Function
  ''' <summary>
  ''' Finds the Settings root among the document's top-level nodes and records the root, its
  ''' children and its version. _Root and _Childs are cleared first, so a document without such a
  ''' root leaves both as Nothing.
  ''' </summary>
  Private Sub GetRootChilds()
    Dim ChildList As System.Xml.XmlNodeList = Nothing
    Dim Root As System.Xml.XmlElement = Nothing
    Dim i As Integer
    Dim Item As System.Xml.XmlNode = Nothing

    Me._Root = Nothing
    Me._Childs = Nothing
    If Me._Doc IsNot Nothing Then
      ChildList = Me._Doc.ChildNodes
    End If
    If ChildList IsNot Nothing Then
      For i = 0 To ChildList.Count - 1
        Item = ChildList.Item(i)
        ' Compared case-insensitively, so a root named SETTINGS also matches. Other top-level
        ' nodes, such as the xml declaration, do not match by name and are skipped.
        If Item.Name.ToLower = ROOT_NAME.ToLower Then
          Root = CType(Item, System.Xml.XmlElement)
          Me._Version = PrideTor.Convert.StringToInteger(Root.GetAttribute("version"))
          Me._Root = Item
          Me._Childs = Me._Root.ChildNodes
          Exit For
        End If
      Next
    End If
  End Sub
  ''' <summary>
  ''' Saves only settings.xml; the address lists have their own Save methods. Exceptions are not
  ''' caught here, so Changed is cleared only after a successful save.
  ''' </summary>
  Friend Sub Write()
    Me.WriteSettings_Common()
    Me.Changed = False
  End Sub
  Private Sub WriteSettings_Common()
    Dim FileName As String
    Dim AppDataFolder = PrideTor.Folder.GetFolderCommonAppData
    FileName = AppDataFolder & SETTINGS_NAME
    ' The common folder is created first so that Doc.Save does not fail on a missing folder.
    PrideTor.Directory.Create(AppDataFolder)
    ' Always writes the Version2 layout, so a version 1 file is rewritten in the version 2 format
    ' on its first save.
    Dim Version As New Version2(Me)
    Version.Write(FileName)
  End Sub
#End Region
#Region "Address lists"
  Friend Sub SaveBlackList()
    Dim i As Integer
    Dim FileName As String
    Dim AppDataFolder = PrideTor.Folder.GetFolderUserAppData
    FileName = AppDataFolder & BLACKLIST_NAME
    Dim File As PrideTor.File = New PrideTor.File(FileName)
    Dim Value As String = ""
    With Me._BlackList
      For i = 1 To .Count
        Value &= .Item(i) & ";"
      Next
      For i = 1 To .CountSubstring
        Value &= .ItemSubstring(i) & ";"
      Next
    End With
    File.Write(Value, False)
  End Sub
  ''' <summary>
  ''' Same format and order as SaveBlackList, written to the per-user BCC addresses file.
  ''' </summary>
  Friend Sub SaveBccList()
    Dim i As Integer
    Dim FileName As String
    Dim AppDataFolder = PrideTor.Folder.GetFolderUserAppData
    FileName = AppDataFolder & BCCLIST_NAME
    Dim File As PrideTor.File = New PrideTor.File(FileName)
    Dim Value As String = ""
    With Me._BccList
      For i = 1 To .Count
        Value &= .Item(i) & ";"
      Next
      For i = 1 To .CountSubstring
        Value &= .ItemSubstring(i) & ";"
      Next
    End With
    File.Write(Value, False)
  End Sub
  ''' <summary>
  ''' Writes only the substring entries of the domain list, to the common folder; plain items in
  ''' this list are not part of the output. For example, two substring domains give
  ''' "one.test;two.test;".
  ''' </summary>
  Friend Sub SaveMyDomainList()
    Dim i As Integer
    Dim FileName As String
    Dim AppDataFolder = PrideTor.Folder.GetFolderCommonAppData
    FileName = AppDataFolder & MYDOMAINS_NAME
    Dim File As PrideTor.File = New PrideTor.File(FileName)
    Dim Value As String = ""
    With Me._MyDomainList
      For i = 1 To .CountSubstring
        Value &= .ItemSubstring(i) & ";"
      Next
    End With
    File.Write(Value, False)
  End Sub

#End Region
#End Region
#Region "Init values"
  ''' <summary>
  ''' Seeds the blacklist and BCC list with the current user's address and SMTP address, plus every
  ''' proxy address when HasProxyAddresses is True. Errors are logged, and whatever was appended so
  ''' far stays.
  ''' </summary>
  Private Sub InitAddressLists()
    Dim CurrentUserProperName As String
    Dim CurrentUserAddress As String
    Dim ProxyAddresses As Microsoft.VisualBasic.Collection
    Dim HasProxyAddresses As Boolean
    Dim SmtpAddress As String
    Dim Address As String
    Dim Item As PrideTor.Dimdo.ProxyAddress

    Try
      CurrentUserProperName = ""
      CurrentUserAddress = ""
      SmtpAddress = ""
      Address = ""
      ProxyAddresses = Nothing
      'Get current user values
      PrideTor.Dimdo.GetCurrentUserAddresses(CurrentUserProperName, CurrentUserAddress, SmtpAddress, HasProxyAddresses, ProxyAddresses)
      Me._BlackList.Append(CurrentUserAddress)
      Me._BlackList.Append(SmtpAddress)
      Me._BccList.Append(CurrentUserAddress)
      Me._BccList.Append(SmtpAddress)
      ' The domain list is seeded from the SMTP address only. Address is handed to
      ' GetDomainFromEmailAddress, and whatever Address holds afterwards is appended when it is
      ' not empty.
      Address = SmtpAddress
      Me._MyDomainList.GetDomainFromEmailAddress(Address)
      If Address.Length <> 0 Then
        Me._MyDomainList.Append(Address)
      End If

      If HasProxyAddresses Then
        Dim i As Integer

        ' ProxyAddresses is a VB Collection, so it is indexed from 1.
        For i = 1 To ProxyAddresses.Count
          ' Each proxy address goes to the blacklist and the BCC list, but not to the domain list.
          Item = CType(ProxyAddresses(i), PrideTor.Dimdo.ProxyAddress)
          Me._BlackList.Append(Item.Address)
          Me._BccList.Append(Item.Address)
        Next
      End If
    Catch ex As Exception
      PrideTor.Log.WriteMsg(ex)
    End Try
  End Sub

#End Region
#Region "Constructors"
  ''' <summary>
  ''' Sets every default first. A later Read overlays stored values on top, so any setting absent
  ''' from the files keeps the value given here.
  ''' </summary>
  Friend Sub New()
    Me.ShowExplorerCommandbar = True
    Me.ShowInspectorCommandbar = True

    Me._BlackList = New AddressList(AddressListEnum.Blacklist)
    Me._BccList = New AddressList(AddressListEnum.BccList)
    Me._MyDomainList = New AddressList(AddressListEnum.MyDomainList)

    ' The dialogs' own constructors set their texts through setters that raise this object's
    ' Changed flag; the last line of New clears it again.
    Me._ReplyDlgAdrList = New DlgAdrList(Me)
    Me._ReplyDlgSimple = New DlgSimple(Me)
    Me.DisplayAddressList = True
    Me.GroupAddresses = False
    Me.PromptForAddressType = Settings.raAddressType.raAlways
    ' A default limit of 1 keeps PromptIfLimitExceeded True.
    Me.MaxRecipients = 1
    ' Both BCC values are True here, so neither coupling in their setters fires.
    Me.PromptForBCC = True
    Me.BCCSendAllowed = True
    Me._DisableWhenOptions = False
    Me._DisablePromptOptions = False
    Me._DisableNeverReplyOptions = False
    Me._DisableTurnOffBccOption = False
    Me._DisableBCCAddressOption = False
    Me._DisplayExtRecipsFirst = False
    ' Runs after the three lists exist (they are created above). Read may later replace each list
    ' wholesale when its file exists.
    Me.InitAddressLists()
    Me.Changed = False
  End Sub
#End Region
#Region "Dialog Classes"
  ''' <summary>
  ''' Settings for the address-list reply dialog: its title, message, BCC message and five buttons.
  ''' Every text setter raises the parent's Changed flag, while the button list keeps its own
  ''' Changed flag, which the parent clears.
  ''' </summary>
  Friend Class DlgAdrList
    Private _parent As Settings

    Private _PromptTitle As String
    Friend Property PromptTitle() As String
      Get
        Return Me._PromptTitle
      End Get
      Set(ByVal value As String)
        Me._PromptTitle = value
        Me._parent.Changed = True
      End Set
    End Property

    Private _PromptMessage As String
    Friend Property PromptMessage() As String
      Get
        Return Me._PromptMessage
      End Get
      Set(ByVal value As String)
        Me._PromptMessage = value
        Me._parent.Changed = True
      End Set
    End Property

    Private _BCCMessage As String
    Friend Property BCCMessage() As String
      Get
        Return Me._BCCMessage
      End Get
      Set(ByVal value As String)
        Me._BCCMessage = value
        Me._parent.Changed = True
      End Set
    End Property

    Private _Buttons As ButtonList
    Friend ReadOnly Property Buttons() As ButtonList
      Get
        Return Me._Buttons
      End Get
    End Property

    ''' <summary>
    ''' Rebuilds the button list in display order: Select, NeverReply, ThatsMe, ReplySelection,
    ''' Cancel. Version2.Load later finds these buttons by name to reorder them and change their
    ''' properties, so these names must match the ones stored in settings.xml.
    ''' </summary>
    Private Sub CreateButtons()
      Dim cmd As ButtonList.Button

      Me.Buttons.Clear()

      'cmdSelect
      cmd = New ButtonList.Button("cmdSelect", Me.Buttons)
      InitButton(cmd)
      Me.Buttons.Append(cmd)

      'cmdNeverReply
      cmd = New ButtonList.Button("cmdNeverReply", Me.Buttons)
      InitButton(cmd)
      Me.Buttons.Append(cmd)

      'cmdThatsMe
      cmd = New ButtonList.Button("cmdThatsMe", Me.Buttons)
      InitButton(cmd)
      Me.Buttons.Append(cmd)

      'cmdReplySelection 
      cmd = New ButtonList.Button("cmdReplySelection", Me.Buttons)
      InitButton(cmd)
      Me.Buttons.Append(cmd)

      'cmdCancel
      cmd = New ButtonList.Button("cmdCancel", Me.Buttons)
      InitButton(cmd)
      Me.Buttons.Append(cmd)
      ' Cancel becomes the default button of this dialog. It is set after Append, on the same
      ' object that is now in the list.
      cmd.IsDefault = True

      ' Reset so the freshly built default buttons start out unchanged.
      Me.Buttons.Changed = False
    End Sub

    Public Sub New(ByVal parent As Settings)
      MyBase.New()
      ' The parent must be stored before the text setters below, because each of them writes
      ' _parent.Changed. The list is likewise created before CreateButtons, which fills it through
      ' the Buttons property.
      Me._parent = parent
      Me._Buttons = New ButtonList()
      Me.CreateButtons()
      ' Default texts come from resources 2000, 2002 and 2004. The loaders overwrite them only
      ' with non-empty values from settings.xml.
      Me.PromptTitle = ThisApp.GetResource(2000)
      Me.PromptMessage = ThisApp.GetResource(2002)
      Me.BCCMessage = ThisApp.GetResource(2004)
    End Sub
  End Class
  ''' <summary>
  ''' Same structure as DlgAdrList, for the simple reply dialog. It has only the ReplySender,
  ''' ReplyAll and Cancel buttons, and ReplySender is the default button.
  ''' </summary>
  Friend Class DlgSimple
    Private _parent As Settings

    Private _PromptTitle As String
    Friend Property PromptTitle() As String
      Get
        Return Me._PromptTitle
      End Get
      Set(ByVal value As String)
        Me._PromptTitle = value
        Me._parent.Changed = True
      End Set
    End Property

    Private _PromptMessage As String
    Friend Property PromptMessage() As String
      Get
        Return Me._PromptMessage
      End Get
      Set(ByVal value As String)
        Me._PromptMessage = value
        Me._parent.Changed = True
      End Set
    End Property

    Private _BCCMessage As String
    Friend Property BCCMessage() As String
      Get
        Return Me._BCCMessage
      End Get
      Set(ByVal value As String)
        Me._BCCMessage = value
        Me._parent.Changed = True
      End Set
    End Property

    Private _Buttons As ButtonList
    Friend ReadOnly Property Buttons() As ButtonList
      Get
        Return Me._Buttons
      End Get
    End Property

    Private Sub CreateButtons()
      Dim cmd As ButtonList.Button

      Me.Buttons.Clear()

      'cmdReplySender
      cmd = New ButtonList.Button("cmdReplySender", Me.Buttons)
      InitButton(cmd)
      Me.Buttons.Append(cmd)
      cmd.IsDefault = True

      'cmdReplyAll
      cmd = New ButtonList.Button("cmdReplyAll", Me.Buttons)
      InitButton(cmd)
      Me.Buttons.Append(cmd)

      'cmdCancel
      cmd = New ButtonList.Button("cmdCancel", Me.Buttons)
      InitButton(cmd)
      Me.Buttons.Append(cmd)

      Me.Buttons.Changed = False
    End Sub

    Public Sub New(ByVal parent As Settings)
      MyBase.New()
      Me._parent = parent
      Me._Buttons = New ButtonList()
      Me.CreateButtons()
      Me.PromptTitle = ThisApp.GetResource(2000)
      Me.PromptMessage = ThisApp.GetResource(2002)
      Me.BCCMessage = ThisApp.GetResource(2004)
    End Sub
  End Class
#End Region
#Region "Settings file versions"
  ''' <summary>
  ''' Common entry point for the format loaders. ReadSettings_Common picks an implementation by file
  ''' version and calls Load once. Writing is not part of this interface, since only Version2
  ''' writes.
  ''' </summary>
  Private Interface ISettings
    Sub Load()
  End Interface

  ''' <summary>
  ''' Loader for the version 1 layout. Every setting is a child of the root, and the single title
  ''' and message are shared by both dialogs.
  ''' </summary>
  Private Class Version1
    Implements ISettings

    Private _parent As Settings
    Private Const ATTR_DisplayAddressList As String = "DisplayAddressList"
    Private Const ATTR_GroupAddresses As String = "GroupAddresses"
    Private Const ATTR_PromptTitle As String = "PromptTitle"
    Private Const ATTR_PromptMessage As String = "PromptMessage"
    Private Const ATTR_PromptForAddressType As String = "PromptForAddressType"
    Private Const ATTR_MaxRecipients As String = "MaxRecipients"
    Private Const ATTR_PromptForBCC As String = "PromptForBCC"
    Private Const ATTR_DisableThatsMeButton As String = "DisableThatsMeButton"
    Private Const ATTR_DisableNeverReplyButton As String = "DisableNeverReplyButton"
    Private Const ATTR_DisableWhenOptions As String = "DisableWhenOptions"
    Private Const ATTR_DisablePromptOptions As String = "DisablePromptOptions"
    Private Const ATTR_DisableNeverReplyOptions As String = "DisableNeverReplyOptions"
    Private Const ATTR_DisableTurnOffBccOption As String = "DisableTurnOffBccOption"
    Private Const ATTR_DisableBCCAddressOption As String = "DisableBCCAddressOption"
    Private Const ATTR_DisplayExtRecipsFirst As String = "DisplayExtRecipsFirst"
    Private Const ATTR_DisableLicenseManagement As String = "DisableLicenseManagement"
    Private Const ATTR_SupportMailAddress As String = "SupportMailAddress"
    Private Const ATTR_BtnReplySender As String = "BtnReplySender"
    Private Const ATTR_BtnReplyAll As String = "BtnReplyAll"
    Private Const ATTR_ShowRibbon As String = "ShowRibbon"

    ''' <summary>
    ''' Each setting is applied only when its element occurs exactly once with non-empty text
    ''' (numeric text for the two numbers); otherwise the value from New is kept. Because public
    ''' setters are used where they exist, clamping and the BCC coupling apply here too.
    ''' </summary>
    Public Sub Load() Implements ISettings.Load
      Dim MyElement As System.Xml.XmlElement
      Dim MyNode As System.Xml.XmlElement
      Dim Value As String = ""
      Dim cmd As ButtonList.Button = Nothing
      Dim DlgAdrList As DlgAdrList = Me._parent.ReplyDlgAdrList
      Dim DlgSimple As DlgSimple = Me._parent.ReplyDlgSimple
      ' A document without a Settings root loads nothing.
      If Me._parent._Root Is Nothing Then Return
      MyElement = CType(Me._parent._Root, System.Xml.XmlElement)
      Dim DisplayButton As Boolean
      MyNode = Settings.GetNodeValueByName(MyElement, ATTR_DisplayAddressList)
      If MyNode IsNot Nothing Then
        Value = MyNode.InnerText
        If Value.Length > 0 Then
          Me._parent.DisplayAddressList = PrideTor.Convert.StringToBool(Value)
        End If
      End If

      MyNode = GetNodeValueByName(MyElement, ATTR_GroupAddresses)
      If MyNode IsNot Nothing Then
        Value = MyNode.InnerText
        If Value.Length > 0 Then
          Me._parent.GroupAddresses = PrideTor.Convert.StringToBool(Value)
        End If
      End If

      MyNode = Settings.GetNodeValueByName(MyElement, Settings.Version1.ATTR_PromptTitle)
      If MyNode IsNot Nothing Then
        Value = MyNode.InnerText
        If Value.Length > 0 Then
          ' Version 1 holds a single title, which is copied to both dialogs; the message below is
          ' handled the same way.
          Me._parent.ReplyDlgAdrList.PromptTitle = Value
          Me._parent.ReplyDlgSimple.PromptTitle = Value
        End If
      End If

      MyNode = Settings.GetNodeValueByName(MyElement, Settings.Version1.ATTR_PromptMessage)
      If MyNode IsNot Nothing Then
        Value = MyNode.InnerText
        If Value.Length > 0 Then
          ' XML parsing turns line breaks into bare LF, so they are widened back to CRLF for
          ' display: "Line1\nLine2" becomes "Line1\r\nLine2".
          Value = Value.Replace(ControlChars.Lf, ControlChars.CrLf)
          Me._parent.ReplyDlgAdrList.PromptMessage = Value
          Me._parent.ReplyDlgSimple.PromptMessage = Value
        End If
      End If

      MyNode = Settings.GetNodeValueByName(MyElement, Settings.Version1.ATTR_PromptForAddressType)
      If MyNode IsNot Nothing Then
        Value = MyNode.InnerText
        ' Non-numeric text is ignored. Numeric text outside raAddressType is mapped to raAlways by
        ' the setter.
        If IsNumeric(Value) Then
          Me._parent.PromptForAddressType = CType(CInt(Value), Settings.raAddressType)
        End If
      End If

      MyNode = Settings.GetNodeValueByName(MyElement, Settings.Version1.ATTR_MaxRecipients)
      If MyNode IsNot Nothing Then
        Value = MyNode.InnerText
        If IsNumeric(Value) Then
          Me._parent.MaxRecipients = CInt(Value)
        End If
      End If

      MyNode = Settings.GetNodeValueByName(MyElement, Settings.Version1.ATTR_PromptForBCC)
      If MyNode IsNot Nothing Then
        Value = MyNode.InnerText
        If Value.Length > 0 Then
          Me._parent.PromptForBCC = PrideTor.Convert.StringToBool(Value)
        End If
      End If

      MyNode = Settings.GetNodeValueByName(MyElement, Settings.Version1.ATTR_DisableThatsMeButton)
      If MyNode IsNot Nothing Then
        Value = MyNode.InnerText
        If Value.Length > 0 Then
          ' The file stores a Disable flag and the button a Display flag, so the value is
          ' inverted: DisableThatsMeButton = true hides the button.
          DisplayButton = Not PrideTor.Convert.StringToBool(Value)
          ' Precondition: CreateButtons must already have added a button with this name, because
          ' the result is used without a Nothing check.
          cmd = DlgAdrList.Buttons.Item("cmdThatsMe")
          cmd.Display = DisplayButton
        End If
      End If

      MyNode = Settings.GetNodeValueByName(MyElement, Settings.Version1.ATTR_DisableNeverReplyButton)
      If MyNode IsNot Nothing Then
        Value = MyNode.InnerText
        If Value.Length > 0 Then
          DisplayButton = Not PrideTor.Convert.StringToBool(Value)
          cmd = DlgAdrList.Buttons.Item("cmdNeverReply")
          cmd.Display = DisplayButton
        End If
      End If

      MyNode = Settings.GetNodeValueByName(MyElement, Settings.Version1.ATTR_DisableWhenOptions)
      If MyNode IsNot Nothing Then
        Value = MyNode.InnerText
        If Value.Length > 0 Then
          Me._parent._DisableWhenOptions = PrideTor.Convert.StringToBool(Value)
        End If
      End If

      MyNode = Settings.GetNodeValueByName(MyElement, Settings.Version1.ATTR_DisablePromptOptions)
      If MyNode IsNot Nothing Then
        Value = MyNode.InnerText
        If Value.Length > 0 Then
          Me._parent._DisablePromptOptions = PrideTor.Convert.StringToBool(Value)
        End If
      End If

      MyNode = Settings.GetNodeValueByName(MyElement, Settings.Version1.ATTR_DisableNeverReplyOptions)
      If MyNode IsNot Nothing Then
        Value = MyNode.InnerText
        If Value.Length > 0 Then
          Me._parent._DisableNeverReplyOptions = PrideTor.Convert.StringToBool(Value)
        End If
      End If

      MyNode = Settings.GetNodeValueByName(MyElement, Settings.Version1.ATTR_DisableTurnOffBccOption)
      If MyNode IsNot Nothing Then
        Value = MyNode.InnerText
        If Value.Length > 0 Then
          Me._parent._DisableTurnOffBccOption = PrideTor.Convert.StringToBool(Value)
        End If
      End If

      MyNode = Settings.GetNodeValueByName(MyElement, Settings.Version1.ATTR_DisableBCCAddressOption)
      If MyNode IsNot Nothing Then
        Value = MyNode.InnerText
        If Value.Length > 0 Then
          Me._parent._DisableBCCAddressOption = PrideTor.Convert.StringToBool(Value)
        End If
      End If

      MyNode = Settings.GetNodeValueByName(MyElement, Settings.Version1.ATTR_DisplayExtRecipsFirst)
      If MyNode IsNot Nothing Then
        Value = MyNode.InnerText
        If Value.Length > 0 Then
          Me._parent._DisplayExtRecipsFirst = PrideTor.Convert.StringToBool(Value)
        End If
      End If

      MyNode = Settings.GetNodeValueByName(MyElement, Settings.Version1.ATTR_SupportMailAddress)
      If MyNode IsNot Nothing Then
        Value = MyNode.InnerText
        If Value.Length > 0 Then
          ' Written to the application-wide SupportAddress, not to this object.
          ThisApp.SupportAddress = Value
        End If
      End If

      MyNode = Settings.GetNodeValueByName(MyElement, Settings.Version1.ATTR_DisableLicenseManagement)
      If MyNode IsNot Nothing Then
        Value = MyNode.InnerText
        If Value.Length > 0 Then
          Me._parent._DisableLicenseManagement = PrideTor.Convert.StringToBool(Value)
        End If
      End If

      MyNode = Settings.GetNodeValueByName(MyElement, Settings.Version1.ATTR_BtnReplySender)
      If MyNode IsNot Nothing Then
        Value = MyNode.InnerText
        If Value.Length > 0 Then
          ' Version 1 can only relabel the two reply buttons of the simple dialog. Other button
          ' properties are available only in the version 2 layout.
          cmd = DlgSimple.Buttons.Item("cmdReplySender")
          cmd.Caption = Value
        End If
      End If

      MyNode = Settings.GetNodeValueByName(MyElement, Settings.Version1.ATTR_BtnReplyAll)
      If MyNode IsNot Nothing Then
        Value = MyNode.InnerText
        If Value.Length > 0 Then
          cmd = DlgSimple.Buttons.Item("cmdReplyAll")
          cmd.Caption = Value
        End If
      End If

      MyNode = Settings.GetNodeValueByName(MyElement, Settings.Version1.ATTR_ShowRibbon)
      If MyNode IsNot Nothing Then
        Value = MyNode.InnerText
        If Value.Length > 0 Then
          ' One ShowRibbon value drives both command bar flags.
          Me._parent.ShowExplorerCommandbar = PrideTor.Convert.StringToBool(Value)
          Me._parent.ShowInspectorCommandbar = PrideTor.Convert.StringToBool(Value)
        End If
      End If
    End Sub

    Public Sub New(ByVal parent As Settings)
      MyBase.New()
      Me._parent = parent
    End Sub
  End Class
  ''' <summary>
  ''' Loader and writer for the version 2 layout. The root holds flags, plus one element per dialog
  ''' containing its texts and a Buttons list with one Button element per button. Write produces
  ''' exactly the structure that Load reads, and Settings.Write always uses this class.
  ''' </summary>
  Private Class Version2
    Implements ISettings

    Private _parent As Settings
    Private Const ATTR_DisplayAddressList As String = "DisplayAddressList"
    Private Const ATTR_GroupAddresses As String = "GroupAddresses"
    Private Const ATTR_PromptForAddressType As String = "PromptForAddressType"
    Private Const ATTR_MaxRecipients As String = "MaxRecipients"
    Private Const ATTR_PromptForBCC As String = "PromptForBCC"
    Private Const ATTR_BCCSendAllowed As String = "BCCSendAllowed"
    Private Const ATTR_ShowRibbon As String = "ShowRibbon"
    Private Const ATTR_SupportMailAddress As String = "SupportMailAddress"
    Private Const ATTR_DisableWhenOptions As String = "DisableWhenOptions"
    Private Const ATTR_DisablePromptOptions As String = "DisablePromptOptions"
    Private Const ATTR_DisableNeverReplyOptions As String = "DisableNeverReplyOptions"
    Private Const ATTR_DisableTurnOffBccOption As String = "DisableTurnOffBccOption"
    Private Const ATTR_DisableBCCAddressOption As String = "DisableBCCAddressOption"
    Private Const ATTR_DisableLicenseManagement As String = "DisableLicenseManagement"
    Private Const ATTR_DlgAdrList As String = "ReplyDialogAdrList"
    Private Const ATTR_DlgSimple As String = "ReplyDialogSimple"
    Private Const ATTR_DlgTitle As String = "Title"
    Private Const ATTR_DlgMessage As String = "Message"
    Private Const ATTR_DisplayExtRecipsFirst As String = "DisplayExtRecipsFirst"
    Private Const ATTR_BccMessage As String = "BccMessage"
    Private Const ATTR_Buttons As String = "Buttons"
    Private Const ATTR_Button As String = "Button"
    Private Const ATTR_BtnName As String = "Name"
    Private Const ATTR_BtnCaption As String = "Caption"
    Private Const ATTR_BtnDisplay As String = "Display"
    Private Const ATTR_BtnIsDefault As String = "IsDefault"
    Private Const ATTR_BtnShowTooltip As String = "ShowTooltip"
    Private Const ATTR_BtnTooltip As String = "Tooltip"

    Friend Const cmdSelect As String = "cmdSelect"
    Friend Const cmdNeverReply As String = "cmdNeverReply"
    Friend Const cmdThatsMe As String = "cmdThatsMe"
    Friend Const cmdReplySelection As String = "cmdReplySelection"
    Friend Const cmdCancel As String = "cmdCancel"
    Friend Const cmdReplySender As String = "cmdReplySender"
    Friend Const cmdReplyAll As String = "cmdReplyAll"

    ''' <summary>
    ''' Uses the same rule as Version1.Load: an element is applied only when found exactly once with
    ''' non-empty (or numeric) text, and the setters keep their clamping and coupling. Root-level
    ''' settings are read first, then each dialog's block.
    ''' </summary>
    Public Sub Load() Implements ISettings.Load
      Dim MyList As System.Xml.XmlNodeList
      Dim MyElement As System.Xml.XmlElement
      Dim DlgElement As System.Xml.XmlElement
      Dim MyNode As System.Xml.XmlElement
      Dim Value As String = ""
      Dim MyButtonList As ButtonList = Nothing
      Dim MyButton As ButtonList.Button = Nothing
      Dim j As Integer

      If Me._parent._Root IsNot Nothing Then
        MyElement = CType(Me._parent._Root, System.Xml.XmlElement)
        MyNode = Settings.GetNodeValueByName(MyElement, ATTR_DisplayAddressList)
        If MyNode IsNot Nothing Then
          Value = MyNode.InnerText
          If Value.Length > 0 Then
            Me._parent.DisplayAddressList = PrideTor.Convert.StringToBool(Value)
          End If
        End If

        MyNode = Settings.GetNodeValueByName(MyElement, ATTR_GroupAddresses)
        If MyNode IsNot Nothing Then
          Value = MyNode.InnerText
          If Value.Length > 0 Then
            Me._parent.GroupAddresses = PrideTor.Convert.StringToBool(Value)
          End If
        End If

        MyNode = Settings.GetNodeValueByName(MyElement, ATTR_PromptForAddressType)
        If MyNode IsNot Nothing Then
          Value = MyNode.InnerText
          If IsNumeric(Value) Then
            Me._parent.PromptForAddressType = CType(CInt(Value), Settings.raAddressType)
          End If
        End If

        MyNode = Settings.GetNodeValueByName(MyElement, ATTR_MaxRecipients)
        If MyNode IsNot Nothing Then
          Value = MyNode.InnerText
          If IsNumeric(Value) Then
            Me._parent.MaxRecipients = CInt(Value)
          End If
        End If

        MyNode = Settings.GetNodeValueByName(MyElement, ATTR_PromptForBCC)
        If MyNode IsNot Nothing Then
          Value = MyNode.InnerText
          If Value.Length > 0 Then
            Me._parent.PromptForBCC = PrideTor.Convert.StringToBool(Value)
          End If
        End If

        ' Loaded after PromptForBCC, so when the file has both set to false the later setter wins.
        ' PromptForBCC = false first forces BCCSendAllowed to true, then BCCSendAllowed = false
        ' forces PromptForBCC back to true.
        MyNode = Settings.GetNodeValueByName(MyElement, ATTR_BCCSendAllowed)
        If MyNode IsNot Nothing Then
          Value = MyNode.InnerText
          If Value.Length > 0 Then
            Me._parent.BCCSendAllowed = PrideTor.Convert.StringToBool(Value)
          End If
        End If

        MyNode = Settings.GetNodeValueByName(MyElement, ATTR_ShowRibbon)
        If MyNode IsNot Nothing Then
          Value = MyNode.InnerText
          If Value.Length > 0 Then
            Me._parent.ShowExplorerCommandbar = PrideTor.Convert.StringToBool(Value)
            Me._parent.ShowInspectorCommandbar = PrideTor.Convert.StringToBool(Value)
          End If
        End If

        MyNode = Settings.GetNodeValueByName(MyElement, ATTR_SupportMailAddress)
        If MyNode IsNot Nothing Then
          Value = MyNode.InnerText
          If Value.Length > 0 Then
            ThisApp.SupportAddress = Value
          End If
        End If

        MyNode = Settings.GetNodeValueByName(MyElement, ATTR_DisableWhenOptions)
        If MyNode IsNot Nothing Then
          Value = MyNode.InnerText
          If Value.Length > 0 Then
            Me._parent._DisableWhenOptions = PrideTor.Convert.StringToBool(Value)
          End If
        End If

        MyNode = Settings.GetNodeValueByName(MyElement, ATTR_DisablePromptOptions)
        If MyNode IsNot Nothing Then
          Value = MyNode.InnerText
          If Value.Length > 0 Then
            Me._parent._DisablePromptOptions = PrideTor.Convert.StringToBool(Value)
          End If
        End If

        MyNode = Settings.GetNodeValueByName(MyElement, ATTR_DisableNeverReplyOptions)
        If MyNode IsNot Nothing Then
          Value = MyNode.InnerText
          If Value.Length > 0 Then
            Me._parent._DisableNeverReplyOptions = PrideTor.Convert.StringToBool(Value)
          End If
        End If

        MyNode = Settings.GetNodeValueByName(MyElement, ATTR_DisableTurnOffBccOption)
        If MyNode IsNot Nothing Then
          Value = MyNode.InnerText
          If Value.Length > 0 Then
            Me._parent._DisableTurnOffBccOption = PrideTor.Convert.StringToBool(Value)
          End If
        End If

        MyNode = Settings.GetNodeValueByName(MyElement, ATTR_DisableBCCAddressOption)
        If MyNode IsNot Nothing Then
          Value = MyNode.InnerText
          If Value.Length > 0 Then
            Me._parent._DisableBCCAddressOption = PrideTor.Convert.StringToBool(Value)
          End If
        End If

        MyNode = Settings.GetNodeValueByName(MyElement, ATTR_DisableLicenseManagement)
        If MyNode IsNot Nothing Then
          Value = MyNode.InnerText
          If Value.Length > 0 Then
            Me._parent._DisableLicenseManagement = PrideTor.Convert.StringToBool(Value)
          End If
        End If

        ' Lookups inside a dialog start at that dialog's element, because names such as Title,
        ' Message and Buttons occur in both dialog blocks. Searched from the root they would match
        ' twice, and GetNodeValueByName would return Nothing.
        DlgElement = Settings.GetNodeValueByName(MyElement, ATTR_DlgAdrList)
        If DlgElement IsNot Nothing Then
          With Me._parent.ReplyDlgAdrList

            MyButtonList = .Buttons

            MyNode = Settings.GetNodeValueByName(DlgElement, ATTR_DlgTitle)
            If MyNode IsNot Nothing Then
              Value = MyNode.InnerText
              If Value.Length > 0 Then
                .PromptTitle = Value
              End If
            End If

            MyNode = Settings.GetNodeValueByName(DlgElement, ATTR_DlgMessage)
            If MyNode IsNot Nothing Then
              Value = MyNode.InnerText
              If Value.Length > 0 Then
                Value = Value.Replace(ControlChars.Lf, ControlChars.CrLf)
                .PromptMessage = Value
              End If
            End If

            MyNode = Settings.GetNodeValueByName(DlgElement, ATTR_BccMessage)
            If MyNode IsNot Nothing Then
              Value = MyNode.InnerText
              If Value.Length > 0 Then
                Value = Value.Replace(ControlChars.Lf, ControlChars.CrLf)
                .BCCMessage = Value
              End If
            End If

            ' In this version DisplayExtRecipsFirst lives inside the address-list dialog block,
            ' not at the root.
            MyNode = Settings.GetNodeValueByName(DlgElement, ATTR_DisplayExtRecipsFirst)
            If MyNode IsNot Nothing Then
              Value = MyNode.InnerText
              If Value.Length > 0 Then
                Me._parent._DisplayExtRecipsFirst = PrideTor.Convert.StringToBool(Value)
              End If
            End If

            ' DlgElement is reused for the Buttons child. Each Button child is matched by its
            ' lower-case name attribute, and names the list does not contain are skipped.
            DlgElement = Settings.GetNodeValueByName(DlgElement, ATTR_Buttons)
            If DlgElement IsNot Nothing Then
              MyList = DlgElement.ChildNodes
              For j = 0 To MyList.Count - 1
                ' Every child is cast to an element. Other node types, such as a comment, make the
                ' cast throw, which ends Load; Read logs the exception.
                MyNode = CType(MyList(j), System.Xml.XmlElement)
                MyButton = MyButtonList.Item(MyNode.GetAttribute("name"))
                ' The properties are applied first, and then SetOrder receives j + 1, the 1-based
                ' place of the element in the file. Skipped unknown entries still count: an
                ' unknown first entry gives the next button position 2.
                If MyButton IsNot Nothing Then
                  Me.SetButtonValues(MyButton, MyNode)
                  'reorder
                  MyButtonList.SetOrder(MyButton, j + 1)
                End If
              Next
            End If
          End With
        End If

        DlgElement = Settings.GetNodeValueByName(MyElement, ATTR_DlgSimple)
        If DlgElement IsNot Nothing Then
          With Me._parent.ReplyDlgSimple

            MyButtonList = .Buttons

            MyNode = Settings.GetNodeValueByName(DlgElement, ATTR_DlgTitle)
            If MyNode IsNot Nothing Then
              Value = MyNode.InnerText
              If Value.Length > 0 Then
                .PromptTitle = Value
              End If
            End If

            MyNode = Settings.GetNodeValueByName(DlgElement, ATTR_DlgMessage)
            If MyNode IsNot Nothing Then
              Value = MyNode.InnerText
              If Value.Length > 0 Then
                Value = Value.Replace(ControlChars.Lf, ControlChars.CrLf)
                .PromptMessage = Value
              End If
            End If

            MyNode = Settings.GetNodeValueByName(DlgElement, ATTR_BccMessage)
            If MyNode IsNot Nothing Then
              Value = MyNode.InnerText
              If Value.Length > 0 Then
                Value = Value.Replace(ControlChars.Lf, ControlChars.CrLf)
                .BCCMessage = Value
              End If
            End If

            DlgElement = Settings.GetNodeValueByName(DlgElement, ATTR_Buttons)
            If DlgElement IsNot Nothing Then
              MyList = DlgElement.ChildNodes
              For j = 0 To MyList.Count - 1
                MyNode = CType(MyList(j), System.Xml.XmlElement)
                MyButton = MyButtonList.Item(MyNode.GetAttribute("name"))
                If MyButton IsNot Nothing Then
                  Me.SetButtonValues(MyButton, MyNode)
                  'reorder
                  MyButtonList.SetOrder(MyButton, j + 1)
                End If
              Next
            End If
          End With
        End If

      End If
    End Sub

    ''' <summary>
    ''' Serialises one button as a Button element with a lower-case name attribute and Caption,
    ''' Display, IsDefault, ShowTooltip and Tooltip children. Caption and tooltip go into CDATA
    ''' sections, so '&amp;' and other markup characters are kept as typed. SetButtonValues reads
    ''' the same children back.
    ''' </summary>
    Private Function GetButtonValues(ByVal btn As ButtonList.Button, ByVal Doc As System.Xml.XmlDocument) As System.Xml.XmlElement
      Dim btnElement As System.Xml.XmlElement
      Dim btnAttribute As System.Xml.XmlAttribute
      Dim btnChild As System.Xml.XmlElement
      Dim btnCDataSection As System.Xml.XmlCDataSection

      btnElement = Doc.CreateElement(ATTR_Button)
      btnAttribute = Doc.CreateAttribute("name")
      btnAttribute.Value = btn.Name
      btnElement.Attributes.Append(btnAttribute)

      btnChild = Doc.CreateElement(ATTR_BtnCaption)
      btnCDataSection = Doc.CreateCDataSection(btn.Caption)
      btnChild.AppendChild(btnCDataSection)
      btnElement.AppendChild(btnChild)

      btnChild = Doc.CreateElement(ATTR_BtnDisplay)
      btnChild.InnerText = CType(PrideTor.Convert.Abs(btn.Display), String)
      btnElement.AppendChild(btnChild)

      btnChild = Doc.CreateElement(ATTR_BtnIsDefault)
      btnChild.InnerText = CType(PrideTor.Convert.Abs(btn.IsDefault), String)
      btnElement.AppendChild(btnChild)

      btnChild = Doc.CreateElement(ATTR_BtnShowTooltip)
      btnChild.InnerText = CType(PrideTor.Convert.Abs(btn.ShowTooltip), String)
      btnElement.AppendChild(btnChild)

      btnChild = Doc.CreateElement(ATTR_BtnTooltip)
      btnCDataSection = Doc.CreateCDataSection(btn.Tooltip)
      btnChild.AppendChild(btnCDataSection)
      btnElement.AppendChild(btnChild)

      Return btnElement
    End Function
    ''' <summary>
    ''' Counterpart of GetButtonValues. Each child overrides the button only when it is present once
    ''' with non-empty text, so a file can change a single property, for example only Display.
    ''' </summary>
    Private Sub SetButtonValues(ByVal cmdButton As ButtonList.Button, ByVal btnElement As System.Xml.XmlElement)
      Dim NodeValue As String = ""
      Dim MyValue As System.Xml.XmlElement

      MyValue = Settings.GetNodeValueByName(btnElement, ATTR_BtnCaption)
      If MyValue IsNot Nothing Then
        NodeValue = MyValue.InnerText
        If NodeValue.Length > 0 Then
          cmdButton.Caption = NodeValue
        End If
      End If

      MyValue = Settings.GetNodeValueByName(btnElement, ATTR_BtnDisplay)
      If MyValue IsNot Nothing Then
        NodeValue = MyValue.InnerText
        If NodeValue.Length > 0 Then
          cmdButton.Display = PrideTor.Convert.StringToBool(NodeValue)
        End If
      End If

      MyValue = Settings.GetNodeValueByName(btnElement, ATTR_BtnIsDefault)
      If MyValue IsNot Nothing Then
        NodeValue = MyValue.InnerText
        If NodeValue.Length > 0 Then
          cmdButton.IsDefault = PrideTor.Convert.StringToBool(NodeValue)
        End If
      End If

      MyValue = Settings.GetNodeValueByName(btnElement, ATTR_BtnShowTooltip)
      If MyValue IsNot Nothing Then
        NodeValue = MyValue.InnerText
        If NodeValue.Length > 0 Then
          cmdButton.ShowTooltip = PrideTor.Convert.StringToBool(NodeValue)
        End If
      End If

      MyValue = Settings.GetNodeValueByName(btnElement, ATTR_BtnTooltip)
      If MyValue IsNot Nothing Then
        NodeValue = MyValue.InnerText
        If NodeValue.Length > 0 Then
          cmdButton.Tooltip = NodeValue
        End If
      End If
    End Sub
    ''' <summary>
    ''' Builds a new document from the current state rather than editing the loaded one, so elements
    ''' the loaders do not know are not carried over. Booleans go through Convert.Abs and are read
    ''' back with Convert.StringToBool, and texts are stored as CDATA.
    ''' </summary>
    Friend Sub Write(ByVal FileName As String)
      Dim Doc As System.Xml.XmlDocument
      Dim cmd As ButtonList.Button
      Dim cmdTemp As ButtonList
      Dim DlgAdrList As DlgAdrList
      Dim DlgSimple As DlgSimple
      Dim ele As System.Xml.XmlElement
      Dim ele1 As System.Xml.XmlElement
      Dim ele2 As System.Xml.XmlElement
      Dim CDSection As System.Xml.XmlCDataSection
      Dim i As Integer
      Doc = New System.Xml.XmlDocument
      cmdTemp = Nothing
      cmd = Nothing

      ' The xml declaration is written as a processing instruction; it is a top-level node that
      ' GetRootChilds skips by name.
      Doc.AppendChild(Doc.CreateProcessingInstruction("xml", "version=""1.0"""))
      ele1 = Doc.CreateElement(Settings.ROOT_NAME)
      ' Always stamps CurrentVersion, which ReadSettings_Common uses on the next load to choose
      ' Version2.
      ele1.SetAttribute("version", CStr(Settings.CurrentVersion))
      ele1 = CType(Doc.AppendChild(ele1), System.Xml.XmlElement)
      With Me._parent

        ele2 = Doc.CreateElement(Settings.Version2.ATTR_DisplayAddressList)
        ele2.InnerText = CType(PrideTor.Convert.Abs(.DisplayAddressList), String)
        ele1.AppendChild(ele2)

        ele2 = Doc.CreateElement(Settings.Version2.ATTR_GroupAddresses)
        ele2.InnerText = CType(PrideTor.Convert.Abs(.GroupAddresses), String)
        ele1.AppendChild(ele2)

        ele2 = Doc.CreateElement(Settings.Version2.ATTR_PromptForAddressType)
        ele2.InnerText = CType(.PromptForAddressType, String)
        ele1.AppendChild(ele2)

        ele2 = Doc.CreateElement(Settings.Version2.ATTR_MaxRecipients)
        ele2.InnerText = CType(.MaxRecipients, String)
        ele1.AppendChild(ele2)

        ele2 = Doc.CreateElement(Settings.Version2.ATTR_PromptForBCC)
        ele2.InnerText = CType(PrideTor.Convert.Abs(.PromptForBCC), String)
        ele1.AppendChild(ele2)

        ele2 = Doc.CreateElement(Settings.Version2.ATTR_BCCSendAllowed)
        ele2.InnerText = CType(PrideTor.Convert.Abs(.BCCSendAllowed), String)
        ele1.AppendChild(ele2)

        ' Only ShowExplorerCommandbar is saved, under the name ShowRibbon; on load that value sets
        ' both command bar flags.
        ele2 = Doc.CreateElement(Settings.Version2.ATTR_ShowRibbon)
        ele2.InnerText = CType(PrideTor.Convert.Abs(.ShowExplorerCommandbar), String)
        ele1.AppendChild(ele2)

        ele2 = Doc.CreateElement(Settings.Version2.ATTR_SupportMailAddress)
        ' SupportAddress is taken from the application, so a value loaded from a file is written
        ' back even though Settings does not hold it itself.
        ele2.InnerText = ThisApp.SupportAddress
        ele1.AppendChild(ele2)

        ele2 = Doc.CreateElement(Settings.Version2.ATTR_DisableWhenOptions)
        ele2.InnerText = CType(PrideTor.Convert.Abs(.DisableWhenOptions), String)
        ele1.AppendChild(ele2)

        ele2 = Doc.CreateElement(Settings.Version2.ATTR_DisablePromptOptions)
        ele2.InnerText = CType(PrideTor.Convert.Abs(.DisablePromptOptions), String)
        ele1.AppendChild(ele2)

        ele2 = Doc.CreateElement(Settings.Version2.ATTR_DisableNeverReplyOptions)
        ele2.InnerText = CType(PrideTor.Convert.Abs(.DisableNeverReplyOptions), String)
        ele1.AppendChild(ele2)

        ele2 = Doc.CreateElement(Settings.Version2.ATTR_DisableTurnOffBccOption)
        ele2.InnerText = CType(PrideTor.Convert.Abs(.DisableTurnOffBccOption), String)
        ele1.AppendChild(ele2)

        ele2 = Doc.CreateElement(Settings.Version2.ATTR_DisableBCCAddressOption)
        ele2.InnerText = CType(PrideTor.Convert.Abs(.DisableBCCAddressOption), String)
        ele1.AppendChild(ele2)

        ele2 = Doc.CreateElement(Settings.Version2.ATTR_DisableLicenseManagement)
        ele2.InnerText = CType(PrideTor.Convert.Abs(.DisableLicenseManagement), String)
        ele1.AppendChild(ele2)

        DlgAdrList = Me._parent.ReplyDlgAdrList
        With DlgAdrList
          cmdTemp = .Buttons
          ele2 = Doc.CreateElement(Settings.Version2.ATTR_DlgAdrList)

          ele = Doc.CreateElement(Settings.Version2.ATTR_DlgTitle)
          CDSection = Doc.CreateCDataSection(.PromptTitle)
          ele.AppendChild(CDSection)
          ele2.AppendChild(ele)

          ele = Doc.CreateElement(Settings.Version2.ATTR_DlgMessage)
          CDSection = Doc.CreateCDataSection(.PromptMessage)
          ele.AppendChild(CDSection)
          ele2.AppendChild(ele)

          ele = Doc.CreateElement(Settings.Version2.ATTR_BccMessage)
          CDSection = Doc.CreateCDataSection(.BCCMessage)
          ele.AppendChild(CDSection)
          ele2.AppendChild(ele)

          ele = Doc.CreateElement(Settings.Version2.ATTR_DisplayExtRecipsFirst)
          ele.InnerText = CType(PrideTor.Convert.Abs(Me._parent.DisplayExtRecipsFirst), String)
          ele2.AppendChild(ele)

          ele = Doc.CreateElement(Settings.Version2.ATTR_Buttons)
          ' Buttons are written in their current list order, starting at index 1. Load turns this
          ' order back into positions through SetOrder.
          For i = 1 To cmdTemp.Count
            cmd = cmdTemp.Item(i)
            ele.AppendChild(GetButtonValues(cmd, Doc))
          Next
          ele2.AppendChild(ele)

          ele1.AppendChild(ele2)
        End With

        DlgSimple = Me._parent.ReplyDlgSimple
        With DlgSimple
          cmdTemp = .Buttons
          ele2 = Doc.CreateElement(Settings.Version2.ATTR_DlgSimple)

          ele = Doc.CreateElement(Settings.Version2.ATTR_DlgTitle)
          CDSection = Doc.CreateCDataSection(.PromptTitle)
          ele.AppendChild(CDSection)
          ele2.AppendChild(ele)

          ele = Doc.CreateElement(Settings.Version2.ATTR_DlgMessage)
          CDSection = Doc.CreateCDataSection(.PromptMessage)
          ele.AppendChild(CDSection)
          ele2.AppendChild(ele)

          ele = Doc.CreateElement(Settings.Version2.ATTR_BccMessage)
          CDSection = Doc.CreateCDataSection(.BCCMessage)
          ele.AppendChild(CDSection)
          ele2.AppendChild(ele)

          ele = Doc.CreateElement(Settings.Version2.ATTR_Buttons)
          For i = 1 To cmdTemp.Count
            cmd = cmdTemp.Item(i)
            ele.AppendChild(GetButtonValues(cmd, Doc))
          Next
          ele2.AppendChild(ele)

          ele1.AppendChild(ele2)
        End With
      End With
      ' Overwrites any existing file at FileName with the new document.
      Doc.Save(FileName)
    End Sub

    Public Sub New(ByVal parent As Settings)
      MyBase.New()
      Me._parent = parent
    End Sub
  End Class
#End Region
End Class
