' Holds the add-in's identity constants and the shared Settings and Application objects. Init
' creates those objects and Release tears them down. Read Settings and Application only between
' Init and Release; before Init and after Release both return Nothing. GetResource is a small
' localized string table keyed the same way as the menu's. The Explorer and Inspector classes wrap
' Outlook windows: Explorer keeps the application's ClickHandler in step with window activation
' and selection, and Inspector owns and disposes the item it was given.
#Region "Imports"

Imports System
Imports Microsoft.Office.Core
Imports ReplyAll.PrideTor

#End Region

Partial Friend Class ThisApp

    Friend Shared ReadOnly DisplayName As String = "ReplyAll"
    Friend Shared ReadOnly DisplayNamePrideTor As String = "PrideTor ReplyAll"
    Friend Shared ReadOnly ProjectId As String = "2008104"

    Friend Shared ReadOnly Homepage As String = "http://www.vendor-site.example/"
    Friend Shared ReadOnly WebShop As String = "http://www.vendor-site.example/products/replyall"
    Private Shared _SupportAddress As String = "support@vendor-site.example"
    Friend Shared Property SupportAddress() As String
        Get
            Return _SupportAddress
        End Get
        Set(value As String)
            ' The setter ignores an empty string, leaving the previous address in place. Any
            ' nonzero length converts to True and is assigned.
            If value.Length Then
                _SupportAddress = value
            End If
        End Set
    End Property

    Friend Shared ReadOnly IsRedemptionStandAlone As Boolean = False

    Friend Shared ReadOnly UseInspector As Boolean = False
    Friend Shared ReadOnly CallTrace As Boolean = False
    Friend Shared ReadOnly AsyncStartupDelay As Integer = 0

