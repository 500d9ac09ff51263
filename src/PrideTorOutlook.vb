' Tracks Outlook's explorer and inspector windows for an add-in. Application runs startup and
' shutdown: it checks the stored version, then wraps every open Outlook window. Explorers and
' Inspectors each keep a keyed collection of Explorer or Inspector wrappers and add new ones when
' Outlook raises NewExplorer or NewInspector. Each wrapper adds itself to ActiveWindow when it is
' built and again on every Activate event, and removes itself when disposed, so ActiveWindow
' always ends with the window most recently activated. Closing the last explorer calls
' Application.Release, which disposes every wrapper before it clears the shared Outlook session
' references.
Option Explicit On

Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Office = Microsoft.Office.Core
Imports ReplyAll.PrideTorMenu
Imports Extensibility
Imports C1.Win.C1FlexGrid
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.ComponentModel


''' <summary>
''' Office class for prideTor v3.x.x.x
''' </summary>
''' <remarks></remarks>
Friend Class PrideTorOutlook
    Friend Shared g_CmdBarCounter As Integer
    ''' <summary>
    ''' Set by Application.Release and reset by Application.Startup; while it is True, further
    ''' Release calls return at once, so teardown runs only once per session.
    ''' </summary>
    Friend Shared UnloadingAddin As Boolean

    ''' <summary>
    ''' Builds window keys "1", "2", "3" and so on from one static counter. Explorers and inspectors
    ''' draw from this same counter, so their keys never collide; that matters because ActiveWindow
    ''' stores both kinds in one collection keyed by this value.
    ''' </summary>
    Friend Shared Function GetNextKey() As String
        Static KeyCounter As Integer
        KeyCounter += 1
        Return KeyCounter.ToString
    End Function

#Region "class Application"

    ''' <summary>
    ''' Class for applicationstartup
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class Application
        ''' <summary>
        ''' Requests if the addin has been installed for the first time. (Registry)
        ''' </summary>
        ''' <remarks> After comparing the version- that is stored in the the registry - with the current version.</remarks>
        Friend Shared ReadOnly Property VersionFirstStart As Boolean
            Get
                ' Holds only what CheckFirstStart computed; it stays False until CheckFirstStart
                ' has run.
                Return _VersionFirstStart
            End Get
        End Property
        ''' <summary>
        ''' Written only in the Finally block of CheckFirstStart, so it is assigned even when the
        ''' check fails part way.
        ''' </summary>
        Private Shared _VersionFirstStart As Boolean

        ''' <summary>
        ''' Requests if a downgrade is detected
        ''' </summary>
        ''' <remarks></remarks>
        Friend Shared ReadOnly Property VersionDowngraded As Boolean
            Get
                Return _VersionDowngraded
            End Get
        End Property
        Private Shared _VersionDowngraded As Boolean

        ''' <summary>
        ''' Requests which version, processes the registry
        ''' </summary>
        ''' <remarks></remarks>
        Friend Shared ReadOnly Property PreviousVersion As String
            Get
                ' Stays Nothing when the registry has no stored "Version" value, which is the case
                ' on a first install.
                Return _PreviousVersion
            End Get
        End Property
        Private Shared _PreviousVersion As String
        ''' <summary>
        ''' WithEvents lets CompleteStartup subscribe through its Handles clause; assigning Nothing
        ''' to this field later removes that subscription.
        ''' </summary>
        Private Shared WithEvents StartupHandler As ThisApp.StartupHandler = Nothing
        Private Shared _WaitForCTPFactoryInst As Integer

        ''' <summary>
        ''' Initialisation of the application.
        ''' </summary>
        ''' <param name="Host">Host "Outlook.Application" </param>
        ''' <remarks></remarks>
        Friend Shared Sub Init(ByVal Host As Outlook.Application)
            ' Must run before Startup, because CompleteStartup reads MsOutlook to reach the
            ' explorers, inspectors and active window.
            PrideTor.Outlook.MsOutlook = Host
            ' Dimdo shares the same MAPI namespace object, so both helpers work on one session
            ' until Release clears them.
            PrideTor.Outlook.MsSession = Host.GetNamespace("mapi")
            PrideTor.Dimdo.MsSession = PrideTor.Outlook.MsSession

        End Sub

        ''' <summary>
        ''' Starts (intialisation)
        ''' </summary>
        ''' <remarks></remarks>
        Friend Shared Sub Startup()
            UnloadingAddin = False
            ' A positive delay hands the work to StartupHandler, which later raises
            ' CompleteStartup; with no delay the remaining startup runs at once on this call.
            If ThisApp.AsyncStartupDelay > 0 Then
                StartupHandler = New ThisApp.StartupHandler
            Else
                CompleteStartup()
            End If
        End Sub

        ''' <summary>
        ''' Starts completet (intialisation)
        ''' </summary>
        ''' <remarks></remarks>
        Private Shared Sub CompleteStartup() Handles StartupHandler.CompleteStartup
            ' Clearing the field drops the handler and ends its event subscription, so
            ' CompleteStartup runs no more than once per handler.
            StartupHandler = Nothing
            Dim MsOutlook As Outlook.Application

            ' Each phase has its own Try, so a failed license check or settings read is only
            ' logged and the later phases still run.
            Try
                ' Runs before the license code so that VersionFirstStart and VersionDowngraded are
                ' already set when the license and app code read them.
                CheckFirstStart()

                If PrideTorLicense.License.AppFirstInstalled Is Nothing Then
                    PrideTorLicense.License.Init()
                End If

                PrideTorLicense.License.Verify(False, False, True)
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
            Try
                ThisApp.Init()
                With ThisApp.Settings
                    .Read()
                End With

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
            Try
                ' Runs before any window wrapper exists; InitAfterOutlookWindows below runs only
                ' after explorers and inspectors have been wrapped.
                ThisApp.Application.InitBeforeOutlookWindows()
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
            MsOutlook = PrideTor.Outlook.MsOutlook
            ' This call has no Try, so an exception here ends CompleteStartup before the
            ' inspectors are wrapped.
            PrideTorOutlook.Explorers.Init(MsOutlook.Explorers)

            ' When inspectors are not used, Inspectors.Init is never called and its collection
            ' stays Nothing; Inspectors.Release allows for that.
            If ThisApp.UseInspector Then
                PrideTorOutlook.Inspectors.Init(MsOutlook.Inspectors)
            End If
            ' The window found active moves behind the windows enumerated after it.
            For Index As Integer = 1 To PrideTorOutlook.ActiveWindow.ListCount
                ' ActiveWindow.Add changes the list it is iterating, so the loop has to exit right
                ' after the single match.
                If PrideTorOutlook.ActiveWindow.ListItemVb(Index).MsWindow Is MsOutlook.ActiveWindow Then PrideTorOutlook.ActiveWindow.Add(PrideTorOutlook.ActiveWindow.ListItemVb(Index)) : Exit For
            Next

            Try
                ThisApp.Application.InitAfterOutlookWindows()
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Checks if iss installed for the first time
        ''' </summary>
        ''' <remarks></remarks>
        Private Shared Sub CheckFirstStart()
            ' Both flags start False, so an unchanged version, or a failure before any comparison,
            ' reports neither a first start nor a downgrade.
            Dim FirstStart As Boolean = False
            Dim Downgraded As Boolean = False
            Try
                Dim ActualVersion As String = PrideTor.App.GetVersion(True, True)

                Dim LastVersion As String
                Dim actual() As String
                Dim last() As String

                ' The stored value is the version that last marked a first start; it is rewritten
                ' only when FirstStart becomes True, never on a downgrade.
                LastVersion = PrideTor.Registry.CurrentUser.AppRoot.GetValue("Version")
                If LastVersion IsNot Nothing Then
                    _PreviousVersion = LastVersion
                    If ActualVersion = LastVersion Then
                        ' Returning inside Try still runs the Finally block, which records False
                        ' for both flags.
                        Return
                    End If

                    ' Compares the dot-separated parts as integers from left to right, and the
                    ' first part that differs decides. For example, actual "3.2.0" against stored
                    ' "3.1.9" has equal first parts; then 2 > 1, so FirstStart is set and the loop
                    ' stops. Actual "3.1" against stored "3.2" sets Downgraded instead.
                    actual = ActualVersion.Split(".")
                    last = LastVersion.Split(".")
                    For cnt As Integer = 0 To actual.Length - 1
                        Dim Actual_No As Integer
                        Dim Last_No As Integer

                        If last.Length > cnt Then
                            ' A part that is not numeric makes Integer.Parse throw; the exception
                            ' is logged and the flags keep the values reached so far.
                            Actual_No = Integer.Parse(actual(cnt))
                            Last_No = Integer.Parse(last(cnt))

                            If Actual_No > Last_No Then
                                FirstStart = True
                            ElseIf Actual_No < Last_No Then
                                Downgraded = True
                            End If
                        Else
                            FirstStart = True
                        End If
                        If FirstStart Then Exit For
                        If Downgraded Then Exit For
                    Next
                Else
                    ' No stored version means the add-in has never run for this user, so this
                    ' counts as a first start and the current version is written.
                    FirstStart = True
                End If
                If FirstStart Then
                    PrideTor.Registry.CurrentUser.AppRoot.SetValue("Version", ActualVersion)
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            Finally
                _VersionFirstStart = FirstStart
                _VersionDowngraded = Downgraded
            End Try
        End Sub

        ''' <summary>
        ''' Unload all objects
        ''' </summary>
        ''' <param name="RemoveMode">different modes of disconnection</param>
        ''' <remarks></remarks>
        Friend Shared Sub Release(Optional ByVal RemoveMode As ext_DisconnectMode = ext_DisconnectMode.ext_dm_HostShutdown)
            ' Release can be reached both from the host shutdown path and from the last explorer
            ' closing; this guard keeps the second call from tearing down again.
            If UnloadingAddin Then Return
            Try
                UnloadingAddin = True

                'Explorer und Inspectors schließen
                PrideTorOutlook.Explorers.Release()
                ' Called even when inspectors were never initialised; Inspectors.Release checks
                ' for a Nothing collection.
                PrideTorOutlook.Inspectors.Release()

                ' App code is released after the window wrappers have closed their ThisApp
                ' explorer and inspector objects, and before the session it may use is logged off
                ' and cleared.
                ThisApp.Release()

                'freigeben
                PrideTor.Dimdo.LogOff(True)
                PrideTor.Dimdo.MsSession = Nothing
                PrideTor.Outlook.MsSession = Nothing
                PrideTor.Outlook.MsOutlook = Nothing

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            Finally
                ' Runs in Finally so that a collection is forced even if teardown failed part way.
                ' This lets the now-unreferenced Outlook wrapper objects be reclaimed.
                GC.Collect()
            End Try
        End Sub
    End Class

#End Region
#Region "class ActiveWindow"

    ''' <summary>
    ''' Class for windowsmanagement
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class ActiveWindow
        ''' <summary>
        ''' Keeps every explorer and inspector wrapper in activation order, keyed by the wrapper's
        ''' Key. The last item is the current window and the one before it the previous window. The
        ''' two collections below keep the same order for each kind separately.
        ''' </summary>
        Private Shared _All As New Collection
        Private Shared _VbExplorer As New Collection
        Private Shared _VbInspector As New Collection

        ''' <summary>
        ''' Current active explorer object from Microsoft Outlook
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks> -</remarks>
        Friend Shared ReadOnly Property MsExplorer() As Outlook.Explorer
            Get
                Dim Window As PrideTorOutlook.Explorer

                ' Returns Nothing when no explorer is tracked or when reading the wrapper fails.
                MsExplorer = Nothing
                Try
                    Window = VbExplorer
                    If Window IsNot Nothing Then
                        MsExplorer = Window.MsExplorer
                    End If
                Catch
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Current active explorer object
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Shared ReadOnly Property VbExplorer() As PrideTorOutlook.Explorer
            Get
                Dim Index As Integer

                VbExplorer = Nothing
                Try
                    ' VB Collection indexes start at 1, so Count is the position of the newest
                    ' explorer; an empty collection gives Nothing.
                    Index = _VbExplorer.Count
                    If Index > 0 Then
                        VbExplorer = _VbExplorer(Index)
                    End If
                Catch
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Current active inspector
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>MsInspector.CommandBars is possible</remarks>
        Friend Shared ReadOnly Property MsInspector() As Outlook.Inspector
            Get
                Dim Window As PrideTorOutlook.Inspector

                ' Returns Nothing when no inspector has been wrapped, for example when inspectors
                ' are not used.
                MsInspector = Nothing
                Try
                    Window = VbInspector
                    If Window IsNot Nothing Then
                        MsInspector = Window.MsInspector
                    End If
                Catch
                End Try
            End Get
        End Property
        Friend Shared ReadOnly Property VbInspector() As PrideTorOutlook.Inspector
            Get
                Dim Index As Integer

                VbInspector = Nothing
                Try
                    Index = _VbInspector.Count
                    If Index > 0 Then
                        VbInspector = _VbInspector(Index)
                    End If
                Catch
                End Try
            End Get
        End Property
        Friend Shared ReadOnly Property MsWindow() As Object
            Get
                Dim Window As PrideTor.IOutlookWindow

                ' Gives the raw Outlook object, either an Explorer or an Inspector, of whichever
                ' tracked window was activated most recently.
                MsWindow = Nothing
                Try
                    Window = VbWindow
                    If Window IsNot Nothing Then
                        MsWindow = Window.MsWindow
                    End If
                Catch
                End Try
            End Get
        End Property
        Friend Shared ReadOnly Property VbWindow() As PrideTor.IOutlookWindow
            Get
                Dim Index As Integer

                ' Unlike VbExplorer and VbInspector, this reads the combined list, so it may
                ' return either kind.
                VbWindow = Nothing
                Try
                    Index = _All.Count
                    If Index > 0 Then
                        VbWindow = _All(Index)
                    End If
                Catch
                End Try
            End Get
        End Property

        Friend Shared ReadOnly Property PreviousMsWindow() As Object
            Get
                Dim Window As PrideTor.IOutlookWindow

                PreviousMsWindow = Nothing
                Try
                    Window = PreviousVbWindow
                    If Window IsNot Nothing Then
                        PreviousMsWindow = Window.MsWindow
                    End If
                Catch
                End Try
            End Get
        End Property
        Friend Shared ReadOnly Property PreviousVbWindow() As PrideTor.IOutlookWindow
            Get
                Dim Index As Integer

                ' Gives the window activated just before the current one. For example, after
                ' explorer A, then inspector B, then A again, _All is [B, A], so VbWindow is A and
                ' this is B. With fewer than two windows it returns Nothing.
                PreviousVbWindow = Nothing
                Try
                    Index = _All.Count
                    If Index > 1 Then
                        PreviousVbWindow = _All(Index - 1)
                    End If
                Catch
                End Try
            End Get
        End Property

        Friend Shared ReadOnly Property ListCount() As Integer
            Get
                ListCount = _All.Count
            End Get
        End Property
        Friend Shared ReadOnly Property ListItemVb(ByVal Index As Integer) As PrideTor.IOutlookWindow
            Get
                ' An Index above the count gives Nothing; Index must be at least 1, because the VB
                ' Collection rejects 0.
                If _All.Count >= Index Then
                    ListItemVb = _All(Index)
                End If
            End Get
        End Property
        ''' <summary>
        ''' Moves a window to the end of the activation order. Collection.Add throws on a duplicate
        ''' key, so the window is removed first and then appended. The same window added twice
        ''' therefore ends up last and appears only once.
        ''' </summary>
        Friend Shared Sub Add(ByVal obj As PrideTor.IOutlookWindow)
            Dim Key As String

            Try
                If obj Is Nothing Then Return

                ActiveWindow.Remove(obj)

                Key = ""
                ' Any IOutlookWindow that is not an Explorer is cast to Inspector; a different
                ' implementation would throw here, and the exception is logged with nothing added.
                If TypeOf obj Is PrideTorOutlook.Explorer Then
                    Key = DirectCast(obj, Explorer).Key
                    _VbExplorer.Add(obj, Key)
                Else
                    Key = DirectCast(obj, Inspector).Key
                    _VbInspector.Add(obj, Key)
                End If
                ' Uses the same key as the per-kind list, so Remove can find the entry in both
                ' lists from one key.
                _All.Add(obj, Key)


            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)

            End Try
        End Sub
        ''' <summary>
        ''' Removing a window that is not tracked does nothing, because each collection is checked
        ''' with Contains before Remove.
        ''' </summary>
        Friend Shared Sub Remove(ByVal obj As PrideTor.IOutlookWindow)
            If obj Is Nothing Then Return

            Try
                Dim Key As String = ""

                If TypeOf obj Is PrideTorOutlook.Explorer Then
                    Key = DirectCast(obj, Explorer).Key
                    If _VbExplorer.Contains(Key) Then
                        _VbExplorer.Remove(Key)
                    End If
                Else
                    Key = DirectCast(obj, Inspector).Key
                    If _VbInspector.Contains(Key) Then
                        _VbInspector.Remove(Key)
                    End If
                End If

                If _All.Contains(Key) Then
                    _All.Remove(Key)
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Counts "1", "2" and so on from its own static counter, separate from
        ''' PrideTorOutlook.GetNextKey.
        ''' </summary>
        Private Shared Function GetNextKey() As String
            Static KeyCounter As Integer
            KeyCounter += 1
            Return KeyCounter.ToString
        End Function
    End Class

#End Region
#Region "class Explorers"

    Friend Class Explorers
        ''' <summary>
        ''' Owns the Explorer wrappers, keyed by their Key. It is Nothing before Init and after
        ''' Release, and Count and Item need it to be set.
        ''' </summary>
        Private Shared _coll As Collection
        ''' <summary>
        ''' Assigning the Outlook Explorers collection here subscribes NewExplorer, so later
        ''' explorers are wrapped automatically.
        ''' </summary>
        Private Shared WithEvents _MsExplorers As Outlook.Explorers

        Friend Shared Sub Init(ByVal MsExplorers As Outlook.Explorers)
            Dim MsActiveWindow As Object, HasActive, AddAsActive As Boolean
            Dim MsExplorer As Outlook.Explorer = Nothing
            Dim VbExplorer As Explorer = Nothing
            Dim Index As Integer


            Try
                ' Init replaces the collection; wrappers held by an earlier collection are not
                ' disposed here.
                _coll = New Collection
                _MsExplorers = MsExplorers


                If _MsExplorers.Count > 0 Then

                    'Den aktuell aktiven Explorer auslesen
                    MsActiveWindow = PrideTor.Outlook.MsOutlook.ActiveWindow
                    ' At most one explorer is flagged as active: HasActive is cleared after the
                    ' first match. If the active window is an inspector, no explorer matches.
                    HasActive = (MsActiveWindow IsNot Nothing)

                    For Index = 1 To _MsExplorers.Count
                        AddAsActive = False
                        MsExplorer = _MsExplorers.Item(Index)
                        ' Errors are caught for each explorer, so one wrapper that fails to build
                        ' does not stop the rest from being wrapped.
                        Try

                            'Ist der aktuell aktive Explorer in der Liste?
                            If HasActive AndAlso MsExplorer Is MsActiveWindow Then
                                AddAsActive = True
                                HasActive = False
                            End If
                            Add(MsExplorer, AddAsActive)

                        Catch ex As Exception
                            PrideTor.Log.WriteMsg(ex)
                        End Try
                    Next
                End If

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        Friend Shared Sub Release()
            Dim Window As Explorer
            Dim Index As Integer

            Try

                ' Events are unhooked first, so no NewExplorer can add to the collection while it
                ' is being disposed.
                _MsExplorers = Nothing
                If _coll IsNot Nothing Then
                    For Index = 1 To _coll.Count
                        Window = DirectCast(_coll.Item(Index), Explorer)
                        ' Explorer.Dispose removes the wrapper from ActiveWindow, not from this
                        ' collection, so the indexes in this loop stay valid.
                        Window.Dispose()
                    Next
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            Finally
                ' Runs in Finally, so the collection is dropped even if one Dispose throws and
                ' leaves later wrappers undisposed.
                _coll = Nothing
            End Try
        End Sub

        Private Shared Sub Add(ByVal MsExplorer As Outlook.Explorer, ByVal doActivate As Boolean)
            Dim Window As Explorer
            Dim WindowKey As String

            WindowKey = PrideTorOutlook.GetNextKey()
            ' The constructor registers the wrapper with ActiveWindow and, when doActivate is set,
            ' runs its activation. All of this happens before the wrapper enters this collection.
            Window = New Explorer(MsExplorer, WindowKey, doActivate)
            _coll.Add(Window, Window.Key)

        End Sub
        Friend Shared ReadOnly Property Count() As Integer
            Get
                Count = _coll.Count
            End Get
        End Property
        Friend Shared ReadOnly Property Item(ByVal key As Object) As Explorer
            Get

                ' A String key looks up by Key and an Integer looks up by 1-based position; a
                ' missing key, a position past Count, or any other key type returns Nothing.
                If TypeOf key Is String Then
                    If _coll.Contains(CStr(key)) Then
                        Item = DirectCast(_coll.Item(key), Explorer)
                    End If
                ElseIf TypeOf key Is Integer Then
                    If _coll.Count >= key Then
                        Item = DirectCast(_coll.Item(key), Explorer)
                    End If
                End If
            End Get
        End Property
        ''' <summary>
        ''' Disposes the wrapper before removing it, so ActiveWindow and the command bar are cleaned
        ''' up first. An unknown key does nothing.
        ''' </summary>
        Friend Shared Sub Remove(ByVal key As Object)
            Dim Explorer As Explorer

            Try
                Explorer = Item(key)
                If Explorer IsNot Nothing Then
                    Explorer.Dispose()
                    _coll.Remove(key)
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub


        Private Shared Sub MsExplorers_NewExplorer(ByVal Explorer As Outlook.Explorer) Handles _MsExplorers.NewExplorer
            Try
                ' New explorers are not treated as active here; their own Activate event moves
                ' them to the front later.
                Add(Explorer, False)

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
    End Class

#End Region
#Region "class Explorer"

    Friend Class Explorer
        Implements IDisposable, PrideTor.IOutlookWindow
        ''' <summary>
        ''' Held WithEvents so that OnUpdate saves the toolbar state; it is set only when a bar was
        ''' created.
        ''' </summary>
        Private WithEvents _MsCommandBars As Office.CommandBars
        Private _CommandBar As PrideTorMenu.Commandbar
        Private WithEvents _MsExplorer As Outlook.Explorer
        Private _AppExplorer As ThisApp.Explorer
        Private _Key As String = ""
        ''' <summary>
        ''' True until the first activation has been passed to the app explorer, which then receives
        ''' False on every later activation.
        ''' </summary>
        Private _FirstActivation As Boolean = True
        ''' <summary>
        ''' Set True at once on Outlook version 14 or later, so no legacy command bar is built
        ''' there. On older versions it is set only once CreateBar succeeds.
        ''' </summary>
        Private _BarCreated As Boolean

        Friend Sub New(ByVal MsExplorer As Outlook.Explorer, ByVal sKey As String, ByVal doActivate As Boolean)
            _Key = sKey

            Try
                _MsExplorer = MsExplorer
                ' Outlook versions below 14 get a legacy command bar; if building it fails,
                ' MsExplorer_Activate tries again.
                If PrideTor.Outlook.Version < 14 Then
                    CreateCommandBar()
                Else
                    _BarCreated = True
                End If
                ' The wrapper is registered as the newest window before ThisApp.Explorer is built,
                ' so it is already the current window at that point.
                PrideTorOutlook.ActiveWindow.Add(Me)
                _AppExplorer = New ThisApp.Explorer(Me)

                If doActivate Then
                    ' Runs the same path as Outlook's Activate event for the window that Init
                    ' found active.
                    MsExplorer_Activate()
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub


        ''' <summary>
        ''' Disposes the application of resources
        ''' </summary>
        ''' <param name="disposing">True if called from Dispose</param>
        ''' <remarks></remarks>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            ' The disposed flag makes repeat calls do nothing; it is set even when cleanup throws,
            ' so a failed cleanup is not retried. The disposing argument does not change what is
            ' cleaned.
            If Not Me.disposed Then ' if first call 
                Try
                    _AppExplorer.Close()
                    _AppExplorer = Nothing
                    PrideTorOutlook.ActiveWindow.Remove(Me)
                    ' The bar is removed only after the app explorer has closed and the window has
                    ' left the activation lists.
                    RemoveCommandBar()
                    _MsExplorer = Nothing
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                End Try
            End If
            Me.disposed = True
        End Sub

        ''' <summary>
        ''' implement IDisposable
        ''' </summary>
        ''' <remarks></remarks>
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' possibly already called from outside, so no further cleanup from finalizer must be executed
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Friend ReadOnly Property AppExplorer() As ThisApp.Explorer
            Get
                AppExplorer = _AppExplorer
            End Get
        End Property

        Friend ReadOnly Property MsExplorer() As Outlook.Explorer
            Get
                MsExplorer = _MsExplorer
            End Get
        End Property

