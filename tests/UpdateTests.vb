''' <summary>
''' Checks end to end under Mono how Project1.exe replaces the installed Ephemeride.exe. Install
''' seeds that path with the text "old", and Run starts Project1 in a fresh folder, optionally
''' holding the stub build, then presses keys in the named dialogs in order. Each test then compares
''' the installed file with "old" or with the stub's bytes.
''' </summary>
Public Class UpdateTests
    Const Installed = "/opt/Aujourd8 v2.0/Ephemeride.exe"
    Shared ReadOnly Root As String = AppContext.BaseDirectory & "../../../../"
    Shared ReadOnly NewFile As String = Root & "stubs/Ephemeride/bin/Ephemeride.exe"

    ' Runs Project1.exe as its users do, in a new working folder, and answers each box in turn (title, key).
    Shared Sub Run(newCopy As Boolean, ParamArray boxes() As String)
        Dim dir = IO.Directory.CreateTempSubdirectory().FullName
        If newCopy Then IO.File.Copy(NewFile, dir & "/Ephemeride.exe")
        Dim info As New ProcessStartInfo("mono", Root & "src/bin/Debug/net48/Project1.exe") With {.WorkingDirectory = dir}
        info.Environment("MONO_IOMAP") = "all"
        Dim program = Process.Start(info)
        For i = 0 To boxes.Length - 1 Step 2
            ' Boxes come in pairs, such as ("Avertissement", "Return"). --sync waits for a visible
            ' window with exactly that title, timeout caps the wait at 30 seconds, and a nonzero
            ' exit fails the test.
            Dim answer = Process.Start("timeout", $"30 xdotool search --sync --onlyvisible --name ^{boxes(i)}$ key --window %1 {boxes(i + 1)}")
            answer.WaitForExit()
            Assert.Equal(0, answer.ExitCode)
        Next
        Assert.True(program.WaitForExit(30000))
    End Sub

    Shared Sub Install()
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Installed))
        IO.File.Delete(Installed)
        IO.File.WriteAllText(Installed, "old")
    End Sub

    <Fact>
    Sub ErrorsLeaveTheInstalledCopy()
        Install()
        Run(False, "Erreur", "Return")
        Assert.Equal("old", IO.File.ReadAllText(Installed))
        IO.File.Delete(Installed)
        Run(True, "Erreur", "Return")
        Assert.False(IO.File.Exists(Installed))
    End Sub

    <Fact>
    Sub UpdateClosesEphemerideOnOkOnly()
        Install()
        Dim running = Process.Start(NewFile)
        Run(True, "Avertissement", "Escape")
        ' Escape must leave both the running Ephemeride and the installed file untouched.
        Assert.False(running.HasExited)
        Assert.Equal("old", IO.File.ReadAllText(Installed))
        Run(True, "Avertissement", "Return", "Project1", "Return")
        Assert.True(running.WaitForExit(5000))
        Assert.Equal(IO.File.ReadAllBytes(NewFile), IO.File.ReadAllBytes(Installed))
        ' Single also asserts that exactly one such process is left to kill.
        Process.GetProcessesByName("Ephemeride.exe").Single().Kill()
    End Sub
End Class
