''' <summary>One entry of dependencies.xml: a file of the program, the name it has on the update server and its version.</summary>
Public Class DependencyInfo
    Public Property FileName As String
    Public Property AliasName As String
    Public Property Version As String
End Class
