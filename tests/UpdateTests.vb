''' <summary>A start when all is current and Update.</summary>
Public Class UpdateTests

    ''' <summary>
    ''' The installed files equal the served list, so the installer fetches only dependencies.xml
    ''' and starts quescall with no window needing a click.
    ''' </summary>
    <Fact>
    Public Sub SecondStart_AllCurrent_StartsQuescallWithoutAClick()
        Using run As New InstallerRun()
            run.InstallServedFiles()
            run.Start()
            Dim printed As String = run.WaitForExit()

            Assert.Contains("quescall 1.2.0.0", printed)
            Assert.Equal({"dependencies.xml"}, run.Server.Requests())
        End Using
    End Sub

    <Fact>
    Public Sub Update_ListNamesAnotherFile_FetchesItAndTheChangedQuescall()
        Using run As New InstallerRun()
            run.InstallServedFiles()
            ' This text has no file version, so quescall.exe no longer matches the listed version
            ' and must be fetched again.
            File.WriteAllText(Path.Combine(run.ProgramFolder, "quescall.exe"), "no version")
            run.ServeFile("extra.txt", "extra-1.txt")
            run.Start()
            run.Click("^Update$")
            Dim printed As String = run.WaitForExit()

            ' The list now has three entries, but only the changed program and the new file are
            ' fetched. The order is asserted exactly, so any change in download order fails this
            ' test.
            Assert.Equal({"dependencies.xml", "quescall-1.2.0.0.bin", "extra-1.txt"}, run.Server.Requests())
            Assert.Equal("served", File.ReadAllText(Path.Combine(run.ProgramFolder, "extra.txt")))
            Assert.Contains("quescall 1.2.0.0", printed)
        End Using
    End Sub
End Class
