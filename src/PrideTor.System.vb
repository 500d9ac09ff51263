Imports System.IO
Imports Microsoft.Win32

Partial Class PrideTor
#Region "FileLocker"
    ''' <summary>
    ''' Exklusives Sperren der Datei, so dass kein anderer auf die Datei zugreifen kann,
    ''' bis die Close-Methode aufgerufen wird.
    ''' </summary>
    Partial Friend Class FileLocker

        ''' <summary>Schließen des Dateistreams</summary>
        Friend Sub Close()
            'Temporären FileStream schließen
            Try
                ' The writer is closed first so its buffered text reaches the FileStream before
                ' that stream is closed at the end.
                If _Sw IsNot Nothing Then _Sw.Close()
            Catch ex As Exception
                Log.WriteMsg(ex)
            Finally
                ' Clearing the field in Finally makes a second call to Close skip this stream even
                ' when closing it threw.
                _Sw = Nothing
            End Try
            ' Each stream has its own Try, so a failure closing the writer is only logged and the
            ' reader and FileStream are still released.
            Try
                If _Sr IsNot Nothing Then _Sr.Close()
            Catch ex As Exception
                Log.WriteMsg(ex)
            Finally
                _Sr = Nothing
            End Try
            Try
                ' The FileStream is closed last because the writer and reader sit on top of it.
                If _Fs IsNot Nothing Then _Fs.Close()
            Catch ex As Exception
                Log.WriteMsg(ex)
            Finally
                _Fs = Nothing
            End Try
        End Sub
    End Class
#End Region
#Region "Folder"
    ''' <summary>
    ''' Das Verzeichnis ist eventuell nicht beschreibbar und daher ggf. in den User- com das AppData-Verzeichnis ausweichen
    ''' </summary>
    ''' <remarks>Beide Verzeichnisse können informationen enthalten die vorrang haben</remarks>
    Friend Class Folder

        ''' <summary>AppData-Verzeichnis vom angemeldeten Benutzer</summary>
        ''' <remarks>Enthält benutzerspezifische Daten, die für andere Benutzer nicht zugänglich sind</remarks>
        Public Shared Function GetFolderUserAppData() As String
            ' Environment.GetFolderPath gives the roaming profile folder of the logged-on user,
            ' with no trailing backslash.
            Dim Path As String
            Path = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            ' QualifyPath appends the backslash the concatenation below relies on; an empty result
            ' stays empty, which would leave only the relative "PrideTor\..." part.
            Directory.QualifyPath(Path)
            ' The result always ends with a backslash, e.g. "<AppData>\PrideTor\<DisplayName>\";
            ' the folder is only named here, never created.
            Return Path & "PrideTor\" & ThisApp.DisplayName & "\"
        End Function

        ''' <summary>AppData-Temp-Verzeichnis vom angemeldeten Benutzer</summary>
        Public Shared Function GetFolderUserAppDataTemp() As String
            Dim Path As String
            ' Builds on the per-user folder, so the temp folder is always a "temp\" child of it
            ' and shares its trailing-backslash form.
            Path = GetFolderUserAppData()
            Return Path & "temp\"
        End Function

        ''' <summary>Für alle Benutzer zugänglich Verzeichnis</summary>
        Public Shared Function GetFolderCommonAppData() As String
            Dim Path As String
            ' CommonApplicationData is the machine-wide folder shared by all users, as opposed to
            ' the per-user folder above.
            Path = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            Directory.QualifyPath(Path)
            Return Path & "PrideTor\" & ThisApp.DisplayName & "\"
        End Function

        ''' <summary>Für alle Benutzer zugänglich Temp-Verzeichnis</summary>
        Public Shared Function GetFolderCommonAppDataTemp() As String
            Dim Path As String
            ' Same layout as the per-user temp folder, but below the shared folder.
            Path = GetFolderCommonAppData()
            Return Path & "temp\"
        End Function

        ''' <summary>Liefert true, wenn der Benutzer die Datei anlegen oder bearbeiten kann</summary>
        Public Shared Function UserCanCreateOrEditFile(ByVal Path As String, ByVal File As String) As Boolean
            Try
                ' A missing trailing backslash is added so Path and File can be joined directly,
                ' e.g. "C:\Data" and "a.ini" give "C:\Data\a.ini".
                If Not Path.EndsWith("\") Then Path = Path & "\"
                Dim fi As New PrideTor.File(Path & File)
                Dim rc As Boolean
                ' Three cases are tested in turn: the file exists, only its folder exists, or the
                ' folder is missing as well.
                If fi.Exists Then
                    ' A read-only file is refused before any ACL check, since it cannot be edited
                    ' whatever the rights say.
                    If fi.IsReadOnly Then
                        rc = False
                    Else
                        Dim uar = New UserAccessRights(Path & File)
                        ' For an existing file the right to append data is what decides whether it
                        ' can be edited.
                        rc = uar.CanAppendData
                    End If
                Else
                    ' The file is missing but its folder exists, so the right to create files in
                    ' that folder decides.
                    If fi.Directory.Exists Then
                        Dim uar = New UserAccessRights(Path)
                        rc = uar.CanCreateFiles
                    Else
                        ' Neither file nor folder exists, so the walk climbs to the first existing
                        ' ancestor; e.g. for C:\A\B\x.ini with only C:\A present, the right to
                        ' create directories in C:\A decides.
                        Dim d As Directory = fi.Directory.Parent
                        ' The loop ends at the root because Directory.Parent returns Nothing
                        ' there; if no ancestor exists, rc keeps its default False.
                        Do While d IsNot Nothing
                            If d.Exists Then
                                Dim uar = New UserAccessRights(d.FullName)
                                rc = uar.CanCreateDirectories
                                Exit Do
                            Else
                                d = d.Parent
                            End If
                        Loop
                    End If
                End If
                Return rc
            Catch ex As Exception
                ' Any failure, such as an unreadable ACL or an invalid path, is logged and
                ' reported as no access rather than thrown.
                Log.WriteMsg(ex)
                Return False
            End Try
        End Function
    End Class
#End Region
#Region "IniFile"
    ''' <summary>Zugriffsfunktionen für IniFiles</summary>
    Friend Class IniFile

        ''' <summary>
        ''' The ANSI ("A") entry points are bound, so the strings are marshalled as ANSI text to and
        ''' from kernel32.
        ''' </summary>
        Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
        ''' <summary>
        ''' lpReturnedString is a preallocated String that the API fills in place; nSize tells it
        ''' how many characters fit.
        ''' </summary>
        Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

        ''' <summary>Prüfen ob IniFile existiert</summary>
        Friend Shared Function Exists(ByVal FileName As String) As Boolean
            Dim fi As File
            ' Existence is checked through the PrideTor.File wrapper rather than by opening the
            ' file.
            fi = New PrideTor.File(FileName)
            Return fi.Exists
        End Function

        ''' <summary>Inhalt des angegebenen Schlüssels eines Abschnitts in einer IniFile lesen</summary>
        Friend Shared Function ReadSetting(ByVal sFile As String, ByVal sSection As String, ByVal sKey As String) As String
            Dim c As Integer
            Dim r As Integer
            Dim s As String
            ' The buffer holds 1024 characters including the terminating null, so a longer value
            ' comes back cut to at most 1023 characters.
            c = 1024
            s = New String(Chr(0), c)
            ' An empty default is passed, so a missing file, section or key all yield a return
            ' count of 0.
            r = GetPrivateProfileString(sSection, sKey, "", s, c, sFile)
            ' r is the number of characters copied without the null; e.g. value "abc" gives r = 3
            ' and the result "abc" from the null-padded buffer.
            If r > 0 Then
                Return s.Substring(0, r)
            Else
                Return ""
            End If
        End Function

        ''' <summary>Schreibt einen Wert in den angebenene Schlüssel eines Abschnitts in eine IniFile</summary>
        ''' <param name="sFile">Dateiname+Pfad</param>
        ''' <param name="sSection">Abschnitt</param>
        ''' <param name="sKey">Schlüssel</param>
        ''' <param name="sValue">Wert</param>
        ''' <param name="CreateDir">Verzeichnis anlegen wenn nicht vorhanden</param>
        ''' <returns>Anzahl der geschriebenen Zeichen, eine negative Zahl bei einem Fehler.</returns>
        Friend Shared Function WriteSetting(ByVal sFile As String, ByVal sSection As String, ByVal sKey As String, ByVal sValue As String, Optional ByVal CreateDir As Boolean = True) As Integer
            Dim fi As File
            ' The folder is created first so that writing into a not-yet-existing data folder does
            ' not fail.
            If CreateDir Then
                fi = New PrideTor.File(sFile)
                If Not fi.Directory.Exists Then
                    fi.Directory.Create()
                End If
            End If
            ' Nothing is replaced by "" so the key is written with an empty value instead of a
            ' null string reaching the API.
            If sValue Is Nothing Then sValue = ""
            ' The API's return value is passed straight back to the caller.
            WriteSetting = WritePrivateProfileString(sSection, sKey, sValue, sFile)
        End Function

    End Class
#End Region
#Region "IniFileShared"
    ''' <summary>
    ''' Miteinander geteilte ini-Datei. Selbst wenn mehrere Programme die Ini-Datei 
    ''' verändern, bleiben die Inhalte erhalten zur minimalen Ini-Datei verändert werden, 
    ''' keine zusätzliche Whitespaces hinzugefügt, Kommentare werden ignoriert.
    ''' </summary>
    Friend Class IniFileShared
        ''' <summary>
        ''' The collection tree in _coll maps each section name to a section collection whose item 1
        ''' is the section header and items 2 onward are entry collections of key and value.
        ''' </summary>
        Private _coll As New Collection
        'Datei
        Private _File As File
        ''' <summary>
        ''' _content holds the file text as last read or built; Save writes it back unchanged when
        ''' nothing was modified.
        ''' </summary>
        Private _content As String = ""
        ''' <summary>
        ''' _changed is set by the Item setter and Remove and decides in Save whether _content is
        ''' rebuilt from _coll.
        ''' </summary>
        Private _changed As Boolean

        ''' <summary>Wert</summary>
        Default Friend Property Item(ByVal key As String, Optional ByVal section As String = "[Default]") As String
            Get
                ' Missing section or key yields "" instead of Nothing, so callers cannot tell an
                ' empty value from an absent entry.
                Dim value As String = ""
                Dim i, s As Collection
                ' Section names include their brackets, e.g. "[Default]";
                ' Microsoft.VisualBasic.Collection keys ignore case, so "[default]" from the
                ' constructor finds the same section.
                If _coll.Contains(section) Then
                    s = _coll.Item(section)
                    If s.Contains(key) Then
                        i = s.Item(key)
                        ' Each entry collection holds the key at index 1 and the value at index 2.
                        value = i.Item(2)
                    End If
                End If
                Return value
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = ""
                Dim i, s As Collection
                If Not _coll.Contains(section) Then
                    s = New Collection
                    ' The section's first item is its header line, which Save writes as it stands,
                    ' so callers must pass the brackets.
                    s.Add(section)
                    _coll.Add(s, section)

                    i = New Collection
                    i.Add(key)
                    ' The value is added with the key as its collection key so the entry can be
                    ' looked up by name.
                    i.Add(value, key)
                    s.Add(i, key)
                Else
                    s = _coll.Item(section)
                    If s.Contains(key) Then
                        i = s.Item(key)
                        ' The old value at index 2 is removed and the new one appended, which puts
                        ' it back at index 2 behind the key.
                        i.Remove(2)
                        i.Add(value, key)
                    Else
                        ' A new key is appended after existing entries, so Save writes it at the
                        ' end of its section.
                        i = New Collection
                        i.Add(key)
                        i.Add(value, key)
                        s.Add(i, key)
                    End If
                End If
                ' Setting a value always marks the file as changed, even when the value is the
                ' same as before.
                _changed = True
            End Set
        End Property

        ''' <summary>Eintrag löschen</summary>
        Friend Sub Remove(ByVal key As String, Optional ByVal section As String = "[Default]")
            Dim s As Collection
            ' Removing a missing key or section does nothing and leaves _changed as it is; an
            ' emptied section keeps its header and is still saved.
            If _coll.Contains(section) Then
                s = _coll.Item(section)
                If s.Contains(key) Then
                    s.Remove(key)
                    _changed = True
                End If
            End If
        End Sub

        ''' <summary>Zugriff auf die Datei</summary>
        Friend ReadOnly Property File As PrideTor.File
            Get
                Return _File
            End Get
        End Property

        ''' <summary>Prüfen ob die IniFile existiert</summary>
        Friend ReadOnly Property Exists() As Boolean
            Get
                Return _File.Exists
            End Get
        End Property

        ''' <summary>Prüfen ob IniFile existiert</summary>
        Friend Shared ReadOnly Property Exists(ByVal FileName As String) As Boolean
            Get
                ' Unlike the instance property, this checks any path directly through System.IO
                ' without building a wrapper.
                Return IO.File.Exists(FileName)
            End Get
        End Property

        'Konstruktor
        Friend Sub New(ByVal FileName As String)
            Dim Content, Lines() As String, i, idx As Integer, c, s As Collection
            Dim key As String, subkey As String
            ' The file wrapper is kept for Save, so a missing file is created there later.
            _File = New PrideTor.File(FileName)
            If _File.Exists Then
                ' The text is kept in _content so an unchanged object writes back the original
                ' text, comments and blank lines included.
                _content = _File.Read(True)
                ' CRLF is reduced to LF so a single split handles both Windows and LF-only line
                ' ends.
                Content = _content.Replace(vbCrLf, vbLf)
                If Content.Length > 0 Then
                    Lines = Content.Split(vbLf)
                    s = Nothing
                    c = Nothing
                    subkey = ""
                    key = ""
                    For i = 0 To Lines.Length - 1
                        ' Only the first "=" separates key and value, so "a=b=c" gives key "a" and
                        ' value "b=c"; neither side is trimmed.
                        idx = Lines(i).IndexOf("=")
                        If idx > -1 Then
                            ' Entries before any section header are put into a "[default]" section
                            ' created on demand.
                            If s Is Nothing Then
                                subkey = "[default]"
                                s = New Collection
                                s.Add(subkey)
                                _coll.Add(s, subkey)
                            End If
                            key = Lines(i).Substring(0, idx)
                            c = New Collection
                            c.Add(key)
                            c.Add(Lines(i).Substring(idx + 1), key)
                            ' A key appearing twice in one section makes Collection.Add throw an
                            ' ArgumentException, so such a file cannot be loaded.
                            s.Add(c, key)
                        Else
                            ' Only a line that starts with "[" and ends with "]" exactly counts as
                            ' a header; blank lines, comments and other text are dropped from
                            ' _coll.
                            If Lines(i).StartsWith("[") AndAlso Lines(i).EndsWith("]") Then
                                subkey = Lines(i)
                                s = New Collection
                                s.Add(subkey)
                                ' A section header that appears twice also throws on
                                ' Collection.Add because the key already exists.
                                _coll.Add(s, subkey)
                            End If
                        End If
                    Next
                End If
            End If
            ' Loading is not a change, so Save keeps the file as it was unless a setter or Remove
            ' ran afterwards.
            _changed = False
        End Sub

        ''' <summary>IniFile speichern</summary>
        Friend Sub Save()
            Dim sa, c As Collection
            Dim s As String
            Dim k, i As Integer
            ' Only modified content is rebuilt; because it comes from _coll alone, dropped lines
            ' such as comments are lost at that point.
            If _changed Then
                s = ""
                ' Sections are written in the order they were added, each header on its own line.
                For k = 1 To _coll.Count
                    sa = _coll.Item(k)
                    'Leerzeile einfügen
                    If s.Length > 0 Then s = s & vbCrLf
                    'Sektion in die Datei schreiben
                    s &= sa.Item(1) & vbCrLf
                    ' Index 1 is the header, so entries start at index 2 and are written as
                    ' key=value with no spaces added.
                    For i = 2 To sa.Count
                        c = sa.Item(i)
                        s &= c(1) & "=" & c(2) & vbCrLf
                    Next
                Next
                _content = s
                _changed = False
            End If
            ' The file is written on every call, with the rebuilt text or the text originally
            ' read.
            _File.Write(_content, False)
        End Sub

    End Class
