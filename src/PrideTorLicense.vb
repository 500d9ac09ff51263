' Decides at run time whether the add-in runs as a normal trial, an update trial, a licensed
' Basic, Professional or Enterprise edition, or a free private Basic, and whether each catalogued
' feature may be used. License.Init builds the product terms (LicenseExt) and the record of the
' running build. Verify then decrypts license.txt through LicenseReader and loads the install
' history from both a hidden inbox item's attachment and a registry value. It updates that
' history, counts the remaining trial days, may show dialogs, and writes the history back to both
' stores. All of this lives in shared state: a bit-flag LicenseStateEnum plus four LicenseItem
' records, which the query properties read and can refresh by calling Verify first.
Option Explicit On
Option Infer Off

Imports ReplyAll.PrideTor

''' <summary>
''' Outer container for the licensing types; it holds no state of its own.
''' </summary>
Friend Class PrideTorLicense

    ''' <summary>
    ''' Fixed product terms: trial lengths, reminder window, identifiers, the key mask for the
    ''' license file and the feature catalogue. License.Init creates one instance and License
    ''' reaches it only through its shared LicenseExt property.
    ''' </summary>
    Friend Class LicenseExt

#Region " EntryPoint "
        ''' <summary>
        ''' Feature numbers. Each value needs a matching name in GetFeatureName, because the
        ''' catalogue collection is keyed by that name and FeatureStatus looks features up by it.
        ''' </summary>
        Friend Enum FeaturesEnum
            AddressListAndBCC = 1
        End Enum

        ''' <summary>
        ''' The product's licence terms: a 30-day trial (and update trial) with a reminder in its last
        ''' 7 days, the passwords of the program's own trial records and the one licensed feature.
        ''' </summary>
        Friend Sub New()
            ' The collection must exist before the AddFeature call at the end of the constructor,
            ' which adds to it.
            _Features = New Collection
            _MaxDays = 30
            _UpdadeDays = 30
            _ReminderDays = 7
            ' Taken from the running assembly. It becomes the feature's major version and, in
            ' ReadFile, the licensed major version when the license file carries no numeric field
            ' 10.
            _DefaultMajorVersion = My.Application.Info.Version.Major
            ' Besides naming the product, ProductID is the AES password that WriteVersionInfo and
            ' ReadVersionInfo use for the install history, so both stores can only be read back
            ' under the same value.
            _ProductID = "PrideTor." & ThisApp.DisplayName & ".Product"
            ' The licence-file reader takes its key from the first 63 characters of the mask.
            _Mask = "PrideTor." & ThisApp.DisplayName & ".LicenseMask.0123456789.abcdefghijklmnopqrstuvwxyz"
            ' GetHiddenMessage finds the inbox's hidden item by this subject and gives a newly
            ' created item this subject, so the value ties the process to its stored history.
            _HiddenMsgSubject = "PrideTor." & ThisApp.DisplayName
            ' Registers the single feature at the current major version, requiring an up-to-date
            ' license and the Basic edition. AddFeature also raises DemoLicenseVersionAllowed to
            ' Basic, which is the edition AppRunsAsVersion reports during a trial.
            [AddFeature](FeaturesEnum.AddressListAndBCC, _DefaultMajorVersion, True, License.LicenseStateEnum.lsBasic)
        End Sub

        ''' <summary>
        ''' Maps a feature number to its catalogue key. Unknown numbers give "", which FeaturesItem
        ''' cannot find, so FeatureStatus then throws its "feature missed in catalog" error.
        ''' </summary>
        Friend Function GetFeatureName(ByVal Index As FeaturesEnum) As String
            Select Case Index
                Case FeaturesEnum.AddressListAndBCC
                    Return "AddressListAndBCC"
                Case Else
                    Return ""
            End Select
        End Function

        ''' <summary>
        ''' ReadFile calls this with the non-empty license ID and locks the license when it returns
        ''' False.
        ''' </summary>
        Friend Overloads Function [IsValid](ByVal ID As String) As Boolean
            Dim UPPER As String = ID.ToUpper()
            Return True
        End Function
#End Region

#Region " Private "

        ''' <summary>
        ''' Adds Language.Offset to the tag to pick a language block. Only the sums 2000 and 12000
        ''' are mapped, to a line break; every other sum, and a tag of 0, give "".
        ''' </summary>
        Private Function GetResource(ByVal Tag As Integer) As String
            Dim Idx As Integer = 0
            Dim Msg As String = ""
            If (Tag <> 0) Then
                Idx = Tag + Language.Offset
                Select Case Idx
                    Case 2000, 12000
                        Msg = vbNewLine
                        Msg = Msg & ""
                End Select
            End If
            Return Msg
        End Function

        ''' <summary>
        ''' Raises the demo edition first, then builds the feature and adds it under its name. The
        ''' LicenseFeature constructor throws for a value that is not an edition, and Collection.Add
        ''' throws for a duplicate name. Both errors are caught and logged, so that feature is
        ''' dropped, but the demo edition has already been raised.
        ''' </summary>
        Private Sub [AddFeature](ByVal Index As FeaturesEnum, ByVal MajorVersion As Integer, ByVal UpdateRequired As Boolean, ByVal RequiredProductVersion As License.LicenseStateEnum)
            ' The edition flags ascend (Basic 64, Professional 128, Enterprise 256), so this keeps
            ' the highest edition any feature needs; adding a Basic and then a Professional
            ' feature leaves 128.
            If RequiredProductVersion > _DemoLicenseVersionAllowed Then _DemoLicenseVersionAllowed = RequiredProductVersion
            Dim Feature As LicenseFeature
            Dim FeatureName As String
            Try
                FeatureName = GetFeatureName(Index)
                Feature = New LicenseFeature(FeatureName, Index, MajorVersion, UpdateRequired, RequiredProductVersion)
                _Features.Add(Feature, FeatureName, Nothing, Nothing)

                ' Runs only inside the IDE and only sets diagnostic flags. They record whether the
                ' feature's major version is above or equal to the running major version, and
                ' whether Basic features or update requirements exist.
                If App.InIDE Then
                    Select Case MajorVersion
                        Case Is > My.Application.Info.Version.Major
                            _FeatureVersionToHigh = True
                        Case My.Application.Info.Version.Major
                            _ProductVersionHasFeature = True
                    End Select
                    If _FreeBasicForPrivateUsers Then
                        If RequiredProductVersion = License.LicenseStateEnum.lsBasic Then
                            _CheckFreeBasicHasFeatures = True
                        End If
                    Else
                        If UpdateRequired Then
                            _CheckLicenseIsRequired = True
                        End If
                    End If
                    ' Flags the case where the demo edition is still not one of the three editions
                    ' after the feature was added.
                    Select Case _DemoLicenseVersionAllowed
                        Case License.LicenseStateEnum.lsBasic, License.LicenseStateEnum.lsProfessional, License.LicenseStateEnum.lsEnterprise
                        Case Else
                            _CheckDemoLicenseVersionAllowed = True
                    End Select
                End If
            Catch ex As Exception
                ' Catalogue errors are logged; inside the IDE they are also shown so that they
                ' surface during development.
                Log.WriteMsg(ex)
                If App.InIDE Then
                    MsgBox(ex.Message, MsgBoxStyle.Information Or MsgBoxStyle.OKOnly)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Walks the catalogue from the last entry to the first and returns the major version of
        ''' the last feature that needs an up-to-date license. With no such feature, the Get falls
        ''' through and returns the Integer default 0; an error returns -1, which Verify treats as
        ''' "new license required". With the one catalogued feature, the result is the running major
        ''' version.
        ''' </summary>
        Friend ReadOnly Property RequiredProductVersion() As Integer
            Get
                Dim Feat As LicenseFeature
                Dim I As Integer
                Try
                    For I = _Features.Count To 1 Step -1
                        Feat = CType(_Features.Item(I), LicenseFeature)
                        If Feat.UpdateRequired Then
                            Return Feat.MajorVersion
                        End If
                    Next
                Catch ex As Exception
                    Log.WriteMsg(ex)
                    Return -1
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Init copies this into AppRunning.AppPublished, the date Verify compares with the license
        ''' date plus twelve months to decide whether the update guarantee still covers the running
        ''' build.
        ''' </summary>
        Private _AppPublished As Date
        Friend ReadOnly Property [AppPublished]() As Date
            Get
                Return _AppPublished
            End Get
        End Property

        Friend ReadOnly Property [FeaturesCount]() As Integer
            Get
                Return _Features.Count
            End Get
        End Property

        ''' <summary>
        ''' Collection indexes start at 1; only the upper bound is checked here, so an index above
        ''' Count returns Nothing.
        ''' </summary>
        Default Friend ReadOnly Property [FeaturesItem](ByVal Index As Integer) As LicenseFeature
            Get
                If _Features.Count >= Index Then
                    Return CType(_Features.Item(Index), LicenseFeature)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Key lookup by feature name; an unknown name returns Nothing instead of letting
        ''' Collection throw.
        ''' </summary>
        Default Friend ReadOnly Property [FeaturesItem](ByVal Key As String) As LicenseFeature
            Get
                If _Features.Contains(Key) Then
                    Return CType(_Features.Item(Key), LicenseFeature)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' When True, Verify hides the demo dialog from unlicensed users and switches an expired
        ''' normal demo to the free private Basic state.
        ''' </summary>
        Private _FreeBasicForPrivateUsers As Boolean
        Friend ReadOnly Property [FreeBasicForPrivateUsers]() As Boolean
            Get
                Return _FreeBasicForPrivateUsers
            End Get
        End Property

        ''' <summary>
        ''' Verify passes this as TrialPeriod for a normal demo. GetDaysRemaining subtracts the days
        ''' since AppFirstInstalled.AppFirstRun, so with 30 a trial started 30 days ago has 0 days
        ''' left and still runs, and one started 31 days ago has -1 and is expired.
        ''' </summary>
        Private _MaxDays As Integer
        'The demo is only for x days.
        Friend ReadOnly Property [MaxDays]() As Integer
            Get
                Return _MaxDays
            End Get
        End Property

        ''' <summary>
        ''' Used as TrialPeriod once Verify has switched to an update demo. The days are counted
        ''' from AppFirstInstalled.AppFirstRun, which Verify resets to the running build when a
        ''' higher major version starts a new update trial.
        ''' </summary>
        Private _UpdadeDays As Integer
        'The update trial is only for x days.
        Friend ReadOnly Property [UpdadeDays]() As Integer
            Get
                Return _UpdadeDays
            End Get
        End Property

        ''' <summary>
        ''' CheckTrialPeriod shows the reminder only while the days remaining are at most this
        ''' value: with 7, a trial with 8 days left gets no reminder and one with 7 does. A negative
        ''' value disables the reminder.
        ''' </summary>
        Private _ReminderDays As Integer
        'The user gets a reminder that the demo needs to be licensed, x days before the demo expires.
        Friend ReadOnly Property [ReminderDays]() As Integer
            Get
                Return _ReminderDays
            End Get
        End Property

        Private _DefaultMajorVersion As Integer
        Friend ReadOnly Property [DefaultMajorVersion]() As Integer
            Get
                Return _DefaultMajorVersion
            End Get
        End Property

        ''' <summary>
        ''' AccessAllowed returns this during a normal demo and uses it as the lower bound during an
        ''' update demo.
        ''' </summary>
        Private _DemoAccessAllowed As Integer
        Friend ReadOnly Property [DemoAccessAllowed]() As Integer
            Get
                Return _DemoAccessAllowed
            End Get
        End Property
        ''' <summary>
        ''' The highest edition any catalogued feature requires. AppRunsAsVersion reports it while a
        ''' trial is running, so a trial behaves as that edition.
        ''' </summary>
        Private _DemoLicenseVersionAllowed As License.LicenseStateEnum
        Friend ReadOnly Property [DemoLicenseVersionAllowed]() As License.LicenseStateEnum
            Get
                Return _DemoLicenseVersionAllowed
            End Get
        End Property

        Private _HiddenMsgSubject As String
        Friend ReadOnly Property [HiddenMsgSubject]() As String
            Get
                Return _HiddenMsgSubject
            End Get
        End Property

        Private _ProjectID As String
        Friend ReadOnly Property [ProjectID]() As String
            Get
                Return _ProjectID
            End Get
        End Property

        Private _ProductID As String
        Friend ReadOnly Property [ProductID]() As String
            Get
                Return _ProductID
            End Get
        End Property

        ''' <summary>
        ''' ReadFile and ResetTrial pass this as the password to LicenseReader.Decrypt.
        ''' LicenseReader5 takes characters at positions 1, 3 … 11 and 62, 60 … 52 from it, so it
        ''' must reach index 62.
        ''' </summary>
        Private _Mask As String
        Friend ReadOnly Property [Mask]() As String
            Get
                Return _Mask
            End Get
        End Property

        ''' <summary>
        ''' Feature catalogue keyed by feature name. It is filled only by AddFeature during
        ''' construction and read with 1-based indexes.
        ''' </summary>
        Private _Features As Collection

        ''' <summary>
        ''' IDE-only diagnostic flags set by AddFeature.
        ''' </summary>
        Private _CheckFreeBasicHasFeatures As Boolean
        Private _CheckLicenseIsRequired As Boolean
        Private _ProductVersionHasFeature As Boolean
        Private _FeatureVersionToHigh As Boolean
        Private _CheckDemoLicenseVersionAllowed As Boolean
#End Region
    End Class

    ''' <summary>
    ''' Shared licensing state and logic. Init must run first; Verify is the only method that
    ''' re-reads the license file and the install history. All other members query or adjust the
    ''' shared flags and records.
    ''' </summary>
    Friend Class License