#Region "implement IOutlookWindow"

        ''' <summary>
        ''' Interface-property. Explorer-Objekt from Microsoft Outlook 
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property MsWindow() As Object Implements PrideTor.IOutlookWindow.MsWindow
            Get
                MsWindow = _MsExplorer
            End Get
        End Property

        ''' <summary>
        ''' Interface-property. Is subclass of Inspector.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property IsInspector() As Boolean Implements PrideTor.IOutlookWindow.IsInspector
            Get
                IsInspector = False
            End Get
        End Property

        ''' <summary>
        ''' Interface-property. Caption of explorer.
        ''' </summary>
        ''' <value></value>
        ''' <returns>Actual caption from Microsoft Outlook</returns>
        ''' <remarks></remarks>
        ReadOnly Property Caption() As String Implements PrideTor.IOutlookWindow.Caption
            Get
                Dim Folder As Outlook.Folder

                Caption = ""
                Try
                    ' The caption is the name of the folder shown in the explorer; any failure,
                    ' such as having no current folder, gives "".
                    Folder = DirectCast(MsExplorer.CurrentFolder, Outlook.Folder)
                    Caption = Folder.Name
                Catch
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Interface-property. Class of message.
        ''' </summary>
        ''' <value></value>
        ''' <returns>Actual class of the message, which is currently selected in Outlook</returns>
        ''' <remarks>examples: "IPM.Appointment", "IPM.Contact", "IPM.Note", "IPM.Post", "IPM.Task", "REPORT.IPM.Note.IPNNWC", etc.</remarks>
        ReadOnly Property MsgClass() As String Implements PrideTor.IOutlookWindow.MsgClass
            Get
                Dim Folder As Outlook.Folder

                MsgClass = ""
                Try
                    ' Reports the folder's default message class, not the class of the selected
                    ' item; it falls back to "" on error.
                    Folder = DirectCast(MsExplorer.CurrentFolder, Outlook.Folder)
                    MsgClass = Folder.DefaultMessageClass
                Catch
                End Try
            End Get
        End Property

        Friend ReadOnly Property Key() As String
            Get
                Key = _Key
            End Get
        End Property
