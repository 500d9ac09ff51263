''' <summary>
''' Shows the licence state that PrideTorLicense computed, as a reminder, an expiry notice or
''' the licence manager. The button "Request" returns a support mail with the licence and
''' customer info for the caller to show; closing the form returns Nothing.
''' </summary>
Friend Class PrideTorLicenseForm
    Inherits System.Windows.Forms.Form

    Friend ReadOnly Info As New Label With {.Dock = DockStyle.Fill}
    Friend ReadOnly RequestButton As New Button With {.Text = "Request", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.Yes}

    Friend Sub New()
        Text = ThisApp.DisplayName & " License"
        Controls.Add(Info)
        Controls.Add(RequestButton)
        Dim closeButton As New Button With {.Text = "Close", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.Cancel}
        Controls.Add(closeButton)
        CancelButton = closeButton
        StartPosition = FormStartPosition.CenterScreen
        Size = New Size(420, 260)
    End Sub

    ''' <summary>
    ''' The checks run in a fixed order: locked comes before expired, and expired comes before
    ''' trial. A locked or expired trial therefore never shows its remaining days.
    ''' </summary>
    Friend Function DisplayLicenseManager(ByVal DisableLicenseManagement As Boolean) As PrideTor.Support.SupportMail
        Dim state As String
        If PrideTorLicense.License.IsLicenseLocked Then
            state = "The license is locked."
        ElseIf PrideTorLicense.License.IsDemoExpired Then
            state = "The trial has expired."
        ElseIf PrideTorLicense.License.IsDemo Then
            ' For example, 5 remaining days gives the text "Trial version: 5 days remaining.".
            state = "Trial version: " & PrideTorLicense.License.DaysRemaining & " days remaining."
        Else
            state = "Licensed: " & PrideTorLicense.License.AppRunsAsVersionName & vbCrLf & PrideTorLicense.License.Customer
        End If
        ' Only this method sets Enabled on the Request button. The other Display methods on the
        ' same instance keep whatever state it had last, and the button starts enabled.
        RequestButton.Enabled = Not DisableLicenseManagement
        Return Display(state)
    End Function

    Friend Function DisplayUpdateTrial(ByVal TrialPeriod As Integer) As PrideTor.Support.SupportMail
        Return Display("A new version is installed. You can test it for " & TrialPeriod & " days.")
    End Function

    Friend Function DisplayUpdateReminder(ByVal DaysRemaining As Integer) As PrideTor.Support.SupportMail
        Return Display("The update trial ends in " & DaysRemaining & " days.")
    End Function

    Friend Function DisplayNormalReminder(ByVal DaysRemaining As Integer) As PrideTor.Support.SupportMail
        Return Display("The trial ends in " & DaysRemaining & " days.")
    End Function

    Friend Function DisplayNormalTrialExpired() As PrideTor.Support.SupportMail
        Return Display("The trial has expired.")
    End Function

    ''' <summary>
    ''' The two messages differ only in the last clause, which says a new license is needed.
    ''' </summary>
    Friend Function DisplayUpdateTrialExpired(ByVal LicensedVersion As String, ByVal NewLicenseIsRequired As Boolean) As PrideTor.Support.SupportMail
        If NewLicenseIsRequired Then
            Return Display("The update trial has expired. Version " & LicensedVersion & " is licensed; this version needs a new license.")
        End If
        Return Display("The update trial has expired. Version " & LicensedVersion & " is licensed.")
    End Function

    ''' <summary>
    ''' Shows the text; the request button builds a support mail from the licence and customer info.
    ''' </summary>
    Private Function Display(ByVal Message As String) As PrideTor.Support.SupportMail
        ' The same form can be shown more than once. Each call replaces the text in Info.
        Info.Text = Message
        ' Only the Request button returns Yes. Close, Escape (through CancelButton) and the
        ' window's close box all give Cancel, so the function returns Nothing.
        If ShowDialog() = DialogResult.Yes Then
            ' A new Support object is created for each request, using the license and customer
            ' info as they are when the button is pressed.
            Return New PrideTor.Support().CreateSupportRequest(PrideTorLicense.License.GetLicenseInfo, PrideTorLicense.License.GetCustomerInfo, "")
        End If
        Return Nothing
    End Function

End Class
