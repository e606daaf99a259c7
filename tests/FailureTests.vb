''' <summary>Failures: a message, then quescallstarter.log and the end of the process.</summary>
Public Class FailureTests

    <Fact>
    Public Sub NoServer_ShowsMessageAndLogsTheReason()
        ' Without the server, http_proxy names a closed port, so the connection fails and the
        ' reason reaches the log once the message is dismissed.
        Using run As New InstallerRun(withServer:=False)
            run.Start()
            run.Click("^OK$")
            run.WaitForExit()

            Assert.Contains("Connection refused", File.ReadAllText(Path.Combine(run.Home, "quescallstarter.log")))
        End Using
    End Sub

    <Fact>
    Public Sub FileNameOutsideProgramFolder_IsRefusedAndNothingIsWrittenThere()
        Using run As New InstallerRun()
            Dim list = XDocument.Load(run.ServedList)
            ' The name "../outside.txt" taken relative to ProgramFolder
            ' (HOME/.local/share/quescall) would land in HOME/.local/share, which the last
            ' assertion checks stays empty.
            list.Root.Elements("DependencyInfo").First().Element("FileName").Value = "../outside.txt"
            list.Save(run.ServedList)
            run.Start()
            run.Click("^Install$")
            run.Click("^OK$")
            run.WaitForExit()

            Assert.Contains("Invalid file name in dependency list", File.ReadAllText(Path.Combine(run.Home, "quescallstarter.log")))
            Assert.False(File.Exists(Path.Combine(run.Home, ".local", "share", "outside.txt")))
        End Using
    End Sub
End Class
