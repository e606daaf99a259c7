' Stand-in for the installed program quescall: prints its name and file version, and ends.
Module Program
    Sub Main()
        Dim location As String = Reflection.Assembly.GetExecutingAssembly().Location
        Console.WriteLine("quescall " & FileVersionInfo.GetVersionInfo(location).FileVersion)
    End Sub
End Module
