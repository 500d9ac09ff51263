Option Explicit On

Imports C1.Win.C1FlexGrid
Imports Microsoft.Office.Interop
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Windows.Forms

Partial Friend Class PrideTor

    Partial Friend Class Support

        ''' <summary>
        ''' MAPI property tag for the store's offline flag. The low word 000B is the MAPI boolean
        ''' type, which is why UserOnline casts the value it reads to Boolean.
        ''' </summary>
        Private Const PR_STORE_OFFLINE As Integer = &H6632000B



        ''' <summary>
        ''' Builds the support text section by section and turns it into an unsent mail with the log
        ''' file attached. Each diagnostic helper catches its own errors and returns an empty or
        ''' fallback value, so one unreadable detail does not stop the report. Errors outside those
        ''' helpers, such as in reading CurrentUser, still propagate to the caller.
        ''' </summary>
        Friend Function CreateSupportRequest(Optional ByVal LicenseInfo As String = "", Optional ByVal CustomerInfo As String = "", Optional ByVal ErrorDescription As String = "") As SupportMail

            Dim strBody As String = ""

            Try

                ' The session fields have to be set before any helper below runs. UserOnline reads
                ' _MsOutlookNs and most helpers read _rdSession or _MsOutlookApp.
                _MsOutlookApp = PrideTor.Outlook.MsOutlook
                _MsOutlookNs = PrideTor.Outlook.MsSession

                _rdSession = PrideTor.Dimdo.Session

                ' GetResource(1) is the localized problem heading. Its text depends on
                ' PrideTor.Language.Offset, so with an offset the Select does not know, the
                ' heading is empty.
                strBody = "-----------------------------" & GetResource(1) & "-----------------------------"
                strBody = strBody & ControlChars.CrLf & ControlChars.CrLf & ControlChars.CrLf
                strBody = strBody & ErrorDescription
                strBody = strBody & ControlChars.CrLf & ControlChars.CrLf & ControlChars.CrLf
                strBody = strBody & "------------------------------------------------------------------------------" & ControlChars.CrLf
                strBody = strBody & "System Info:" & ControlChars.CrLf

                strBody = strBody & "Windows User Name: " & App.GetUserName & ControlChars.CrLf
                strBody = strBody & "Outlook User Name: " & _rdSession.CurrentUser.Name & ControlChars.CrLf
                ' CustomerInfo is inserted as is, on its own line, with no label.
                strBody = strBody & CustomerInfo & ControlChars.CrLf
                strBody = strBody & ThisApp.DisplayName & " Version: " & App.GetVersion(True, True) & " (" & LicenseInfo & ")" & ControlChars.CrLf
                strBody = strBody & "Outlook Version: " & OutlookVersion() & ControlChars.CrLf
                strBody = strBody & "STSMAPI Version: " & _rdSession.Version & ControlChars.CrLf
                strBody = strBody & "Windows Version: " & WindowsVersion() & ControlChars.CrLf

                ' LoadedStores starts with its own "Default store" line, so the store list begins
                ' on the line after this label.
                strBody = strBody & ControlChars.CrLf & "Loaded stores: " & ControlChars.CrLf & LoadedStores() & ControlChars.CrLf

                strBody = strBody & "Outlook Profile: " & _rdSession.ProfileName & ControlChars.CrLf
                ' This call also runs UserOnline, which queries the Exchange version and resets
                ' _olConnectMode and _ExchangePresent.
                strBody = strBody & "Outlook Mode: " & OutlookModeAsString() & ControlChars.CrLf
                strBody = strBody & "Exchange Version: " & GetExchangeVersion() & ControlChars.CrLf

                strBody = strBody & "UI Language ID: " & UILangID() & ControlChars.CrLf & ControlChars.CrLf

                strBody = strBody & "Addin Installation Folder: " & My.Application.Info.DirectoryPath & ControlChars.CrLf & ControlChars.CrLf
                strBody = strBody & "Outlook Installation Folder: " & GetOutlookInstallationFolder() & ControlChars.CrLf & ControlChars.CrLf
                strBody = strBody & "Error Log File Location: " & PrideTor.Log.Fullname & ControlChars.CrLf & ControlChars.CrLf

                ' ConnectedAddins puts a line break before each add-in description, so the list
                ' starts on the line below this label.
                strBody = strBody & "Connected COM Addins: " & ConnectedAddins() & ControlChars.CrLf & ControlChars.CrLf

                'sanitize
                strBody = Replace(strBody, vbNullChar, "")

                ' Resource 2 is the localized "Support Request" subject. True asks CreateEmail to
                ' attach the log file if it exists.
                Return CreateEmail(GetResource(2), strBody, True)

            Finally
                ' Clearing the fields in Finally drops the COM references even when building the
                ' report throws.
                _rdSession = Nothing
                _MsOutlookApp = Nothing
                _MsOutlookNs = Nothing
            End Try

        End Function

        ''' <summary>
        ''' Builds the update price-quote mail. Only _MsOutlookApp is set here, because this path
        ''' uses only GetResource and CreateEmail, never the store or mode helpers. No log file is
        ''' attached.
        ''' </summary>
        Friend Function CreateQuoteRequest(ByVal LicenseInfo As String, ByVal CustomerInfo As String, ByVal LastLicensedVersion As String, ByVal RunningVersion As String, ByVal LicenseId As String, ByVal LicenseDate As Nullable(Of Date)) As SupportMail

            Dim strBody As String = ""

            Try

                _MsOutlookApp = PrideTor.Outlook.MsOutlook

                strBody = ControlChars.CrLf & ControlChars.CrLf
                strBody = strBody & GetResource(7)
                strBody = strBody & ControlChars.CrLf & ControlChars.CrLf

                ' Formatting happens before the license ID and the later lines are appended, so
                ' curly braces in that later text are never read as format items. Example: "5.1"
                ' and "6.0" produce "Update from version 5.1 to version 6.0".
                strBody = String.Format(strBody, LastLicensedVersion, RunningVersion)

                strBody = strBody & GetResource(4) & LicenseId
                strBody = strBody & ControlChars.CrLf

                ' The nullable license date goes through a String conversion before
                ' PrideTor.Convert.DateTimeToString formats it as day.month.year hour:minute.
                strBody = strBody & GetResource(8) & PrideTor.Convert.DateTimeToString(CType(LicenseDate, String), "dd.MM.yyyy HH:mm")
                strBody = strBody & ControlChars.CrLf

                strBody = strBody & ThisApp.DisplayName & " Version: " & App.GetVersion(True, False) & " (" & LicenseInfo & ")" & ControlChars.CrLf
                ' This uses PrideTor.Outlook.Version directly instead of the OutlookVersion
                ' helper, which needs the Outlook application field to be set.
                strBody = strBody & "Outlook Version: " & PrideTor.Outlook.Version & ControlChars.CrLf

                'The zero character, Chr(0), strikes all kind of mischief, it terminates strings without any warning when you copy it to the clipboard or during a Windows API function call. 
                strBody = strBody.Replace(vbNullChar, "")

                Return CreateEmail(GetResource(6), strBody, False)

            Finally
                _MsOutlookApp = Nothing
            End Try

        End Function

        ''' <summary>
        ''' Creates the mail item, optionally attaches the log, and adds the support address as
        ''' recipient. The body is held back and only written by SupportMail.Display, so the
        ''' returned item has a subject and a recipient but no text yet.
        ''' </summary>
        Private Function CreateEmail(ByVal Subject As String, ByVal Body As String, ByVal AttachLogFile As Boolean) As SupportMail

            Dim objMsMail As Microsoft.Office.Interop.Outlook.MailItem = Nothing
            Dim objMsHelper As Object = Nothing
            Dim objMsRecipient As Object = Nothing
            Dim objMsRecipients As Object = Nothing

            objMsMail = CType(_MsOutlookApp.CreateItem(Microsoft.Office.Interop.Outlook.OlItemType.olMailItem), Microsoft.Office.Interop.Outlook.MailItem)

            ' The attachment is added only when AttachLogFile is True and the log file exists.
            ' Otherwise the mail is created without it and no error is raised.
            If AttachLogFile Then
                If PrideTor.Log.FileExists Then
                    objMsMail.Attachments.Add(PrideTor.Log.Fullname, Missing.Value, Missing.Value, Missing.Value)
                End If
            End If

            ' The recipient is added and resolved through the object returned by
            ' PrideTor.Dimdo.CreateSafeObject rather than through the Outlook item itself. The
            ' subject is still set on the Outlook item.
            objMsHelper = PrideTor.Dimdo.CreateSafeObject(objMsMail)

            objMsRecipients = objMsHelper.Recipients
            objMsRecipient = objMsRecipients.Add(ThisApp.SupportAddress)

            objMsRecipient.Resolve()

            objMsMail.Subject = Subject
            Return New SupportMail(objMsMail, Body)

        End Function

        ''' <summary>
        ''' Looks up a localized string by adding the language offset to Tag. German strings sit at
        ''' offset 0 and English ones at 10000. Example: Tag 7 with offset 10000 gives case 10007,
        ''' the English quote template, and with offset 0 it gives the German template. Tag 0, or
        ''' any sum without a case, returns an empty string.
        ''' </summary>
        Private Function GetResource(ByVal Tag As Integer) As String

            Dim retval As String = ""

            Dim intResourceID As Integer = 0

            If Tag <> 0 Then
                intResourceID = Tag + PrideTor.Language.Offset

                Select Case intResourceID
                    Case 10001
                        retval = "Description to reproduce the problem:"
                    Case 10002
                        retval = ThisApp.DisplayName & " Support Request"
                    Case 10004
                        retval = "License ID: "

                    Case 1
                        retval = "Problembeschreibung:"
                    Case 2
                        retval = ThisApp.DisplayName & " Support Anfrage"
                    Case 4
                        retval = "LizenzID: "

                    Case 10006
                        retval = ThisApp.DisplayName & " Update Quote Request"
                    Case 10007
                        retval = "Quote request for: " & ControlChars.CrLf & "Update from version {0} to version {1}"
                    Case 10008
                        retval = "Issued on: "

                    Case 6
                        retval = ThisApp.DisplayName & " Update Preisanfrage"
                    Case 7
                        retval = "Preisanfrage für: " & ControlChars.CrLf & "Update von Version {0} auf Version {1}"
                    Case 8
                        retval = "Ausgestellt am: "

                End Select
            End If

            Return retval

        End Function

        ''' <summary>
        ''' Lists the default store first, then every other store reachable through Outlook's
        ''' top-level folders. PST stores tied to an HTTP, IMAP or LDAP account are left out.
        ''' Non-PST stores are always listed.
        ''' </summary>
        Private Function LoadedStores() As String

            Dim strValue As String = ""
            Dim strDefaultID As String

            Dim blnPST As Boolean

            Try
                Dim objMsFolders As Microsoft.Office.Interop.Outlook.Folders
                Dim objMsFolder As Microsoft.Office.Interop.Outlook.Folder
                Dim objRDStores As Redemption.RDOStores
                Dim objRDStore As Redemption.RDOStore
                Dim objRDAccount As Redemption.RDOAccount
                Dim i As Integer

                objRDStores = _rdSession.Stores
                ' The default store's entry ID is kept so that the loop can skip that store.
                ' Otherwise it would appear twice.
                objRDStore = objRDStores.DefaultStore
                strDefaultID = objRDStore.EntryID
                strValue = "Default store: " & objRDStore.Name & " (" & GetStoreKindDescription(objRDStore.StoreKind) & ")"

                objRDStore = Nothing

                strValue = strValue & ControlChars.CrLf

                If (PrideTor.Outlook.MsSession IsNot Nothing) Then
                    ' Each top-level folder of the Outlook namespace is the root of one store, so
                    ' walking these folders and reading StoreID visits every store once.
                    objMsFolders = PrideTor.Outlook.MsSession.Folders

                    For i = 1 To objMsFolders.Count
                        objMsFolder = CType(objMsFolders.Item(i), Microsoft.Office.Interop.Outlook.Folder)

                        With objMsFolder
                            Try
                                ' Entry IDs are compared through the session rather than as plain
                                ' strings, so two different ID forms of the same store still count
                                ' as equal.
                                If (_rdSession.CompareEntryIDs(objMsFolder.StoreID, strDefaultID) = False) Then
                                    If IsStoreLoaded(objMsFolder.StoreID) Then
                                        objRDStore = _rdSession.GetStoreFromID(objMsFolder.StoreID)
                                        With objRDStore
                                            If .StoreKind = Redemption.TxStoreKind.skPstAnsi OrElse .StoreKind = Redemption.TxStoreKind.skPstUnicode Then
                                                ' On Outlook version 9 the account check is skipped
                                                ' and every PST is listed. From version 10 on, a PST
                                                ' whose StoreAccount is missing, or belongs to any
                                                ' account type other than HTTP, IMAP or LDAP, is
                                                ' still listed.
                                                If PrideTor.Outlook.Version > 9 Then
                                                    'a POP3 or SMTP PST?
                                                    objRDAccount = .StoreAccount
                                                    If objRDAccount IsNot Nothing Then
                                                        If objRDAccount.AccountType <> Redemption.rdoAccountType.atHTTP AndAlso objRDAccount.AccountType <> Redemption.rdoAccountType.atIMAP AndAlso objRDAccount.AccountType <> Redemption.rdoAccountType.atLDAP Then
                                                            blnPST = False
                                                        Else
                                                            blnPST = True
                                                        End If
                                                    Else
                                                        blnPST = False
                                                    End If
                                                Else
                                                    blnPST = False
                                                End If
                                            Else
                                                blnPST = False
                                            End If
                                            If Not blnPST Then
                                                strValue = strValue & .Name & " (" & GetStoreKindDescription(.StoreKind) & ")" & ControlChars.CrLf
                                            End If
                                        End With
                                    End If
                                End If
                            Catch
                            End Try
                        End With
                    Next
                End If
            Catch
            Finally
                ' The assignment in Finally returns whatever was built before any error. Example:
                ' a failure while reading the folder list still returns the "Default store" line.
                LoadedStores = strValue
            End Try

        End Function

        ''' <summary>
        ''' Maps a Redemption store kind to the English text used in the report. Unrecognized kinds
        ''' fall to the same "unknown store type" text as skUnknown.
        ''' </summary>
        Private Function GetStoreKindDescription(ByVal StoreKind As Redemption.TxStoreKind) As String
            Dim strValue As String

            Select Case StoreKind
                Case Redemption.TxStoreKind.skDelegateExchangeMailbox
                    strValue = "delegate Exchange mailbox"
                Case Redemption.TxStoreKind.skPrimaryExchangeMailbox
                    strValue = "primary Exchange mailbox"
                Case Redemption.TxStoreKind.skPstAnsi
                    strValue = "ANSI PST file"
                Case Redemption.TxStoreKind.skPstUnicode
                    strValue = "Unicode PST file"
                Case Redemption.TxStoreKind.skPublicFolders
                    strValue = "Exchange Public Folders store"
                Case Redemption.TxStoreKind.skUnknown
                    strValue = "unknown store type"
                Case Redemption.TxStoreKind.skBCM
                    strValue = "BCM"
                Case Redemption.TxStoreKind.skEAS
                    strValue = "EAS"
                Case Redemption.TxStoreKind.skHotmail
                    strValue = "Hotmail"
                Case Redemption.TxStoreKind.skIMAP4
                    strValue = "IMAP"
                Case Else
                    strValue = "unknown store type"
            End Select

            Return strValue

        End Function

        ''' <summary>
        ''' Returns True when any store in the Redemption session has an entry ID equal to the given
        ''' one. If the ID cannot be read or compared, the result is False and LoadedStores skips
        ''' that folder.
        ''' </summary>
        Private Function IsStoreLoaded(ByVal strStoreID As Object) As Boolean
            Try
                Dim sID As String = ""

                Dim objRDStores As Redemption.RDOStores = _rdSession.Stores
                For i As Integer = 1 To objRDStores.Count
                    Dim objRDStore As Redemption.RDOStore = objRDStores.Item(i)
                    sID = objRDStore.EntryID
                    If _rdSession.CompareEntryIDs(sID, CType(strStoreID, String)) Then
                        Return True
                    End If
                Next
            Catch
            End Try

            Return False
        End Function

        Private Function GetOutlookInstallationFolder() As String
            Try
                ' Reads the Path value under the OUTLOOK.EXE App Paths key of the local-machine
                ' hive. Any failure gives an empty string in the report.
                Return PrideTor.Registry.GetValueString(PrideTor.Registry.LocalMachine.Key, "Software\Microsoft\Windows\CurrentVersion\App Paths\OUTLOOK.EXE", "Path")
            Catch
                Return ""
            End Try
        End Function

        Private Function UILangID() As String
            Try
                ' Returns the Office UI language ID as text.
                Return _MsOutlookApp.LanguageSettings(Microsoft.Office.Core.MsoAppLanguageID.msoLanguageIDUI).ToString
            Catch
                Return ""
            End Try
        End Function

        Private Function OutlookVersion() As String
            Try
                Return _MsOutlookApp.Version
            Catch
                Return ""
            End Try
        End Function

        Private Function WindowsVersion() As String
            Try
                Dim ver As OperatingSystem = System.Environment.OSVersion
                Return ver.VersionString
            Catch
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Collects the descriptions of the COM add-ins whose Connect flag is True. Each
        ''' description is preceded by a line break and a final break is appended. An error anywhere
        ''' returns an empty string, so a partial list is dropped.
        ''' </summary>
        Private Function ConnectedAddins() As String
            Dim objOutlookAddins As Microsoft.Office.Core.COMAddIns
            Dim objOutlookAddin As Microsoft.Office.Core.COMAddIn
            Dim strValue As String = ""

            Try
                objOutlookAddins = _MsOutlookApp.COMAddIns
                For Each objOutlookAddin In objOutlookAddins
                    If objOutlookAddin.Connect Then
                        strValue = strValue & ControlChars.CrLf & objOutlookAddin.Description
                    End If
                Next
                strValue = strValue & ControlChars.CrLf
                Return strValue
            Catch
                Return ""
            End Try
        End Function

        Private Function OutlookModeAsString() As String
            ' Visual Basic evaluates the concatenation from left to right, so UserOnline runs, and
            ' sets _olConnectMode, before that field is read. Example: a cached Exchange profile
            ' gives "User Online = True - _olConnectMode = 2".
            Return "User Online = " & UserOnline() & " - _olConnectMode = " & CType(_olConnectMode, String)
        End Function

        ''' <summary>
        ''' Works out the connection mode from the Outlook version, whether an Exchange store
        ''' exists, and the offline flags. It returns the opposite of the final offline flag. If an
        ''' exception occurs, the function ends with its default value, False.
        ''' </summary>
        Private Function UserOnline() As Boolean
            Dim sExchangeVersion As String = ""
            Dim objRDStore As Redemption.RDOStore
            Dim blnValue As Boolean = False

            Try
                _olConnectMode = OL2003ConnectionMode.Online
                _ExchangePresent = False
                Dim objRDStores As Redemption.RDOStores = _rdSession.Stores
                For i As Integer = 1 To objRDStores.Count
                    objRDStore = objRDStores.Item(i)
                    If objRDStore.StoreKind = Redemption.TxStoreKind.skDelegateExchangeMailbox OrElse _
                        objRDStore.StoreKind = Redemption.TxStoreKind.skPrimaryExchangeMailbox OrElse _
                        objRDStore.StoreKind = Redemption.TxStoreKind.skPublicFolders Then
                        _ExchangePresent = True
                        Exit For
                    End If
                Next
                '... get the Exchange server version
                If _ExchangePresent Then
                    sExchangeVersion = GetExchangeVersion()
                End If

                objRDStore = _rdSession.Stores.DefaultStore
                ' Version 9 reads the store's own offline property. Version 10 uses
                ' Namespace.Offline. Later versions also use the Exchange version to tell cached
                ' from offline. Any other version is reported as IllegalMode and counts as
                ' offline.
                Select Case PrideTor.Outlook.Version
                    Case 9
                        ' the MAPI property PR_STORE_OFFLINE of the default store tells whether it is offline
                        If objRDStore.StoreKind = Redemption.TxStoreKind.skPrimaryExchangeMailbox Then
                            ' Only a primary Exchange mailbox as default store reads the property
                            ' here. Any other store kind leaves blnValue False, so the user counts
                            ' as online.
                            blnValue = CType(objRDStore(PR_STORE_OFFLINE), Boolean)
                        ElseIf objRDStore.StoreKind = Redemption.TxStoreKind.skPstAnsi OrElse objRDStore.StoreKind = Redemption.TxStoreKind.skPstUnicode Then
                            '... if we are here the user has at least one PST file and that would cause the below to fail
                            'in this code path; so just set it false so that we can determine the users online state.
                            blnValue = False
                        End If
                        If blnValue Then _olConnectMode = OL2003ConnectionMode.Offline

                    Case 10
                        ' Outlook 2002: if there is any Exchange account
                        ' we have to check the Offline property
                        blnValue = _MsOutlookNs.Offline
                        If blnValue Then
                            ' On Outlook 2002, Offline alone does not change the mode. An Exchange
                            ' store must also be present, or the mode stays Online.
                            If _ExchangePresent Then
                                _olConnectMode = OL2003ConnectionMode.Offline
                            End If
                        End If

                    Case Is > 10
                        blnValue = _MsOutlookNs.Offline
                        Select Case _ExchangePresent
                            Case True
                                ' When Exchange is present but no server version was readable:
                                ' offline gives Offline, and online gives CachedMode. When a
                                ' version was readable and Outlook reports offline, the mode
                                ' becomes IllegalMode. A readable version while online leaves the
                                ' mode Online.
                                If sExchangeVersion = "0.0.0.0" Then
                                    If blnValue Then
                                        _olConnectMode = OL2003ConnectionMode.Offline
                                    Else
                                        _olConnectMode = OL2003ConnectionMode.CachedMode
                                    End If
                                ElseIf blnValue Then
                                    _olConnectMode = OL2003ConnectionMode.IllegalMode
                                End If
                            Case False
                                _olConnectMode = OL2003ConnectionMode.Online
                        End Select

                    Case Else
                        _olConnectMode = OL2003ConnectionMode.IllegalMode
                        blnValue = True
                End Select

                Return (Not blnValue)
            Catch
            End Try
        End Function

        Private Function GetExchangeVersion() As String
            Dim sValue As String = ""

            Try
                sValue = _rdSession.ExchangeMailboxServerVersion

            Catch
            Finally
                If sValue Is Nothing OrElse sValue.Length = 0 Then
                    GetExchangeVersion = "0.0.0.0"
                Else
                    GetExchangeVersion = sValue
                End If
            End Try
        End Function

        ''' <summary>
        ''' Keeps the prepared mail item together with its text until the caller decides to show it.
        ''' </summary>
        Friend Class SupportMail

            Private _Mail As Microsoft.Office.Interop.Outlook.MailItem
            Private _Body As String

            Friend Sub New(ByVal Mail As Microsoft.Office.Interop.Outlook.MailItem, ByVal Body As String)
                _Mail = Mail
                _Body = Body
            End Sub

            ''' <summary>
            ''' The item is opened first, then switched to plain text, and only then is Body set.
            ''' The gathered text therefore replaces whatever the opened item shows, without
            ''' formatting.
            ''' </summary>
            Friend Sub Display()
                _Mail.Display(Missing.Value)
                _Mail.BodyFormat = Microsoft.Office.Interop.Outlook.OlBodyFormat.olFormatPlain
                _Mail.Body = _Body
            End Sub

        End Class

        Private Structure EXCH_VER
            Public Revision As Int16
            Public Build As Int16
            Public Minor As Int16
            Public Major As Int16
        End Structure

        ''' <summary>
        ''' The numeric values show up in the report text, because OutlookModeAsString converts the
        ''' enum to a String.
        ''' </summary>
        Private Enum OL2003ConnectionMode
            Offline = 0
            Online = 1
            CachedMode = 2
            IllegalMode = 3
        End Enum

    End Class

    ''' <summary>
    ''' Contract for an object that supplies a form together with localized strings looked up by
    ''' integer tag.
    ''' </summary>
    Friend Interface IControlResource

        ReadOnly Property Formular As Windows.Forms.Form

        Function GetResource(ByVal Tag As Integer) As String

    End Interface

    Friend Interface ISerialize

        Property Changed As Boolean
        Property Delimiter As String
        Sub Clear()

    End Interface

    ''' <summary>
    ''' Exposes the grid controls of a form, typed as plain Controls.
    ''' </summary>
    Friend Interface IFormSize

        ReadOnly Property FlexGrids As Windows.Forms.Control()

    End Interface

    ''' <summary>
    ''' Contract for localized string lookup by integer tag, without a form.
    ''' </summary>
    Friend Interface IObjectResource

        Function GetResource(ByVal Tag As Integer) As String

    End Interface

    ''' <summary>
    ''' Wraps an Outlook item that is exposed late-bound as Object.
    ''' </summary>
    Friend Interface IOutlookItem

        ReadOnly Property MsItem As Object

    End Interface

    ''' <summary>
    ''' Describes an Outlook window by caption and message class, and whether it is an inspector.
    ''' The underlying window object is exposed late-bound.
    ''' </summary>
    Friend Interface IOutlookWindow

        ReadOnly Property Caption As String
        ReadOnly Property MsgClass As String
        ReadOnly Property IsInspector As Boolean
        ReadOnly Property MsWindow As Object

    End Interface

End Class