#Region "Public Methods"

    ''' <summary>
    ''' Both fields stay Nothing until Init and return to Nothing in Release.
    ''' </summary>
    Private Shared _Settings As Settings = Nothing
    Private Shared _Application As Application = Nothing
    '//----------------------------------------------------------------------------------------------------
    Friend Shared Sub Init()
        ' Settings are created before Application, so while Application is being constructed
        ' ThisApp.Settings already returns an object.
        _Settings = New Settings()
        _Application = New Application()
    End Sub

    Friend Shared Sub Release()
        ' Each object is torn down in its own Try, so a failure writing settings is logged and
        ' still lets Application release. The Finally blocks clear the fields in every case, so a
        ' second Release finds Nothing and does nothing.
        Try
            If Not _Settings Is Nothing Then
                _Settings.Write()
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        Finally
            _Settings = Nothing
        End Try
        Try
            If Not _Application Is Nothing Then
                _Application.Release()
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        Finally
            _Application = Nothing
        End Try
    End Sub

    Friend Shared ReadOnly Property AppError(Optional ByVal throwEx As Boolean = False) As Boolean
        Get
            Dim Locked As Boolean = False
            Dim AppName As String = ""
            Try
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
            ' When Locked is set, throwEx chooses between raising AppVersionLockedException with
            ' AppName and returning True.
            If Locked Then
                If throwEx Then
                    Throw New Exceptions.AppVersionLockedException(AppName)
                End If
            End If
            Return Locked
        End Get
    End Property

    Friend Shared Function GetResource(ByVal Tag As Integer) As String
        Dim nId As Integer = 0
        Dim sRes As String = ""
        If Not Tag = 0 Then
            ' This uses the same offset scheme as Menu.GetResource. For example, tag 2002 with
            ' offset 10000 gives 12002, the English reply-all confirmation prompt. Only tags 2000,
            ' 2002 and 2004 have text; any other tag returns an empty string.
            nId = Tag + Language.Offset
            Select Case nId
                'German
                Case 2000 : sRes = "PrideTor - ReplyAll"
                Case 2002 : sRes = "Sind Sie sicher, dass Sie allen antworten wollen?"
                Case 2004 : sRes = "Achtung: Sie sind ein versteckter Empfänger!"
                'English
                Case 12000 : sRes = "PrideTor - ReplyAll"
                Case 12002 : sRes = "Are you sure you want to reply all?"
                Case 12004 : sRes = "Attention: You are a hidden recipient!"
            End Select
        End If
        Return sRes
    End Function


#End Region

#Region "Properties"

    Friend Shared ReadOnly Property Settings() As Settings
        Get
            Return _Settings
        End Get
    End Property

    Friend Shared ReadOnly Property Application() As Application
        Get
            Return _Application
        End Get
    End Property

#End Region

    '//----------------------------------------------------------------------------------------------------
    Friend Class StartupHandler
        Friend Event CompleteStartup()
    End Class

    ''' <summary>
    ''' Wraps an Outlook explorer. It is declared WithEvents so that SelectionChange can update the
    ''' click handler.
    ''' </summary>
    Friend Class Explorer
        Implements IOutlookWindow
        Private WithEvents _MsExplorer As Microsoft.Office.Interop.Outlook.Explorer
        Private _VbExplorer As PrideTorOutlook.Explorer
        ''' <summary>
        ''' Passing True refreshes only the first selected item. Passing False also rewires the
        ''' reply button on hosts below version 14, handing over the explorer's CommandBars, or
        ''' Nothing when there is no explorer.
        ''' </summary>
        Private Sub UpdateClickHandler(ByVal CurrentItemOnly As Boolean)
            Dim hnd As ClickHandler = ThisApp.Application.ClickHandler

            If CurrentItemOnly Then
            Else

                If PrideTor.Outlook.Version < 14 Then
                    Dim cBars As Microsoft.Office.Core.CommandBars = Nothing
                    If Not _MsExplorer Is Nothing Then
                        cBars = _MsExplorer.CommandBars
                    End If

                    hnd.SetReplyButton(cBars)
                End If

            End If

            hnd.SetFirstSelected(_MsExplorer)

        End Sub
        ''' <summary>
        ''' This runs from an Outlook event, so exceptions are logged rather than rethrown into the
        ''' host.
        ''' </summary>
        Private Sub MsExplorer_SelectionChange() Handles _MsExplorer.SelectionChange
            Try
                UpdateClickHandler(True)
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        Friend Sub New(ByVal VBExplorer As PrideTorOutlook.Explorer)

            ' The window binding and the handler update are in separate Try blocks, so the update
            ' is still attempted when binding fails. The constructor skips the update when
            ' AppError reports a lock.
            Try
                _MsExplorer = VBExplorer.MsExplorer
                _VbExplorer = VBExplorer
                InvalidateControls()
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try

            Try
                If Not ThisApp.AppError Then
                    UpdateClickHandler(False)
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try

        End Sub
        ''' <summary>
        ''' Unlike the constructor, activation rewires the handler every time without consulting
        ''' AppError.
        ''' </summary>
        Friend Sub Activate(ByVal FirstActivation As Boolean)

            Try
                InvalidateControls()

                Try
                    UpdateClickHandler(False)
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                End Try

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try

        End Sub
        Friend Sub Deactivate()

            Try
            Catch ex As Exception
            End Try

        End Sub
        Friend Sub Close()

            Try
                ' Assigning Nothing to the WithEvents field also detaches the SelectionChange
                ' handler. After Close, the IOutlookWindow properties have no parent to read and
                ' fail.
                _MsExplorer = Nothing
                _VbExplorer = Nothing
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try

        End Sub
        Private Sub InvalidateControls()
        End Sub
        Friend Function Parent() As PrideTorOutlook.Explorer
            Return _VbExplorer
        End Function
        Public ReadOnly Property Caption As String Implements IOutlookWindow.Caption
            Get
                ' Each IOutlookWindow member delegates to the wrapped window through the interface
                ' cast, except IsInspector, which is fixed.
                Return CType(Parent(), IOutlookWindow).Caption
            End Get
        End Property
        Public ReadOnly Property IsInspector As Boolean Implements IOutlookWindow.IsInspector
            Get
                Return False
            End Get
        End Property
        Public ReadOnly Property MsgClass As String Implements IOutlookWindow.MsgClass
            Get
                Return CType(Parent(), IOutlookWindow).MsgClass
            End Get
        End Property
        Public ReadOnly Property MsWindow As Object Implements IOutlookWindow.MsWindow
            Get
                Return CType(Parent(), IOutlookWindow).MsWindow
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Wraps an Outlook inspector together with the item it shows, and owns that item.
    ''' </summary>
    Friend Class Inspector
        Implements IOutlookWindow
        Private WithEvents _MsInspector As Microsoft.Office.Interop.Outlook.Inspector
        Private _VBInspector As PrideTorOutlook.Inspector
        Private _Item As PrideTor.IOutlookItem
        Friend Shared Function CreateChild(ByVal obj As Object, ByVal key As String) As IOutlookItem

            If obj Is Nothing Then
                Return Nothing
            End If

            Return Nothing

        End Function
        Friend Sub New(ByVal VBInspector As PrideTorOutlook.Inspector, ByVal CurrItem As PrideTor.IOutlookItem)

            Try
                _MsInspector = VBInspector.MsInspector
                _VBInspector = VBInspector
                _Item = CurrItem
                InvalidateControls()
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try

        End Sub
        Friend Sub Activate(ByVal FirstActivation As Boolean)
            Try
                InvalidateControls()
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        Friend Sub Deactivate()
        End Sub
        Friend Sub Close()
            Try
                ' After a successful Close, the item has been disposed and cleared, so a repeated
                ' Close skips disposal. The item must implement IDisposable.
                If Not _Item Is Nothing Then
                    CType(_Item, IDisposable).Dispose()
                    _Item = Nothing
                End If
                _MsInspector = Nothing
                _VBInspector = Nothing
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        Private Sub InvalidateControls()
        End Sub
        Friend Function Parent() As PrideTorOutlook.Inspector
            Return _VBInspector
        End Function

        Public ReadOnly Property Caption As String Implements IOutlookWindow.Caption
            Get
                Return CType(Parent(), IOutlookWindow).Caption
            End Get
        End Property

        Public ReadOnly Property IsInspector As Boolean Implements IOutlookWindow.IsInspector
            Get
                ' This is fixed at True, matching Explorer's fixed False, so callers can tell the
                ' two window kinds apart.
                Return True
            End Get
        End Property

        Public ReadOnly Property MsgClass As String Implements IOutlookWindow.MsgClass
            Get
                Return CType(Parent(), IOutlookWindow).MsgClass
            End Get
        End Property

        Public ReadOnly Property MsWindow As Object Implements IOutlookWindow.MsWindow
            Get
                Return CType(Parent(), IOutlookWindow).MsWindow
            End Get
        End Property
    End Class

End Class
