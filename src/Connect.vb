' Connects the Office add-in interfaces to the rest of the program. The host calls OnConnection,
' then OnStartupComplete, then OnDisconnection, and these reach Init, Startup and Release on
' PrideTorOutlook.Application in that order. GetCustomUI and each ribbon callback except OnLoad
' pass their arguments unchanged to ThisApp.Menu. Office finds these callbacks by the names
' written in the ribbon XML.
Imports Extensibility
Imports Microsoft.Office.Core

''' <summary>
''' The add-in's connect class, which the mail client loads by its ProgId. It starts and
''' releases the application and hands the ribbon's XML and callbacks to ThisApp.Menu.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.ProgId("ReplyAll.Connect")> _
Public Class Connect
    Implements IDTExtensibility2, IRibbonExtensibility

    Public Sub OnConnection(ByVal Application As Object, ByVal ConnectMode As ext_ConnectMode, ByVal AddInInst As Object, ByRef custom As System.Array) Implements IDTExtensibility2.OnConnection
        ' CType throws InvalidCastException if the host object is not an Outlook Application, so
        ' initialization only succeeds inside Outlook.
        PrideTorOutlook.Application.Init(CType(Application, Microsoft.Office.Interop.Outlook.Application))
    End Sub

    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements IDTExtensibility2.OnStartupComplete
        PrideTorOutlook.Application.Startup()
    End Sub

    Public Sub OnDisconnection(ByVal RemoveMode As ext_DisconnectMode, ByRef custom As System.Array) Implements IDTExtensibility2.OnDisconnection
        PrideTorOutlook.Application.Release(RemoveMode)
    End Sub

    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements IDTExtensibility2.OnAddInsUpdate
    End Sub

    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements IDTExtensibility2.OnBeginShutdown
    End Sub

    ''' <summary>
    ''' Office calls this for each ribbon type it loads and passes that type's ID. The XML returned
    ''' for an ID decides which of the callbacks below are wired up.
    ''' </summary>
    Public Function GetCustomUI(ByVal RibbonID As String) As String Implements IRibbonExtensibility.GetCustomUI
        Return ThisApp.Menu.RibbonXml(RibbonID)
    End Function

    Public Sub OnLoad(ByVal ribbon As Object)
    End Sub

    Public Sub MyButtonClick(ByVal control As IRibbonControl)
        ThisApp.Menu.ButtonClick(control)
    End Sub

    ''' <summary>
    ''' Office uses this signature, with ByRef CancelDefault, for commands that repurpose a built-in
    ''' control. Leaving CancelDefault True stops the built-in action, and setting it to False lets
    ''' that action run afterwards.
    ''' </summary>
    Public Sub MsoButtonClick(ByVal control As IRibbonControl, ByRef CancelDefault As Boolean)
        ThisApp.Menu.ButtonClick(control, CancelDefault)
    End Sub

    Public Function GetImage(ByVal control As IRibbonControl) As System.Drawing.Bitmap
        Return ThisApp.Menu.GetImage(control)
    End Function

    Public Function GetEnabled(ByVal control As IRibbonControl) As Boolean
        Return ThisApp.Menu.GetEnabled(control)
    End Function

    Public Function GetVisible(ByVal control As IRibbonControl) As Boolean
        Return ThisApp.Menu.GetVisible(control)
    End Function

    Public Function GetLabel(ByVal control As IRibbonControl) As String
        Return ThisApp.Menu.GetLabel(control)
    End Function
End Class