#Region " EntryPoint "

        ''' <summary>
        ''' Handler type for Change.
        ''' </summary>
        Friend Delegate Sub ChangeEventHandler()
        ''' <summary>
        ''' Raised only from Verify's Finally block, and only when the state at the end differs from
        ''' the state on entry. Exceptions thrown by handlers are swallowed there.
        ''' </summary>
        Friend Shared Event Change As ChangeEventHandler

        ''' <summary>
        ''' DisplayDemo allows the trial-expired dialog, DisplayReminder allows the reminder, and
        ''' IgnoreError suppresses message boxes. The quiet callers (FeatureStatus and the Is…
        ''' properties) pass False, False, True and set _DoNotLogDemoError around the call.
        ''' </summary>
        Friend Shared Sub [Verify](ByVal DisplayDemo As Boolean, ByVal DisplayReminder As Boolean, ByVal IgnoreError As Boolean)
            Dim [Continue] As Boolean = False
            Dim MustRedisplayDemo As Boolean = False
            Dim MustSaveMail As Boolean = False
            Dim DemoIsStillExpired As Boolean = False

            Dim NewInstalledMajorVersion As Integer = 0
            Dim TrialPeriod As Integer = 0
            Dim DaysToInstall As Integer = 0
            Dim NewLicenseIsRequired As Boolean = False
            Dim Mail As Redemption.RDOMail = Nothing

            Dim CurrentlicenseId As String = ""
            Dim IdHasChanged As Boolean = False
            ' Captured before anything changes, so the Finally block can tell whether to raise
            ' Change.
            Dim OriginalLicenseState As LicenseStateEnum = _LicenseState
            Dim CurrentLicenseState As LicenseStateEnum
            Dim AlreadyChecked As Boolean = False
            Try
                ' Read before ReadFile can overwrite it, so that a different license file forces
                ' the version check below.
                CurrentlicenseId = [LicenseID]
                ' Starts from a plain normal demo, so a missing or unreadable license file leaves
                ' the app in trial mode.
                ResetLicenseState()
                Dim ReadErrorMsg As String = ""
                Try
                    ' A missing file is the ordinary trial case and stays silent. Hash, content
                    ' and version errors are only reported, so Verify goes on as a demo. Any other
                    ' error is rethrown to the outer handler, which forces an expired normal demo.
                    ReadFile()
                Catch ex As Exceptions.CannotAccessFileException
                Catch ex As Exceptions.InvalidHashException
                    ReadErrorMsg = ex.Message
                Catch ex As Exceptions.InvalidLicenseException
                    ReadErrorMsg = ex.Message
                Catch ex As Exceptions.InvalidVersionException
                    ReadErrorMsg = ex.Message
                Catch ex As Exception
                    Throw New Exception(ex.Message, ex)
                End Try
                If ReadErrorMsg.Length > 0 Then
                    If Not _DoNotLogDemoError Then
                        Log.WriteMsg(ReadErrorMsg)
                    End If
                    If Not IgnoreError Then
                        MsgBox(ReadErrorMsg, MsgBoxStyle.OKOnly Or MsgBoxStyle.Exclamation)
                    End If
                End If

                ' Case-insensitive comparison of the license ID before and after ReadFile.
                IdHasChanged = (CurrentlicenseId.ToLower <> [LicenseID].ToLower)
                CurrentLicenseState = _LicenseState
                ' The history check runs when the license changed, when a normal or update trial
                ' has not yet been checked today, or when this process has never checked the
                ' version.
                AlreadyChecked = [AlreadyCheckedForExpiredTrial]
                If IdHasChanged Then
                    [Continue] = True
                ElseIf (Not AlreadyChecked AndAlso [IsDemo]()) Then
                    [Continue] = True
                ElseIf (Not AlreadyChecked AndAlso _UpdateTrialIsRunning) Then
                    [Continue] = True
                ElseIf (Not _CheckedForVersion) Then
                    [Continue] = True
                End If


                If [Continue] Then
                    If RunTest Then DebugControl("DoVersionCheck")

                    ' GetHiddenMessage creates the item if it is missing and sets
                    ' _MailboxItemCreated; a new item carries no history, so it must be saved
                    ' afterwards.
                    Mail = GetHiddenMessage()
                    If _MailboxItemCreated Then MustSaveMail = True
                    ' ReadVersionInfo can replace the three history objects and decides
                    ' FirstSetup, so every history access below must follow it.
                    ReadVersionInfo(Mail, MustSaveMail)
                    ' The history says a version was licensed but no license file is present now,
                    ' so the licensed record is cleared. FeatureStatus then stops granting
                    ' features by licensed major version.
                    If Not IsStateSet(LicenseStateEnum.lsLicenseFound) AndAlso Not FirstSetup AndAlso AppLastLicensed.AppMajorVersion <> 0 Then
                        If RunTest Then DebugControl("App war lizenziert. Lizenz nicht mehr vorhanden.")
                        AppLastLicensed.Clear()
                        MustSaveMail = True
                    End If

                    ' First setup: both install records start at this run, whose AppFirstRun is
                    ' the Now taken in Init, so a trial counts from today.
                    If FirstSetup Then
                        If RunTest Then DebugControl("FirstSetup")
                        AppFirstInstalled.CopyFrom(AppRunning)
                        AppLastInstalled.CopyFrom(AppRunning)
                        MustSaveMail = True

                        If IsStateSet(LicenseStateEnum.lsLicenseFound) Then
                            If RunTest Then DebugControl("Lizenz vorhanden")
                            ' With a license found, the licensed record takes the running version.
                            ' When the license covers an older major version, that major is
                            ' written as "N.0.0": a version-4 license on running 5.2.1 stores
                            ' "4.0.0".
                            If LicensedMajorVersion >= AppRunning.AppMajorVersion Then
                                If RunTest Then DebugControl("Lizenzversion größer oder gleich AppVersion")
                                AppLastLicensed.CopyFrom(AppRunning)
                            Else
                                If RunTest Then DebugControl("Lizenzversion kleiner als AppVersion")
                                AppLastLicensed.CopyFrom(AppRunning)
                                AppLastLicensed.AppVersion = CStr(LicensedMajorVersion) & ".0.0"
                            End If
                        End If

                    ElseIf AppRunning.IsEqual(AppLastInstalled) = LicenseItem.AppVersionCompare.VersionIsNewer Then
                        If RunTest Then DebugControl("AppRunning ist neuer als LastInstalled")
                        If [IsDemo]() AndAlso AppLastInstalled.AppMajorVersion < AppRunning.AppMajorVersion Then
                            If RunTest Then DebugControl("Ist Demo. Neue Hauptversion")
                            AppFirstInstalled.CopyFrom(AppRunning)
                        End If
                        AppLastInstalled.CopyFrom(AppRunning)
                        MustSaveMail = True
                    End If
                    ' Marks the history as checked in this process; FeatureStatus refuses to run
                    ' until this is set.
                    _CheckedForVersion = True
                End If

                ' A locked license throws here. The outer handler then sets an expired normal
                ' demo.
                If [IsLicenseLocked]() Then
                    If RunTest Then DebugControl("Lizenz gesperrt")
                    Throw New Exceptions.LicenseLockedException
                End If

                If [IsDemo]() Then
                    If RunTest Then DebugControl("Ist Demo")
                    ' A normal demo counts against MaxDays; TrialPeriod stays 0 unless a trial
                    ' applies.
                    TrialPeriod = LicenseExt.MaxDays
                End If
                ' Licensed path. Unless the license never falls due, the update guarantee is
                ' judged by GetDateDiff in days from the license date plus twelve months to the
                ' running build's publish date; a positive result means the guarantee has run out.
                If Not [IsDemo]() Then
                    If RunTest Then DebugControl("Keine normale Demo")
                    If Not [NeverDue] Then
                        If RunTest Then DebugControl("NeverDue ist false")
                        DemoIsStillExpired = PrideTor.DateTime.GetDateDiff("d", LicenseDate.AddMonths(12), CDate(AppRunning.AppPublished)) > 0
                    Else
                        If RunTest Then DebugControl("NeverDue ist true. Alle Updates sind immer erlaubt.")
                        DemoIsStillExpired = False
                    End If

                    If Not DemoIsStillExpired Then
                        ' Within the guarantee, any newer running build becomes the licensed
                        ' version.
                        If AppRunning.IsEqual(AppLastLicensed) = LicenseItem.AppVersionCompare.VersionIsNewer Then
                            If RunTest Then DebugControl("Update installiert. Das Update ist durch die Garantie gedeckt.")
                            AppLastLicensed.CopyFrom(AppRunning)
                            MustSaveMail = True
                        End If
                    Else
                        If RunTest Then DebugControl("Die Update-Garantie ist abgelaufen.")
                        ' Guarantee over: the running major is compared with the last licensed
                        ' major, or with the license file's major when no licensed version is
                        ' recorded. Last licensed 4.x with running 5.0 starts an update demo.
                        NewInstalledMajorVersion = AppLastLicensed.AppMajorVersion
                        If NewInstalledMajorVersion = 0 Then
                            'Strange situation
                            NewInstalledMajorVersion = LicensedMajorVersion
                        End If
                        If AppRunning.AppMajorVersion > NewInstalledMajorVersion Then
                            If RunTest Then DebugControl("Neue Major-Version installiert. Garantie abgelaufen.")
                            ' Switching to the update demo keeps the edition flags, so
                            ' CheckTrialPeriod can fall back to the licensed state if this trial
                            ' expires.
                            SetStateUpdateDemo()
                            'UpdateTrial is based on the official publish date of the new (major) version.
                            'DONT CHANGE THE INSTALLATION DATE TO START A NEW UPDATE TRIAL!
                            _UpdateTrialIsRunning = True
                            TrialPeriod = LicenseExt.UpdadeDays
                            ' Only a major version above the first-installed one restarts the
                            ' update trial from this run. _NewUpdateTrial then makes
                            ' CheckTrialPeriod announce the new trial instead of showing a
                            ' reminder.
                            If AppRunning.AppMajorVersion > AppFirstInstalled.AppMajorVersion Then
                                If RunTest Then DebugControl("Beginn einer neuen Update-Demo. AppMajor ist größer als FirstInstalledMajor.")
                                AppFirstInstalled.CopyFrom(AppRunning)
                                MustSaveMail = True
                                _NewUpdateTrial = True
                            ElseIf _FirstSetup AndAlso _MailboxItemCreated Then
                                If RunTest Then DebugControl("Beginn einer neuen Update-Demo. Alte Lizenzinfo konnte nicht gelesen werden.")
                                _NewUpdateTrial = True
                            Else
                                If RunTest Then DebugControl("Update Demo läuft bereits.")
                                _NewUpdateTrial = False
                            End If
                        ElseIf AppRunning.IsEqual(AppLastLicensed) = LicenseItem.AppVersionCompare.VersionIsNewer Then
                            If RunTest Then DebugControl("Update erlaubt. Es wurde eines mit gleicher Major-Version installiert.")
                            AppLastLicensed.CopyFrom(AppRunning)
                            MustSaveMail = True
                        End If
                    End If
                End If

                ' Trial handling, for both normal and update demos.
                If [IsDemo]() Then
                    If RunTest Then DebugControl("Normale oder Update-Demo. Prüfung auf Ablauf der Demo.")
                    If Not IsStateSet(LicenseStateEnum.lsLicenseFound) AndAlso LicenseExt.FreeBasicForPrivateUsers Then
                        'If licensed as Free Basic For Private Users ignore displaying of the demo versiondialog.
                        DisplayDemo = False
                    End If
                    ' DaysToInstall holds the major version the catalogue requires, not a day
                    ' count. A required 5 with a last licensed major of 4 makes
                    ' NewLicenseIsRequired True, and the -1 error value counts as required.
                    DaysToInstall = LicenseExt.RequiredProductVersion
                    If DaysToInstall = -1 Then
                        NewLicenseIsRequired = True
                    Else
                        NewLicenseIsRequired = (AppLastLicensed.AppMajorVersion < DaysToInstall)
                    End If

                    ' An update demo whose old license still covers every catalogued feature shows
                    ' no expired dialog.
                    If IsStateSet(LicenseStateEnum.lsUpdateDemo) AndAlso Not NewLicenseIsRequired Then
                        DisplayDemo = False
                    End If
                    ' Passed as CheckTrialPeriod's DisplayError, so the trial-error dialog appears
                    ' only when the demo dialog is wanted and errors are not ignored.
                    MustRedisplayDemo = (DisplayDemo AndAlso Not IgnoreError)
                    ' CurrentLicenseState was captured right after ReadFile, before any switch to
                    ' an update demo. An expired update trial that needs no new license returns to
                    ' that licensed state.
                    CheckTrialPeriod(TrialPeriod, DisplayDemo, DisplayReminder, MustRedisplayDemo, NewLicenseIsRequired, CurrentLicenseState)
                Else
                    If RunTest Then DebugControl("Keine Prüfung auf Ablauf der Demo.")
                End If

                If Not IsStateSet(LicenseStateEnum.lsLicenseFound) Then
                    ' Select Case False stops at the first expression that is False.
                    ' SetStatePrivate is reached only when the demo is expired, a normal demo is
                    ' set and free private Basic is enabled.
                    Select Case False
                        Case [IsDemoExpired]()
                        Case IsStateSet(LicenseStateEnum.lsNormalDemo)
                        Case LicenseExt.FreeBasicForPrivateUsers
                        Case Else
                            If RunTest Then DebugControl("App läuft als kostenlose Privatversion weiter.")
                            SetStatePrivate()
                    End Select
                End If

            Catch ex As Exception
                ' Any failure ends as an expired normal demo, so errors refuse use rather than
                ' grant it.
                If Not _DoNotLogDemoError Then Log.WriteMsg(ex)
                SetStateNormalDemo()
                StateAdd(LicenseStateEnum.lsDemoExpired)
                If Not IgnoreError Then
                    MsgBox(ex.Message, MsgBoxStyle.OKOnly Or MsgBoxStyle.Exclamation)
                End If
            Finally
                ' Runs even after an error. WriteVersionInfo fetches the hidden item itself when
                ' Mail is still Nothing, and with RaiseError False it logs instead of throwing.
                If MustSaveMail Then WriteVersionInfo(Mail, False)
                If OriginalLicenseState <> _LicenseState Then
                    Try
                        RaiseEvent Change()
                    Catch ex As Exception
                    End Try
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Reads a reset file encrypted like the license file and takes field 1 as an OLE date for
        ''' a new trial start. The licensed record is cleared, both install records are set to the
        ''' running build, and the history is written with errors raised to the caller. A file with
        ''' fewer than two fields writes nothing.
        ''' </summary>
        Friend Shared Sub [ResetTrial](ByVal [FileName] As String)
            Dim Untrusted As String = ""
            Dim TrialItems() As String
            Dim Pwd As String = _LicenseExt.Mask
            Dim TrialItemsIdx As Integer
            Dim TrialDate As Date?
            Dim TrialMajor As String = ""
            ResetLicenseState()
            Untrusted = LicenseReader.Decrypt([FileName], Pwd)
            TrialItems = Untrusted.Split(CChar("|"))
            TrialItemsIdx = 1
            If TrialItems.Length > TrialItemsIdx Then
                TrialDate = Date.FromOADate(CDbl(TrialItems(TrialItemsIdx)))
            End If

            If TrialDate Is Nothing Then
            Else
                AppRunning.AppFirstRun = TrialDate
                AppFirstInstalled.CopyFrom(AppRunning)
                AppLastLicensed.Clear()
                AppLastInstalled.CopyFrom(AppRunning)
                WriteVersionInfo(Nothing, True)
            End If

            ' Clearing the last check date makes the next Verify re-run the trial check today.
            _LastCheckForTrial = Nothing
        End Sub

        ''' <summary>
        ''' Must run before Verify. It builds the product terms and fresh history records, and
        ''' stamps the running build's first run with Now, which becomes the trial start on first
        ''' setup.
        ''' </summary>
        Friend Shared Sub [Init]()
            _LicenseExt = New PrideTorLicense.LicenseExt
            _AppRunning = New LicenseItem
            _AppRunning.AppFirstRun = Now
            _AppRunning.AppPublished = LicenseExt.AppPublished
            _AppRunning.AppVersion = App.GetVersion(True, True)
            _AppFirstInstalled = New LicenseItem
            _AppLastLicensed = New LicenseItem
            _AppLastInstalled = New LicenseItem
            ResetLicenseState()
        End Sub

#End Region

        Private Shared Sub [DebugControl](ByVal msg As String)
        End Sub

        ''' <summary>
        ''' File names only; ReadFile prefixes license.txt with the common application data folder.
        ''' </summary>
        Private Const [FILE_NAME_NEW] As String = "license.txt"
        Private Const [FILE_NAME_NEWTRIAL] As String = "resettrial.txt"
        ''' <summary>
        ''' Set once an update trial starts; it makes Verify repeat its history check on each new
        ''' day.
        ''' </summary>
        Private Shared _UpdateTrialIsRunning As Boolean
        ''' <summary>
        ''' Shared field of the class's own type; no shown member reads it.
        ''' </summary>
        Private Shared _License As PrideTorLicense.License = Nothing
        Private Shared RunTest As Boolean = False

        Friend Shared ReadOnly Property [TestIsRunning]() As Boolean
            Get
                Return False
            End Get
        End Property

        Private Shared _LicenseExt As PrideTorLicense.LicenseExt = Nothing
        Friend Shared ReadOnly Property [LicenseExt]() As PrideTorLicense.LicenseExt
            Get
                Return _LicenseExt
            End Get
        End Property

        ''' <summary>
        ''' Describes the running build. The other three records are the persisted history, which
        ''' ReadVersionInfo may replace with new objects, so read them through these properties
        ''' instead of keeping references.
        ''' </summary>
        Private Shared _AppRunning As LicenseItem = Nothing
        Friend Shared ReadOnly Property [AppRunning]() As LicenseItem
            Get
                Return _AppRunning
            End Get
        End Property

        Private Shared _AppFirstInstalled As LicenseItem = Nothing
        Friend Shared ReadOnly Property [AppFirstInstalled]() As LicenseItem
            Get
                Return _AppFirstInstalled
            End Get
        End Property

        Private Shared _AppLastLicensed As LicenseItem = Nothing
        Friend Shared ReadOnly Property [AppLastLicensed]() As LicenseItem
            Get
                Return _AppLastLicensed
            End Get
        End Property

        Private Shared _AppLastInstalled As LicenseItem = Nothing
        Friend Shared ReadOnly Property [AppLastInstalled]() As LicenseItem
            Get
                Return _AppLastInstalled
            End Get
        End Property

#Region " Properties "

        ''' <summary>
        ''' Returns +1 when the feature is licensed, 0 when it is allowed under a running trial, and
        ''' -1 when it is refused. Verify must have run, either here through DoVerify or earlier;
        ''' otherwise the call throws. DataArray is only checked to be an array, and every error is
        ''' rethrown wrapped.
        ''' </summary>
        Friend Shared Function FeatureStatus(ByVal Index As PrideTorLicense.LicenseExt.FeaturesEnum, Optional ByVal DoVerify As Boolean = False, Optional ByVal DataArray As Object = Nothing) As Integer
            Dim Status As Integer
            Try
                Dim Feature As LicenseFeature
                Dim FeatureName As String
                Dim FeatureMajor As Integer
                Dim FeaturePvs As LicenseStateEnum
                If DoVerify Then
                    'Because we are in featurestatus, we ignore errors
                    _DoNotLogDemoError = True
                    Verify(False, False, True)
                    _DoNotLogDemoError = False
                End If

                If Not _CheckedForVersion Then
                    Throw New ArgumentException("#debug: first call verify")
                End If

                If Not DataArray Is Nothing Then
                    If Not IsArray(DataArray) Then
                        Throw New ArgumentException("#debug: DataArray invalid")
                    End If
                End If

                FeatureName = _LicenseExt.GetFeatureName(Index)
                Feature = _LicenseExt.FeaturesItem(FeatureName)

                If Feature Is Nothing Then
                    Throw New ArgumentException("#debug: feature missed in catalog")
                End If

                FeatureMajor = Feature.MajorVersion
                FeaturePvs = Feature.ProductVersion

                ' Version test first: a licensed major at or above the feature's major, or the
                ' free private Basic state, grants +1; a demo that is neither expired nor locked
                ' gives 0.
                If AppLastLicensed.AppMajorVersion >= FeatureMajor Then
                    Status = +1
                ElseIf IsStateSet(LicenseStateEnum.lsFreeBasic) Then
                    Status = +1
                ElseIf [IsDemo]() AndAlso Not [IsDemoExpiredOrLocked]() Then
                    Status = 0
                Else
                    Status = -1
                End If

                ' The edition test applies only to +1. A feature needing Professional is refused
                ' for a Basic-only license, while Enterprise passes every level. The free private
                ' state sets lsBasic, so it passes Basic features.
                If Status = 1 Then
                    Select Case FeaturePvs
                        Case LicenseStateEnum.lsBasic
                            Select Case True
                                Case IsStateSet(LicenseStateEnum.lsBasic)
                                Case IsStateSet(LicenseStateEnum.lsProfessional)
                                Case IsStateSet(LicenseStateEnum.lsEnterprise)
                                Case Else
                                    Status = -1
                            End Select

                        Case LicenseStateEnum.lsProfessional
                            Select Case True
                                Case IsStateSet(LicenseStateEnum.lsProfessional)
                                Case IsStateSet(LicenseStateEnum.lsEnterprise)
                                Case Else
                                    Status = -1
                            End Select
                        Case LicenseStateEnum.lsEnterprise
                            Select Case True
                                Case IsStateSet(LicenseStateEnum.lsEnterprise)
                                Case Else
                                    Status = -1
                            End Select
                    End Select
                End If

                Return Status

            Catch ex As Exception
                Status = -1
                Throw New Exception(ex.Message, ex)
            End Try
        End Function

        ''' <summary>
        ''' Treats both a trial (0) and a licensed (+1) result as allowed. After an error it logs
        ''' and returns the Boolean default, False.
        ''' </summary>
        Friend Shared Function IsFeatureAllowed(ByVal Index As PrideTorLicense.LicenseExt.FeaturesEnum, Optional ByVal DoVerify As Boolean = False) As Boolean
            Try
                Return (FeatureStatus(Index, DoVerify) > -1)
            Catch ex As Exception
                Log.WriteMsg(ex)
            End Try
        End Function

        ''' <summary>
        ''' Numeric field 5 of the license file. ResetLicenseState and SetStateNormalDemo set it to
        ''' 0, and SetStatePrivate sets it to 1.
        ''' </summary>
        Friend Shared ReadOnly Property [Cal]() As Integer
            Get
                Return _Cal
            End Get
        End Property

        ''' <summary>
        ''' A normal demo returns the demo allowance. An update demo returns Cal when it is -1 or
        ''' larger than the demo allowance, and the allowance otherwise: Cal 3 with an allowance of
        ''' 1 gives 3. Licensed states return Cal, and errors return 0.
        ''' </summary>
        Friend Shared ReadOnly Property [AccessAllowed]() As Integer
            Get
                Try
                    If IsStateSet(LicenseStateEnum.lsNormalDemo) Then
                        Return _LicenseExt.DemoAccessAllowed
                    ElseIf IsStateSet(LicenseStateEnum.lsUpdateDemo) Then
                        Select Case Cal
                            Case -1
                                Return Cal
                            Case Is > _LicenseExt.DemoAccessAllowed
                                Return Cal
                            Case Else
                                Return _LicenseExt.DemoAccessAllowed
                        End Select
                    Else
                        Return Cal
                    End If
                Catch ex As Exception
                    Log.WriteMsg(ex)
                    Return 0
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Written only by GetDaysRemaining; -1 means expired or unknown.
        ''' </summary>
        Private Shared _DaysRemaining As Integer = 0
        Friend Shared ReadOnly Property [DaysRemaining]() As Integer
            Get
                Return _DaysRemaining
            End Get
        End Property

        ''' <summary>
        ''' Re-verifies only while in a demo or locked, optionally showing the demo dialog at most
        ''' once a day. Any error counts as expired or locked.
        ''' </summary>
        Friend Shared ReadOnly Property [IsDemoStillExpiredOrLocked](Optional ByVal DisplayDemo As Boolean = True, Optional ByVal DisplayDemoOnceADay As Boolean = False, Optional ByVal DisplayVerifyError As Boolean = True) As Boolean
            Get
                Try
                    If [IsDemo]() OrElse [IsLicenseLocked]() Then
                        If DisplayDemo AndAlso DisplayDemoOnceADay AndAlso DemoDlgDisplayedToday() Then DisplayDemo = False
                        [Verify](DisplayDemo, True, Not DisplayVerifyError)
                    End If
                    Return [IsDemoExpiredOrLocked]()
                Catch ex As Exception
                    Log.WriteMsg(ex)
                    Return True
                End Try
            End Get
        End Property

        ''' <summary>
        ''' EnsureVerifyOnce verifies only when the trial has not been checked today. The empty Case
        ''' branches fall through to Return True.
        ''' </summary>
        Friend Shared ReadOnly Property [IsDemoExpiredOrLocked](Optional ByVal DoVerify As Boolean = False, Optional ByVal EnsureVerifyOnce As Boolean = False) As Boolean
            Get
                If Not DoVerify AndAlso EnsureVerifyOnce Then
                    DoVerify = Not AlreadyCheckedForExpiredTrial
                End If
                If DoVerify Then
                    'Because we are in featurestatus, we ignore errors
                    _DoNotLogDemoError = True
                    [Verify](False, False, True)
                    _DoNotLogDemoError = False
                End If
                Select Case True
                    Case IsStateSet(LicenseStateEnum.lsDemoExpired)
                    Case IsStateSet(LicenseStateEnum.lsLocked)
                    Case Else
                        Return False
                End Select
                Return True
            End Get
        End Property

        ''' <summary>
        ''' True only for the expired flag; a locked license is not counted here.
        ''' </summary>
        Friend Shared ReadOnly Property [IsDemoExpired](Optional ByVal DoVerify As Boolean = False, Optional ByVal EnsureVerifyOnce As Boolean = False) As Boolean
            Get
                If Not DoVerify AndAlso EnsureVerifyOnce Then
                    DoVerify = Not AlreadyCheckedForExpiredTrial
                End If
                If DoVerify Then
                    'Because we are in featurestatus, we ignore errors
                    _DoNotLogDemoError = True
                    [Verify](False, False, True)
                    _DoNotLogDemoError = False
                End If
                Return IsStateSet(LicenseStateEnum.lsDemoExpired)
            End Get
        End Property

        Friend Shared ReadOnly Property [IsLicenseLocked](Optional ByVal DoVerify As Boolean = False) As Boolean
            Get
                If DoVerify Then
                    'Because we are in featurestatus, we ignore errors
                    _DoNotLogDemoError = True
                    [Verify](False, False, True)
                    _DoNotLogDemoError = False
                End If
                Return IsStateSet(LicenseStateEnum.lsLocked)
            End Get
        End Property

        ''' <summary>
        ''' Outside a demo, reports whether any feature at or below the running edition is refused.
        ''' The editions are compared by their flag values. A demo returns False and an error
        ''' returns True.
        ''' </summary>
        Friend Shared ReadOnly Property [HasLimitedFeatures]() As Boolean
            Get
                Dim Feature As LicenseFeature
                Dim I As Integer
                Dim m_Limited As Boolean = False
                Try
                    If [IsDemo]() Then Return m_Limited
                    Dim m_LicensedVersion As Integer = AppRunsAsVersion()
                    For I = _LicenseExt.FeaturesCount To 1 Step -1
                        Feature = _LicenseExt.FeaturesItem(I)
                        If CInt(Feature.ProductVersion) <= m_LicensedVersion AndAlso FeatureStatus(Feature.Index) = -1 Then
                            m_Limited = True
                            Exit For
                        End If
                    Next
                    Return m_Limited
                Catch ex As Exception
                    Log.WriteMsg(ex)
                    Return True
                End Try
            End Get
        End Property

        ''' <summary>
        ''' True for either a normal or an update demo.
        ''' </summary>
        Friend Shared ReadOnly Property [IsDemo](Optional ByVal DoVerify As Boolean = False, Optional ByVal EnsureVerifyOnce As Boolean = False) As Boolean
            Get
                If Not DoVerify AndAlso EnsureVerifyOnce Then
                    DoVerify = Not AlreadyCheckedForExpiredTrial
                End If
                If DoVerify Then
                    'Because we are in featurestatus, we ignore errors
                    _DoNotLogDemoError = True
                    [Verify](False, False, True)
                    _DoNotLogDemoError = False
                End If
                Select Case True
                    Case IsStateSet(LicenseStateEnum.lsNormalDemo)
                    Case IsStateSet(LicenseStateEnum.lsUpdateDemo)
                    Case Else
                        Return False
                End Select
                Return True
            End Get
        End Property

        Friend Shared ReadOnly Property [IsBasic](Optional ByVal DoVerify As Boolean = False) As Boolean
            Get
                If DoVerify Then
                    'Because we are in featurestatus, we ignore errors
                    _DoNotLogDemoError = True
                    [Verify](False, False, True)
                    _DoNotLogDemoError = False
                End If
                Return IsStateSet(LicenseStateEnum.lsBasic)
            End Get
        End Property

        Friend Shared ReadOnly Property [IsProfessional](Optional ByVal DoVerify As Boolean = False) As Boolean
            Get
                If DoVerify Then
                    'Because we are in featurestatus, we ignore errors
                    _DoNotLogDemoError = True
                    [Verify](False, False, True)
                    _DoNotLogDemoError = False
                End If
                Return IsStateSet(LicenseStateEnum.lsProfessional)
            End Get
        End Property

        Friend Shared ReadOnly Property [IsEnterprise](Optional ByVal DoVerify As Boolean = False) As Boolean
            Get
                If DoVerify Then
                    'Because we are in featurestatus, we ignore errors
                    _DoNotLogDemoError = True
                    [Verify](False, False, True)
                    _DoNotLogDemoError = False
                End If
                Return IsStateSet(LicenseStateEnum.lsEnterprise)
            End Get
        End Property

        ''' <summary>
        ''' Licensed states return the first edition flag found, checking Basic before Professional;
        ''' with no edition flag set, the result is 0. Demos return the catalogue's demo edition.
        ''' </summary>
        Friend Shared ReadOnly Property [AppRunsAsVersion](Optional ByVal DoVerify As Boolean = False) As Integer
            Get
                Dim ProductVersion As LicenseStateEnum
                If DoVerify Then
                    'Because we are in featurestatus, we ignore errors
                    _DoNotLogDemoError = True
                    [Verify](False, False, True)
                    _DoNotLogDemoError = False
                End If

                If Not [IsDemo]() Then
                    If IsStateSet(LicenseStateEnum.lsBasic) Then
                        ProductVersion = LicenseStateEnum.lsBasic
                    ElseIf IsStateSet(LicenseStateEnum.lsProfessional) Then
                        ProductVersion = LicenseStateEnum.lsProfessional
                    ElseIf IsStateSet(LicenseStateEnum.lsEnterprise) Then
                        ProductVersion = LicenseStateEnum.lsEnterprise
                    End If
                Else
                    ProductVersion = LicenseExt.DemoLicenseVersionAllowed
                End If
                Return ProductVersion
            End Get
        End Property

        ''' <summary>
        ''' Returns "" when no edition applies.
        ''' </summary>
        Friend Shared ReadOnly Property [AppRunsAsVersionName]() As String
            Get
                Select Case CType(AppRunsAsVersion(), LicenseStateEnum)
                    Case LicenseStateEnum.lsBasic
                        Return "Basic"
                    Case LicenseStateEnum.lsProfessional
                        Return "Professional"
                    Case LicenseStateEnum.lsEnterprise
                        Return "Enterprise"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property

        Private Shared _NeverDue As Boolean = False
        Friend Shared ReadOnly Property [NeverDue]() As Boolean
            Get
                Return _NeverDue
            End Get
        End Property

        ''' <summary>
        ''' Starts as expired, so everything is refused until Init and Verify have set a state.
        ''' </summary>
        Private Shared _LicenseState As LicenseStateEnum = LicenseStateEnum.lsDemoExpired
        Private Shared ReadOnly Property [LicenseState]() As LicenseStateEnum
            Get
                Return _LicenseState
            End Get
        End Property

        ''' <summary>
        ''' Full path of the license file last read, set by ReadFile.
        ''' </summary>
        Private Shared _File As String = ""
        Friend Shared ReadOnly Property [File]() As String
            Get
                Return _File
            End Get
        End Property

        Friend Shared ReadOnly Property [LicenseFileName]() As String
            Get
                Return [FILE_NAME_NEW]
            End Get
        End Property

        Friend Shared ReadOnly Property [ResetTrialFileName]() As String
            Get
                Return [FILE_NAME_NEWTRIAL]
            End Get
        End Property

        Private Shared _NewUpdateTrial As Boolean = False
        Private Shared _Cal As Integer = 0
        Private Shared _ProductName As String = ""
        Private Shared _LicenseID As String = ""
        Private Shared _LicenseVersionName As String = ""
        Private Shared _Customer As String = ""
        Private Shared _EMail As String = ""
        ''' <summary>
        ''' Nullable because ReadFile sets it only when field 2 is present.
        ''' </summary>
        Private Shared _LicenseDate As Date? = Nothing
        Private Shared _LicensedMajorVersion As Integer = 0

        Friend Shared ReadOnly Property [LicenseDate]() As Date
            Get
                Return CDate(_LicenseDate)
            End Get
        End Property
        Friend Shared ReadOnly Property [LicensedMajorVersion]() As Integer
            Get
                Return _LicensedMajorVersion
            End Get
        End Property
        Friend Shared ReadOnly Property [LicenseID]() As String
            Get
                Return _LicenseID
            End Get
        End Property

        Friend Shared ReadOnly Property [Customer]() As String
            Get
                Return _Customer
            End Get
        End Property

        Friend Shared ReadOnly Property [EMail]() As String
            Get
                Return _EMail
            End Get
        End Property

        Friend Shared ReadOnly Property [ProductName]() As String
            Get
                Return _ProductName
            End Get
        End Property

        ''' <summary>
        ''' Set to Today by CheckTrialPeriod after a successful check, and cleared on errors and by
        ''' ResetTrial. AlreadyCheckedForExpiredTrial compares it with Today, so a new day triggers
        ''' a new check.
        ''' </summary>
        Private Shared _LastCheckForTrial As Date? = Nothing
        Private Shared _CheckedForVersion As Boolean = False
        Friend Shared ReadOnly Property [AlreadyCheckedForExpiredTrial]() As Boolean
            Get
                If Not _LastCheckForTrial Is Nothing Then
                    Return (PrideTor.DateTime.GetDateDiff("d", CDate(_LastCheckForTrial), Today) = 0)
                Else
                    Return False
                End If
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Set by GetHiddenMessage when it had to create the item, and cleared once
        ''' WriteVersionInfo has saved it.
        ''' </summary>
        Private Shared _MailboxItemCreated As Boolean = False
        Private Shared _FirstSetup As Boolean = False
        Friend Shared ReadOnly Property [FirstSetup]() As Boolean
            Get
                Return _FirstSetup
            End Get
        End Property

        ''' <summary>
        ''' Set around the quiet Verify calls to keep their errors out of the log.
        ''' </summary>
        Private Shared _DoNotLogDemoError As Boolean = False
        ''' <summary>
        ''' Written into the attachment name "pridetor4.txt" and the registry prefix "#pridetor4#";
        ''' ReadVersionInfo decrypts only versions above 3.
        ''' </summary>
        Private Shared _Version As Integer = 4

        Private Shared ReadOnly Property [Copyright]() As String
            Get
                Return My.Application.Info.Copyright
            End Get
        End Property

        ''' <summary>
        ''' True when every bit of Value is already set, so a combined value needs all of its bits,
        ''' and lsNone is always True.
        ''' </summary>
        Friend Shared Function [IsStateSet](ByVal Value As LicenseStateEnum, Optional ByVal DoVerify As Boolean = False) As Boolean
            If DoVerify Then
                'Because we are in featurestatus, we ignore errors
                _DoNotLogDemoError = True
                [Verify](False, False, True)
                _DoNotLogDemoError = False
            End If

            Return (LicenseState = CType((LicenseState Or Value), LicenseStateEnum))
        End Function

        ''' <summary>
        ''' Sets the given bits, leaving the others as they are.
        ''' </summary>
        Private Shared Sub [StateAdd](ByVal Value As LicenseStateEnum)
            _LicenseState = CType((LicenseState Or Value), LicenseStateEnum)
        End Sub

        ''' <summary>
        ''' Clears the bits only when all of them are set, because Xor would otherwise turn missing
        ''' bits on. With state 65, removing 64 leaves 1, and removing 128 leaves 65 unchanged.
        ''' </summary>
        Private Shared Sub [StateRemove](ByVal Value As LicenseStateEnum)
            If CType((LicenseState Or Value), LicenseStateEnum) = LicenseState Then
                _LicenseState = CType((LicenseState Xor Value), LicenseStateEnum)
            End If
        End Sub

        ''' <summary>
        ''' Returns to a plain normal demo without license data. _LicenseID, _ProductName, _EMail
        ''' and _LicenseDate keep their values until ReadFile overwrites them.
        ''' </summary>
        Private Shared Sub [ResetLicenseState]()
            StateRemove(LicenseStateEnum.lsLicenseFound)
            StateAdd(LicenseStateEnum.lsNormalDemo)
            StateRemove(LicenseStateEnum.lsUpdateDemo)
            StateRemove(LicenseStateEnum.lsDemoExpired)
            _NewUpdateTrial = False
            _Cal = 0
            StateRemove(LicenseStateEnum.lsBasic)
            StateRemove(LicenseStateEnum.lsProfessional)
            StateRemove(LicenseStateEnum.lsEnterprise)
            StateRemove(LicenseStateEnum.lsLocked)
            StateRemove(LicenseStateEnum.lsFreeBasic)
            _LicenseVersionName = ""
            _Customer = ""
            _NeverDue = False
            _LicensedMajorVersion = 0
        End Sub

        ''' <summary>
        ''' Free private Basic: Basic plus FreeBasic with Cal 1. lsLicenseFound and lsLocked are
        ''' left as they are.
        ''' </summary>
        Private Shared Sub [SetStatePrivate]()
            StateRemove(LicenseStateEnum.lsNormalDemo)
            StateRemove(LicenseStateEnum.lsUpdateDemo)
            StateRemove(LicenseStateEnum.lsDemoExpired)

            _NewUpdateTrial = False
            _Cal = 1

            StateAdd(LicenseStateEnum.lsBasic)
            StateRemove(LicenseStateEnum.lsProfessional)
            StateRemove(LicenseStateEnum.lsEnterprise)
            StateAdd(LicenseStateEnum.lsFreeBasic)
        End Sub

        ''' <summary>
        ''' Leaves lsLocked, lsFreeBasic and lsLicenseFound alone; SetStateLocked relies on adding
        ''' lsLocked after it.
        ''' </summary>
        Private Shared Sub [SetStateNormalDemo]()
            StateAdd(LicenseStateEnum.lsNormalDemo)
            StateRemove(LicenseStateEnum.lsUpdateDemo)
            StateRemove(LicenseStateEnum.lsDemoExpired)
            _NewUpdateTrial = False

            _Cal = 0
            StateRemove(LicenseStateEnum.lsBasic)
            StateRemove(LicenseStateEnum.lsProfessional)
            StateRemove(LicenseStateEnum.lsEnterprise)
        End Sub

        ''' <summary>
        ''' Keeps the edition flags, so FeatureStatus can still check editions during an update
        ''' trial.
        ''' </summary>
        Private Shared Sub [SetStateUpdateDemo]()
            StateRemove(LicenseStateEnum.lsNormalDemo)
            StateAdd(LicenseStateEnum.lsUpdateDemo)
            StateRemove(LicenseStateEnum.lsDemoExpired)
            _NewUpdateTrial = False
            StateRemove(LicenseStateEnum.lsFreeBasic)
        End Sub

        ''' <summary>
        ''' Locked means a normal demo plus the lock flag, which GetDaysRemaining turns into an
        ''' expired trial.
        ''' </summary>
        Private Shared Sub [SetStateLocked]()
            SetStateNormalDemo()
            StateAdd(LicenseStateEnum.lsLocked)
        End Sub

        ''' <summary>
        ''' Decrypts the license file and maps its "|" fields: 0 product name, 2 license date as an
        ''' OLE number, 3 ID, 4 edition, 5 Cal, 6 customer, 7 e-mail, 9 never-due flag and 10
        ''' licensed major version. Missing fields keep their previous values. Decryption errors
        ''' propagate to Verify before lsLicenseFound is set.
        ''' </summary>
        Private Shared Sub [ReadFile]()
            Dim Untrusted As String = ""
            Dim LicenseItems() As String
            Dim Pwd As String = _LicenseExt.Mask
            Dim LicenseItemsIdx As Integer
            Dim productVersion As String = ""
            _File = PrideTor.Folder.GetFolderCommonAppData & FILE_NAME_NEW
            Untrusted = LicenseReader.Decrypt(_File, Pwd)

            StateAdd(LicenseStateEnum.lsLicenseFound)

            ' Parse errors are only logged; lsLicenseFound stays set and the fields read so far
            ' remain.
            Try
                'Now we have the licenseinfo in [untrusted]
                LicenseItems = Untrusted.Split("|"c)

                LicenseItemsIdx = 0
                If LicenseItems.Length > LicenseItemsIdx Then _ProductName = LicenseItems(LicenseItemsIdx)
                LicenseItemsIdx = 2
                If LicenseItems.Length > LicenseItemsIdx Then _LicenseDate = Date.FromOADate(CDbl(LicenseItems(LicenseItemsIdx)))
                LicenseItemsIdx = 3
                If LicenseItems.Length > LicenseItemsIdx Then _LicenseID = LicenseItems(LicenseItemsIdx)
                ' The demo flags go once fields 0 to 3 have been read; an unrecognised edition
                ' puts the normal demo back.
                StateRemove(LicenseStateEnum.lsNormalDemo)
                StateRemove(LicenseStateEnum.lsUpdateDemo)
                _NewUpdateTrial = False

                LicenseItemsIdx = 4
                If LicenseItems.Length > LicenseItemsIdx Then productVersion = LicenseItems(LicenseItemsIdx).ToLower
                Select Case productVersion
                    ' "standard" is accepted as another name for Basic; the comparison is
                    ' lower-case.
                    Case "basic", "standard"
                        StateAdd(LicenseStateEnum.lsBasic)
                    Case "professional"
                        StateAdd(LicenseStateEnum.lsProfessional)
                    Case "enterprise"
                        StateAdd(LicenseStateEnum.lsEnterprise)
                    Case Else
                        StateAdd(LicenseStateEnum.lsNormalDemo)
                End Select

                ' The edition name is kept only for recognised editions.
                If Not IsStateSet(LicenseStateEnum.lsNormalDemo) Then
                    LicenseItemsIdx = 4
                    If LicenseItems.Length > LicenseItemsIdx Then _LicenseVersionName = LicenseItems(LicenseItemsIdx)
                End If

                LicenseItemsIdx = 5
                If LicenseItems.Length > LicenseItemsIdx Then
                    If IsNumeric(LicenseItems(LicenseItemsIdx)) Then _Cal = CInt(LicenseItems(LicenseItemsIdx))
                End If
                LicenseItemsIdx = 6
                If LicenseItems.Length > LicenseItemsIdx Then _Customer = LicenseItems(LicenseItemsIdx)
                LicenseItemsIdx = 7
                If LicenseItems.Length > LicenseItemsIdx Then _EMail = LicenseItems(LicenseItemsIdx)
                LicenseItemsIdx = 9
                _NeverDue = False
                If LicenseItems.Length > LicenseItemsIdx Then
                    If IsNumeric(LicenseItems(LicenseItemsIdx)) Then
                        ' Any non-zero number means the update guarantee never runs out.
                        _NeverDue = CBool(LicenseItems(LicenseItemsIdx))
                    End If
                End If

                LicenseItemsIdx = 10
                If LicenseItems.Length > LicenseItemsIdx AndAlso IsNumeric(LicenseItems(LicenseItemsIdx)) Then
                    _LicensedMajorVersion = CInt(LicenseItems(LicenseItemsIdx))
                Else
                    ' Without a numeric field 10, the license covers the running major version.
                    _LicensedMajorVersion = _LicenseExt.DefaultMajorVersion
                End If
            Catch ex As Exception
                Log.WriteMsg(ex)
            End Try

            ' An empty ID skips the validity check and so cannot lock the license.
            If _LicenseID.Length = 0 Then Return
            If [LicenseExt].IsValid(_LicenseID) = False Then
                SetStateLocked()
            End If

        End Sub

        ''' <summary>
        ''' Counts the remaining days, decides expiry, shows at most the relevant dialogs and stamps
        ''' today's check. OriginalLicenseState is the state right after ReadFile, which an expired
        ''' update trial falls back to when no new license is needed.
        ''' </summary>
        Private Shared Sub [CheckTrialPeriod](ByVal TrialPeriod As Integer, ByVal DisplayDemo As Boolean, ByVal DisplayReminder As Boolean, ByVal DisplayError As Boolean, ByVal NewLicenseIsRequired As Boolean, ByVal OriginalLicenseState As LicenseStateEnum)
            Dim IsTrialExpired As Boolean = False
            Dim ReminderAfterDays As Integer
            Try
                GetDaysRemaining(TrialPeriod, DisplayError)
                ' Zero days left is still a running trial; the trial expires at -1.
                If _DaysRemaining >= 0 Then
                    'Demo is not expired
                    If RunTest Then DebugControl("Demo ist nicht abgelaufen")
                    IsTrialExpired = False
                Else
                    If RunTest Then DebugControl("Demo ist abgelaufen")

                    IsTrialExpired = True
                    _NewUpdateTrial = False

                    If IsStateSet(LicenseStateEnum.lsUpdateDemo) AndAlso Not NewLicenseIsRequired Then
                        If RunTest Then DebugControl("App kann eingeschränkt weitergenutzt werden.")

                        ' Reverting to the post-read licensed state lets the app keep running on
                        ' its old license after the update trial ends.
                        _LicenseState = OriginalLicenseState
                    Else
                        If RunTest Then DebugControl("App kann nicht mehr weitergenutzt werden.")

                        StateAdd(LicenseStateEnum.lsDemoExpired)
                    End If

                End If

                If Not IsTrialExpired Then
                    ' A newly started update trial gets its announcement instead of a reminder.
                    If _NewUpdateTrial Then
                        If RunTest Then DebugControl("Hinweis auf Beginn einer neuen Update-Demo. Reminder wird unterdrückt.")
                        DisplayReminder = False
                        Dim Form As PrideTorLicenseForm = New PrideTorLicenseForm
                        Dim Dlg As Support.SupportMail = Form.DisplayUpdateTrial(TrialPeriod)
                        If Not Dlg Is Nothing Then Dlg.Display()
                    End If
                    If DisplayReminder Then
                        'The user should get a reminder that the demo needs to be licensed, atleast x days before the demo expires.
                        ReminderAfterDays = LicenseExt.ReminderDays
                        ' With ReminderDays 7, a trial with 8 days left is suppressed and one with
                        ' 7 is not.
                        If ReminderAfterDays < 0 OrElse ReminderAfterDays < _DaysRemaining Then
                            If RunTest Then DebugControl("Demo läuft noch lange. Reminder wird unterdrückt.")
                            DisplayReminder = False
                        End If
                    End If
                    ' ReminderDisplayedToday limits the reminder to once a day across restarts.
                    If DisplayReminder AndAlso ReminderDisplayedToday() Then
                        If RunTest Then DebugControl("Reminder wurde heute schon angezeigt. Reminder wird unterdrückt.")
                        DisplayReminder = False
                    End If

                    If DisplayReminder Then
                        If RunTest Then DebugControl("Reminder wird angezeigt.")
                        Dim Form As PrideTorLicenseForm = New PrideTorLicenseForm
                        Dim Dlg As Support.SupportMail = Nothing
                        If IsStateSet(LicenseStateEnum.lsUpdateDemo) Then
                            Dlg = Form.DisplayUpdateReminder(_DaysRemaining)
                        Else
                            Dlg = Form.DisplayNormalReminder(_DaysRemaining)
                        End If

                        If Not Dlg Is Nothing Then Dlg.Display()
                        ' Stores the time in the registry so later runs today skip the reminder.
                        SetLastReminderDate()
                    End If
                Else
                    'Trial is expired
                    If DisplayDemo Then
                        Dim Form As PrideTorLicenseForm = New PrideTorLicenseForm
                        If IsStateSet(LicenseStateEnum.lsNormalDemo) Then
                            If RunTest Then DebugControl("Zeige Hinweis, dass Demo abgelaufen ist.")
                            ' Which expired dialog appears depends on whether the normal or the
                            ' update demo flag is set.
                            Dim Dlg As Support.SupportMail = Form.DisplayNormalTrialExpired()
                            If Not Dlg Is Nothing Then Dlg.Display()

                        ElseIf IsStateSet(LicenseStateEnum.lsUpdateDemo) Then
                            If RunTest Then DebugControl("Zeige Hinweis, dass ein Downgrade erforderlich ist.")
                            Dim Dlg As Support.SupportMail = Nothing
                            ' The update-trial dialog names the last licensed major version,
                            ' falling back to the license file's major when none is recorded.
                            If AppLastLicensed.AppMajorVersion <> 0 Then
                                Dlg = Form.DisplayUpdateTrialExpired(CStr(AppLastLicensed.AppMajorVersion), NewLicenseIsRequired)
                            Else
                                Dlg = Form.DisplayUpdateTrialExpired(LicensedMajorVersion.ToString, NewLicenseIsRequired)
                            End If
                            If Not Dlg Is Nothing Then Dlg.Display()
                        End If
                        ' Lets DemoDlgDisplayedToday suppress the dialog for the rest of the day
                        ' when callers ask for it.
                        SetLastDemoDlgDate()
                    End If

                End If
                _LastCheckForTrial = Today

            Catch ex As Exception
                Log.WriteMsg(ex)
                _LastCheckForTrial = Nothing
                ' A failed check leaves today unstamped, so the next Verify tries again.
                If DisplayError Then DisplayTrialError()
            End Try
        End Sub

        ''' <summary>
        ''' Days left equal TrialPeriod minus GetDateDiff in days from the trial start to today. A
        ''' locked license, or a missing first-run date, leaves -1, which means expired.
        ''' </summary>
        Private Shared Sub [GetDaysRemaining](ByVal TrialPeriod As Integer, ByVal DisplayError As Boolean)
            Dim LicenseStartDate As Date?
            _DaysRemaining = -1
            Try
                If Not [IsLicenseLocked]() Then
                    LicenseStartDate = AppFirstInstalled.AppFirstRun
                    If Not LicenseStartDate Is Nothing Then
                        _DaysRemaining = TrialPeriod - PrideTor.DateTime.GetDateDiff("d", CDate(LicenseStartDate), Today)
                    End If
                End If
            Catch ex As Exception
                Log.WriteMsg(ex)
                If DisplayError Then DisplayTrialError()
            End Try
        End Sub

        ''' <summary>
        ''' Shows the localized error text, then prepares a support mail carrying the license and
        ''' customer information.
        ''' </summary>
        Private Shared Sub [DisplayTrialError]()
            Dim Dlg As Support.SupportMail
            Dim Mask As String = GetResource(2123)
            MsgBox(Mask, MsgBoxStyle.Information Or MsgBoxStyle.OKOnly)

            Mask = GetResource(2124)
            Dim Supp As Support = New Support
            Dlg = Nothing
            Dlg = Supp.CreateSupportRequest(GetLicenseInfo, GetCustomerInfo, Mask)
            If Not Dlg Is Nothing Then Dlg.Display()

        End Sub

        ''' <summary>
        ''' Demo is tested first, so an update trial reports "d" even with edition flags set. The
        ''' result joins the letter and Cal with ";", for example "b;1" for free private Basic.
        ''' </summary>
        Friend Shared Function [GetLicenseInfo]() As String
            Dim LicenseInfo As String
            If [IsDemo]() Then
                LicenseInfo = "d"
            ElseIf [IsBasic]() Then
                LicenseInfo = "b"
            ElseIf [IsProfessional]() Then
                LicenseInfo = "p"
            ElseIf [IsEnterprise]() Then
                LicenseInfo = "e"
            Else
                LicenseInfo = "u" 'unknown
            End If
            LicenseInfo = LicenseInfo & ";" & [Cal]

            Return LicenseInfo
        End Function

        ''' <summary>
        ''' Joins the localized labels with the customer name and the license ID, on two lines.
        ''' </summary>
        Friend Shared Function [GetCustomerInfo]() As String
            Dim CustomerInfo As String
            CustomerInfo = GetResource(2126) & Customer & vbCrLf & GetResource(2127) & LicenseID
            Return CustomerInfo
        End Function

        ''' <summary>
        ''' Loads the install history from two stores. The mail store is attachment 1 of the hidden
        ''' item, read as character codes. The registry store is the text "#pridetor&lt;N&gt;#"
        ''' followed by space-separated hex codes. Both are AES-decrypted with ProductID and split
        ''' by "/" into three blocks. Registry data wins when both are valid. FirstSetup is set when
        ''' neither store was found or neither is valid, and any invalid store forces a rewrite.
        ''' </summary>
        Private Shared Sub [ReadVersionInfo](ByVal [Mail] As Redemption.RDOMail, ByRef MustSaveMail As Boolean)
            Dim Attachment As Redemption.RDOAttachment = Nothing
            Dim Data As Object = Nothing
            Dim MailInfo As String = ""
            Dim RegInfo As String = ""
            Dim RegInfos() As String
            Dim InfoIsOK As Boolean
            Dim MailInfoIsOK As Boolean
            Dim MailLaIn As LicenseItem = Nothing
            Dim MailFiIn_Key As LicenseItem = Nothing
            Dim MailLaIn_Key As LicenseItem = Nothing
            Dim MailVersion As Integer
            Dim FirstInfoPart As Integer
            Dim RegInfoFound As Boolean
            Dim RegInfoIsOK As Boolean
            Dim RegLaIn As LicenseItem = Nothing
            Dim RegFiIn_Key As LicenseItem = Nothing
            Dim RegLaIn_Key As LicenseItem = Nothing
            Dim RegVersion As Integer

            ' Only an existing item is read; one that GetHiddenMessage just created has no
            ' history.
            If Not _MailboxItemCreated AndAlso Not [Mail] Is Nothing AndAlso [Mail].Attachments.Count <> 0 Then
                ' Hole Attachment 1
                Attachment = [Mail].Attachments.Item(1)
                If Not Attachment.AsArray Is Nothing Then Data = Attachment.AsArray
            End If
            RegInfo = GetRegistryData()

            If IsNothing(Data) Then
                MustSaveMail = True
            Else
                InfoIsOK = True
            End If

            If RegInfo.Length = 0 Then
                MustSaveMail = True
            Else
                RegInfoFound = True
            End If

            If InfoIsOK Then 'MailInfos
                If Attachment.FileName.StartsWith("pridetor", StringComparison.OrdinalIgnoreCase) Then
                    ' "pridetor" has 8 characters, so the format number runs from index 8 to the
                    ' first dot: "pridetor4.txt" gives Substring(8, 1) = "4".
                    FirstInfoPart = Attachment.FileName.IndexOf(".", 8)
                    MailVersion = CInt(Attachment.FileName.Substring(8, FirstInfoPart - 8))
                End If

                ' A format of 3 or below, or a name without the prefix (format 0), marks the mail
                ' data invalid, so it is rewritten.
                If MailVersion > 3 Then
                    For I As Integer = 0 To Data.Length - 1
                        ' Rebuilds the encrypted text from the stored character codes, the reverse
                        ' of WriteVersionInfo.
                        MailInfo = MailInfo & Chr(CInt(Data(I)))
                    Next

                    Try
                        MailInfo = PrideTor.Crypt.AES.Decrypt(MailInfo, _LicenseExt.ProductID)
                        Data = MailInfo.Split("/"c)
                        MailInfo = ""
                        ReadVersionInfo_Ex(DirectCast(Data, Object()), MailFiIn_Key, MailLaIn_Key, MailLaIn, MailInfoIsOK)

                    Catch ex As Exception
                        ' Any decryption or parse failure marks the mail data invalid.
                        MailInfoIsOK = False
                        Try
                            Throw New Exceptions.UnknownAppInfoException(ex)
                        Catch ex2 As Exception
                            Log.WriteMsg(ex)
                        End Try
                    End Try
                Else
                    MailInfoIsOK = False
                End If

            End If

            If RegInfoFound Then

                If RegInfo.StartsWith("#pridetor", StringComparison.OrdinalIgnoreCase) Then
                    ' "#pridetor" has 9 characters, so "#pridetor4#…" gives IndexOf("#", 9) = 10
                    ' and the format "4".
                    FirstInfoPart = RegInfo.IndexOf("#", 9)
                    RegVersion = CInt(RegInfo.Substring(9, FirstInfoPart - 9))
                End If

                If RegVersion > 3 Then
                    RegInfo = RegInfo.Substring(FirstInfoPart + 1)
                    RegInfos = RegInfo.Split(" "c)
                    RegInfo = ""

                    For I As Integer = 0 To RegInfos.Length - 1
                        ' The "&h" prefix makes CInt read each token as hex: "41" becomes 65, the
                        ' character "A".
                        RegInfo = RegInfo & Chr(CInt("&h" & RegInfos(I)))
                    Next

                    Try
                        RegInfo = PrideTor.Crypt.AES.Decrypt(RegInfo, _LicenseExt.ProductID)
                        RegInfos = RegInfo.Split("/"c)
                        ReadVersionInfo_Ex(RegInfos, RegFiIn_Key, RegLaIn_Key, RegLaIn, RegInfoIsOK)

                    Catch ex As Exception
                        RegInfoIsOK = False
                        Try
                            Throw New Exceptions.UnknownAppInfoException(ex)
                        Catch ex2 As Exception
                            Log.WriteMsg(ex)
                        End Try
                    End Try
                Else
                    RegInfoIsOK = False
                End If
            End If

            ' If either store is invalid, both are rewritten in Verify's Finally block.
            If Not MailInfoIsOK Then MustSaveMail = True
            If Not RegInfoIsOK Then MustSaveMail = True

            _FirstSetup = False

            If Not InfoIsOK AndAlso Not RegInfoFound Then
                If RunTest Then DebugControl("Weder Mail-, noch Reginfos gefunden.")
                _FirstSetup = True
            ElseIf Not MailInfoIsOK AndAlso Not RegInfoIsOK Then
                If RunTest Then DebugControl("Mail- und Reginfos gefunden, sind aber nicht ok.")
                _FirstSetup = True
            ElseIf Not MailInfoIsOK Then 'RegInfos ok
                If RunTest Then DebugControl("MailInfos sind nicht ok. Nutze RegInfos.")
                ' Replaces the shared history objects, not their contents, so references taken
                ' earlier no longer match.
                _AppFirstInstalled = RegFiIn_Key
                _AppLastLicensed = RegLaIn_Key
                _AppLastInstalled = RegLaIn
            ElseIf Not RegInfoIsOK Then 'MailInfos ok
                If RunTest Then DebugControl("RegInfos sind nicht ok. Nutze MailInfos.")
                _AppFirstInstalled = MailFiIn_Key
                _AppLastLicensed = MailLaIn_Key
                _AppLastInstalled = MailLaIn
            Else
                If RunTest Then DebugControl("RegInfos und MailInfos sind ok. Nutze RegInfos.")
                _AppFirstInstalled = RegFiIn_Key
                _AppLastLicensed = RegLaIn_Key
                _AppLastInstalled = RegLaIn
            End If
        End Sub

        ''' <summary>
        ''' Parses three blocks in a fixed order (first installed, last licensed, last installed),
        ''' each "firstrun?version?published" with OLE dates. Fewer than three blocks, or a parse
        ''' error, returns not OK, but still with fresh empty records. An empty block leaves its
        ''' record at "0.0.0" with no dates.
        ''' </summary>
        Private Shared Sub [ReadVersionInfo_Ex](ByVal [Data] As Object(), ByRef [FiIn] As LicenseItem, ByRef [LaLi] As LicenseItem, ByRef [LaIn] As LicenseItem, ByRef [IsOK] As Boolean)
            Dim InfoBlock As String
            Dim InfosArray() As String
            Dim Kill As Integer
            Dim AppInfoItem As LicenseItem = Nothing
            Try
                [FiIn] = New LicenseItem
                [LaLi] = New LicenseItem
                [LaIn] = New LicenseItem
                If Data.Length >= 3 Then
                    For Kill = 0 To 2

                        Select Case Kill
                            Case 0
                                AppInfoItem = [FiIn]
                            Case 1
                                AppInfoItem = [LaLi]
                            Case 2
                                AppInfoItem = [LaIn]
                        End Select

                        InfoBlock = CStr(Data(Kill))
                        If InfoBlock.Length > 0 Then

                            InfosArray = InfoBlock.Split("?"c)
                            Dim InfoPart As Integer = 0
                            If InfosArray.Length > InfoPart Then
                                ' A stored 0 means "no date", as written by WriteVersionInfo.
                                If CDbl(InfosArray(InfoPart)) <> 0 Then
                                    AppInfoItem.AppFirstRun = Date.FromOADate(CDbl(InfosArray(InfoPart)))
                                Else
                                    AppInfoItem.AppFirstRun = Nothing
                                End If
                            End If
                            InfoPart += 1
                            If InfosArray.Length > InfoPart Then AppInfoItem.AppVersion = InfosArray(InfoPart)
                            InfoPart += 1
                            If InfosArray.Length > InfoPart Then
                                If CDbl(InfosArray(InfoPart)) <> 0 Then
                                    AppInfoItem.AppPublished = Date.FromOADate(CDbl(InfosArray(InfoPart)))
                                Else
                                    AppInfoItem.AppPublished = Nothing
                                End If
                            End If
                        End If
                    Next Kill
                    [IsOK] = True
                Else
                    [IsOK] = False
                End If

            Catch ex As Exception
                [IsOK] = False
                Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Writes the three history records in the format ReadVersionInfo_Ex parses, encrypts them
        ''' with ProductID, and stores the result twice. The attachment receives character codes:
        ''' the first attachment is replaced or a new one added, and it is named "pridetor4.txt".
        ''' The registry value receives the same codes as hex behind "#pridetor4#". The registry is
        ''' written even when no mail item is available, and RaiseError decides between throwing and
        ''' logging.
        ''' </summary>
        Private Shared Sub [WriteVersionInfo](ByVal [Mail] As Redemption.RDOMail, ByVal RaiseError As Boolean)
            Dim Attachment As Redemption.RDOAttachment = Nothing
            Dim Untrusted As String = "" 'Zum Speichern der unverschlüsselten Daten
            Dim Trusted As String = "" 'Zum Speichern der verschlüsselten Daten
            Dim TimeConverter As Date
            Dim TrustedItems() As Object ' Variable um den untrusted string in sein ASCii zu zerlegen
            Dim ASCii As Integer ' Variable zum Aufnehmen der ASCii-Wertes des entsprechenden Zeichens aus [UNTrusted]
            Dim AppInfoItem As LicenseItem = Nothing
            Dim Counter As Integer
            Dim SubKill As Integer
            Dim AttachmentName As String
            'Das Mailelement muss existieren
            Try
                If [Mail] Is Nothing Then [Mail] = GetHiddenMessage()

                For SubKill = 0 To 2
                    Select Case SubKill
                        Case 0 : AppInfoItem = _AppFirstInstalled
                        ' The "/" before the second and third blocks yields exactly the three
                        ' parts that ReadVersionInfo_Ex expects.
                        Case 1 : AppInfoItem = _AppLastLicensed : Untrusted = Untrusted & "/"
                        Case 2 : AppInfoItem = _AppLastInstalled : Untrusted = Untrusted & "/"
                    End Select

                    If AppInfoItem.AppFirstRun.HasValue Then

                        TimeConverter = CDate(AppInfoItem.AppFirstRun)
                        ' Dates are stored as OLE numbers and a missing date as "0", matching the
                        ' reader.
                        Untrusted = Untrusted & TimeConverter.ToOADate
                    Else
                        Untrusted = Untrusted & "0"
                    End If
                    Untrusted = Untrusted & "?"
                    Untrusted = Untrusted & AppInfoItem.AppVersion
                    Untrusted = Untrusted & "?"

                    If AppInfoItem.AppPublished.HasValue Then

                        TimeConverter = CDate(AppInfoItem.AppPublished)
                        Untrusted = Untrusted & TimeConverter.ToOADate
                    Else
                        Untrusted = Untrusted & "0"
                    End If

                Next SubKill


                Untrusted = PrideTor.Crypt.AES.Encrypt(Untrusted, _LicenseExt.ProductID)
                ReDim TrustedItems(Untrusted.Length - 1)
                For Counter = 0 To (Untrusted.Length - 1)
                    ASCii = Asc(Untrusted.Substring(Counter, 1))
                    TrustedItems(Counter) = ASCii
                    Trusted = Trusted & Hex(ASCii) & " "
                Next
                ' Drops the trailing space left by the loop.
                Trusted = Trusted.Substring(0, Trusted.Length - 1)

                AttachmentName = "pridetor" & CStr(_Version)
                If Not [Mail] Is Nothing Then

                    If [Mail].Attachments.Count <> 0 Then
                        ' Hole Attachment 1
                        Attachment = [Mail].Attachments.Item(1)
                        Attachment.AsArray = TrustedItems
                    Else
                        ' Hänge die Attachment an die Mail an
                        Attachment = [Mail].Attachments.Add(TrustedItems)
                    End If
                    Attachment.FileName = AttachmentName & ".txt"
                    Attachment.DisplayName = Attachment.FileName

                    ' Speichere Mailelement
                    [Mail].Save()
                    ' After saving, the item is treated as existing, so its attachment is read on
                    ' the next check.
                    _MailboxItemCreated = False
                End If

                Trusted = "#" & AttachmentName & "#" & Trusted

                SetRegistryData(Trusted)

            Catch ex As Exception
                If RaiseError Then Throw New Exception(ex.Message, ex)
                If Not _DoNotLogDemoError Then Log.WriteMsg(ex)
            End Try

        End Sub

        ''' <summary>
        ''' Looks up the item by subject among the hidden items of the default inbox. A missing item
        ''' is created with that subject but not saved here; WriteVersionInfo saves it.
        ''' </summary>
        Private Shared Function [GetHiddenMessage]() As Redemption.RDOMail

            Dim RDOFolder As Redemption.RDOFolder2 'Ausgeblendeten Ordner in ein Folderobject setzen
            RDOFolder = PrideTor.Dimdo.Session.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderInbox)

            Dim RDOItems As Redemption.RDOItems 'Der Folder enthält Items
            RDOItems = RDOFolder.HiddenItems

            Dim RDOMail As Redemption.RDOMail 'Items sind MailElemente
            RDOMail = RDOItems.Item(LicenseExt.HiddenMsgSubject)

            If RDOMail Is Nothing Then 'Nicht vorhanden? -> Mailelement anlegen
                RDOMail = RDOItems.Add()
                RDOMail.Subject = LicenseExt.HiddenMsgSubject
                _MailboxItemCreated = True
            Else
                _MailboxItemCreated = False
            End If

            Try
            Catch ex As Exception
                Log.WriteMsg(ex)
            End Try

            Return RDOMail

        End Function

        ''' <summary>
        ''' Holds the registry copy of the install history, under the current user's application
        ''' settings.
        ''' </summary>
        Private Shared Function [GetRegistryData]() As String

            Dim AppInfoValueName As String
            AppInfoValueName = "VersionInfo"
            Return Registry.CurrentUser.AppSettings.GetValueString(AppInfoValueName)
        End Function

        Private Shared Sub [SetRegistryData](ByVal Data As String)
            Dim AppInfoValueName As String
            AppInfoValueName = "VersionInfo"
            Try
                ' A failed registry write is only logged; the mail copy may still hold the
                ' history.
                Registry.CurrentUser.AppSettings.SetValue(AppInfoValueName, Data)

            Catch ex As Exception
                Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Checks the in-memory date first, then the registry value, caching what it reads. An
        ''' error counts as "shown today", which suppresses the reminder.
        ''' </summary>
        Private Shared Function [ReminderDisplayedToday]() As Boolean
            Dim LastReminderDate As Date?
            Try
                If Not _LastReminderDate Is Nothing Then
                    Dim Dummy As Date? = _LastReminderDate
                    If PrideTor.DateTime.GetDateDiff("d", CDate(Dummy), Today) = 0 Then
                        Return True
                    Else
                        Dummy = Nothing
                    End If
                End If
                If LastReminderDate Is Nothing Then
                    LastReminderDate = GetLastReminderDate()
                    If Not LastReminderDate Is Nothing Then
                        _LastReminderDate = LastReminderDate
                        If PrideTor.DateTime.GetDateDiff("d", CDate(LastReminderDate), Today) = 0 Then
                            Return True
                        End If
                    End If
                End If

            Catch ex As Exception
                Return True
                Log.WriteMsg(ex)
            End Try

        End Function

        Private Shared _LastReminderDate As Date? = Nothing
        ''' <summary>
        ''' Returns the stored OLE date, or Nothing when the value is missing or not numeric.
        ''' </summary>
        Private Shared Function [GetLastReminderDate]() As Date?
            Dim AppInfoValueName As String
            AppInfoValueName = "LastReminder"

            Try
                Dim Temp As String = CStr(Registry.CurrentUser.AppSettings.GetValue(AppInfoValueName))
                If IsNumeric(Temp) Then
                    Return Date.FromOADate(CDbl(Temp))
                End If

            Catch ex As Exception
                Log.WriteMsg(ex)
            End Try

        End Function

        ''' <summary>
        ''' Stores the current time as an OLE number; only its day matters to
        ''' ReminderDisplayedToday.
        ''' </summary>
        Private Shared Sub [SetLastReminderDate]()
            Dim AppInfoValueName As String
            Dim RegValue As String
            AppInfoValueName = "LastReminder"
            Try
                RegValue = CStr(Now.ToOADate)
                Registry.CurrentUser.AppSettings.SetValue(AppInfoValueName, RegValue)

            Catch ex As Exception
                Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Same two-step lookup as ReminderDisplayedToday, for the demo dialog. An error returns
        ''' True, which suppresses the dialog.
        ''' </summary>
        Friend Shared Function [DemoDlgDisplayedToday]() As Boolean
            Dim LastDemoDlgDate As Date?
            Dim RetVal As Boolean = False
            Try
                If Not _LastDemoDlgDate Is Nothing Then
                    Dim Dummy As Date? = _LastDemoDlgDate
                    If PrideTor.DateTime.GetDateDiff("d", CDate(Dummy), Today) = 0 Then
                        RetVal = True
                    Else
                        Dummy = Nothing
                    End If
                End If

                If LastDemoDlgDate Is Nothing Then
                    LastDemoDlgDate = GetLastDemoDlgDate()
                    If Not LastDemoDlgDate Is Nothing Then
                        _LastDemoDlgDate = LastDemoDlgDate
                        If PrideTor.DateTime.GetDateDiff("d", CDate(LastDemoDlgDate), Today) = 0 Then
                            RetVal = True
                        End If
                    End If

                End If

            Catch ex As Exception
                RetVal = True
                Log.WriteMsg(ex)
            End Try

            Return RetVal
        End Function

        Private Shared _LastDemoDlgDate As Date? = Nothing
        ''' <summary>
        ''' Returns the stored OLE date, or Nothing when the value is missing or not numeric.
        ''' </summary>
        Private Shared Function [GetLastDemoDlgDate]() As Date?
            Dim AppInfoValueName As String
            AppInfoValueName = "LastDemoDlg"

            Try
                Dim Temp As String = CStr(Registry.CurrentUser.AppSettings.GetValue(AppInfoValueName))
                If IsNumeric(Temp) Then
                    Return Date.FromOADate(CDbl(Temp))
                End If
            Catch ex As Exception
                Log.WriteMsg(ex)
            End Try

        End Function

        ''' <summary>
        ''' Stores the current time as an OLE number; only its day matters to DemoDlgDisplayedToday.
        ''' </summary>
        Private Shared Sub [SetLastDemoDlgDate]()
            Dim AppInfoValueName As String
            Dim RegValue As String
            Try
                AppInfoValueName = "LastDemoDlg"
                RegValue = CStr(Now.ToOADate)
                Registry.CurrentUser.AppSettings.SetValue(AppInfoValueName, RegValue)
            Catch ex As Exception
                Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Adds Language.Offset to the tag to choose the language: with an offset of 0, tag 2123
        ''' gives the German text, and with 10000 it gives the English text at 12123. Unmapped sums
        ''' give "".
        ''' </summary>
        Private Shared Function GetResource(ByVal Tag As Integer) As String
            Dim Idx As Integer = 0
            Dim Msg As String = ""
            If (Tag <> 0) Then
                Idx = Tag + Language.Offset
                Select Case Idx
                    Case 2001
                        Msg = vbNewLine
                        Msg = Msg & ""
                    Case 2122
                        Msg = "Beim Einrichten der Demo-Version trat ein Fehler auf."
                    Case 2123
                        Msg = "Beim Einrichten der Demo-Version trat ein Fehler auf." & vbNewLine
                        Msg = Msg & "Es wird jetzt eine Email mit Supportinformationen erstellt." & vbNewLine
                        Msg = Msg & "Bitte senden Sie die Email an den PrideTor-Support, indem Sie auf 'Senden' klicken."
                    Case 2124
                        Msg = "Fehler beim Einrichten der Demo-Version."
                    Case 2126
                        Msg = "Lizenziert für: "
                    Case 2127
                        Msg = "LizenzID: "

                    Case 12001
                        Msg = vbNewLine
                        Msg = Msg & ""
                    Case 12122
                        Msg = "An error occured during the setup of the trial version."
                    Case 12123
                        Msg = "An error occured during the setup of the trial version." & vbNewLine
                        Msg = Msg & "The Addin now creates an email with debug informations." & vbNewLine
                        Msg = Msg & "Please submit the email to the PrideTor support by clicking the Send button."
                    Case 12124
                        Msg = "Error during the setup of the trial version."
                    Case 12126
                        Msg = "Licensed to: "
                    Case 12127
                        Msg = "License ID: "
                End Select
            End If
            Return Msg
        End Function

        ''' <summary>
        ''' Bit flags combined with Or; a licensed Basic state, for example, is 1 Or 64 = 65. The
        ''' edition values ascend so they can be compared by size.
        ''' </summary>
        Public Enum LicenseStateEnum
            lsNone = 0
            lsLicenseFound = 1
            lsNormalDemo = 2
            lsUpdateDemo = 4
            lsDemoExpired = 8
            lsBasic = 64
            lsProfessional = 128
            lsEnterprise = 256
            lsLocked = 512
            lsFreeBasic = 1024
        End Enum
    End Class

    ''' <summary>
    ''' One history record: when the build first ran, its "major.minor.revision" version and its
    ''' publish date.
    ''' </summary>
    Friend Class LicenseItem
        ''' <summary>
        ''' The result describes the record IsEqual is called on, compared with its argument.
        ''' </summary>
        Public Enum AppVersionCompare
            VersionIsNewer = -1
            VersionEquals = 0
            VersionIsOlder = +1
        End Enum
        Private _AppVersion As String = "0.0.0"
        Public AppPublished As Date?
        Public AppFirstRun As Date?
        Friend Sub [Clear]()
            AppVersion = "0.0.0"
            AppPublished = Nothing
            AppFirstRun = Nothing
        End Sub

        Friend Property [AppVersion]() As String
            '1.0.0
            Get
                Return _AppVersion
            End Get
            Set(ByVal Value As String)
                ' An empty value becomes "0.0.0", so the version always splits into three numbers.
                If Value.Length <> 0 Then
                    _AppVersion = Value
                Else
                    _AppVersion = "0.0.0"
                End If
            End Set
        End Property

        ''' <summary>
        ''' "5.2.1" gives "5.2".
        ''' </summary>
        Friend ReadOnly Property [AppMajorMinorVersion]() As String
            '1.0.0
            Get
                Dim VersionNumbers() As String
                If Me.AppVersion.Length <> 0 Then
                    VersionNumbers = Me.AppVersion.Split("."c)
                    If VersionNumbers.Length >= 1 Then
                        Return String.Format("{0}.{1}", VersionNumbers(0), VersionNumbers(1))
                    End If
                End If
                Return String.Format("{0}.{1}", 0, 0)
            End Get
        End Property

        ''' <summary>
        ''' "5.2.1" gives 5; a non-numeric first part makes CInt throw.
        ''' </summary>
        Friend ReadOnly Property [AppMajorVersion]() As Integer
            Get
                Dim VersionNumbers() As String
                If Me.AppVersion.Length <> 0 Then
                    VersionNumbers = Me.AppVersion.Split("."c)
                    If VersionNumbers.Length >= 0 Then
                        Return CInt(VersionNumbers(0))
                    End If
                End If
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' "5.2.1" gives 2.
        ''' </summary>
        Friend ReadOnly Property [AppMinorVersion]() As Integer
            Get
                Dim VersionNumbers() As String
                If Me.AppVersion.Length <> 0 Then
                    VersionNumbers = Me.AppVersion.Split("."c)
                    If VersionNumbers.Length >= 1 Then
                        Return CInt(VersionNumbers(1))
                    End If
                End If
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' "5.2.1" gives 1.
        ''' </summary>
        Friend ReadOnly Property [AppRevision]() As Integer
            Get
                Dim VersionNumbers() As String
                If Me.AppVersion.Length <> 0 Then
                    VersionNumbers = Me.AppVersion.Split("."c)
                    If VersionNumbers.Length >= 2 Then
                        Return CInt(VersionNumbers(2))
                    End If
                End If
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Copies the three values into this record and keeps no reference to Item.
        ''' </summary>
        Friend Sub CopyFrom(ByVal Item As LicenseItem)
            AppFirstRun = Item.AppFirstRun
            AppPublished = Item.AppPublished
            AppVersion = Item.AppVersion
        End Sub

        ''' <summary>
        ''' Compares major, then minor, then revision, stopping at the first difference;
        ''' VersionIsNewer means this record is higher. For this record 5.0.0 against 4.9.9, the
        ''' first difference is 4 - 5 = -1, so the result is VersionIsNewer. Both versions need
        ''' three numeric parts.
        ''' </summary>
        Friend Function [IsEqual](ByVal Item As LicenseItem) As AppVersionCompare
            Dim VersionNumbers2() As String
            Dim VersionNumbers1() As String
            Dim Diff As Integer

            VersionNumbers1 = Me.AppVersion.Split("."c)
            VersionNumbers2 = Item.AppVersion.Split("."c)

            Dim Result As AppVersionCompare = AppVersionCompare.VersionEquals
            Diff = CInt(VersionNumbers2(0)) - CInt(VersionNumbers1(0))
            If Diff > 0 Then
                Result = AppVersionCompare.VersionIsOlder
            ElseIf Diff < 0 Then
                Result = AppVersionCompare.VersionIsNewer
            Else
                Diff = CInt(VersionNumbers2(1)) - CInt(VersionNumbers1(1))
                If Diff > 0 Then
                    Result = AppVersionCompare.VersionIsOlder
                ElseIf Diff < 0 Then
                    Result = AppVersionCompare.VersionIsNewer
                Else
                    Diff = CInt(VersionNumbers2(2)) - CInt(VersionNumbers1(2))
                    If Diff > 0 Then
                        Result = AppVersionCompare.VersionIsOlder
                    ElseIf Diff < 0 Then
                        Result = AppVersionCompare.VersionIsNewer
                    ElseIf Diff = 0 Then
                        Result = AppVersionCompare.VersionEquals
                    End If
                End If
            End If
            Return Result
        End Function

    End Class

    ''' <summary>
    ''' Read-only catalogue entry. The constructor accepts only Basic, Professional or Enterprise as
    ''' the required edition and throws for anything else, lsFreeBasic included.
    ''' </summary>
    Friend Class LicenseFeature
        Private _Name As String
        Private _Index As LicenseExt.FeaturesEnum
        Private _MajorVersion As Integer
        Private _UpdateRequired As Boolean
        Private _ProductVersion As License.LicenseStateEnum
        Friend Sub New(ByVal Name As String, ByVal Index As LicenseExt.FeaturesEnum, ByVal MajorVersion As Integer, ByVal UpdateRequired As Boolean, ByVal ProductVersion As License.LicenseStateEnum)
            _Name = Name
            _Index = Index
            _MajorVersion = MajorVersion
            _UpdateRequired = UpdateRequired
            Select Case ProductVersion
                Case License.LicenseStateEnum.lsBasic, License.LicenseStateEnum.lsProfessional, License.LicenseStateEnum.lsEnterprise
                    _ProductVersion = ProductVersion
                Case Else
                    Throw New System.ArgumentException("#debug: unknown product version")
            End Select
        End Sub

        Friend ReadOnly Property [Name]() As String
            Get
                Return _Name
            End Get
        End Property

        Friend ReadOnly Property [Index]() As LicenseExt.FeaturesEnum
            Get
                Return _Index
            End Get
        End Property

        Friend ReadOnly Property [MajorVersion]() As Integer
            Get
                Return _MajorVersion
            End Get
        End Property

        Friend ReadOnly Property [UpdateRequired]() As Boolean
            Get
                Return _UpdateRequired
            End Get
        End Property

        Friend ReadOnly Property [ProductVersion]() As License.LicenseStateEnum
            Get
                Return _ProductVersion
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Reads an encrypted license file and chooses a decryptor from its "v: N," header; only format
    ''' 5 is supported.
    ''' </summary>
    Friend Class LicenseReader

        Private Interface ICryptReader
            Function Decrypt(ByVal Data As String, ByVal Key As String) As String
        End Interface

        Private Class LicenseReader5
            Implements ICryptReader

            ''' <summary>
            ''' Builds a 12-character key from the mask, removes the header segment that starts at
            ''' "id: ", and AES-decrypts the rest. The decrypted text must begin with a 32-character
            ''' MD5 hash of the header segment plus the payload. An empty payload or a hash mismatch
            ''' throws.
            ''' </summary>
            Friend Function Decrypt(ByVal Data As String, ByVal Key As String) As String Implements ICryptReader.Decrypt
                Dim Result As String = ""
                Dim Hash As String = ""
                Dim KeyMask As String = ""
                Dim KeyParts2(11) As String
                Dim Idx As Integer
                Dim IdxItem As Integer
                Dim IdxItemChar As Integer
                Dim FileEnd As String = ""


                'Key entschlüsseln
                KeyMask = Key
                ' Odd slots 1 to 11 take the mask characters at those same positions, and even
                ' slots 0 to 10 take the characters at positions 62 down to 52.
                Idx = 1
                Do
                    KeyParts2(Idx) = KeyMask.Substring(Idx, 1)
                    Idx += 2
                Loop Until Idx > 11
                Idx = 0
                Do
                    KeyParts2(Idx) = KeyMask.Substring(62 - Idx, 1)
                    Idx += 2
                Loop Until Idx > 10
                Key = String.Join("", KeyParts2)
                IdxItem = Data.IndexOf("id: ")
                If IdxItem > -1 Then
                    ' Stand Alone
                    IdxItemChar = Data.IndexOf(vbCrLf, IdxItem) - IdxItem + 4
                    FileEnd = Data.Substring(IdxItem, IdxItemChar)
                    Data = Data.Substring(IdxItem + IdxItemChar)
                    Data = PrideTor.Crypt.AES.Decrypt(Data, Key)
                    ' The first 32 characters are the hash and the rest is the "|"-separated
                    ' license text.
                    Hash = Data.Substring(0, 32)
                    Data = Data.Substring(32)
                    If Data.Length = 0 Then Throw New Exceptions.InvalidLicenseException
                    If Not PrideTor.Crypt.MD5Hash.Verify(FileEnd & Data, Hash) Then Throw New Exceptions.InvalidHashException
                    Result = Data
                Else
                    Throw New Exceptions.InvalidLicenseException
                End If
                Return Result
            End Function


            Friend ReadOnly Property Version() As Integer
                Get
                    Return 5
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Reads the file and turns every bare LF into CRLF, so the header's CRLF search works for
        ''' files saved with either line ending. A missing or unreadable file raises
        ''' CannotAccessFileException, an empty one InvalidLicenseException, and a format other than
        ''' 5 InvalidVersionException.
        ''' </summary>
        Friend Shared Function Decrypt(ByVal [file] As String, ByVal pwd As String) As String
            Dim ObjFile As PrideTor.File
            Dim Data As String
            Dim Reader As ICryptReader = Nothing
            Dim Version As String = ""
            Dim IdxItem As Integer
            Dim IdxItem2 As Integer
            Dim VersionNumber As Integer = 0

            Data = ""

            Try
                ' Datei bearbeiten
                ObjFile = New PrideTor.File([file])
                If Not ObjFile.Exists Then Throw New Exceptions.CannotAccessFileException
                ' Quelldaten auslesen
                Data = ObjFile.Read(True)
            Catch ex As Exception
                Throw New Exceptions.CannotAccessFileException(ex.InnerException)
            End Try
            If Data.Length = 0 Then Throw New Exceptions.InvalidLicenseException
            Do
                ' ReplaceLF inserts at most one CR per call, so this repeats until it reports no
                ' change.
                If Not ReplaceLF(Data) Then Exit Do
            Loop

            Version = "v: "
            IdxItem = Data.IndexOf(Version, 0, StringComparison.OrdinalIgnoreCase)
            If IdxItem > -1 Then
                ' The format is the trimmed text between "v: " and the next comma: "v: 5, …" gives
                ' 5.
                IdxItem2 = Data.IndexOf(",", IdxItem + 1)
                IdxItem = IdxItem + Version.Length
                Version = Data.Substring(IdxItem, IdxItem2 - IdxItem).Trim
                If IsNumeric(Version) Then VersionNumber = CInt(Version)
            End If


            Select Case VersionNumber
                Case 5
                    Reader = New LicenseReader5
            End Select
            If Not Reader Is Nothing Then
                Return Reader.Decrypt(Data, pwd)
            Else
                Throw New Exceptions.InvalidVersionException
            End If

        End Function

        ''' <summary>
        ''' A leading LF gets a CR in front; the first later LF without a CR before it gets one and
        ''' the call returns True. "a\nb" becomes "a\r\nb" and returns True, and the next call
        ''' returns False.
        ''' </summary>
        Private Shared Function ReplaceLF(ByRef Data As String) As Boolean
            If Data.Length = 0 Then
                Return False
            ElseIf Data.StartsWith(vbLf) Then
                Data = vbCr & Data
            End If

            For I As Integer = 1 To Data.Length - 1
                If Data.Substring(I, 1) = vbLf Then
                    If Not Data.Substring(I - 1, 1) = vbCr Then
                        Data = Data.Substring(0, I) & vbCr & Data.Substring(I)
                        Return True
                    End If
                End If
            Next
            Return False
        End Function
    End Class

    ''' <summary>
    ''' Each exception builds its message from Language.LangId, German for 1031 and English
    ''' otherwise, and the support texts fill in ThisApp.SupportAddress.
    ''' </summary>
    Friend Class Exceptions
        Friend Class CannotAccessFileException : Inherits ApplicationException
            Friend Sub New(Optional ByVal inner As Exception = Nothing)
                MyBase.New(GetMsg, inner)
            End Sub

            Private Shared Function GetMsg() As String
                Select Case Language.LangId
                    Case 1031 'de
                        Return "Es wurde keine gültige Lizenzdatei gefunden."
                    Case Else
                        Return "No valid license file found."
                End Select
            End Function
        End Class

        Friend Class InvalidHashException : Inherits ApplicationException
            Friend Sub New(Optional ByVal inner As Exception = Nothing)
                MyBase.New(GetMsg, inner)
            End Sub

            Private Shared Function GetMsg() As String
                Dim MSg As String = ""
                Select Case Language.LangId
                    Case 1031 'de
                        MSg = "Die Lizenzdatei kann leider nicht gelesen werden." & vbNewLine & "Bitte kontaktieren Sie das Support-Team unter {0}."
                    Case Else
                        MSg = "Unfortunately the license file cannot be read." & vbNewLine & "Please contact the support team at {0}."
                End Select

                Return String.Format(MSg, ThisApp.SupportAddress)
            End Function
        End Class

        Friend Class InvalidLicenseException : Inherits ApplicationException
            Friend Sub New(Optional ByVal inner As Exception = Nothing)
                MyBase.New(GetMsg, inner)
            End Sub

            Private Shared Function GetMsg() As String
                Dim MSg As String = ""
                Select Case Language.LangId
                    Case 1031 'de
                        MSg = "Die Lizenzdatei kann leider nicht gelesen werden." & vbNewLine & "Bitte kontaktieren Sie das Support-Team unter {0}."
                    Case Else
                        MSg = "Unfortunately the license file cannot be read." & vbNewLine & "Please contact the support team at {0}."
                End Select
                Return String.Format(MSg, ThisApp.SupportAddress)
            End Function
        End Class

        Friend Class InvalidVersionException : Inherits ApplicationException
            Friend Sub New(Optional ByVal inner As Exception = Nothing)
                MyBase.New(GetMsg, inner)
            End Sub

            Private Shared Function GetMsg() As String
                Dim MSg As String = ""
                Select Case Language.LangId
                    Case 1031 'de
                        MSg = "Die Lizenzdatei kann leider nicht gelesen werden." & vbNewLine & "Bitte kontaktieren Sie das Support-Team unter {0}."
                    Case Else
                        MSg = "Unfortunately the license file cannot be read." & vbNewLine & "Please contact the support team at {0}."
                End Select
                Return String.Format(MSg, ThisApp.SupportAddress)
            End Function
        End Class

        ''' <summary>
        ''' Shares its text with the file-read errors, so the user sees the same message when the
        ''' license is locked.
        ''' </summary>
        Friend Class LicenseLockedException : Inherits ApplicationException
            Friend Sub New(Optional ByVal inner As Exception = Nothing)
                MyBase.New(GetMsg, inner)
            End Sub

            Private Shared Function GetMsg() As String
                Dim MSg As String = ""
                Select Case Language.LangId
                    Case 1031 'de
                        MSg = "Die Lizenzdatei kann leider nicht gelesen werden." & vbNewLine & "Bitte kontaktieren Sie das Support-Team unter {0}."
                    Case Else
                        MSg = "Unfortunately the license file cannot be read." & vbNewLine & "Please contact the support team at {0}."
                End Select
                Return String.Format(MSg, ThisApp.SupportAddress)
            End Function
        End Class

        ''' <summary>
        ''' Raised while reading the install history, and its message refers to the installation
        ''' information instead of the license file.
        ''' </summary>
        Friend Class UnknownAppInfoException : Inherits ApplicationException
            Friend Sub New(Optional ByVal inner As Exception = Nothing)
                MyBase.New(GetMsg, inner)
            End Sub

            Private Shared Function GetMsg() As String
                Dim MSg As String = ""
                Select Case Language.LangId
                    Case 1031 'de
                        MSg = "Die Informationen zur Installation können leider nicht gelesen werden." & vbNewLine & "Bitte kontaktieren Sie das Support-Team unter {0}."
                    Case Else
                        MSg = "Unfortunately the information of the installation cannot be read." & vbNewLine & "Please contact the support team at {0}."
                End Select
                Return String.Format(MSg, ThisApp.SupportAddress)
            End Function
        End Class
    End Class
End Class