#End Region
#Region "Events from explorer"

        Private Sub MsExplorer_Activate() Handles _MsExplorer.Activate
            Try
                ' Each activation moves this window to the end of ActiveWindow's lists.
                PrideTorOutlook.ActiveWindow.Add(Me)
                ' Retries the legacy bar when building it in the constructor did not succeed.
                If Not _BarCreated Then
                    If PrideTor.Outlook.Version < 14 Then
                        CreateCommandBar()
                    End If

                End If
                ' Passes True only on the first activation and then clears the flag.
                _AppExplorer.Activate(_FirstActivation)
                _FirstActivation = False
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Sub MsExplorer_Close() Handles _MsExplorer.Close
            Try
                ' Disposes this wrapper and drops it from the collection before deciding whether
                ' Outlook is shutting down.
                PrideTorOutlook.Explorers.Remove(_Key)

                Dim MsOutlook As Outlook.Application = PrideTor.Outlook.MsOutlook
                If MsOutlook IsNot Nothing Then
                    Dim MsExplorers As Outlook.Explorers = MsOutlook.Explorers
                    ' When Outlook reports no explorers left, the whole add-in is released;
                    ' Release's UnloadingAddin guard keeps a later host-shutdown call from
                    ' repeating it.
                    If MsExplorers IsNot Nothing AndAlso MsExplorers.Count = 0 Then
                        PrideTorOutlook.Application.Release()
                    End If
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Sub MsExplorer_Deactivate() Handles _MsExplorer.Deactivate
            Try
                ' The check lets a Deactivate that arrives after Dispose has cleared the app
                ' explorer pass without error.
                If _AppExplorer IsNot Nothing Then
                    _AppExplorer.Deactivate()
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Friend ReadOnly Property CommandBar As PrideTorMenu.Commandbar
            Get
                Return _CommandBar
            End Get
        End Property

        Friend ReadOnly Property CommandbarCreated As Boolean
            Get
                Return _BarCreated
            End Get
        End Property

        Private Sub CreateCommandBar()
            _CommandBar = New PrideTorMenu.Commandbar(Me)
            ' The bar counts as created only when CreateBar returns a bar. Only then are the
            ' Outlook command bars hooked for OnUpdate.
            If _CommandBar.CreateBar IsNot Nothing Then
                _BarCreated = True
                _MsCommandBars = _MsExplorer.CommandBars
            End If
        End Sub
        Private Sub RemoveCommandBar()
            ' A failure while removing the bar is ignored, and Finally still clears both
            ' references.
            Try
                If _CommandBar IsNot Nothing AndAlso _MsCommandBars IsNot Nothing Then
                    _CommandBar.RemoveBar(_MsCommandBars)
                End If
            Catch

            Finally
                _MsCommandBars = Nothing
                _CommandBar = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Saves the actual state of the commandbar in the settings of the Addin-.
        ''' </summary>
        ''' <remarks> Stores visible-state, position and the toolbar row. Saves the settings at registry.</remarks>
        Private Sub MsCommandBars_OnUpdate() Handles _MsCommandBars.OnUpdate
            Dim barState As Boolean

            ' OnUpdate can fire after RemoveCommandBar has cleared the bar, so it returns early
            ' then.
            If _CommandBar Is Nothing Then Return
            Try
                With ThisApp.Settings
                    ' A read-only settings object is never written, so neither the visibility nor
                    ' the position is saved.
                    If Not .IsReadOnly Then
                        Dim MsBar As Office.CommandBar = _CommandBar.MsBar
                        If MsBar IsNot Nothing Then
                            barState = MsBar.Visible
                            ' Settings are written only when the visibility changed, while the
                            ' position below is saved on every update.
                            If Not .ShowExplorerCommandbar = barState Then
                                .ShowExplorerCommandbar = barState
                                .Write()
                            End If
                            SavePosition(MsBar)
                        End If
                    End If
                End With
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        Private Sub SavePosition(ByVal Bar As Office.CommandBar)
            Try
                Dim BytePosition() As Byte
                Dim strPosition As String
                ' Stores position, left and row index separated by null characters. For example,
                ' values 1, 120 and 2 give "1", Chr(0), "120", Chr(0), "2". The string is
                ' converted to bytes and saved as a binary value named by the bar's registry key.
                strPosition = CInt(Bar.Position) & vbNullChar _
                    & Bar.Left & vbNullChar _
                    & Bar.RowIndex
                BytePosition = PrideTor.Convert.StringToByte(strPosition)
                PrideTor.Registry.CurrentUser.AppSettings.SetValue(_CommandBar.GetRegistryKey, BytePosition)
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

