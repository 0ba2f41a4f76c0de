' Stand-in for Windows Explorer (%systemroot%\explorer.exe), a host program that is not rebuilt here:
' it prints what it was asked to show.
Module Explorer
    Sub Main(ByVal args() As String)
        Console.WriteLine("explorer " & String.Join(" ", args))
    End Sub
End Module
