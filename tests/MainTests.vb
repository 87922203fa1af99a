' Each test starts the built program with mono, as a user would, in a fresh copy of stubs/media,
' with paths as Mono maps them (see the README).
Public Class MainTests
    ' tests/bin/<configuration>/net10.0, beside src/bin/<configuration>/net48
    Private Shared ReadOnly Bin As New DirectoryInfo(AppContext.BaseDirectory)
    Private Shared ReadOnly Root As String = Bin.Parent.Parent.Parent.Parent.FullName

    Private Shared Function Media() As String
        Dim dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Process.Start("cp", {"-a", Path.Combine(Root, "stubs", "media"), dir}).WaitForExit()
        Return dir
    End Function

    ' Runs the program in dir and returns media.log.
    Private Shared Function Run(dir As String) As String
        Dim info As New ProcessStartInfo("mono") With {.WorkingDirectory = dir}
        info.ArgumentList.Add(Path.Combine(Root, "src", "bin", Bin.Parent.Name, "net48", "ConsoleApplication3.exe"))
        info.Environment("MONO_IOMAP") = "all"
        Using program = Process.Start(info)
            Dim ended = program.WaitForExit(60000)
            If Not ended Then program.Kill()
            Assert.True(ended, "the program did not end")
        End Using
        Return File.ReadAllText(Path.Combine(dir, "media.log"))
    End Function

    ' Runs the program over these folders, a file in each, and checks that they are gone.
    Private Shared Sub AssertDeleted(ParamArray folders() As String)
        Dim dir = Media()
        For Each folder In folders
            Directory.CreateDirectory(Path.Combine(dir, folder))
            File.WriteAllText(Path.Combine(dir, folder, "old"), "")
        Next
        Run(dir)
        Assert.All(folders, Sub(f) Assert.False(Directory.Exists(Path.Combine(dir, f))))
    End Sub

    <Fact>
    Sub DriverFoldersAreDeletedAndAMissingOneIsPassedOver()
        AssertDeleted("c:/windows/driver/pcc", "c:/windows/driver/touchpanel")
    End Sub

    <Fact>
    Sub AMissingCopyBatIsNamedInABoxAndOneThatCannotStartStopsTheRun()
        Dim dir = Media()
        File.Delete(Path.Combine(dir, "copy.bat"))
        ' xdotool answers the box; one that never comes fails the test instead of hanging it.
        Dim box = Process.Start("timeout", {"20", "xdotool", "search", "--sync", "--name", "ConsoleApplication3", "key", "--window", "%1", "Return"})
        Assert.StartsWith("uninstall.bat" & vbLf, Run(dir))
        box.WaitForExit()
        Assert.Equal(0, box.ExitCode)
        ' A copy.bat that is there but cannot be started is not called missing, and uninstall.bat does not run.
        dir = Media()
        Process.Start("chmod", {"-x", Path.Combine(dir, "copy.bat")}).WaitForExit()
        File.WriteAllText(Path.Combine(dir, "media.log"), "")
        Assert.Equal("", Run(dir))
    End Sub

    <Fact>
    Sub OldStartMenuFolderIsDeletedForTheUserAndTheDefaultUser()
        AssertDeleted((From user In {Environment.UserName, "default user"}
                       Select $"c:/documents and settings/{user}/start menu/programs/touch utility v3.2w").ToArray())
    End Sub

    ' Also shows that copy.bat runs before uninstall.bat.
    <Fact>
    Sub OnlyTheFixesThatAreMissingAreInstalled()
        Dim dir = Media()
        File.WriteAllText(Path.Combine(dir, "C:\Program Files\PanelControlCenter\Pcc.exe"), "")
        Assert.Equal("copy.bat|uninstall.bat|Silentbsu.exe|setup.exe /silent|", Run(dir).Replace(vbLf, "|"))
    End Sub
End Class
