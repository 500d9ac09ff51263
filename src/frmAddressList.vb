' Shows an address list in a one-column grid so the user can add, delete and save entries. Display
' must run first: it stores the list in _AddressList, sets the control descriptions, fills and
' sorts the grid, and opens the form modally. cmdApply_Click splits typed text into addresses,
' checks each with the application and adds the new ones through addItem. Delete removes the
' selected rows, either from the button or from the Delete key. cmdOK_Click rebuilds the stored
' list from the grid and saves it with the settings method for its type.
#Region "Imports"
Imports System.Runtime.InteropServices
Imports ReplyAll.PrideTor
Imports ReplyAll.PrideTor.Language
Imports ReplyAll.PrideTorFlexGrid
Imports ReplyAll.PrideTor.ControlsTT
Imports System.Resources
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid.Classic
#End Region

Friend Class frmAddressList
    Implements IControlResource

#Region "Fields"
    Private _owner As IWin32Window = Nothing
    Private _parent As Object = Nothing
    ''' <summary>
    ''' Set to True in Dialog_Load and back to False in Dialog_FormClosed, so IsLoaded reports
    ''' whether the form is currently open.
    ''' </summary>
    Private _isLoaded As Boolean = False
    Private _ignoreEvent As Boolean = False
    ''' <summary>
    ''' The list passed to Display. cmdOK_Click later clears and refills this same object in place.
    ''' </summary>
    Private _AddressList As AddressList = Nothing
#End Region

#Region "Methods"
    Friend Sub Display(ByVal AddressList As AddressList, Optional ByVal parent As Object = Nothing, Optional ByVal owner As IWin32Window = Nothing)

        Dim gd As New GridDraw()

        _owner = owner
        _parent = parent
        _AddressList = AddressList

        ' The grid starts with a single column and one fixed header row with no data rows. The
        ' rows for the list entries are added further down.
        fg.Cols = 1
        fg.FixedCols = 0

        fg.Rows = 1
        fg.FixedRows = 1
        '************************************************************
        ' WriteControlDescriptions
        '************************************************************
        Tag = New ControlDescription(2000)
        cmdOK.Tag = New ControlDescription(2001)
        cmdCancel.Tag = New ControlDescription(2002)
        ' The label text depends on the list type. A BCC list uses description 2007 and a
        ' blacklist uses 2004. Any other type uses 2009, the internal-domain text.
        Select Case AddressList.Type
            Case AddressListEnum.BccList
                lbl.Tag = New ControlDescription(2007)
            Case AddressListEnum.Blacklist
                lbl.Tag = New ControlDescription(2004)
            Case Else
                lbl.Tag = New ControlDescription(2009)
        End Select
        cmdApply.Tag = New ControlDescription(2005)
        cmdDelete.Tag = New ControlDescription(2003)
        ' Column 0 of the grid gets description 2006 as its header caption.
        fg.Tag = New GridColDescription(0, 2006)
        '************************************************************
        ' Labels editieren.
        '************************************************************
        LabelControls(Me, New ToolTip())
        '************************************************************
        ' 1. PrideTorFlexGrid.GridDraw.TurnOff
        ' 2. PrideTorFlexGrid.SetDefaultValues
        ' 3. Eigenschaften, die als Merge-Modul vorliegen.
        ' 4. lokal ausgelöste Initialisierung
        ' 5. PrideTorFlexGrid.GridDraw.TurnOn
        '************************************************************
        gd.TurnOff(fg)
        ' The defaults are applied while drawing is off, before the local settings below,
        ' following the order listed in the comment above.
        SetDefaultValues(fg)
        '************************************************************
        ' Settings
        '************************************************************
        fg.WordWrap = True
        fg.Ellipsis = EllipsisSettings.flexEllipsisPath
        fg.ExtendLastCol = True
        fg.Editable = EditableSettings.flexEDNone
        fg.TabBehavior = TabBehaviorSettings.flexTabCells
        fg.GridLines = GridStyleSettings.flexGridNone
        '************************************************************
        ' Display
        '************************************************************
        Dim row As Integer
        Dim i As Integer
        Dim MaxKey As Integer

        ' Plain items and substring items share the column. For example, 3 items and 2 substring
        ' items raise fg.Rows from 1 to 6, filling rows 1 to 3 and then 4 to 5.
        MaxKey = AddressList.Count + AddressList.CountSubstring
        fg.Rows += MaxKey
        ' Starts at the last fixed row so that the first increment lands on the first data row.
        ' Both list accessors are indexed from 1.
        row = fg.FixedRows - 1
        For i = 1 To AddressList.Count
            row += 1
            fg.TextMatrix(row, 0) = AddressList.Item(i)
        Next
        For i = 1 To AddressList.CountSubstring
            row += 1
            fg.TextMatrix(row, 0) = AddressList.ItemSubstring(i)
        Next
        '******************************************************
        ' Sort by first column
        '******************************************************
        If fg.Rows <> fg.FixedRows Then
            fg.Col = 0
            fg.Sort = SortSettings.flexSortGenericAscending
            If fg.Rows > fg.FixedRows Then
                fg.Row = fg.FixedRows
                fg.ShowCell(fg.FixedRows, 0)
            End If
        End If

        ' Drawing is turned back on only after filling and sorting, so the grid is redrawn once.
        gd.TurnOn()
        '************************************************************
        ' Select first row
        '************************************************************
        If fg.Rows > fg.FixedRows Then
            fg.Select(fg.FixedRows, 0)
        End If
        ' OK is the Enter key action while the text box is empty. txtAddresses_TextChanged
        ' switches this to Apply once text is typed.
        AcceptButton = cmdOK
        EnableControls()
        ' Shown modally, so Display returns only after the form has closed.
        ShowDialog(owner)

    End Sub
    '*********************************************************
    ' addItem
    '*********************************************************
    Private Sub addItem(ByVal adr As String)

        Try
            Dim row As Integer
            Dim r As C1.Win.C1FlexGrid.Row
            ' Looks for the text in column 0. A result of -1 means it is absent, so a duplicate is
            ' silently skipped instead of added twice.
            row = fg.FindRow(adr, 0, 0, False)
            If row = -1 Then
                r = fg.AddItem(adr)
                ' The newly added row becomes the selection.
                fg.Select(r.Index, 0, True)
            End If

        Catch ex As Exception
            Log.WriteMsg(ex)
        End Try
    End Sub
    '*********************************************************
    ' Delete
    '*********************************************************
    Private Sub Delete()

        Dim gd As New GridDraw()

        Try
            Dim c As New Collection
            Dim row As Integer
            Dim RowKey As String = ""
            Dim r As Integer
            '******************************************************
            ' Einträge löschen
            '******************************************************
            gd.TurnOff(fg)
            ' The texts are copied out first because removing rows while walking SelectedRow would
            ' shift the selection indices. Each text is then located again and removed.
            For r = 0 To fg.SelectedRows - 1
                c.Add(fg.TextMatrix(fg.SelectedRow(r), 0))
            Next
            For r = 1 To c.Count
                RowKey = c(r)
                row = fg.FindRow(RowKey, 0, 0, False)
                If row > -1 Then
                    fg.RemoveItem(row)
                End If
            Next
            ' After removal the first data row is selected again, if one is left, and the buttons
            ' are re-evaluated.
            If fg.Rows > fg.FixedRows Then
                fg.Select(fg.FixedRows, 0)
            End If
            EnableControls()

        Finally
            ' There is no Catch here, so errors reach cmdDelete_Click or fg_KeyDown, which log
            ' them and show the message. The Finally still resumes drawing.
            If Not gd Is Nothing Then
                gd.TurnOn()
            End If
        End Try

    End Sub
    '*********************************************************
    '*********************************************************
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Try
            Me.Cursor = Cursors.WaitCursor
            Dim AddressList As AddressList = _AddressList
            Dim set1 As Settings = ThisApp.Settings
            Dim c As String = ""
            Dim i As Integer

            ' The list is emptied and rebuilt from the grid rows in their current order. This
            ' covers sorted rows as well as rows added later at the end. Entries that Display read
            ' through ItemSubstring are written back with Append like all the others.
            AddressList.Clear()
            With fg
                For i = .FixedRows To .Rows - 1
                    c = .TextMatrix(i, 0)
                    If Not AddressList.Item(c) Then
                        AddressList.Append(c)
                    End If
                Next
            End With

            ' The save method follows the same type mapping as the label choice in Display.
            Select Case AddressList.Type
                Case AddressListEnum.BccList
                    set1.SaveBccList()
                Case AddressListEnum.Blacklist
                    set1.SaveBlackList()
                Case Else
                    set1.SaveMyDomainList()
            End Select
            Me.Cursor = Cursors.Default

        Catch ex As Exception
            Log.WriteMsg(ex)
            Me.Cursor = Cursors.Default
            ' Shows Err.Description, the Visual Basic error object's text, rather than ex.Message.
            MsgBox(Err.Description, MsgBoxStyle.Information)
        End Try

    End Sub
    '*********************************************************
    ' Properties
    '*********************************************************
    Friend ReadOnly Property IsLoaded() As Boolean
        Get
            Return _isLoaded
        End Get
    End Property

    Friend ReadOnly Property MyParent() As Object
        Get
            Return _parent
        End Get
    End Property
    '*********************************************************
    '*********************************************************
    Private Sub EnableControls(Optional ByVal disableAll As Boolean = Nothing)

        ' A Boolean set to Nothing is False, so Apply stays disabled unless every test below
        ' passes.
        Dim b As Boolean = Nothing

        Try
            Dim address As String = txtAddresses.Text
            Dim pos As Integer

            pos = address.IndexOf("@")
            If pos > -1 Then
                Dim dotPos As Integer = address.IndexOf(".", pos + 1)
                If dotPos > pos + 2 Then
                    If address.Length > dotPos + 2 Then
                        b = True
                    End If
                End If
            End If
            cmdApply.Enabled = b
            ' Delete is available only while at least one grid row is selected.
            cmdDelete.Enabled = (fg.SelectedRows > 0)

        Catch
        End Try
    End Sub
    '*********************************************************
    ' Load
    '*********************************************************
    Private Sub Dialog_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        _isLoaded = False

    End Sub
    '*********************************************************
    '*********************************************************
    Private Sub Dialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        _isLoaded = True

    End Sub
    '*********************************************************
    ' Resource
    '*********************************************************
    Public ReadOnly Property Formular() As System.Windows.Forms.Form Implements IControlResource.Formular
        Get
            Return Me
        End Get
    End Property

    Public Function GetResource(ByVal Tag As Integer) As String Implements IControlResource.GetResource
        Dim key As Integer
        Dim c As String = ""

        ' An Integer used as a condition is True when it is nonzero. Tag 0, and any key not
        ' listed, returns an empty string.
        If Tag Then
            ' Offset comes from the imported modules. The keys match one of two sets: 2000 to 2009
            ' return German text and 12000 to 12009 return English text.
            key = Tag + Offset
            Select Case key
                Case 2000
                    c = " Adressen bearbeiten"
                Case 2001
                    c = "&OK"
                Case 2002
                    c = "Abbrechen"
                Case 2003
                    c = "&Löschen"
                Case 2004
                    c = "An &folgende Adressen oder Domains nie eine Antwort senden:" & vbCrLf & _
                        "('meier@domain.de' oder '@domain.de')"
                Case 2005
                    c = "&Hinzufügen"
                Case 2006
                    c = "Adresse"
                Case 2007
                    c = "Als BCC behandeln, wenn die Email an keine der &folgenden Adressen oder Domains offiziell gesendet wurde:" & vbCrLf & _
                        "('meier@domain.de' oder '@domain.de')"
                ' Text 2008 is shown by txtAddresses_KeyPress when a '%' or '*' is typed.
                Case 2008
                    c = "Bitte geben Sie entweder eine Emailadresse oder nur die Domain ein."
                Case 2009
                    c = "Neben allen Exchange-Adressen (x400, x500 etc.) auch &folgende Domains als interne Adressen behandeln:"

                Case 12000
                    c = " Edit Addresses"
                Case 12001
                    c = "&OK"
                Case 12002
                    c = "Cancel"
                Case 12003
                    c = "&Delete"
                Case 12004
                    c = "&Never send a reply to the following addresses:" & vbCrLf & _
                        "('doe@domain.com' or '@domain.com')"
                Case 12005
                    c = "&Add"
                Case 12006
                    c = "Address"
                Case 12007
                    c = "Treat as BCC if the e-mail was not officially sent to one of the following addresses or domains:" & vbCrLf & _
                        "('doe@domain.com' or '@domain.com')"
                Case 12008
                    c = "Either enter an email address or just the domain."
                Case 12009
                    c = "Additionally to Exchange addresses (x400, x500, etc.) also treat these domains like internal addresses:"
            End Select
        End If
        Return c

    End Function

    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click

        Dim gd As New GridDraw()

        Try
            Dim s As String = ""
            Dim address As String = ""
            Dim i As Integer
            Dim pA As String()
            Dim app As Application

            Try
                app = ThisApp.Application
                s = txtAddresses.Text
                ' Semicolons are turned into commas so that either character separates several
                ' addresses in one entry.
                s = s.Replace(";", ",")
                pA = s.Split(","c)

                gd.TurnOff(fg)
                For i = 0 To pA.Length - 1
                    ' Each piece is checked by the application. Pieces that come back empty are
                    ' dropped, and addItem skips any that are already in the grid.
                    address = app.ValidateAddress(pA(i))
                    If address.Length > 0 Then
                        addItem(address)
                    End If
                Next

                ' Clearing the text triggers txtAddresses_TextChanged, which disables Apply and
                ' makes OK the Enter key action again.
                txtAddresses.Text = ""
                EnableControls()
                txtAddresses.Focus()

            Catch ex As Exception
                Log.WriteMsg(ex)
                MsgBox(ex.Message, MsgBoxStyle.Information)
            End Try

        Finally
            ' The outer Finally turns drawing back on even when the inner Catch has handled an
            ' error.
            If Not gd Is Nothing Then
                gd.TurnOn()
            End If
        End Try

    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click

        Try
            Delete()
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub fg_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles fg.KeyDown

        Try
            Select Case e.KeyCode
                Case System.Windows.Forms.Keys.Delete
                    ' The Delete key in the grid acts the same as the Delete button.
                    Delete()
            End Select
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

    End Sub

    Private Sub fg_RowColChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles fg.RowColChange

        Try
            ' A change of current cell re-checks whether Delete should be enabled, based on the
            ' selection.
            EnableControls()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub txtAddresses_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAddresses.KeyPress

        Try
            Select Case e.KeyChar
                ' Wildcard characters are rejected: a message appears and setting e.Handled keeps
                ' the character out of the text box.
                Case "%"c, "*"c
                    MsgBox(GetResource(2008), MsgBoxStyle.Information)
                    e.Handled = True
            End Select
        Catch ex As Exception

        End Try

    End Sub

    Private Sub txtAddresses_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAddresses.TextChanged

        Try
            EnableControls()
            ' While text is present, Enter adds the addresses through Apply. An empty box lets
            ' Enter confirm the dialog with OK.
            If txtAddresses.Text.Length > 0 Then
                AcceptButton = cmdApply
            Else
                AcceptButton = cmdOK
            End If

        Catch ex As Exception

        End Try

    End Sub
#End Region

End Class
