''' <summary>Marks a Shared Sub as a test.</summary>
<AttributeUsage(AttributeTargets.Method)>
Friend Class TestAttribute
    Inherits Attribute
End Class

''' <summary>Runs every Shared Sub marked Test and ends with the line "N passed, N failed".</summary>
Friend Module TestRunner

    <STAThread()>
    Function Main(ByVal args() As String) As Integer
        Dim passed, failed As Integer
        ' Tests are the static methods of any visibility carrying TestAttribute. With arguments,
        ' only tests whose "Type.Method" name contains one of them are run. They are ordered by
        ' type name, then by metadata token, so the order is stable.
        Dim tests = From t In GetType(TestRunner).Assembly.GetTypes()
                    From m In t.GetMethods(Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)
                    Where m.IsDefined(GetType(TestAttribute), False) AndAlso (args.Length = 0 OrElse args.Any(Function(a) (t.Name & "." & m.Name).Contains(a)))
                    Order By t.Name, m.MetadataToken
                    Select t, m
        For Each test In tests
            Dim name = test.t.Name & "." & test.m.Name
            Try
                test.m.Invoke(Nothing, Nothing)
                passed += 1
                Console.WriteLine("PASS " & name)
            Catch ex As Reflection.TargetInvocationException
                failed += 1
                Console.WriteLine("FAIL " & name & ": " & ex.InnerException.ToString())
            End Try
        Next
        Console.WriteLine(String.Format("{0} passed, {1} failed", passed, failed))
        ' The exit code is 0 only when no test failed, and 1 otherwise.
        Return If(failed = 0, 0, 1)
    End Function

    Sub AreEqual(ByVal expected As Object, ByVal actual As Object, Optional ByVal what As String = "")
        ' Object.Equals compares values, so a boxed number or a string matches an equal one.
        ' Nothing matches only Nothing.
        If Not Object.Equals(expected, actual) Then
            Throw New Exception(String.Format("{0}: expected <{1}> but was <{2}>", what, expected, actual))
        End If
    End Sub

    Sub IsTrue(ByVal condition As Boolean, Optional ByVal what As String = "")
        If Not condition Then Throw New Exception("expected true: " & what)
    End Sub

End Module