#End Region
#Region "Language"
    Friend Class Language
        ''' <summary>
        ''' Defaults to 1031 until a valid value is assigned.
        ''' </summary>
        Private Shared _LangId As Integer = 1031
        Friend Shared Property LangId() As Integer
            Get
                Return _LangId
            End Get
            Set(ByVal Value As Integer)
                ' Only 1031 and 1033 are accepted; any other value is ignored silently and the
                ' previous id stays.
                Select Case Value
                    Case 1031, 1033
                        _LangId = Value
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Gives 0 for 1031 and 10000 for 1033; the Case Else only guards against a value the
        ''' setter never lets through.
        ''' </summary>
        Friend Shared ReadOnly Property Offset() As Integer
            Get
                Select Case _LangId
                    Case 1031 : Return 0
                    Case 1033 : Return 10000
                    Case Else : Return 0
                End Select
            End Get
        End Property

    End Class
#End Region
#Region "Log"
    ''' <summary>Writes a log message to a file or debug window</summary>
    ''' <remarks>Debug log can be enabled or disabled. From <see cref="ThisApp.Log"/></remarks>
    Friend Class Log
        ''' <summary>
        ''' These shared fields are copied from ThisApp.Log once, when Log is first used; later
        ''' changes to FileName or FilePath there are not seen, while MaxFileSize can still be set
        ''' through the property below.
        ''' </summary>
        Private Shared _MaxFileSize As Integer = ThisApp.Log.MaxFileSize
        Private Shared _FileName As String = ThisApp.Log.FileName
        Private Shared _Path As String = ThisApp.Log.FilePath

        ''' <summary>Show log file</summary>
        Friend Shared Sub Show()
            Try
                ' Process.Start with a file path opens it in the program associated with its
                ' extension; any failure is ignored.
                If FileExists Then
                    System.Diagnostics.Process.Start(Fullname)
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>Delete log file</summary>
        Friend Shared Sub Delete()
            Try
                ' Deletion goes through the PrideTor.File wrapper; failures, such as the file
                ' being in use, are ignored.
                Dim f As New File(Fullname)
                f.Delete()
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>Trace current state</summary>
        Friend Shared Sub Trace(ByVal sf As StackFrame, Optional ByVal value As String = "")
        End Sub

        ''' <summary>
        ''' Write exception error message to internal log file
        ''' </summary>
        Friend Shared Sub WriteMsg(ByVal ex As Exception)
            ' The text already starts with its own timestamp line, so WriteFile below is called
            ' with AddTime False.
            Dim s As String = GetErrorStackMessage(ex)
            ' Log-Datei
            If ThisApp.Log.DebugFile Then
                WriteFile(s, _Path, _FileName, True, False)
            End If
            ' Debugfenster
            If ThisApp.Log.DebugWindow Then
            End If
        End Sub

        ''' <summary>
        ''' Write message to internal or external log file
        ''' </summary>
        ''' <remarks>If no debug logging is enabled no log message will be written</remarks>
        Friend Shared Sub WriteMsg(ByVal Msg As String)
            ' Log-Datei
            If ThisApp.Log.DebugFile Then
                ' Each message gets a line break and a timestamp and is appended, so the size
                ' limit may trim older text first.
                WriteFile(Msg & vbCrLf, _Path, _FileName, True, True)
            End If
            ' Debugfenster
            If ThisApp.Log.DebugWindow Then
            End If
        End Sub

        ''' <summary>
        ''' Write message to internal or external log file
        ''' </summary>
        ''' <remarks>If no debug logging is enabled no log message will be written</remarks>
        Friend Shared Sub WriteMsg(ByVal Msg As String, ByVal Append As Boolean, Optional ByVal Path As String = "", Optional ByVal File As String = "")
            ' Log-Datei
            If ThisApp.Log.DebugFile Then
                ' Empty Path or File fall back to the log defaults; Path must end with a backslash
                ' because WriteFile joins the two directly.
                If Path.Length = 0 Then Path = _Path
                If File.Length = 0 Then File = _FileName
                ' With Append False the target file is emptied and holds only this message
                ' afterwards.
                WriteFile(Msg & vbCrLf, Path, File, Append, True)
            End If
            ' Debugfenster
            If ThisApp.Log.DebugWindow Then
            End If
        End Sub

        ''' <summary>
        ''' Two string arguments resolve to this overload rather than the ParamArray one; the line
        ''' is written as "Name: Value".
        ''' </summary>
        Friend Shared Sub WriteMsg(ByVal Name As String, ByVal Value As String)
            ' Log-Datei
            If ThisApp.Log.DebugFile Then
                WriteFile(String.Format("{0}: {1}", Name, Value) & vbCrLf, _Path, _FileName, True, True)
            End If
            ' Debugfenster
            If ThisApp.Log.DebugWindow Then
            End If
        End Sub

        ''' <summary>
        ''' Write message with params to internal or external log file
        ''' </summary>
        ''' <remarks>If no debug logging is enabled no log message will be written</remarks>
        Friend Shared Sub WriteMsg(ByVal Msg As String, ByVal ParamArray Args() As String)
            ' Log-Datei
            If ThisApp.Log.DebugFile Then
                ' String.Format runs before WriteFile, so a malformed format string throws to the
                ' caller instead of being swallowed.
                WriteFile(String.Format(Msg, Args) & vbCrLf, _Path, _FileName, True, True)
            End If
            ' Debugfenster
            If ThisApp.Log.DebugWindow Then
            End If
        End Sub

        ''' <summary>Write message to log file</summary>
        Private Shared Sub WriteFile(ByVal Msg As String, ByVal Path As String, ByVal File As String, ByVal Append As Boolean, ByVal AddTime As Boolean)
            Dim fs As FileStream = Nothing
            Dim sw As StreamWriter = Nothing
            Try
                ' The log folder is created on demand, so a first message in a new profile does
                ' not fail.
                If Not IO.Directory.Exists(Path) Then IO.Directory.CreateDirectory(Path)
                File = Path & File
                If AddTime Then
                    ' The message is passed to AddTimeStamp, which may change it before it is
                    ' written.
                    PrideTor.DateTime.AddTimeStamp(Msg)
                End If
                If Append Then
                    ' LimitFileSize can switch Append to False and replace Msg with trimmed old
                    ' content plus the new message, so the stream then rewrites the file.
                    LimitFileSize(Msg, File, Append)
                    fs = New FileStream(File, If(Append, FileMode.Append, FileMode.Create), FileAccess.Write)
                Else
                    ' OpenOrCreate plus SetLength(0) empties an existing file, so the write
                    ' replaces its content.
                    fs = New FileStream(File, FileMode.OpenOrCreate, FileAccess.ReadWrite)
                    fs.SetLength(0)
                End If
                ' The text is written as UTF-16, which LimitFileSize relies on when it reads the
                ' old content back.
                sw = New StreamWriter(fs, System.Text.Encoding.Unicode)
                sw.Write(Msg)
            Catch ex As Exception
            Finally
                ' Writer before stream, so its buffer is flushed; errors in the Try are swallowed
                ' so logging never throws to the caller.
                If sw IsNot Nothing Then sw.Close()
                If fs IsNot Nothing Then fs.Close()
            End Try
        End Sub

        ''' <summary>Maximale Dateigröße</summary>
        Friend Shared Property MaxFileSize() As Integer
            Get
                Return _MaxFileSize
            End Get
            Set(ByVal Value As Integer)
                ' A new limit takes effect on the next appended message; existing content is not
                ' trimmed right away.
                _MaxFileSize = Value
            End Set
        End Property

        ''' <summary>Dateiname (ohne Pfad)</summary>
        Friend Shared ReadOnly Property FileName() As String
            Get
                Return _FileName
            End Get
        End Property

        ''' <summary>Logdateipfad</summary>
        Friend Shared ReadOnly Property Path() As String
            Get
                Return _Path
            End Get
        End Property

        ''' <summary>Logdatei (mit Pfad)</summary>
        Friend Shared ReadOnly Property Fullname() As String
            Get
                ' Path is used as given, so a FilePath without a trailing backslash joins directly
                ' onto the file name.
                Return _Path & _FileName
            End Get
        End Property

        ''' <summary>Dateigröße in Bytes</summary>
        Friend Shared ReadOnly Property FileSize() As Integer
            Get
                ' -1 marks a missing file, which LimitFileSize treats like an empty one.
                If IO.File.Exists(Fullname) Then
                    Dim fi As New FileInfo(Fullname)
                    Return CInt(fi.Length)
                Else
                    Return -1
                End If
            End Get
        End Property

        ''' <summary>Prüft ob die Logdatei vorhanden ist</summary>
        Friend Shared ReadOnly Property FileExists() As Boolean
            Get
                Return IO.File.Exists(Fullname)
            End Get
        End Property

        ''' <summary>Get error message of stack frame</summary>
        Private Shared Function GetFrameMessage(ByVal sf As StackFrame, ByVal value As String) As String
            Dim m As Reflection.MethodBase = sf.GetMethod()
            Dim t As Type = m.ReflectedType
            Dim s As String = "[{0}] {1} {2} {3}, line: {4}, msg: {5}"
            Return String.Format(s, Now.ToString, t.Namespace, t.Name, m.Name, sf.GetFileLineNumber, value)
        End Function

        ''' <summary>Get exception message from exception object</summary>
        Friend Shared Function GetErrorStackMessage(ByVal ex As Exception) As String
            Dim Msg As String
            Dim sf As StackFrame
            Dim i As Integer
            Dim m As Reflection.MethodBase
            Dim lastMsg As String
            Dim strace As StackTrace
            Dim stackEx As Stack(Of Exception)
            Dim MsgText As String
            Dim AtText As String

            ' The message starts with a timestamp line, followed by one block per exception in the
            ' chain.
            Msg = "[" & Now.ToString & "]" & vbCrLf
            stackEx = New Stack(Of Exception)
            strace = Nothing
            sf = Nothing
            m = Nothing
            MsgText = "  msg: {0}" & vbCrLf
            AtText = "   at: {0}.{1} ({2},{3})"
            lastMsg = ""

            ' The chain is pushed outer to inner; a Stack enumerates last-in first, so the
            ' innermost exception is printed first.
            While ex IsNot Nothing
                stackEx.Push(ex)
                ex = ex.InnerException
            End While
            For Each ex In stackEx
                ' True asks for file and line data; without debug symbols line and column come out
                ' as 0.
                strace = New StackTrace(ex, True)

                ' An exception with no frames, such as one never thrown, adds no lines, so its
                ' message does not appear either.
                For i = 0 To strace.FrameCount - 1
                    sf = strace.GetFrame(i)
                    m = sf.GetMethod()
                    ' The message is written once before the frames of each exception, and only
                    ' when it differs from the previous one; e.g. inner "B" with 2 frames wrapped
                    ' by "A" with 2 frames gives msg B, two at-lines, msg A, two at-lines.
                    If lastMsg.Length = 0 OrElse lastMsg <> ex.Message Then
                        Msg = Msg & String.Format(MsgText, ex.Message)
                    End If
                    lastMsg = ex.Message
                    ' Each frame line shows declaring type, method, line and column from the stack
                    ' frame.
                    Msg = Msg & String.Format(AtText, m?.ReflectedType?.FullName, m?.Name, sf.GetFileLineNumber, sf.GetFileColumnNumber) & vbCrLf
                Next
            Next
            Return Msg
        End Function

        ''' <summary>Limit log file size by using a ring buffer</summary>
        Private Shared Sub LimitFileSize(ByRef Msg As String, ByVal File As String, ByRef Append As Boolean)
            ' Sizes are in bytes of UTF-16 text. The old size is -1 for a missing file and 0 for an
            ' empty one; in both cases nothing is trimmed and the message is simply appended.
            Dim NewMsgLen As Integer = 2 * Msg.Length
            Dim OldMsgLen As Integer = If(IO.File.Exists(File), CInt(New FileInfo(File).Length), -1)
            Dim OldMsg As String = ""

            If OldMsgLen > 0 Then
                ' A message at least as long as the limit replaces the whole file, since no older
                ' text would fit next to it.
                If NewMsgLen >= _MaxFileSize Then
                    Append = False
                Else
                    ' Trimming is only done when old and new text together would exceed
                    ' MaxFileSize; otherwise Append stays True.
                    If (OldMsgLen + NewMsgLen) > _MaxFileSize Then
                        Dim fs As FileStream = Nothing
                        Dim sr As StreamReader = Nothing
                        Try
                            fs = New FileStream(File, FileMode.Open, FileAccess.Read)
                            ' The old text is read back with the same UTF-16 encoding WriteFile
                            ' uses.
                            sr = New StreamReader(fs, System.Text.Encoding.Unicode)
                            OldMsg = sr.ReadToEnd & Msg
                            OldMsg = OldMsg.Substring(OldMsg.Length - _MaxFileSize \ 2)
                            Msg = OldMsg
                            ' Append False makes WriteFile truncate the file and write the trimmed
                            ' text in place of the old content.
                            Append = False
                        Finally
                            If sr IsNot Nothing Then sr.Close()
                            If fs IsNot Nothing Then fs.Close()
                        End Try
                    End If
                End If
            End If
        End Sub
    End Class
