''' <summary>The helper library's files and texts that the jobs write and read.</summary>
Friend Class LibraryTests

    <Test()>
    Shared Sub LogStaysUnderItsLimitAndFilesKeepTheirTextAndName()
        ' The folder name ends with a separator because every path below is built by appending a
        ' file name to it with &.
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "replyall-tests") & IO.Path.DirectorySeparatorChar
        IO.Directory.CreateDirectory(folder)
        ' MaxFileSize is shared by every log writer, so the old value is saved here and put back
        ' in Finally even when an assertion fails.
        Dim saved = PrideTor.Log.MaxFileSize
        Try
            ' The log file is deleted first so that text left by an earlier run does not count
            ' toward the size.
            IO.File.Delete(folder & "limit.txt")
            PrideTor.Log.MaxFileSize = 400
            ' Each message is 51 characters: fifty "a" and the loop number. The check below allows
            ' two characters above the 400 limit.
            For i = 1 To 6
                PrideTor.Log.WriteMsg(New String("a"c, 50) & i, True, folder, "limit.txt")
            Next
            Dim text = IO.File.ReadAllText(folder & "limit.txt")
            IsTrue(New IO.FileInfo(folder & "limit.txt").Length <= 402, "size of the log given by name")
            ' TrimEnd drops the trailing line break. The newest message, ending in "a6", must
            ' survive, so the limit has to be kept by dropping older text.
            IsTrue(text.TrimEnd().EndsWith("a6"), "last message kept: " & text)
        Finally
            PrideTor.Log.MaxFileSize = saved
        End Try

        Dim locker As New PrideTor.FileLocker(folder & "locked.txt")
        locker.Write("first")
        ' The expected "first second" shows that passing True appends instead of replacing. Close
        ' must run before the file is read back.
        locker.Write(" second", True)
        locker.Close()
        AreEqual("first second", IO.File.ReadAllText(folder & "locked.txt"), "locked file")
        AreEqual("README", New PrideTor.File(folder & "README").NameOnly, "name without an extension")
    End Sub

    <Test()>
    Shared Sub CsvFieldsAndProxyAddressesAreRead()
        AreEqual("""say """"hi"""" now""", PrideTor.Excel.ValidateCsv("say ""hi"" now", ","), "inner quotes doubled")
        AreEqual("""""""x""", PrideTor.Excel.ValidateCsv("""x", ","), "leading quote doubled")
        IsTrue(New PrideTor.Dimdo.ProxyAddress("SMTP:anna.weber@example.com").IsDefaultSmtpAddress, "primary address")
        IsTrue(Not New PrideTor.Dimdo.ProxyAddress("smtp:anna@example.com").IsDefaultSmtpAddress, "other address")
    End Sub

End Class
