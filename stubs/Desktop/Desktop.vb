' Stand-in for the desktop programs GotABot opens (notepad, mspaint, and through xdg-open the PDF viewer and web browser):
' records what was opened instead of showing it.
'
' Start (through the wrappers in bin-path/, put that folder first on PATH): mono Desktop.exe <name> [arguments...]
' Prints "<name>: opened <arguments>" and appends the same line to Desktop_Opened.txt in the working directory.
Imports System.IO

Module Desktop

    Function Main(args As String()) As Integer
        Dim name As String = If(args.Length > 0, args(0), "desktop")
        Dim opened As String = If(args.Length > 1, String.Join(" ", args, 1, args.Length - 1), "")
        Dim line As String = name & ": opened " & opened
        Console.WriteLine(line)
        File.AppendAllText("Desktop_Opened.txt", line & Environment.NewLine)
        Return 0
    End Function

End Module