#End Region
#Region "Misc"
    ''' <summary>Verschiedene Funktionen</summary>
    Friend Class Misc

        ''' <summary>Konvertiert einen Boolschen-Wert (True/False) in einen Integer-Wert (1/0)</summary>
        Friend Shared Function Abs(ByVal value As Boolean) As Integer
            ' True gives 1 and False gives 0.
            If value Then Return 1 Else Return 0
        End Function

        ''' <summary>Machine.ComputerName ist nicht unter Windows9x verfügbar</summary>
        Friend Shared Function GetComputerName() As String
            ' The name comes from SystemInformation in Windows Forms.
            Return SystemInformation.ComputerName
        End Function

        ''' <summary>Eindeutiger Bezeichner erzeugen in der Form 
        ''' "xxxxxxxx-xxxx-xxxx-xxxx-xxxxxxxxxxxx"</summary>
        Friend Shared Function CreateGuid() As String
            ' The default format is 36 characters: 32 lowercase hex digits in groups of 8-4-4-4-12
            ' joined by hyphens.
            Return System.Guid.NewGuid.ToString()
        End Function

        ''' <summary>Eindeutiger Bezeichner in der Form 
        ''' "{xxxxxxxx-xxxx-xxxx-xxxx-xxxxxxxxxxxx}"</summary>
        Friend Shared Function CreateGuidInBrackets() As String
            ' The braces are added by hand around the same 36-character form.
            Return "{" & System.Guid.NewGuid.ToString() & "}"
        End Function
    End Class
#End Region
#Region "Directory"
    ''' <summary>Class zum Umgang mit Verzeichnissen</summary>
    ''' <remarks>Kapselt die DirectoryInfo Klasse</remarks>
    Friend Class Directory
        ''' <summary>
        ''' All members read through this wrapped DirectoryInfo, which NewEx guarantees is never
        ''' Nothing.
        ''' </summary>
        Private _Info As DirectoryInfo

        'Konstruktor mit Pfad-Angabe
        Friend Sub New(ByVal FullName As String)
            ' Both constructors pass through NewEx so the null check is in one place.
            NewEx(New DirectoryInfo(FullName))
        End Sub

        'Konstruktor mit DirectoryInfo
        Friend Sub New(ByVal Info As DirectoryInfo)
            NewEx(Info)
        End Sub

        'Verzeichniss Kenndaten übernehmen
        Private Sub NewEx(ByVal Info As DirectoryInfo)
            ' A Nothing DirectoryInfo is refused at once rather than failing later at first use.
            If Info Is Nothing Then Throw New ArgumentNullException()
            _Info = Info
        End Sub

        'Verzeichnisname
        Friend ReadOnly Property Name() As String
            Get
                Dim s As String
                s = _Info.Name
                ' The trailing backslash is removed, e.g. for a root such as "C:\", so Name never
                ' ends with one.
                If s.EndsWith("\") Then s = s.Substring(0, s.Length - 1)
                Return s
            End Get
        End Property

        ''' <summary>Voller Datenamen mit Verzeichnis</summary>
        Friend ReadOnly Property FullName() As String
            Get
                Dim s As String
                s = _Info.FullName
                ' FullName always ends with a backslash, so callers such as
                ' UserCanCreateOrEditFile can append names directly.
                If Not s.EndsWith("\") Then s = s & "\"
                Return s
            End Get
        End Property

        ''' <summary>Prüfen, ob ein angegebenes Verzeichnis vorhanden ist</summary>
        Friend ReadOnly Property Exists() As Boolean
            Get
                ' DirectoryInfo.Exists reflects the state when it was first read, so a directory
                ' created later may still show as missing on this instance.
                Return _Info.Exists
            End Get
        End Property

        ''' <summary>Prüfen, ob ein angegebenes Verzeichnis vorhanden ist</summary>
        Friend Shared ReadOnly Property Exists(ByVal FullName As String) As Boolean
            Get
                Return System.IO.Directory.Exists(FullName)
            End Get
        End Property

        ''' <summary>Öffnet ein Fenster mit dem Windows Explorer im angegebenen Pfad</summary>
        ''' <param name="path">Der Ordnerpfad der geöffnet werden soll</param>
        Friend Shared Function Start(ByVal path As String) As Boolean
            Try
                ' The path is opened only if it exists; Process.Start on a folder opens it in
                ' Explorer, and errors are logged. True tells that it was opened.
                If Directory.Exists(path) Then System.Diagnostics.Process.Start(path) : Return True
            Catch ex As Exception
                Log.WriteMsg(ex)
            End Try
            Return False
        End Function

        ''' <summary>Übergeordnetes Verzeichniss</summary>
        Friend ReadOnly Property Parent() As Directory
            Get
                ' Returning Nothing at the root is what ends the ancestor walk in
                ' UserCanCreateOrEditFile.
                If IsRoot Then Return Nothing
                Dim di As DirectoryInfo = _Info.Parent
                ' If DirectoryInfo has no parent, the drive root is used as a fallback.
                If di Is Nothing Then di = _Info.Root
                If di IsNot Nothing Then
                    Return New Directory(di)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>RootVerzeichniss</summary>
        Friend ReadOnly Property Root() As Directory
            Get
                Return New Directory(_Info.Root)
            End Get
        End Property

        ''' <summary>Ist es Rootverzeichnis</summary>
        Friend ReadOnly Property IsRoot() As Boolean
            Get
                ' The comparison is plain string equality of the two full names.
                Return _Info.Root.FullName = _Info.FullName
            End Get
        End Property

        ''' <summary>Verzeichnis anlegen</summary>
        Friend Sub Create()
            ' Existing directories are left alone, so Create can be called repeatedly.
            If Not _Info.Exists Then _Info.Create()
        End Sub

        ''' <summary>Verzeichnis anlegen</summary>
        Friend Shared Sub Create(ByVal Path As String)
            Dim i As New DirectoryInfo(Path)
            ' Same as the instance Create, but for a path string without building a wrapper.
            If Not i.Exists Then i.Create()
        End Sub

        ''' <summary>Liefert alle Files für das aktuelle Verzeichnis</summary>
        ''' <remarks>*.*, *.txt</remarks>
        Friend Function GetFiles(ByVal Pattern As String) As FileInfo()
            ' Pattern is a wildcard such as "*.*" or "*.txt"; only this directory is searched, not
            ' its subdirectories.
            GetFiles = _Info.GetFiles(Pattern)
        End Function

        ''' <summary>
        ''' Pfadnamen als Verzeichnis qualifizieren 
        ''' </summary>
        Friend Shared Sub QualifyPath(ByRef Path As String)
            ' An empty path stays empty so no lone backslash is produced; any other path ends with
            ' exactly one appended backslash if it lacked one.
            If Path.Length > 0 Then
                If Not Path.EndsWith("\") Then Path = Path & "\"
            End If
        End Sub
    End Class
#End Region
#Region "Process"
    Friend Class Process
        Friend Shared Function IsOutlookRunning() As Boolean
            Dim colProcesses As System.Diagnostics.Process()
            Dim iSessionId As Integer
            ' GetProcessesByName takes the process name without the ".exe" extension.
            colProcesses = System.Diagnostics.Process.GetProcessesByName("outlook")
            ' Only processes in the caller's session count, so Outlook run by another user on the
            ' same machine is ignored.
            iSessionId = System.Diagnostics.Process.GetCurrentProcess().SessionId
            For Each objProcess As System.Diagnostics.Process In colProcesses
                Try
                    ' MainModule can throw for processes the caller may not inspect; the Catch
                    ' below treats such a process as no match and continues.
                    If (String.Compare(objProcess.MainModule.ModuleName, "outlook.exe", True) = 0) AndAlso (objProcess.SessionId = iSessionId) Then
                        Return True
                    End If
                Catch ex As Exception
                    'Bei Zugriffsrechte, z.B. OL2003 gestartet als Admin und das Programm als Benutzer, tritt eine Exception auf, die ignoriert werden kann
                End Try
            Next
            Return False
        End Function

        Friend Shared Function OpenWebsite(ByVal Url As String, Optional ByVal WindowStyle As ProcessWindowStyle = ProcessWindowStyle.Normal) As System.Diagnostics.Process
            ' With the .NET Framework default UseShellExecute, the URL is handed to the shell and
            ' opens in the default handler.
            Dim st As New ProcessStartInfo
            st.WindowStyle = WindowStyle
            st.FileName = Url
            ' Process.Start may return Nothing when the shell hands the URL to an already running
            ' process.
            Return System.Diagnostics.Process.Start(st)
        End Function

        ''' <summary>Öffnen eines Windows Explorers für einen bestimmten Ordner</summary>
        ''' <param name="Folder">Path to the folder to open</param>
        ''' <param name="SelectFile">If a file path is passed, the containing folder 
        ''' will be opened and the file selected (if possible).</param>
        ''' <param name="WindowStyle">The window state to open the explorer.</param>
        Friend Shared Function WinExplorer(ByVal Folder As String, Optional ByVal SelectFile As Boolean = False, Optional ByVal WindowStyle As ProcessWindowStyle = ProcessWindowStyle.Normal) As System.Diagnostics.Process
            ' "/n" asks Explorer for a new window; "/select" is inserted only when a file should
            ' be highlighted.
            Dim OpenExplorer As String = "/n"
            If SelectFile Then OpenExplorer = OpenExplorer & ", /select"
            ' The path is quoted so spaces survive; e.g. "C:\My Files\a.txt" with SelectFile gives
            ' the arguments /n, /select, "C:\My Files\a.txt".
            Folder = Chr(34) & Folder & Chr(34)
            OpenExplorer = OpenExplorer & ", " & Folder
            Dim st As New ProcessStartInfo
            st.WindowStyle = WindowStyle
            st.FileName = "explorer.exe"
            st.Arguments = OpenExplorer
            Return System.Diagnostics.Process.Start(st)
        End Function

        Friend Shared Function OpenFile(ByVal File As String, Optional ByVal WindowStyle As ProcessWindowStyle = ProcessWindowStyle.Normal) As System.Diagnostics.Process
            Dim st As New ProcessStartInfo
            st.WindowStyle = WindowStyle
            st.FileName = File
            ' The "open" verb runs the file's registered open action; a file type without one
            ' makes Process.Start throw.
            st.Verb = "open"
            Return System.Diagnostics.Process.Start(st)
        End Function

        ''' <summary>
        ''' Printing defaults to a hidden window so the printing application does not pop up.
        ''' </summary>
        Friend Shared Function PrintFile(ByVal File As String, Optional ByVal WindowStyle As ProcessWindowStyle = ProcessWindowStyle.Hidden) As System.Diagnostics.Process
            Dim st As New ProcessStartInfo
            st.WindowStyle = WindowStyle
            st.FileName = File
            ' The "print" verb must be registered for the file type, otherwise Process.Start
            ' throws.
            st.Verb = "print"
            Return System.Diagnostics.Process.Start(st)
        End Function
    End Class
#End Region
#Region "Registry"
    ''' <summary>
    ''' Zugriffsfunktionen, um einfach auf Registry-Datenbank zugreifen zu können.
    ''' </summary>
    Partial Friend Class Registry

        'GET benötigt einen Namen um einen Eintrag zu lesen,
        'ist der Eintrag nicht vorhanden wird nichts geliefert,
        'dokumentiert sich als private, da kein generischer Einsprung (kein Lesezeichen)
        Friend Shared Function GetValue(ByVal Key As RegistryKey, ByVal SubKey As String, ByVal Name As String) As Object
            Dim rkey As RegistryKey
            ' OpenSubKey opens read-only and gives Nothing for a missing subkey, which is turned
            ' into Nothing here.
            rkey = Key.OpenSubKey(SubKey)
            If rkey IsNot Nothing Then
                ' A missing value also yields Nothing, so callers cannot tell a missing subkey
                ' from a missing value.
                Return rkey.GetValue(Name, Nothing)
            Else
                Return Nothing
            End If
        End Function

        Friend Shared Function GetValueString(ByVal Key As RegistryKey, ByVal SubKey As String, ByVal Name As String) As String
            Dim rkey As RegistryKey
            rkey = Key.OpenSubKey(SubKey)
            If rkey IsNot Nothing Then
                ' The stored object is converted to String on return, so e.g. a DWORD 5 comes back
                ' as "5".
                Return rkey.GetValue(Name, String.Empty)
            Else
                Return String.Empty
            End If
        End Function

        'SET benötigt einen Namen und einen Wert um einen Eintrag anzulegen
        'existiert bereits ein Eintrag mit diesem Namen, wird dieser mit dem Wert überschrieben
        Friend Shared Sub SetValue(ByVal Key As RegistryKey, ByVal SubKey As String, ByVal Name As String, ByVal Value As Object)
            Dim rkey As RegistryKey
            ' CreateSubKey opens the subkey writable and creates any missing levels, so SetValue
            ' works on a first run.
            rkey = Key.CreateSubKey(SubKey)
            If rkey IsNot Nothing Then
                ' RegistryKey.SetValue chooses the registry type from the .NET type, e.g. Integer
                ' gives a DWORD and String a string value.
                rkey.SetValue(Name, Value)
            End If
        End Sub

        'Zum Löschen benötigt man immer Namen, um zu wissen, was gelöscht werden soll
        'es gibt keine Möglichkeit, "alle" Einträge auf einmal zu löschen
        Friend Shared Sub DeleteValue(ByVal Key As RegistryKey, ByVal SubKey As String, ByVal Name As String)
            Dim rkey As RegistryKey
            ' The subkey must be opened writable (True) for a value to be deleted; a missing
            ' subkey is skipped silently.
            rkey = Key.OpenSubKey(SubKey, True)
            If rkey IsNot Nothing Then
                ' RegistryKey.DeleteValue without a second argument throws if the named value does
                ' not exist.
                rkey.DeleteValue(Name)
            End If
        End Sub

        ''' <summary>
        ''' Diese Klasse enthält Funktionen für den aktuellen Nutzer auf den Speicherbereich in der Datenbasis
        ''' zu dem nur der aktuelle Nutzer Zugriff hat, diese Klasse kann auf alle Einträge zugreifen
        ''' für die der Anmeldende Nutzer Rechte (bei Vista, auch Elevated(Administrator)) hat,
        ''' die 2. Klasse greift auf die Einträge zu auf die alle Nutzer bei d er Anmeldung Zugriff haben
        ''' </summary>
        ''' <remarks>Für Zugriff zu PrideTor Code</remarks>
        Partial Friend Class CurrentUser
            ''' <summary>Schlüssel für aktuellen Nutzers zur Datenbank</summary>
            Friend Shared ReadOnly Key As RegistryKey = Microsoft.Win32.Registry.CurrentUser

            'GET benötigt einen Namen um einen Eintrag zu lesen,
            'ist der Eintrag nicht vorhanden wird nichts geliefert,
            'dokumentiert sich als private, da kein generischer Einsprung (kein Lesezeichen)
            Friend Shared Function GetValue(ByVal SubKey As String, ByVal Name As String) As Object
                Dim rkey As RegistryKey
                ' Same logic as the general GetValue, with the key fixed to HKEY_CURRENT_USER.
                rkey = Key.OpenSubKey(SubKey)
                If rkey IsNot Nothing Then
                    Return rkey.GetValue(Name, Nothing)
                Else
                    Return Nothing
                End If
            End Function

            Friend Shared Function GetValueString(ByVal SubKey As String, ByVal Name As String) As String
                Dim rkey As RegistryKey
                rkey = Key.OpenSubKey(SubKey)
                If rkey IsNot Nothing Then
                    ' Missing subkey or value gives String.Empty; other values are converted to
                    ' String as in the general version.
                    Return rkey.GetValue(Name, String.Empty)
                Else
                    Return String.Empty
                End If
            End Function

            'SET benötigt einen Namen und einen Wert um einen Eintrag anzulegen
            'existiert bereits ein Eintrag mit diesem Namen, wird dieser mit dem Wert überschrieben
            Friend Shared Sub SetValue(ByVal SubKey As String, ByVal Name As String, ByVal Value As Object)
                Dim rkey As RegistryKey
                ' Creates the subkey path below HKEY_CURRENT_USER if it is missing, then writes or
                ' overwrites the value.
                rkey = Key.CreateSubKey(SubKey)
                If rkey IsNot Nothing Then
                    rkey.SetValue(Name, Value)
                End If
            End Sub

            'Zum Löschen benötigt man immer Namen, um zu wissen, was gelöscht werden soll
            'es gibt keine Möglichkeit, "alle" Einträge auf einmal zu löschen
            Friend Shared Sub DeleteValue(ByVal SubKey As String, ByVal Name As String)
                Dim rkey As RegistryKey
                ' A missing subkey is skipped, but a missing value in an existing subkey makes
                ' DeleteValue throw.
                rkey = Key.OpenSubKey(SubKey, True)
                If rkey IsNot Nothing Then
                    rkey.DeleteValue(Name)
                End If
            End Sub

            ''' <summary>
            ''' Anwendung für den aktuellen Nutzer spezifische Einstellungen allgemein, da die maximale Anzahl von Einträgen und Ebenen
            ''' in Registry beschränkt ist, sind unterschiedliche Einstellungen zu sondern abzulegen (siehe Settings)
            ''' </summary>
            ''' <remarks>Für Zugriff zu PrideTor Code</remarks>
            Friend Class AppRoot
                ''' <summary>
                ''' The path is built once at type initialization from ThisApp.DisplayName; the
                ''' field is not ReadOnly, so it can be reassigned.
                ''' </summary>
                Friend Shared SubKey As String = "Software\PrideTor\" & ThisApp.DisplayName & "\"

                'GET benötigt einen Namen um einen Eintrag zu lesen,
                'ist der Eintrag nicht vorhanden wird nichts geliefert,
                'dokumentiert sich als private, da kein generischer Einsprung (kein Lesezeichen)
                Friend Shared Function GetValue(ByVal Name As String) As Object
                    Dim rkey As RegistryKey
                    ' Key here is CurrentUser.Key, so everything in AppRoot lives below
                    ' HKEY_CURRENT_USER.
                    rkey = Key.OpenSubKey(SubKey)
                    If rkey IsNot Nothing Then
                        Return rkey.GetValue(Name, Nothing)
                    Else
                        Return Nothing
                    End If
                End Function

                Friend Shared Function GetValueString(ByVal Name As String) As String
                    Dim rkey As RegistryKey
                    rkey = Key.OpenSubKey(SubKey)
                    If rkey IsNot Nothing Then
                        ' Returns String.Empty when the application key or the value is missing.
                        Return rkey.GetValue(Name, String.Empty)
                    Else
                        Return String.Empty
                    End If
                End Function

                'SET benötigt einen Namen und einen Wert um einen Eintrag anzulegen
                'existiert bereits ein Eintrag mit diesem Namen, wird dieser mit dem Wert überschrieben
                Friend Shared Sub SetValue(ByVal Name As String, ByVal Value As Object)
                    Dim rkey As RegistryKey
                    ' The application key is created on first write, so no setup step is needed
                    ' before saving.
                    rkey = Key.CreateSubKey(SubKey)
                    If rkey IsNot Nothing Then
                        rkey.SetValue(Name, Value)
                    End If
                End Sub

                'Zum Löschen benötigt man immer Namen, um zu wissen, was gelöscht werden soll
                'es gibt keine Möglichkeit, "alle" Einträge auf einmal zu löschen
                Friend Shared Sub DeleteValue(ByVal Name As String)
                    Dim rkey As RegistryKey
                    ' Same delete rules as above: missing key is skipped, missing value throws.
                    rkey = Key.OpenSubKey(SubKey, True)
                    If rkey IsNot Nothing Then
                        rkey.DeleteValue(Name)
                    End If
                End Sub
            End Class

            ''' <summary>Anwendung für den aktuellen Nutzer spezifische Einstellungen</summary>
            ''' <remarks>Für Zugriff zu PrideTor Code</remarks>
            Partial Friend Class AppSettings
                ''' <summary>
                ''' Settings live in a "Settings" subkey below the AppRoot path, keeping them apart
                ''' from the root values.
                ''' </summary>
                Friend Shared SubKey As String = "Software\PrideTor\" & ThisApp.DisplayName & "\Settings\"

                'Name um einen Eintrag zu lesen, ist der Eintrag nicht vorhanden wird nichts geliefert
                Friend Shared Function GetValue(ByVal Name As String) As Object
                    Dim rkey As RegistryKey
                    ' Opened read-only; SetValue creates the subkey on first write.
                    rkey = Key.OpenSubKey(SubKey)
                    If rkey IsNot Nothing Then
                        Return rkey.GetValue(Name, Nothing)
                    Else
                        Return Nothing
                    End If
                End Function

                Friend Shared Function GetValueString(ByVal Name As String) As String
                    Dim rkey As RegistryKey
                    rkey = Key.OpenSubKey(SubKey)
                    If rkey IsNot Nothing Then
                        ' Missing subkey or value yields String.Empty; stored values are converted
                        ' to String on return.
                        Return rkey.GetValue(Name, String.Empty)
                    Else
                        Return String.Empty
                    End If
                End Function

                Friend Shared Sub SetValue(ByVal Name As String, ByVal Value As Object)
                    Dim rkey As RegistryKey
                    rkey = Key.CreateSubKey(SubKey)
                    If rkey IsNot Nothing Then
                        rkey.SetValue(Name, Value)
                    End If
                End Sub

            End Class
        End Class
    End Class
#End Region
End Class