#End Region

#Region "Destructor"
        ''' <summary>
        ''' possibility to overwrite in derived class
        ''' </summary>
        ''' <remarks></remarks>
        Protected disposed As Boolean = False
#End Region
    End Class

#End Region
#Region "class Inspectors"

    Friend Class Inspectors
        ''' <summary>
        ''' Owns the Inspector wrappers, keyed by Key. It stays Nothing when Init is never called.
        ''' </summary>
        Private Shared _coll As Collection
        Private Shared WithEvents _MsInspectors As Outlook.Inspectors

        Friend Shared Sub Init(ByVal MsInspectors As Outlook.Inspectors)
            Dim MsActiveWindow As Object, HasActive, AddAsActive As Boolean
            Dim MsInspector As Outlook.Inspector = Nothing
            Dim VbInspector As Inspector = Nothing
            Dim Index As Integer


            Try
                _coll = New Collection
                _MsInspectors = MsInspectors


                ' Same scan as Explorers.Init: the inspector that is Outlook's active window, if
                ' any, is the only one added as active.
                If _MsInspectors.Count > 0 Then

                    'Den aktuell aktiven Inspector auslesen
                    MsActiveWindow = PrideTor.Outlook.MsOutlook.ActiveWindow
                    HasActive = (MsActiveWindow IsNot Nothing)

                    For Index = 1 To _MsInspectors.Count
                        AddAsActive = False
                        MsInspector = _MsInspectors.Item(Index)
                        Try

                            'Ist der aktuell aktive Inspector in der Liste?
                            If HasActive AndAlso MsInspector Is MsActiveWindow Then
                                AddAsActive = True
                                HasActive = False
                            End If
                            Add(MsInspector, AddAsActive)

                        Catch ex As Exception
                            PrideTor.Log.WriteMsg(ex)
                        End Try
                    Next
                End If

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        Friend Shared Sub Release()
            Dim Window As Inspector
            Dim Index As Integer

            Try

                ' Unhooks NewInspector before disposing, so no inspector is added during teardown.
                _MsInspectors = Nothing
                ' The Nothing check covers the case where inspectors were never initialised.
                If _coll IsNot Nothing Then
                    For Index = 1 To _coll.Count
                        Window = DirectCast(_coll.Item(Index), Inspector)
                        ' Inspector.Dispose does not touch this collection, so the indexes stay
                        ' valid while the loop runs.
                        Window.Dispose()
                    Next
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            Finally
                _coll = Nothing
            End Try
        End Sub

        Private Shared Sub Add(ByVal MsInspector As Outlook.Inspector, ByVal doActivate As Boolean)
            Dim Window As Inspector
            Dim WindowKey As String
            Dim Child As PrideTor.IOutlookItem

            ' A key is taken from the shared counter even when no wrapper is created, so key
            ' numbers may have gaps.
            WindowKey = PrideTorOutlook.GetNextKey()
            Child = ThisApp.Inspector.CreateChild(MsInspector.CurrentItem, WindowKey)
            ' Items the app does not create a child for get no wrapper. Their inspectors raise no
            ' tracked events and never enter ActiveWindow.
            If Child IsNot Nothing Then
                Window = New Inspector(MsInspector, WindowKey, Child, doActivate)
                _coll.Add(Window, Window.Key)
            End If
        End Sub
        Friend Shared ReadOnly Property Count() As Integer
            Get
                Count = _coll.Count
            End Get
        End Property
        Friend Shared ReadOnly Property Item(ByVal key As Object) As Inspector
            Get

                ' A String looks up by Key and an Integer by 1-based position; a missing key, a
                ' position past Count, or another type returns Nothing.
                If TypeOf key Is String Then
                    If _coll.Contains(CStr(key)) Then
                        Item = DirectCast(_coll.Item(key), Inspector)
                    End If
                ElseIf TypeOf key Is Integer Then
                    If _coll.Count >= key Then
                        Item = DirectCast(_coll.Item(key), Inspector)
                    End If
                End If
            End Get
        End Property
        ''' <summary>
        ''' Disposes first, so the app inspector closes and ActiveWindow forgets the window, then
        ''' removes the wrapper; an unknown key does nothing.
        ''' </summary>
        Friend Shared Sub Remove(ByVal key As Object)
            Dim Inspector As Inspector

            Try
                Inspector = Item(key)
                If Inspector IsNot Nothing Then
                    Inspector.Dispose()
                    _coll.Remove(key)
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub


        Private Shared Sub MsInspectors_NewInspector(ByVal Inspector As Outlook.Inspector) Handles _MsInspectors.NewInspector
            Try
                ' New inspectors are added as inactive; their Activate event moves them to the end
                ' of ActiveWindow later.
                Add(Inspector, False)

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
    End Class

#End Region
#Region "class Inspector"

    Friend Class Inspector
        Implements IDisposable, PrideTor.IOutlookWindow
        Private WithEvents _MsInspector As Outlook.Inspector
        Private _AppInspector As ThisApp.Inspector
        Private _Key As String = ""
        ''' <summary>
        ''' Gives True to the app inspector only on its first activation.
        ''' </summary>
        Private _FirstActivation As Boolean = True
        Protected disposed As Boolean = False

        Friend Sub New(ByVal MsInspector As Outlook.Inspector, ByVal sKey As String, ByVal Child As PrideTor.IOutlookItem, ByVal doActivate As Boolean)
            _Key = sKey

            Try
                _MsInspector = MsInspector
                ' Registered as the newest window before ThisApp.Inspector is built with the child
                ' created by Inspectors.Add.
                PrideTorOutlook.ActiveWindow.Add(Me)
                _AppInspector = New ThisApp.Inspector(Me, Child)
                If doActivate Then
                    MsInspector_Activate()
                End If

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
                ' Besides logging, a construction failure here is shown to the user in a message
                ' box.
                MsgBox(ex.Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly)
            End Try
        End Sub

        ''' <summary>
        ''' Disposes the application of resources
        ''' </summary>
        ''' <param name="disposing">True if called from Dispose</param>
        ''' <remarks></remarks>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            ' Repeat calls do nothing. The flag is set even if cleanup throws, so a failed cleanup
            ' is not retried.
            If Not Me.disposed Then ' if first call 
                Try
                    _AppInspector.Close()
                    _AppInspector = Nothing
                    PrideTorOutlook.ActiveWindow.Remove(Me)
                    _MsInspector = Nothing
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                End Try
            End If
            Me.disposed = True
        End Sub

        ''' <summary>
        ''' implement IDisposable
        ''' </summary>
        ''' <remarks></remarks>
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' possibly already called from outside, so no further cleanup from finalizer must be executed
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Friend ReadOnly Property AppInspector() As ThisApp.Inspector
            Get
                AppInspector = _AppInspector
            End Get
        End Property
        Friend ReadOnly Property MsInspector() As Outlook.Inspector
            Get
                MsInspector = _MsInspector
            End Get
        End Property

#Region "implement IOutlookWindow"

        ''' <summary>
        ''' Interface-property. Inspector-Objekt from Microsoft Outlook 
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks> -</remarks>
        ReadOnly Property MsWindow() As Object Implements PrideTor.IOutlookWindow.MsWindow
            Get
                MsWindow = _MsInspector
            End Get
        End Property

        ''' <summary>
        ''' Interface-property. Is subclass of Inspector.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks> -</remarks>
        ReadOnly Property IsInspector() As Boolean Implements PrideTor.IOutlookWindow.IsInspector
            Get
                IsInspector = True
            End Get
        End Property

        ''' <summary>
        ''' Interface-property. Caption of inspector.
        ''' </summary>
        ''' <value></value>
        ''' <returns>Actual caption from Microsoft Outlook</returns>
        ''' <remarks></remarks>
        ReadOnly Property Caption() As String Implements PrideTor.IOutlookWindow.Caption
            Get
                ' Reads Outlook's caption directly without a Try, so an error from Outlook reaches
                ' the caller.
                Caption = MsInspector.Caption
            End Get
        End Property

        ''' <summary>
        ''' Interface-property. Class of message.
        ''' </summary>
        ''' <value></value>
        ''' <returns>Actual class of the message, which is currently selected in Outlook</returns>
        ''' <remarks>examples: "IPM.Appointment", "IPM.Contact", "IPM.Note", "IPM.Post", "IPM.Task", "REPORT.IPM.Note.IPNNWC", etc. </remarks>
        ReadOnly Property MsgClass() As String Implements PrideTor.IOutlookWindow.MsgClass
            Get
                Dim MsItem As Object

                MsgClass = ""
                Try
                    ' MessageClass is resolved late at run time, so it works for any item type
                    ' that has it; any failure gives "".
                    MsItem = MsInspector.CurrentItem
                    MsgClass = MsItem.MessageClass
                Catch
                End Try
            End Get
        End Property

        Friend ReadOnly Property Key() As String
            Get
                Key = _Key
            End Get
        End Property
#End Region
#Region "Events from inspector"


        Private Sub MsInspector_Activate() Handles _MsInspector.Activate
            Try
                ' Each activation moves this inspector to the end of ActiveWindow's lists.
                PrideTorOutlook.ActiveWindow.Add(Me)
                _AppInspector.Activate(_FirstActivation)
                _FirstActivation = False
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Sub MsInspector_Close() Handles _MsInspector.Close
            Try
                ' Closing an inspector only disposes and drops its wrapper; unlike closing an
                ' explorer, it never releases the add-in.
                PrideTorOutlook.Inspectors.Remove(_Key)
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Sub MsInspector_Deactivate() Handles _MsInspector.Deactivate
            Try
                ' The check lets a Deactivate that arrives after Dispose has cleared the app
                ' inspector pass without error.
                If _AppInspector IsNot Nothing Then
                    _AppInspector.Deactivate()
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
#End Region
    End Class

#End Region

End Class
