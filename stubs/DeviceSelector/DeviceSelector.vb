' Stand-in for the real DeviceSelector.exe, which can't be had here: it names itself, gives its working folder and ends.
Module DeviceSelector
    Sub Main()
        Console.WriteLine("DeviceSelector stand-in running in " & Environment.CurrentDirectory)
    End Sub
End Module
