Imports System.ComponentModel
Imports System.IO
Imports System.Xml.Serialization
Imports Microsoft.Win32
Imports System.Net
Imports System.Text
Imports System.Threading
Imports System.Runtime.InteropServices.ComTypes
Imports System.Runtime.InteropServices

Public Class Form1

    ''' <summary>
    ''' Starting folder for program files, under the user's local application data. Form1_Load
    ''' overwrites it with the resolved install directory before any worker runs, so every later
    ''' scan, download, shortcut and launch uses the chosen folder.
    ''' </summary>
    Private localPath As String = Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData), "quescall")
    Private localDependenciesName As String = "QCDependencies.xml"

    Private onlinePath As String = "http://quescall.example/update/"
    Private onlineDependenciesName As String = "dependencies.xml"
    ''' <summary>
    ''' Built from the two fields above. Instance fields are initialised in declaration order, so
    ''' this must stay below them. onlinePath must end with a slash, because file names are appended
    ''' to it directly.
    ''' </summary>
    Private onlineDependenciesLocation As String = onlinePath & onlineDependenciesName

    ''' <summary>
    ''' Scratch folder in the user's Documents where the downloaded dependency list is saved before
    ''' it is read.
    ''' </summary>
    Private xmlDownloadLocation As String = Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments), "quescall")
    ''' <summary>
    ''' Depends on xmlDownloadLocation and localDependenciesName being initialised first, so it must
    ''' stay below both.
    ''' </summary>
    Private xmlLocalLocation As String = Path.Combine(xmlDownloadLocation, localDependenciesName)

    ''' <summary>
    ''' Registry subkey under HKEY_CURRENT_USER. The value named in the next field holds a custom
    ''' install directory chosen with Button2.
    ''' </summary>
    Private registryDirectoryLocation As String = "software\telmedor\quescall"
    Private registryDirectoryKeyName As String = "locationr"

    Private shortcutName As String = "quescall"
    Private formText As String = "Quescall"
    Private executableFile As String = "quescall.exe"


    ''' <summary>
    ''' Filled by deserialising the online list. Its last entry is treated as the application itself
    ''' (appdependency), and the rest are files that must sit beside it.
    ''' </summary>
    Private dependencies As New List(Of DependencyInfo)
    Private appdependency As DependencyInfo

    ''' <summary>
    ''' Shared client used by downloadDependency for every program file. The list file uses its own
    ''' client.
    ''' </summary>
    Private WithEvents webClient As New WebClient

    ''' <summary>
    ''' Set when the list worker completes. It selects which branch BackgroundWorkerProgramFiles
    ''' runs.
    ''' </summary>
    Private buttonStartClick As ButtonStartClickStatus
    ''' <summary>
    ''' Holds the FileVersion string of the installed executable, or "0" when that file does not
    ''' exist.
    ''' </summary>
    Private installedQCVersion As String
    Private newestQCVersion As String
    Private programLocation As String
    ''' <summary>
    ''' Set to True only when the list worker has to create the install directory.
    ''' RunWorkerCompleted reads it to offer Install instead of Update.
    ''' </summary>
    Private createdProgramFolder As Boolean = False

    ''' <summary>
    ''' Pairs a bare file name with its FileVersion string, so it can be compared directly with a
    ''' dependency's FileName and Version.
    ''' </summary>
    Private Structure FileInformation
        Public filename As String
        Public version As String
    End Structure

    Public Enum ButtonStartClickStatus
        Install
        Update
    End Enum

    Private Structure BackgroundWorkerXMLReturn
        Public newestQCVersion As String
        Public installedQCVersion As String
        Public appdependency As DependencyInfo
        Public dependencies As List(Of DependencyInfo)
    End Structure

    ''' <summary>
    ''' Delegates used with Invoke, so the worker threads can change controls on the UI thread.
    ''' </summary>
    Private Delegate Sub delegate_FillProgressbar()
    Private Delegate Sub delegate_SetQCVersions(pCurrentVersion As String, pNewestVersion As String)

    ''' <summary>
    ''' Runs on a worker thread after Form1_Load. It downloads and parses the dependency list, reads
    ''' the installed and newest versions, and checks every listed file against the install folder.
    ''' If everything matches, it launches the program and ends the process without waiting for the
    ''' user. Otherwise it returns, and RunWorkerCompleted enables the Install/Update button.
    ''' </summary>
    Private Sub BackgroundWorkerXMLFiles_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorkerXMLFiles.DoWork
        Dim installedQC As String
        Dim bRequirePatch As Boolean
        Try
            ' Deletes any old copy so the list read below is always the freshly downloaded one.
            If Directory.Exists(xmlDownloadLocation) Then
                If File.Exists(xmlLocalLocation) Then
                    File.Delete(xmlLocalLocation)
                End If
            Else
                Directory.CreateDirectory(xmlDownloadLocation)
            End If

            ' A missing install directory means nothing is installed yet. The flag makes the
            ' completed handler choose Install mode.
            If Not Directory.Exists(localPath) Then
                Directory.CreateDirectory(localPath)
                createdProgramFolder = True
            End If

            Dim qcXMLWebClient As New WebClient
            qcXMLWebClient.DownloadFile(onlineDependenciesLocation, xmlLocalLocation)


            Dim streamReader As New StreamReader(xmlLocalLocation)
            Dim deserializer As New XmlSerializer(dependencies.GetType)

            ' An empty list makes the next line throw, and the catch block below then logs the
            ' error and ends the process.
            dependencies = CType(deserializer.Deserialize(streamReader), List(Of DependencyInfo))
            streamReader.Close()
            appdependency = dependencies.Item(dependencies.Count - 1)

            newestQCVersion = appdependency.Version

            ' Read from the resolved install directory, not from localPath. The two are equal
            ' after Form1_Load.
            installedQC = Path.Combine(programLocation, executableFile)
            If File.Exists(installedQC) Then
                installedQCVersion = GetFileInformation(installedQC).version
            Else
                installedQCVersion = "0"
            End If
            ' Snapshot of every file already in the install folder, with its version. The
            ' comparison below only looks at this list.
            Dim qscfiles() As String = Directory.GetFiles(localPath)
            Dim localfiles As New List(Of FileInformation)
            For i = 0 To qscfiles.Length - 1
                Dim fileVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(qscfiles(i))
                Dim fileinfo As New FileInformation With {.filename = Path.GetFileName(qscfiles(i)), _
                                                         .version = fileVersionInfo.FileVersion}
                localfiles.Add(fileinfo)

            Next
            bRequirePatch = False

            Dim found As Boolean = False
            For i As Integer = dependencies.Count - 1 To 0 Step -1
                found = False
                For j As Integer = 0 To localfiles.Count - 1
                    If dependencies(i).FileName = localfiles(j).filename Then

                        If dependencies(i).Version = localfiles(j).version Then
                        Else
                            bRequirePatch = True
                            found = True
                            Exit For
                        End If
                        found = True
                    End If
                Next

                If Not found Then
                    bRequirePatch = True
                End If
            Next
            ' Nothing to download, so this is the fast path. It shows the versions and a full bar,
            ' pauses five seconds, starts the program, and End terminates the whole process.
            If Not bRequirePatch Then
                Invoke(New delegate_SetQCVersions(AddressOf SetQCVersions), "Current Version: " & installedQCVersion, "Newest Version: " & newestQCVersion)
                Invoke(New delegate_FillProgressbar(AddressOf FillProgressbar))

                Invoke(New Delegate_SetButtonText(AddressOf SetButtonText), "Starting program...")
                Thread.Sleep(5000)
                runApplication()
                End
            End If


        Catch ex As Exception
            ' Shared error path for all three handlers: show a message, write details to a log,
            ' then end the process.
            MsgBox("An error occured while installing " & shortcutName & vbNewLine & "If this error continues to occur, please contact the support.")

            'logging 
            Dim ExceptionS As String = String.Empty
            Dim st As StackTrace = New StackTrace(ex, True)

            ' Line, column and file name come only from debug symbols. Without symbols the file
            ' name is Nothing and Datei.ToString throws, which falls back to the message plus the
            ' raw stack trace.
            Try
                ' Get the top stack frame
                Dim frame As StackFrame = st.GetFrame(0)

                ' Get the line number from the stack frame
                Dim line As Integer = frame.GetFileLineNumber()
                Dim Reihe As Integer = frame.GetFileColumnNumber()
                Dim Datei As String = frame.GetFileName()
                Dim Methode As String = frame.GetMethod().Name

                ExceptionS = ex.Message & vbNewLine & "Exception aufgetreten in der Methode: " & Methode & vbNewLine & "Datei: " & Datei.ToString & vbNewLine & "Linie: " & line & vbNewLine & "Reihe:" & Reihe

            Catch f As Exception
                ExceptionS = ex.Message & vbNewLine & ex.StackTrace

            End Try

            ' Writes to "quescallstarter.log" in Documents, replacing any earlier log rather than
            ' appending to it.
            File.WriteAllText(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), shortcutName & "starter.log"), ExceptionS)
            End
        End Try
    End Sub


    ''' <summary>
    ''' Called only through Invoke from the list worker, so the labels are changed on the UI thread.
    ''' </summary>
    Private Sub SetQCVersions(pCurrentVersion As String, pNewestVersion As String)
        Me.LabelCurrentVersion.Text = pCurrentVersion
        LabelNewestVersion.Text = pNewestVersion

    End Sub

    ''' <summary>
    ''' Shows a full bar when no download is needed. The value is always 100 on a 0 to 100 scale.
    ''' </summary>
    Private Sub FillProgressbar()
        ProgressBar1.Minimum = 0
        ProgressBar1.Maximum = 100
        ProgressBar1.Value = 100
    End Sub

    ''' <summary>
    ''' Reduces a path to its bare file name plus FileVersion, the same shape as the entries built
    ''' in the directory scans.
    ''' </summary>
    Private Function GetFileInformation(pFileName As String) As FileInformation
        Dim fileInfo As New FileInformation
        Dim fileVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(pFileName)
        fileInfo.filename = Path.GetFileName(pFileName)
        fileInfo.version = fileVersionInfo.FileVersion
        Return fileInfo
    End Function

    ''' <summary>
    ''' Resolves the install directory before starting the list worker. The version labels shown
    ''' here still have empty versions, because both fields are filled only later by the worker.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = formText
        Try

            Button1.Text = "gathering information..."
            Button1.Enabled = False
            LabelCurrentVersion.Text = "Current Version: " & installedQCVersion
            LabelNewestVersion.Text = "Newest Version: " & newestQCVersion

            Dim registryDirectory As RegistryKey
            registryDirectory = Registry.CurrentUser.OpenSubKey(registryDirectoryLocation)
            If Not IsNothing(registryDirectory) Then

                programLocation = registryDirectory.GetValue(registryDirectoryKeyName)

                ' A registry value that is missing, empty, or names a folder that no longer exists
                ' falls back to the default local folder.
                If String.IsNullOrEmpty(programLocation) Or Not Directory.Exists(programLocation) Then
                    programLocation = localPath
                End If
            Else
                programLocation = localPath
            End If
            ' Must happen before RunWorkerAsync, because the worker reads localPath to scan,
            ' download and create folders.
            localPath = programLocation
            BackgroundWorkerXMLFiles.RunWorkerAsync()

            LabelVerzeichnis.Text = "Directory: " & programLocation

            PictureBoxIcon.Image = My.Resources.icon.ToBitmap
            Icon = My.Resources.icon

        Catch ex As Exception

            MsgBox("An error occured while installing " & shortcutName & vbNewLine & "If this error continues to occur, please contact the support.")

            'logging 
            Dim ExceptionS As String = String.Empty
            Dim st As StackTrace = New StackTrace(ex, True)

            Try
                ' Get the top stack frame
                Dim frame As StackFrame = st.GetFrame(0)

                ' Get the line number from the stack frame
                Dim line As Integer = frame.GetFileLineNumber()
                Dim Reihe As Integer = frame.GetFileColumnNumber()
                Dim Datei As String = frame.GetFileName()
                Dim Methode As String = frame.GetMethod().Name

                ExceptionS = ex.Message & vbNewLine & "Exception aufgetreten in der Methode: " & Methode & vbNewLine & "Datei: " & Datei.ToString & vbNewLine & "Linie: " & line & vbNewLine & "Reihe:" & Reihe

            Catch f As Exception
                ExceptionS = ex.Message & vbNewLine & ex.StackTrace

            End Try

            File.WriteAllText(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), shortcutName & "starter.log"), ExceptionS)
            End
        End Try
    End Sub
    ''' <summary>
    ''' Starts the application file named by the last list entry, resolved inside the install
    ''' folder.
    ''' </summary>
    Private Sub runApplication()
        Dim installedQC As String = resolveLocalFile(appdependency.FileName)
        System.Diagnostics.Process.Start(installedQC)
    End Sub

    ''' <summary>
    ''' Turns a file name from the dependency list into a full path and rejects names that leave the
    ''' install folder. The trailing separator stops a sibling folder with the same prefix from
    ''' passing. Example: base "C:\q\" with "..\x.exe" resolves to "C:\x.exe", which does not start
    ''' with the base, so the method throws.
    ''' </summary>
    Private Function resolveLocalFile(fileName As String) As String
        Dim basePath As String = Path.GetFullPath(localPath)
        If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            basePath &= Path.DirectorySeparatorChar
        End If
        Dim fullPath As String = Path.GetFullPath(Path.Combine(basePath, fileName))
        If Not fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase) Then
            Throw New InvalidDataException("Invalid file name in dependency list: " & fileName)
        End If
        Return fullPath
    End Function

    ''' <summary>
    ''' Fetches the file stored online under AliasName and saves it in the install folder under
    ''' FileName, replacing any file of that name. The call is synchronous, so the worker waits for
    ''' each file.
    ''' </summary>
    Private Sub downloadDependency(dependency As DependencyInfo)

        Dim url As String = onlinePath & dependency.AliasName
        Dim downloadFile As String = resolveLocalFile(dependency.FileName)
        webClient.DownloadFile(url, downloadFile)

    End Sub

    Private Delegate Sub Delegate_SetButtonText(pText As String)
    Private Sub SetButtonText(pText As String)
        Button1.Text = pText
    End Sub
    ''' <summary>
    ''' Runs on a worker thread after Button1 is clicked. Both branches rescan the install folder,
    ''' download every dependency that is missing or has a different version, add the chosen
    ''' shortcuts, launch the program and end the process. Install differs from Update only in
    ''' creating the directory first.
    ''' </summary>
    Private Sub BackgroundWorkerProgramFiles_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorkerProgramFiles.DoWork
        Try
            Dim bRequirePatch As Boolean
            If buttonStartClick = ButtonStartClickStatus.Update Then

                Dim qcFilesLocal() As String = Directory.GetFiles(localPath)
                Dim qcFilesLocalInfo As New List(Of FileInformation)
                For i As Integer = 0 To qcFilesLocal.Length - 1

                    Dim fileVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(qcFilesLocal(i))
                    Dim fileinfo As New FileInformation With {.filename = Path.GetFileName(qcFilesLocal(i)), _
                                                             .version = fileVersionInfo.FileVersion}
                    qcFilesLocalInfo.Add(fileinfo)
                Next

                Dim found As Boolean
                found = False
                ' Walks from last to first, so RemoveAt(i) drops the entry that was just handled
                ' without moving any entry not yet visited.
                For i As Integer = dependencies.Count - 1 To 0 Step -1
                    found = False

                    For j As Integer = 0 To qcFilesLocalInfo.Count - 1
                        If dependencies(i).FileName = qcFilesLocalInfo(j).filename Then
                            If dependencies(i).Version = qcFilesLocalInfo(j).version Then
                            Else
                                downloadDependency(dependencies(i))
                                dependencies.RemoveAt(i)
                                found = True
                                Exit For
                            End If
                            found = True
                        End If
                    Next

                    If Not found Then
                        'downloading new file
                        downloadDependency(dependencies(i))
                        ' Passes the index as UserState. ProgressChanged uses it instead of the
                        ' percentage argument.
                        BackgroundWorkerProgramFiles.ReportProgress(i / dependencies.Count, i)

                    End If
                Next

                If CheckBox1.Checked Then
                    ' Both shortcuts point to the fixed executable name in the install folder, not
                    ' to the last list entry that runAplication starts.
                    appShortcutToStartMenu(Path.Combine(localPath, executableFile))
                End If

                If CheckBox2.Checked Then
                    appShortcutToDesktop(Path.Combine(localPath, executableFile))
                End If
                Invoke(New Delegate_SetButtonText(AddressOf SetButtonText), "Starting program...")
                Thread.Sleep(5000)
                runApplication()
                End

            ElseIf Me.buttonStartClick = ButtonStartClickStatus.Install Then

                ' Creates the folder if needed. An existing folder is not an error here.
                Directory.CreateDirectory(localPath)

                Dim qcFilesLocal() As String = Directory.GetFiles(localPath)
                Dim qcFilesLocalInfo As New List(Of FileInformation)
                For i As Integer = 0 To qcFilesLocal.Length - 1

                    Dim fileVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(qcFilesLocal(i))
                    Dim fileinfo As New FileInformation With {.filename = Path.GetFileName(qcFilesLocal(i)), _
                                                             .version = fileVersionInfo.FileVersion}
                    qcFilesLocalInfo.Add(fileinfo)
                Next

                bRequirePatch = False

                Dim found As Boolean
                ' Same last-to-first comparison and download rule as the Update branch above.
                For i As Integer = dependencies.Count - 1 To 0 Step -1
                    found = False

                    For j As Integer = 0 To qcFilesLocalInfo.Count - 1
                        If dependencies(i).FileName = qcFilesLocalInfo(j).filename Then
                            If dependencies(i).Version = qcFilesLocalInfo(j).version Then
                            Else
                                downloadDependency(dependencies(i))
                                dependencies.RemoveAt(i)
                                found = True
                                Exit For
                            End If
                            found = True
                        End If
                    Next

                    If Not found Then
                        'downloading new file
                        downloadDependency(dependencies(i))
                        BackgroundWorkerProgramFiles.ReportProgress(i / dependencies.Count, i)

                    End If
                Next

                If CheckBox1.Checked Then
                    appShortcutToStartMenu(Path.Combine(localPath, executableFile))
                End If

                If CheckBox2.Checked Then
                    appShortcutToDesktop(Path.Combine(localPath, executableFile))
                End If
                Invoke(New Delegate_SetButtonText(AddressOf SetButtonText), "Starting program...")
                Thread.Sleep(5000)
                runApplication()
                End
            End If
        Catch ex As Exception
            MsgBox("An error occured while installing " & shortcutName & vbNewLine & "If this error continues to occur, please contact the support.")

            'logging 
            Dim ExceptionS As String = String.Empty
            Dim st As StackTrace = New StackTrace(ex, True)

            Try
                ' Get the top stack frame
                Dim frame As StackFrame = st.GetFrame(0)

                ' Get the line number from the stack frame
                Dim line As Integer = frame.GetFileLineNumber()
                Dim Reihe As Integer = frame.GetFileColumnNumber()
                Dim Datei As String = frame.GetFileName()
                Dim Methode As String = frame.GetMethod().Name

                ExceptionS = ex.Message & vbNewLine & "Exception aufgetreten in der Methode: " & Methode & vbNewLine & "Datei: " & Datei.ToString & vbNewLine & "Linie: " & line & vbNewLine & "Reihe:" & Reihe

            Catch f As Exception
                ExceptionS = ex.Message & vbNewLine & ex.StackTrace

            End Try

            File.WriteAllText(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), shortcutName & "starter.log"), ExceptionS)
            End
        End Try
        ' Restores the cursor set by Button1_Click.
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Disables both buttons so neither the download nor a directory change can start twice while
    ''' the worker runs.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Button1.Enabled = False
        Button2.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        BackgroundWorkerProgramFiles.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Stops Timer2 so its automatic launch cannot fire while the folder dialog is open. After a
    ''' folder is chosen, the path is saved to the registry and this launcher restarts itself so
    ''' Form1_Load picks it up. On cancel the timer is started again.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Timer2.Stop()
        If FolderBrowserDialogInstallationDirectory.ShowDialog = DialogResult.OK Then

            Dim key As RegistryKey
            key = Registry.CurrentUser.OpenSubKey(registryDirectoryLocation, True)
            If IsNothing(key) Then
                key = Registry.CurrentUser.CreateSubKey(registryDirectoryLocation, RegistryKeyPermissionCheck.ReadWriteSubTree)
            End If
            key.SetValue(registryDirectoryKeyName, FolderBrowserDialogInstallationDirectory.SelectedPath)

            System.Diagnostics.Process.Start(Application.ExecutablePath)
            Close()
        Else
            Timer2.Start()
        End If

    End Sub

    ''' <summary>
    ''' Skips creation if a shortcut of that name already exists, so an existing desktop shortcut is
    ''' never replaced.
    ''' </summary>
    Private Sub appShortcutToDesktop(app As String)
        Dim desktopName As String = Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory)
        Dim shortcutPath As String = Path.Combine(desktopName, shortcutName & ".lnk")
        If Not File.Exists(shortcutPath) Then
            createShortcut(app, shortcutPath)
        End If
    End Sub

    ''' <summary>
    ''' Same rule as the desktop shortcut, but in the current user's Start Menu folder.
    ''' </summary>
    Private Sub appShortcutToStartMenu(app As String)
        Dim startMenuLocation As String = Environment.GetFolderPath(System.Environment.SpecialFolder.StartMenu)
        Dim shortcutPath As String = Path.Combine(startMenuLocation, shortcutName & ".lnk")
        If Not File.Exists(shortcutPath) Then
            createShortcut(app, shortcutPath)
        End If
    End Sub

    ''' <summary>
    ''' Builds the link through the shell link COM object and saves it through its IPersistFile
    ''' interface. The working directory is set to the folder holding the shortcut.
    ''' </summary>
    Private Sub createShortcut(app As String, shortcutPath As String)
        Dim link As IShellLink = CType(New ShellLink(), IShellLink)

        link.SetDescription(shortcutName)
        link.SetPath(app)
        link.SetWorkingDirectory(Path.GetDirectoryName(shortcutPath))

        Dim file As IPersistFile = CType(link, IPersistFile)
        file.Save(shortcutPath, False)

    End Sub

    ''' <summary>
    ''' COM calls through this interface bind by slot position, so the members must keep this exact
    ''' order. Adding, removing or reordering a member would make calls reach the wrong method.
    ''' </summary>
    <ComImport(), _
  Guid("000214F9-0000-0000-C000-000000000046"), _
  InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Friend Interface IShellLink
        Sub GetPath(<Out(), MarshalAs(UnmanagedType.LPWStr)> _
          ByVal pszFile As StringBuilder, ByVal cchMaxPath As Integer, _
           ByRef pfd As IntPtr, ByVal fFlags As Integer)
        Sub GetIDList(ByRef ppidl As IntPtr)
        Sub SetIDList(ByVal pidl As IntPtr)
        Sub GetDescription(<Out(), MarshalAs(UnmanagedType.LPWStr)> _
         ByVal pszName As StringBuilder, ByVal cchMaxName As Integer)
        Sub SetDescription(<MarshalAs(UnmanagedType.LPWStr)> _
   ByVal pszName As String)

        Sub GetWorkingDirectory(<Out(), MarshalAs(UnmanagedType.LPWStr)> _
   ByVal pszDir As StringBuilder, ByVal cchMaxPath As Integer)
        Sub SetWorkingDirectory(<MarshalAs(UnmanagedType.LPWStr)> _
   ByVal pszDir As String)

        Sub GetArguments(<Out(), MarshalAs(UnmanagedType.LPWStr)> _
   ByVal pszArgs As StringBuilder, ByVal cchMaxPath As Integer)
        Sub SetArguments(<MarshalAs(UnmanagedType.LPWStr)> _
   ByVal pszArgs As String)

        Sub GetHotkey(ByRef pwHotkey As Short)
        Sub SetHotkey(ByVal wHotkey As Short)

        Sub GetShowCmd(ByRef piShowCmd As Integer)
        Sub SetShowCmd(ByVal iShowCmd As Integer)

        Sub GetIconLocation(<Out(), MarshalAs(UnmanagedType.LPWStr)> _
   ByVal pszIconPath As StringBuilder, ByVal cchIconPath As Integer, _
   ByRef piIcon As Integer)
        Sub SetIconLocation(<MarshalAs(UnmanagedType.LPWStr)> _
   ByVal pszIconPath As String, ByVal iIcon As Integer)

        Sub SetRelativePath(<MarshalAs(UnmanagedType.LPWStr)> _
   ByVal pszPathRel As String, ByVal dwReserved As Integer)

        Sub Resolve(ByVal hwnd As IntPtr, ByVal fFlags As Integer)

        Sub SetPath(<MarshalAs(UnmanagedType.LPWStr)> _
  ByVal pszFile As String)
    End Interface

    ''' <summary>
    ''' Creating this class with New instantiates the shell link COM object, which is then cast to
    ''' IShellLink.
    ''' </summary>
    <ComImport(), Guid("00021401-0000-0000-C000-000000000046")> _
    Class ShellLink
    End Class


    ''' <summary>
    ''' Launches the program without any update and ends the process whenever the timer fires.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        runApplication()

        End
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after the list worker returns without launching. It sets the button
    ''' mode and fills the version labels.
    ''' </summary>
    Private Sub BackgroundWorkerXMLFiles_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles BackgroundWorkerXMLFiles.RunWorkerCompleted
        If Me.createdProgramFolder Then
            Button1.Text = "Install"
            Me.buttonStartClick = ButtonStartClickStatus.Install

        Else
            Button1.Text = "Update"
            Me.buttonStartClick = ButtonStartClickStatus.Update

        End If
        Button1.Enabled = True
        ' An empty or missing version string is shown as a missing file. A missing executable
        ' itself is reported as version "0".
        If String.IsNullOrEmpty(installedQCVersion) Then
            LabelCurrentVersion.Text = "Current Version: quescall-file doesnt exist"
        Else
            LabelCurrentVersion.Text = "Current Version: " & installedQCVersion
        End If
        LabelNewestVersion.Text = "Newest Version: " & newestQCVersion
    End Sub

    ''' <summary>
    ''' Maps the descending loop index onto a bar sized to the current list. Example: with 5 entries
    ''' and i = 3, the bar shows 2 of 5.
    ''' </summary>
    Private Sub BackgroundWorkerProgramFiles_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles BackgroundWorkerProgramFiles.ProgressChanged
        Dim i As Integer = CType(e.UserState, Integer)
        ProgressBar1.Minimum = 0
        ProgressBar1.Maximum = dependencies.Count
        ProgressBar1.Value = dependencies.Count - i

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

    End Sub
End Class
