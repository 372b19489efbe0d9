' Stand-in for STSupdater.exe, the updater that the download site serves and the self-update starts
' with the program's path. It replaces nothing: it only records the arguments it was given in
' STSupdater.txt in the %temp% folder, where the program puts the updater.
Module STSupdater
    Sub Main(ByVal args() As String)
        IO.File.WriteAllText(IO.Path.Combine(Environment.GetEnvironmentVariable("temp"), "STSupdater.txt"), String.Join(" ", args))
    End Sub
End Module
