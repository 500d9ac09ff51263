' Builds the add-in's Outlook user interface and dispatches its clicks. GetControls supplies
' command-bar buttons for non-inspector bars, and RibbonXml produces customUI markup for explorer
' and read windows. Both take their captions from the tag-keyed table in GetResource. ButtonClick
' switches on the same control Ids that the markup declares and hands off to the license checks,
' the forms and ThisApp.Application. The ribbon path reads ThisApp.Settings, so ThisApp.Init must
' have run first.
Imports System
Imports Microsoft.Office.Core
Imports ReplyAll.PrideTor
Imports ReplyAll.PrideTor.Outlook
Imports ReplyAll.PrideTorMenu

Partial Friend Class ThisApp
    '//----------------------------------------------------------------------------------------------------
    Friend Class Menu

        ''' <summary>
        ''' The command bar takes the application's display name, so renaming the app renames the
        ''' bar too.
        ''' </summary>
        Friend Shared ReadOnly CommandbarName As String = ThisApp.DisplayName

        '//----------------------------------------------------------------------------------------------------
        Friend Shared Function GetControls(ByVal Parent As PrideTorMenu.Commandbar) As Microsoft.VisualBasic.Collection

            Dim Btns As New Microsoft.VisualBasic.Collection

            ' Inspector bars get an empty collection, so only explorer-style bars show these four
            ' buttons.
            If Parent.IsInspector Then
            Else
                ' The numeric arguments match GetResource tags; for example, 2017 and 2018 are the
                ' License label and screentip that the ribbon markup also uses.
                Btns.Add(New PrideTorMenu.Button(Parent, "Settings", False, 2002, 2003, Microsoft.Office.Core.MsoButtonStyle.msoButtonCaption))
                Btns.Add(New PrideTorMenu.Button(Parent, "About", True, 2013, 0, Microsoft.Office.Core.MsoButtonStyle.msoButtonCaption))
                Btns.Add(New PrideTorMenu.Button(Parent, "License", False, 2017, 2018, Microsoft.Office.Core.MsoButtonStyle.msoButtonCaption))
                Btns.Add(New PrideTorMenu.Button(Parent, "Support", False, 2015, 2016, Microsoft.Office.Core.MsoButtonStyle.msoButtonCaption))
            End If

            Return Btns
        End Function
        '//----------------------------------------------------------------------------------------------------

