' Stand-in for the Microsoft .NET Framework 4 installer, dotNetFx40_Client_x86_x64.exe. It installs
' nothing. Started as <file> /passive /promptrestart /log "<path>", it writes the HTML log that the
' launcher reads, <path>.html, with a successful "Final Result:" line, and exits 0.
Module DotNet4Installer

    Function Main(ByVal args As String()) As Integer
        Dim logPath = args(Array.IndexOf(args, "/log") + 1)
        IO.File.WriteAllLines(logPath & ".html", {
            "<html><body>",
            "Arguments: " & String.Join(" ", args) & "<br>",
            "Final Result: Installation completed successfully",
            "</body></html>"})
        Return 0
    End Function

End Module
