Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One run of the installer as a user starts it: under Mono, with its own HOME, a stand-in update server that
''' serves its own copy of stubs/update, a display, and clicks made with xdotool.
''' </summary>
Public Class InstallerRun
    Implements IDisposable

    Public Shared ReadOnly Root As String = FindRoot()
    Private Shared ReadOnly display As String = StartDisplay()

    Private ReadOnly folder As String = Directory.CreateTempSubdirectory("quescall-test").FullName
    Public ReadOnly Home As String = Path.Combine(folder, "home")
    Public ReadOnly ServedFolder As String = Path.Combine(folder, "update")
    Public ReadOnly ProgramFolder As String = Path.Combine(Home, ".local", "share", "quescall")
    Public ReadOnly Server As UpdateServer.UpdateServer
    Private ReadOnly proxyPort As Integer
    Private installer As Process
    Private output As Task(Of String)

    ''' <param name="withServer">False: http_proxy names a port where nothing listens.</param>
    Public Sub New(Optional withServer As Boolean = True)
        Directory.CreateDirectory(Path.Combine(Home, "Desktop")) ' a user's desktop folder, which Windows always has
        Directory.CreateDirectory(ServedFolder)
        For Each served As String In Directory.GetFiles(Path.Combine(Root, "stubs", "update"))
            File.Copy(served, Path.Combine(ServedFolder, Path.GetFileName(served)))
        Next
        If withServer Then
            Server = New UpdateServer.UpdateServer(ServedFolder, 0)
            proxyPort = Server.Port
        Else
            Dim unused As New TcpListener(IPAddress.Loopback, 0)
            unused.Start()
            proxyPort = CType(unused.LocalEndpoint, IPEndPoint).Port
            unused.Stop()
        End If
    End Sub

    Public ReadOnly Property ServedList As String
        Get
            Return Path.Combine(ServedFolder, "dependencies.xml")
        End Get
    End Property

    ''' <summary>Leaves the program folder as a finished install of the served list leaves it.</summary>
    Public Sub InstallServedFiles()
        Directory.CreateDirectory(ProgramFolder)
        Dim list = XDocument.Load(ServedList)
        For Each dependency In list.Root.Elements("DependencyInfo")
            File.Copy(Path.Combine(ServedFolder, dependency.Element("AliasName").Value), Path.Combine(ProgramFolder, dependency.Element("FileName").Value))
        Next
    End Sub

    ''' <summary>Adds a file to the served list before its last entry, the program.</summary>
    Public Sub ServeFile(fileName As String, aliasName As String, Optional content As String = "served")
        Dim list = XDocument.Load(ServedList)
        list.Root.Elements("DependencyInfo").Last().AddBeforeSelf(
            New XElement("DependencyInfo", New XElement("FileName", fileName), New XElement("AliasName", aliasName), New XElement("Version")))
        list.Save(ServedList)
        File.WriteAllText(Path.Combine(ServedFolder, aliasName), content)
    End Sub

    Public Sub Start(Optional workingDirectory As String = Nothing)
        Dim start As New ProcessStartInfo("mono", Path.Combine(Root, "src", "bin", "Debug", "net48", "AllInOneOnlineStub.exe")) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = If(workingDirectory, Home)}
        For Each name As String In {"HTTP_PROXY", "no_proxy", "NO_PROXY"}
            start.Environment.Remove(name)
        Next
        start.Environment("HOME") = Home
        start.Environment("DISPLAY") = display
        start.Environment("http_proxy") = "http://127.0.0.1:" & proxyPort
        start.Environment("LD_LIBRARY_PATH") = Path.Combine(Root, "stubs", "ole32")
        installer = Process.Start(start)
        output = installer.StandardOutput.ReadToEndAsync()
    End Sub

    ''' <summary>Waits until a window whose name matches the pattern is shown.</summary>
    Public Function WaitForWindow(namePattern As String) As String
        Dim found As String = Nothing
        WaitUntil(Function()
                      found = Xdotool("search", "--onlyvisible", "--name", namePattern).Split(ControlChars.Lf)(0).Trim()
                      Return found <> ""
                  End Function, "a window named " & namePattern)
        Return found
    End Function

    ''' <summary>Clicks the window (a button, a check box) whose name matches, at a point relative to it.</summary>
    Public Sub Click(namePattern As String, Optional x As Integer = 10, Optional y As Integer = 10)
        Xdotool("mousemove", "--window", WaitForWindow(namePattern), x.ToString(), y.ToString(), "click", "1")
    End Sub

    ''' <summary>Waits for the installer to end by itself; returns what it and quescall printed.</summary>
    Public Function WaitForExit() As String
        Assert.True(installer.WaitForExit(60000), "the installer did not end")
        Assert.True(output.Wait(30000), "quescall did not end")
        Return output.Result
    End Function

    Public Shared Sub WaitUntil(condition As Func(Of Boolean), what As String)
        Dim deadline As DateTime = DateTime.Now.AddSeconds(60)
        Do Until condition()
            If DateTime.Now > deadline Then Throw New TimeoutException("waited in vain for " & what)
            Thread.Sleep(100)
        Loop
    End Sub

    Private Shared Function Xdotool(ParamArray args As String()) As String
        Dim start As New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        start.Environment("DISPLAY") = display
        Using tool As Process = Process.Start(start)
            Dim printed As String = tool.StandardOutput.ReadToEnd()
            tool.WaitForExit()
            Return printed
        End Using
    End Function

    Private Shared Function FindRoot() As String
        Dim candidate As String = AppContext.BaseDirectory
        Do Until File.Exists(Path.Combine(candidate, "src", "AllInOneOnlineStub.vbproj"))
            candidate = Path.GetDirectoryName(candidate.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return candidate
    End Function

    ''' <summary>The display named by DISPLAY, else a new Xvfb's, ended with the test run.</summary>
    Private Shared Function StartDisplay() As String
        Dim named As String = Environment.GetEnvironmentVariable("DISPLAY")
        If Not String.IsNullOrEmpty(named) Then Return named
        Dim xvfb As Process = Process.Start(New ProcessStartInfo("Xvfb", "-displayfd 1 -screen 0 1024x768x24 -nolisten tcp") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() xvfb.Kill()
        Return ":" & xvfb.StandardOutput.ReadLine().Trim()
    End Function

    ''' <summary>Ends every process of this run (those with its HOME), the server, and removes the run's files.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each proc As String In Directory.GetDirectories("/proc")
            Try
                If File.ReadAllText(Path.Combine(proc, "environ")).Split(ControlChars.NullChar).Contains("HOME=" & Home) Then
                    Process.GetProcessById(CInt(Path.GetFileName(proc))).Kill()
                End If
            Catch ex As Exception
            End Try
        Next
        Server?.Stop()
        Directory.Delete(folder, True)
    End Sub
End Class