#Region "Ribbon Calls from Ribbon XML"

        ''' <summary>
        ''' Returns an empty string for any ribbon Id not listed below, which means Outlook gets no
        ''' custom UI for those windows.
        ''' </summary>
        Friend Shared Function RibbonXml(ByVal RibbonID As String) As String

            Dim IsReadWindow As Boolean = True

            Dim sXML As String = ""

            ' The comparison is case-insensitive because the Id is lowercased first. The explorer
            ' is the only Id that clears IsReadWindow; the five read Ids share one empty branch
            ' and keep the default True.
            Select Case RibbonID.ToLower
                Case "microsoft.outlook.explorer" : IsReadWindow = False
                Case "microsoft.outlook.mail.read", _
                    "microsoft.outlook.meetingrequest.read", _
                    "microsoft.outlook.post.read", _
                    "microsoft.outlook.response.read", _
                    "microsoft.outlook.sharing.read"
                Case Else : Return String.Empty
            End Select
            ' This is dereferenced only on the explorer path. If Init has not run, Settings is
            ' Nothing and ShowExplorerCommandbar throws there.
            Dim stgs As Settings = ThisApp.Settings
            Dim ShowTab As Boolean = True

            If IsReadWindow Then
                ShowTab = False
            Else
                ' A True ShowTab means the tab is added. Read windows never get the tab, and the
                ' explorer gets it only when ShowExplorerCommandbar is set.
                ShowTab = stgs.ShowExplorerCommandbar
            End If
            ' Major version 14 or later gets the newer customUI schema namespace, and older hosts
            ' get the earlier one. Both declare an OnLoad callback.
            If PrideTor.Outlook.Version >= 14 Then
                sXML = "<customUI xmlns='http://schemas.microsoft.com/office/2009/07/customui' onLoad='OnLoad'>"
            Else
                sXML = "<customUI xmlns='http://schemas.microsoft.com/office/2006/01/customui' onLoad='OnLoad'>"
            End If

            ' The commands block is emitted for every supported window, with or without the tab.
            ' It repurposes the built-in ReplyAll command so that a click reaches the
            ' MsoButtonClick callback, which ButtonClick serves under Id "ReplyAll".
            sXML &= "<commands>"
            sXML &= "<command idMso='ReplyAll' onAction='MsoButtonClick' />"
            sXML &= "</commands>"

            If ShowTab Then

                sXML &= "<ribbon startFromScratch='false'>"
                sXML &= "<tabs>"

                ' Resource text is pasted into apostrophe-quoted attributes without escaping, so
                ' labels and tips must not contain an apostrophe, '<' or '&'.
                sXML &= "<tab id='PrideTor_2008104' label='" & GetResource(2000) & "'>"

                sXML &= "<group id='Settings' label='" & GetResource(2001) & "'>"
                sXML &= "<button id='ShowSettings'"
                sXML &= " label='" & GetResource(2008) & "'"
                sXML &= " size='large'"
                sXML &= " visible='true'"
                sXML &= " enabled='true'"
                sXML &= " onAction='MyButtonClick'"
                ' This is the only button with a callback image; GetImage supplies its bitmap by
                ' Id. The other buttons use built-in imageMso icons.
                sXML &= " getImage='GetImage'"
                sXML &= "/>"
                sXML &= "</group>"

                sXML &= "<group id='Tools' label='" & GetResource(2012) & "'>"
                sXML &= "<button id='About'"
                sXML &= " label='" & GetResource(2013) & "'"
                sXML &= " size='normal'"
                sXML &= " visible='true'"
                sXML &= " onAction='MyButtonClick'"
                sXML &= " imageMso='BrowseSelector'"
                sXML &= "/>"
                sXML &= "<button id='License'"
                sXML &= " label='" & GetResource(2017) & "'"
                sXML &= " size='normal'"
                sXML &= " visible='true'"
                sXML &= " onAction='MyButtonClick'"
                sXML &= " imageMso='BrowseSelector'"
                sXML &= " screentip='" & GetResource(2018) & "'"
                sXML &= "/>"
                sXML &= "<button id='Support'"
                sXML &= " label='" & GetResource(2015) & "'"
                sXML &= " size='normal'"
                sXML &= " visible='true'"
                sXML &= " onAction='MyButtonClick'"
                sXML &= " imageMso='BrowseSelector'"
                sXML &= " screentip='" & GetResource(2016) & "'"
                sXML &= "/>"
                sXML &= "<button id='Help'"
                sXML &= " label='" & GetResource(2014) & "'"
                sXML &= " size='normal'"
                sXML &= " visible='true'"
                sXML &= " onAction='MyButtonClick'"
                sXML &= " imageMso='BrowseSelector'"
                sXML &= "/>"
                sXML &= "</group>"

                sXML &= "</tab></tabs>"
                sXML &= "</ribbon>"

            End If

            sXML &= "</customUI>"

            Return sXML

        End Function

        Friend Shared Function GetResource(ByVal Tag As Integer) As String
            Dim nId As Integer = 0
            Dim sRes As String = ""
            If Not Tag = 0 Then
                ' German strings sit at the bare tag and English ones at tag plus 10000. An offset
                ' of 0 therefore selects German and 10000 selects English. For example, tag 2013
                ' with offset 10000 gives 12013, which is "About". A tag of 0, an unlisted number
                ' or any other offset returns an empty string.
                nId = Tag + Language.Offset
                Select Case nId
                    'German
                    Case 2000 : sRes = "ReplyAll"
                    Case 2001 : sRes = "Optionen"
                    Case 2002 : sRes = ""
                    Case 2003 : sRes = ""
                    Case 2004 : sRes = ""
                    Case 2005 : sRes = ""
                    Case 2006 : sRes = ""
                    Case 2007 : sRes = ""
                    Case 2008 : sRes = "Optionen"
                    Case 2012 : sRes = "Extras"
                    Case 2013 : sRes = "Info"
                    Case 2014 : sRes = "Hilfe"
                    Case 2015 : sRes = "Support"
                    Case 2016 : sRes = "Eine E-Mail an den Produktsupport senden."
                    Case 2017 : sRes = "Lizenzverwaltung"
                    Case 2018 : sRes = "Eine Produktlizenz einfach installieren oder bestellen."
                    Case 2019 : sRes = "Hier werden die Programmfunktionen erklärt."
                    'English
                    Case 12000 : sRes = "ReplyAll"
                    Case 12001 : sRes = "Settings"
                    Case 12002 : sRes = ""
                    Case 12003 : sRes = ""
                    Case 12004 : sRes = ""
                    Case 12005 : sRes = ""
                    Case 12006 : sRes = ""
                    Case 12007 : sRes = ""
                    Case 12008 : sRes = "Settings"
                    Case 12012 : sRes = "Tools"
                    Case 12013 : sRes = "About"
                    Case 12014 : sRes = "Help"
                    Case 12015 : sRes = "Support"
                    Case 12016 : sRes = "Contact the product support by e-mail."
                    Case 12017 : sRes = "License Management"
                    Case 12018 : sRes = "Easily install or order a product license."
                    Case 12019 : sRes = "The program features are explained here."
                End Select
            End If
            Return sRes
        End Function

        '//----------------------------------------------------------------------------------------------------

        Friend Shared Sub ButtonClick(ByVal Control As IRibbonControl, Optional ByRef Cancel As Boolean = False)
            Select Case Control.Id
                Case "ReplyAll"
                    ' Only while the license is neither an expired demo nor locked does the
                    ' add-in's handler decide Cancel. Otherwise Cancel stays False, so the
                    ' repurposed built-in ReplyAll runs as normal.
                    If PrideTorLicense.License.IsDemoExpiredOrLocked(False, True) = False Then
                        Cancel = ThisApp.Application.ClickHandler.CallbackReplyAll()
                    Else
                        Cancel = False
                    End If

                Case "ShowSettings"
                    ' Settings open only if the license check reports the product is usable;
                    ' otherwise the click does nothing here.
                    If Not PrideTorLicense.License.IsDemoStillExpiredOrLocked(True, False, False) Then
                        ThisApp.Application.DisplaySettings(Nothing)
                    End If

                Case "About"
                    Dim form As New PrideTorAboutForm
                    form.Display()

                Case "License"
                    Dim form As New PrideTorLicenseForm
                    ' The license manager is told whether management is disabled. It may hand back
                    ' a support mail, which is shown only when one is returned.
                    Dim support As PrideTor.Support.SupportMail = form.DisplayLicenseManager(ThisApp.Settings.DisableLicenseManagement)
                    If Not support Is Nothing Then
                        support.Display()
                    End If

                Case "Support"
                    Dim sup As New PrideTor.Support
                    Dim mail As PrideTor.Support.SupportMail = Nothing
                    ' The request carries the license and customer info and an empty third
                    ' argument. A Nothing result means no mail window opens.
                    mail = sup.CreateSupportRequest(PrideTorLicense.License.GetLicenseInfo, PrideTorLicense.License.GetCustomerInfo, "")
                    If mail IsNot Nothing Then
                        mail.Display()
                    End If

                Case "Help"
                    ThisApp.Application.DisplayHelp()

            End Select
        End Sub

        '//----------------------------------------------------------------------------------------------------

        Friend Shared Function GetEnabled(ByVal Control As IRibbonControl) As Boolean
            ' Only an Id of exactly "Settings" reports True; every other Id reports False,
            ' including "ShowSettings". The markup built above sets enabled statically and has no
            ' getEnabled attribute.
            Select Case Control.Id

                Case "Settings" : Return True

            End Select
            Return False
        End Function

        '//----------------------------------------------------------------------------------------------------
        Friend Shared Function GetImage(ByVal Control As IRibbonControl) As System.Drawing.Bitmap
            Select Case Control.Id
                ' The bitmap comes from the project's embedded resources and serves the
                ' ShowSettings button, which is declared with getImage.
                Case "ShowSettings" : Return My.Resources.replyall
                Case Else : Return Nothing
            End Select
        End Function
        '//----------------------------------------------------------------------------------------------------
        Friend Shared Function GetLabel(ByVal Control As IRibbonControl) As String
            Select Case Control.Id
                Case "" : Return ""
                Case Else : Return String.Empty
            End Select
        End Function
        '//----------------------------------------------------------------------------------------------------
        Friend Shared Function GetTogglePressed(ByVal Control As IRibbonControl) As Boolean
            Select Case Control.Id
                ' Only an empty Id reads as pressed; every real Id reads as not pressed.
                Case "" : Return True
                Case Else : Return False
            End Select
        End Function
        '//----------------------------------------------------------------------------------------------------
        Friend Shared Function GetVisible(ByVal Control As IRibbonControl) As Boolean
            Select Case Control.Id
                Case "Settings" : Return True
            End Select
            Return False
        End Function
        '//----------------------------------------------------------------------------------------------------
        Friend Shared Sub TextboxChange(ByVal Control As IRibbonControl, ByVal Text As String)
            Select Case Control.Id
                Case ""
            End Select
        End Sub
        '//----------------------------------------------------------------------------------------------------
        Friend Shared Sub ToggleButtonClick(ByVal Control As IRibbonControl, ByRef pressed As Boolean)
            Select Case Control.Id
                ' This mirrors GetTogglePressed: an empty Id sets pressed True and any other Id
                ' sets it False.
                Case "" : pressed = True
                Case Else : pressed = False
            End Select
        End Sub
#End Region

    End Class
End Class
