''' <summary>
''' Shows the program's name, version and homepage.
''' </summary>
Friend Class PrideTorAboutForm
    Inherits System.Windows.Forms.Form

    Friend ReadOnly Info As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}

    Friend Sub New()
        Text = ThisApp.DisplayNamePrideTor
        ' The version is read from the assembly that holds ThisApp and prints as four numbers, for
        ' example 1.2.0.0.
        Info.Text = ThisApp.DisplayName & vbCrLf & "Version " & GetType(ThisApp).Assembly.GetName.Version.ToString & vbCrLf & ThisApp.Homepage
        Controls.Add(Info)
        Dim ok As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
        Controls.Add(ok)
        ' AcceptButton makes Enter press OK, and OK's DialogResult closes the modal dialog opened
        ' by Display.
        AcceptButton = ok
        StartPosition = FormStartPosition.CenterScreen
    End Sub

    Friend Sub Display()
        ShowDialog()
    End Sub

End Class
