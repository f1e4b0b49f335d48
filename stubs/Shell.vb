' Stand-in for Interaction.Shell, compiled into the controller: Mono's Shell splits its argument
' at the first space, so a program under "c:\program files\..." is not found. This one starts the
' program named by the whole path, as Windows does, and returns its process id. Mono starts a
' program only from an absolute path, and finds the files beside it only without backslashes:
' "c:\program files\..." becomes the folder "c:/program files/..." under the current one, as
' MONO_IOMAP=all reads it.

Module ShellStandIn
    Public Function Shell(ByVal PathName As String, ByVal Style As AppWinStyle) As Integer
        Return Process.Start(System.IO.Path.GetFullPath(PathName.Replace("\", "/"))).Id
    End Function
End Module
