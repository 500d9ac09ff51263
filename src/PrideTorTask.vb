''' <summary>
''' Groups helpers that either run work on a timer or retry file access. Timer wraps a Windows Forms
''' timer hosted on a frmTimer instance and turns its ticks into Elapsed or counted Tick events.
''' Unless Start asks for repeats, it stops itself after one tick. Repeater calls an
''' IRepeaterCallback for up to a set number of attempts and sleeps a random time between failed
''' attempts. File, FileLocker and IniFile build a fresh ReadTask or WriteTask per call. Each task
''' implements the callback with one PrideTor operation and returns True, so only an exception leads
''' to another attempt.
''' </summary>
Friend Class PrideTorTask

    Friend Class Timer
        Implements IDisposable

        ''' <summary>
        ''' Taken from the form built in the constructor, and WithEvents lets Timer_Tick handle it.
        ''' A Windows Forms timer raises Tick through the message loop of the thread that created
        ''' it, so event handlers run on that thread.
        ''' </summary>
        Private WithEvents _Timer As Windows.Forms.Timer
        Private _frm As frmTimer
        Public Event Elapsed()
        ''' <summary>
        ''' Raised instead of Elapsed when Start was given CountTicks True. The count is passed by
        ''' reference, so a handler that assigns it changes the value the next tick builds on.
        ''' </summary>
        Public Event Tick(ByRef TotalTicks As Integer)
        Private _Repeat As Boolean
        ''' <summary>
        ''' When set, Timer_Tick ignores any tick that still arrives. Stopp, Dispose and the first
        ''' tick of a one-shot run set it, and Start clears it.
        ''' </summary>
        Private _Done As Boolean
        Private _IsRunning As Boolean
        Private _CountTicks As Boolean
        Private _TotalTicks As Integer
        ''' <summary>
        ''' When True, ticks still run and still advance the count but raise no event. Start leaves
        ''' it as it was.
        ''' </summary>
        Private _SkipTimer As Boolean

        Friend Sub New()
            MyBase.New()
            _frm = New frmTimer
            _Timer = _frm.Timer
            _Repeat = False
            _Done = False
            _IsRunning = False
            _CountTicks = False
            _TotalTicks = 0
            _SkipTimer = False
        End Sub

        ''' <summary>
        ''' Resets the count and the done flag on each call, so restarting a running timer begins a
        ''' fresh sequence. Interval is in milliseconds and goes straight to the Windows Forms
        ''' timer, which rejects values below 1. Calling Start after Dispose fails because _Timer is
        ''' Nothing by then.
        ''' </summary>
        Friend Sub Start(ByVal Interval As Integer, ByVal Repeat As Boolean, Optional ByVal CountTicks As Boolean = False)
            _Repeat = Repeat
            _CountTicks = CountTicks
            _TotalTicks = 0 'increased by one before event is raised
            _Done = False
            _Timer.Interval = Interval
            _Timer.Start()
            _IsRunning = True
        End Sub

        Friend Sub Stopp()
            _Done = True
            _Timer.Stop()
            _IsRunning = False
        End Sub

        Friend Property SkipTimer() As Boolean
            Get
                Return _SkipTimer
            End Get
            Set(ByVal value As Boolean)
                ' A skip only sticks on a repeating timer. Since _Repeat is set by Start, setting
                ' SkipTimer before the first Start, or after a one-shot Start, always stores
                ' False.
                If _Repeat = False Then
                    value = False
                End If
                _SkipTimer = value
            End Set
        End Property

        Friend ReadOnly Property IsRunning() As Boolean
            Get
                Return _IsRunning
            End Get
        End Property

        Private Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Timer.Tick
            If _Done = False Then
                ' A one-shot timer stops here, before its event is raised. IsRunning therefore
                ' already reads False inside the handler, and a handler may call Start again to
                ' rearm the timer.
                If _Repeat = False Then
                    _Done = True
                End If
                If _Done Then
                    _Timer.Stop()
                    _IsRunning = False
                End If
                If _CountTicks = False Then
                    'total count not needed
                    If _SkipTimer = False Then
                        ' Handler exceptions are logged and swallowed so the timer keeps ticking;
                        ' the Tick branch below does the same.
                        Try
                            RaiseEvent Elapsed()
                        Catch ex As Exception
                            PrideTor.Log.WriteMsg(ex)
                        End Try
                    End If
                Else
                    ' Wraps before overflow: at Int32.MaxValue the count goes to 0 and then to 1,
                    ' so handlers see 1 again after 2147483647 ticks.
                    If _TotalTicks = Int32.MaxValue Then _TotalTicks = 0
                    _TotalTicks += 1
                    ' Skipped ticks are still counted. If SkipTimer is set during ticks 3 and 4,
                    ' the next raised Tick reports 5.
                    If _SkipTimer = False Then
                        'raise event
                        Try
                            RaiseEvent Tick(_TotalTicks)
                        Catch ex As Exception
                            PrideTor.Log.WriteMsg(ex)
                        End Try
                    End If
                End If
            End If
        End Sub

        Protected disposed As Boolean = False

        ''' <summary>
        ''' Stops the timer before dropping it and closes the hosting form. Errors along the way are
        ''' logged rather than thrown, and the disposed flag makes any later call do nothing.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not disposed Then
                If disposing Then
                    Try
                        _Done = True
                        'Clean up all managed resources
                        If _Timer IsNot Nothing Then
                            _Timer.Stop()
                            _Timer = Nothing
                        End If
                        If _frm IsNot Nothing Then
                            _frm.Close()
                            _frm = Nothing
                        End If
                    Catch ex As Exception
                        PrideTor.Log.WriteMsg(ex)
                    End Try
                End If
            End If
            disposed = True
        End Sub

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me) ' This class has no destructor.
        End Sub


    End Class

    Friend Class Repeater
        ''' <summary>
        ''' Shared by every RunTask call on this instance to pick the wait times.
        ''' </summary>
        Private _Random As System.Random

        Friend Sub New()
            MyBase.New()
            _Random = New System.Random
        End Sub

        ''' <summary>
        ''' Blocks the calling thread for the whole run, sleeps included, so on a UI thread the
        ''' interface freezes while retries wait. Worked case with MaxAttempts 3 and a callback that
        ''' returns False every time: attempts 1 and 2 each sleep, and attempt 3 sets TaskFailed and
        ''' returns without sleeping. Data is handed unchanged to every attempt.
        ''' </summary>
        Friend Sub RunTask(ByVal MaxAttempts As Int32, ByVal Callback As IRepeaterCallback, Optional ByRef TaskFailed As Boolean = False, Optional ByVal data As Object = Nothing, Optional ByVal WaitMin As Int32 = 40, Optional ByVal WaitMax As Int32 = 200)
            'Tries to run the RunTask for the specified amount of times
            'check the returned TaskFailed state to see if task was successfully run.
            Dim i As Int32 = 0
            Dim b As Boolean = False
            Dim wait As Boolean = False
            TaskFailed = False
            ' Zero or negative counts still give one attempt.
            If MaxAttempts < 1 Then MaxAttempts = 1

            Do While i < MaxAttempts
                i = i + 1
                Try
                    b = Callback.DoExecute(i, data)                                         'run method
                    If b Then Return 'cancel loop
                    If i < MaxAttempts Then                                         'somebody else was using resource
                        wait = True
                    Else
                        TaskFailed = True
                    End If
                Catch ex As Exception
                    If i < MaxAttempts Then                                         'somebody else was using resource
                        wait = True
                    Else                                                            'rethrow error 
                        TaskFailed = True
                        ' The final failure is rethrown wrapped, keeping the message and holding
                        ' the original as InnerException. TaskFailed is set before the throw.
                        Throw New Exception(ex.Message, ex)
                    End If
                End Try
                If wait Then
                    wait = False
                    ' Random.Next includes WaitMin and excludes WaitMax, so the defaults wait 40
                    ' to 199 ms and the file wrappers wait 1000 to 2999 ms. A WaitMin above
                    ' WaitMax makes Next throw ArgumentOutOfRangeException, which escapes the loop
                    ' because the sleep is outside the Try.
                    System.Threading.Thread.Sleep(_Random.Next(WaitMin, WaitMax))
                End If
            Loop
        End Sub

    End Class

    ''' <summary>
    ''' Wraps PrideTor.File so that each Read or Write is retried, by default 3 attempts with waits
    ''' of 1000 to 3000 ms. Each call builds a new task with its own Repeater.
    ''' </summary>
    Friend Class File
        ''' <summary>
        ''' Created once in the constructor and reused by every task, so all retries act on the same
        ''' PrideTor.File.
        ''' </summary>
        Private _File As PrideTor.File = Nothing
        Private _Repeat As Integer = 3
        Private _WaitMaxMs As Integer = 3000
        Private _WaitMinMs As Integer = 1000

        ''' <summary>
        ''' ShareRead goes unchanged to PrideTor.File.Read on each attempt, and the content returned
        ''' is that of the attempt that succeeded.
        ''' </summary>
        Friend Function Read(Optional ByVal ShareRead As Boolean = True) As String
            Dim t As New File.ReadTask(_File, _Repeat, _WaitMinMs, _WaitMaxMs, ShareRead)
            Return t.Read()
        End Function

        Friend Sub Write(ByVal Msg As String, ByVal Append As Boolean)
            Dim t As New File.WriteTask(_File, _Repeat, _WaitMinMs, _WaitMaxMs)
            t.Write(Msg, Append)
        End Sub

        ''' <summary>
        ''' Exists and FullName go straight to the wrapped file with no retry.
        ''' </summary>
        Friend ReadOnly Property Exists() As Boolean
            Get
                Return _File.Exists
            End Get
        End Property

        Friend ReadOnly Property FullName() As String
            Get
                Return _File.Name
            End Get
        End Property

        Friend Sub New(ByVal FileName As String)
            MyBase.New()
            _File = New PrideTor.File(FileName)
        End Sub

        ''' <summary>
        ''' A Repeat below 1 still gives one attempt, because RunTask raises it to 1.
        ''' </summary>
        Friend Sub New(ByVal FileName As String, ByVal Repeat As Integer, Optional ByVal WaitMinMs As Integer = 1000, Optional ByVal WaitMaxMs As Integer = 3000)
            MyBase.New()
            _Repeat = Repeat
            _WaitMaxMs = WaitMaxMs
            _WaitMinMs = WaitMinMs
            _File = New PrideTor.File(FileName)
        End Sub

        Private Class ReadTask
            Implements IRepeaterCallback
            Private _Repeater As Repeater = New Repeater
            Private _File As PrideTor.File
            Private _Repeat As Integer
            Private _WaitMaxMs As Integer
            Private _WaitMinMs As Integer
            Private _Content As String = ""
            Private _ShareRead As Boolean

            Friend Function Read() As String
                ' TaskFailed and data are left out, so a failed run shows only through the
                ' exception RunTask throws.
                _Repeater.RunTask(_Repeat, Me, , , _WaitMinMs, _WaitMaxMs)
                Return _Content
            End Function

            ''' <summary>
            ''' Always returns True, so only an exception from the read makes the Repeater try
            ''' again.
            ''' </summary>
            Public Function DoExecute(ByVal Attempt As Integer, Optional ByVal data As Object = Nothing) As Boolean Implements IRepeaterCallback.DoExecute
                _Content = _File.Read(_ShareRead)
                Return True
            End Function

            Friend Sub New(ByVal File As PrideTor.File, ByVal Repeat As Integer, ByVal WaitMinMs As Integer, ByVal WaitMaxMs As Integer, ByVal ShareRead As Boolean)
                MyBase.new()
                _File = File
                _Repeat = Repeat
                _WaitMaxMs = WaitMaxMs
                _WaitMinMs = WaitMinMs
                _ShareRead = ShareRead
            End Sub
        End Class

        Private Class WriteTask
            Implements IRepeaterCallback
            Private _Repeater As Repeater = New Repeater
            Private _File As PrideTor.File
            Private _Repeat As Integer
            Private _WaitMaxMs As Integer
            Private _WaitMinMs As Integer
            Private _Content As String = ""
            Private _Append As Boolean

            ''' <summary>
            ''' Message and flag are stored first because DoExecute takes no arguments of its own.
            ''' </summary>
            Friend Sub Write(ByVal Msg As String, ByVal Append As Boolean)
                _Content = Msg
                _Append = Append
                _Repeater.RunTask(_Repeat, Me, , , _WaitMinMs, _WaitMaxMs)
            End Sub

            Public Function DoExecute(ByVal Attempt As Integer, Optional ByVal data As Object = Nothing) As Boolean Implements IRepeaterCallback.DoExecute
                ' Each retry writes the full message again with the same Append flag.
                _File.Write(_Content, _Append)
                Return True
            End Function

            Friend Sub New(ByVal File As PrideTor.File, ByVal Repeat As Integer, ByVal WaitMinMs As Integer, ByVal WaitMaxMs As Integer)
                MyBase.new()
                _File = File
                _Repeat = Repeat
                _WaitMaxMs = WaitMaxMs
                _WaitMinMs = WaitMinMs
            End Sub
        End Class
    End Class

    ''' <summary>
    ''' Same retry wrapper as File, over PrideTor.FileLocker. Close is passed straight through
    ''' without retries.
    ''' </summary>
    Friend Class FileLocker
        ''' <summary>
        ''' One locker per wrapper, shared by every Read and Write task until Close is called.
        ''' </summary>
        Private _File As PrideTor.FileLocker = Nothing
        Private _Repeat As Integer = 3
        Private _WaitMaxMs As Integer = 3000
        Private _WaitMinMs As Integer = 1000

        Friend Function Read() As String
            Dim t As New FileLocker.ReadTask(_File, _Repeat, _WaitMinMs, _WaitMaxMs)
            Return t.Read()
        End Function

        Friend Sub Write(ByVal msg As String, ByVal Append As Boolean)
            Dim t As New FileLocker.WriteTask(_File, _Repeat, _WaitMinMs, _WaitMaxMs)
            t.Write(msg, Append)
        End Sub

        ''' <summary>
        ''' Not retried, so an exception from the locker reaches the caller directly.
        ''' </summary>
        Friend Sub Close()
            _File.Close()
        End Sub

        Friend Sub New(ByVal FileName As String)
            MyBase.New()
            _File = New PrideTor.FileLocker(FileName)
        End Sub

        Friend Sub New(ByVal FileName As String, ByVal Repeat As Integer, Optional ByVal WaitMinMs As Integer = 1000, Optional ByVal WaitMaxMs As Integer = 3000)
            MyBase.New()
            _Repeat = Repeat
            _WaitMaxMs = WaitMaxMs
            _WaitMinMs = WaitMinMs
            _File = New PrideTor.FileLocker(FileName)
        End Sub

        Private Class ReadTask
            Implements IRepeaterCallback
            Private _Repeater As Repeater = New Repeater
            Private _File As PrideTor.FileLocker
            Private _Repeat As Integer
            Private _WaitMaxMs As Integer
            Private _WaitMinMs As Integer
            Private _Content As String = ""

            Friend Function Read() As String
                ' As with File, a failed run is visible only as the exception from RunTask.
                _Repeater.RunTask(_Repeat, Me, , , _WaitMinMs, _WaitMaxMs)
                Return _Content
            End Function

            Public Function DoExecute(ByVal Attempt As Integer, Optional ByVal data As Object = Nothing) As Boolean Implements IRepeaterCallback.DoExecute
                ' Returning True ends the loop after the first read that does not throw.
                _Content = _File.Read()
                Return True
            End Function

            Friend Sub New(ByVal File As PrideTor.FileLocker, ByVal Repeat As Integer, ByVal WaitMinMs As Integer, ByVal WaitMaxMs As Integer)
                MyBase.new()
                _File = File
                _Repeat = Repeat
                _WaitMaxMs = WaitMaxMs
                _WaitMinMs = WaitMinMs
            End Sub
        End Class

        Private Class WriteTask
            Implements IRepeaterCallback
            Private _Repeater As Repeater = New Repeater
            Private _File As PrideTor.FileLocker
            Private _Repeat As Integer
            Private _WaitMaxMs As Integer
            Private _WaitMinMs As Integer
            Private _Content As String = ""
            Private _Append As Boolean

            Friend Sub Write(ByVal Msg As String, ByVal Append As Boolean)
                _Content = Msg
                _Append = Append
                _Repeater.RunTask(_Repeat, Me, , , _WaitMinMs, _WaitMaxMs)
            End Sub

            Public Function DoExecute(ByVal Attempt As Integer, Optional ByVal data As Object = Nothing) As Boolean Implements IRepeaterCallback.DoExecute
                ' Each retry repeats the whole write with the same content and Append value.
                _File.Write(_Content, _Append)
                Return True
            End Function

            Friend Sub New(ByVal File As PrideTor.FileLocker, ByVal Repeat As Integer, ByVal WaitMinMs As Integer, ByVal WaitMaxMs As Integer)
                MyBase.new()
                _File = File
                _Repeat = Repeat
                _WaitMaxMs = WaitMaxMs
                _WaitMinMs = WaitMinMs
            End Sub
        End Class
    End Class

    Friend Class IniFile
        ''' <summary>
        ''' Stays Nothing until Read succeeds. Write, Item and Exists all depend on it.
        ''' </summary>
        Private _File As PrideTor.IniFileShared = Nothing
        Private _Repeat As Integer = 3
        Private _WaitMaxMs As Integer = 3000
        Private _WaitMinMs As Integer = 1000

        ''' <summary>
        ''' Each attempt constructs a new IniFileShared from the file name, so a retry starts from
        ''' scratch. If every attempt throws, the exception escapes before the assignment and any
        ''' file read earlier is kept.
        ''' </summary>
        Friend Sub Read(ByVal FileName As String)
            Dim t As New IniFile.ReadTask(_Repeat, _WaitMinMs, _WaitMaxMs)
            _File = t.Read(FileName)
        End Sub

        ''' <summary>
        ''' Saves the same instance that Item reads and changes, so values set through Item are the
        ''' ones Save sees.
        ''' </summary>
        Friend Sub Write()
            If _File Is Nothing Then
                Throw New NullReferenceException
            End If
            Dim t As New IniFile.WriteTask(_File, _Repeat, _WaitMinMs, _WaitMaxMs)
            t.Write()
        End Sub
        ''' <summary>
        ''' The section defaults to the bracketed text "[Default]" and is passed to the shared file
        ''' exactly as given.
        ''' </summary>
        Default Friend Property Item(ByVal key As String, Optional ByVal section As String = "[Default]") As String
            Get
                If _File Is Nothing Then
                    Throw New NullReferenceException
                End If
                Return _File(key, section)
            End Get
            Set(ByVal value As String)
                If _File Is Nothing Then
                    Throw New NullReferenceException
                End If
                _File(key, section) = value
            End Set
        End Property
        ''' <summary>
        ''' Has no Nothing check, so reading it before Read raises a NullReferenceException from the
        ''' member access.
        ''' </summary>
        Friend ReadOnly Property Exists() As Boolean
            Get
                Return _File.Exists
            End Get
        End Property

        ''' <summary>
        ''' Defaults match the fields, giving 3 attempts with waits of 1000 to 2999 ms.
        ''' </summary>
        Friend Sub New(Optional ByVal Repeat As Integer = 3, Optional ByVal WaitMinMs As Integer = 1000, Optional ByVal WaitMaxMs As Integer = 3000)
            MyBase.New()
            _Repeat = Repeat
            _WaitMaxMs = WaitMaxMs
            _WaitMinMs = WaitMinMs
        End Sub

        Private Class ReadTask
            Implements IRepeaterCallback
            Private _Repeater As Repeater = New Repeater
            Private _File As PrideTor.IniFileShared = Nothing
            Private _Repeat As Integer
            Private _WaitMaxMs As Integer
            Private _WaitMinMs As Integer
            Private _Fullname As String = ""
            Friend Function Read(ByVal Fullname As String) As PrideTor.IniFileShared
                _Fullname = Fullname
                _Repeater.RunTask(_Repeat, Me, , , _WaitMinMs, _WaitMaxMs)
                Return _File
            End Function
            Public Function DoExecute(ByVal Attempt As Integer, Optional ByVal data As Object = Nothing) As Boolean Implements IRepeaterCallback.DoExecute
                ' The object is built inside the attempt, so a constructor that throws counts as a
                ' failed attempt and is retried.
                _File = New PrideTor.IniFileShared(_Fullname)
                Return True
            End Function

            Friend Sub New(ByVal Repeat As Integer, ByVal WaitMinMs As Integer, ByVal WaitMaxMs As Integer)
                MyBase.new()
                _Repeat = Repeat
                _WaitMaxMs = WaitMaxMs
                _WaitMinMs = WaitMinMs
            End Sub
        End Class

        Private Class WriteTask
            Implements IRepeaterCallback
            Private _Repeater As Repeater = New Repeater
            Private _File As PrideTor.IniFileShared = Nothing
            Private _Repeat As Integer
            Private _WaitMaxMs As Integer
            Private _WaitMinMs As Integer
            Friend Sub Write()
                _Repeater.RunTask(_Repeat, Me, , , _WaitMinMs, _WaitMaxMs)
            End Sub
            Public Function DoExecute(ByVal Attempt As Integer, Optional ByVal data As Object = Nothing) As Boolean Implements IRepeaterCallback.DoExecute
                ' Saves the instance handed over by IniFile.Write. Only a thrown exception causes
                ' another save.
                _File.Save()
                Return True
            End Function

            Friend Sub New(ByVal File As PrideTor.IniFileShared, ByVal Repeat As Integer, ByVal WaitMinMs As Integer, ByVal WaitMaxMs As Integer)
                MyBase.new()
                _File = File
                _Repeat = Repeat
                _WaitMaxMs = WaitMaxMs
                _WaitMinMs = WaitMinMs
            End Sub
        End Class
    End Class

    ''' <summary>
    ''' Return True to end the retries and False to try again after a wait. Attempt is the attempt
    ''' number starting at 1, and a thrown exception also counts as a failed attempt.
    ''' </summary>
    Friend Interface IRepeaterCallback
        ''' <summary>
        ''' The tasks here ignore both Attempt and data. RunTask passes the same data to every
        ''' attempt.
        ''' </summary>
        Function DoExecute(ByVal Attempt As Integer, Optional ByVal data As Object = Nothing) As Boolean
    End Interface

End Class
