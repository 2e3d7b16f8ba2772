''' <summary>
''' Runs the built program as its users do: a copy of WindowexeCopyPath.exe under a job's name, started
''' by Mono on the given paths, on the display where the tests run; xdotool answers its windows.
''' </summary>
Module Job

    Function NewFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Function Start(ByVal name As String, ByVal ParamArray paths As String()) As Process
        Dim exe As String = Path.Combine(NewFolder(), name)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WindowexeCopyPath.exe"), exe)
        Dim info As New ProcessStartInfo("mono", """" & exe & """ """ & String.Join(""" """, paths) & """")
        info.UseShellExecute = False
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(info)
    End Function

    ''' <summary>Checks that the program ends; one that doesn't is killed, so its windows don't stay for the next test.</summary>
    Sub Ended(ByVal p As Process)
        Dim exited As Boolean = p.WaitForExit(30000)
        If Not exited Then p.Kill()
        Assert.True(exited, "the program did not end")
    End Sub

    Sub Run(ByVal name As String, ByVal ParamArray paths As String())
        Ended(Start(name, paths))
    End Sub

    ''' <summary>Waits for the program's visible window of that title and focuses it, so that keys go to it.</summary>
    Sub Focus(ByVal title As String)
        Xdotool("search --sync --onlyvisible --name ""^" & title & "$"" windowfocus --sync")
    End Sub

    Sub Xdotool(ByVal args As String)
        Using p As Process = Process.Start("timeout", "30 xdotool " & args)
            p.WaitForExit()
            Assert.True(p.ExitCode = 0, "xdotool " & args)
        End Using
    End Sub

    ''' <summary>
    ''' Answers the program's message box: returns the clipboard text while the box is up, and the box's
    ''' text (Ctrl+C copies it), then presses Return and checks that the program ends.
    ''' </summary>
    Function Dismiss(ByVal p As Process) As (Clipboard As String, Message As String)
        Focus("WindowexeCopyPath")
        Dim before As String = Clipboard.GetText()
        Xdotool("key ctrl+c")
        Dim message As String = before
        For i As Integer = 1 To 50
            If message <> before Then Exit For
            Threading.Thread.Sleep(100)
            message = Clipboard.GetText()
        Next
        Xdotool("key Return")
        Ended(p)
        Return (before, message)
    End Function

    ''' <summary>
    ''' Puts the text on the clipboard through xclip, which holds it until another program takes it. The
    ''' test process itself never holds the clipboard: under Mono it would take it back with its old text.
    ''' </summary>
    Sub PutOnClipboard(ByVal text As String)
        Dim info As New ProcessStartInfo("xclip", "-selection clipboard")
        info.UseShellExecute = False
        info.RedirectStandardInput = True
        Using p As Process = Process.Start(info)
            p.StandardInput.Write(text)
            p.StandardInput.Close()
            p.WaitForExit()
        End Using
    End Sub

End Module
