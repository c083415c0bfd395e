' Stand-in for the Quescall application, which is not here.
' Writes the arguments it was started with to arguments.txt beside itself,
' so that a run shows that the starter started it, and with what.
Imports System.IO

Module Quescall

    Sub Main(args As String())
        File.WriteAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "arguments.txt"), args)
    End Sub

End Module
