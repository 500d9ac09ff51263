Imports Microsoft.Office.Interop

''' <summary>Helpers that stand where the user and the host's ribbon are.</summary>
Friend Class Ui

    ''' <summary>The ribbon control the host hands to the add-in's callbacks.</summary>
    Friend Class RibbonControl
        Implements Microsoft.Office.Core.IRibbonControl
        Friend Sub New(ByVal Id As String)
            Me.Id = Id
        End Sub
        Public ReadOnly Property Id As String Implements Microsoft.Office.Core.IRibbonControl.Id
        Public ReadOnly Property Tag As String = "" Implements Microsoft.Office.Core.IRibbonControl.Tag
        Public ReadOnly Property Context As Object = Nothing Implements Microsoft.Office.Core.IRibbonControl.Context
    End Class

    ''' <summary>
    ''' Runs the action on the form of type T that shows last, from inside its modal loop, until the
    ''' action returns True (it returns False while the form is not ready).
    ''' </summary>
    Friend Shared Function WhenShown(Of T As Form)(ByVal action As Func(Of T, Boolean)) As Timer
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim f = System.Windows.Forms.Application.OpenForms.OfType(Of T)().LastOrDefault(Function(x) x.Visible)
                                   If f Is Nothing Then Return
                                   timer.Stop()
                                   If Not action(f) Then timer.Start()
                               End Sub
        timer.Start()
        Return timer
    End Function

    ''' <summary>Raises Activated as a window manager does when the form gets the focus (Xvfb has none).</summary>
    Friend Shared Function Activate(ByVal f As Form) As Boolean
        GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
        Return False
    End Function

    ''' <summary>Pumps messages until the condition holds or the time is up.</summary>
    Friend Shared Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal ms As Integer = 3000) As Boolean
        Dim until = DateTime.Now.AddMilliseconds(ms)
        While Not condition() AndAlso DateTime.Now < until
            System.Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return condition()
    End Function

    ''' <summary>Clicks the button found by its name or, failing that, by its text.</summary>
    Friend Shared Function Click(ByVal f As Form, ByVal name As String) As Boolean
        Dim found = f.Controls.Find(name, True)
        CType(If(found.Length > 0, found(0), f.Controls.OfType(Of Button).First(Function(b) b.Text = name)), Button).PerformClick()
        Return True
    End Function

End Class
