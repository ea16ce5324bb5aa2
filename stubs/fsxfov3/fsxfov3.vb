' Stand-in for fsxfov3.exe, the separate tool that applies the field of view in fsxFOV.ini to the
' flight simulator. The tool cannot be had here: this stand-in reads fsxFOV.ini from its own folder,
' writes the FOV and wFOV that it would apply to its standard output, and ends.
Module FSXFOV3

    Sub Main()
        Dim Pos As Integer, Key As String
        ' The program starts the tool by a path with backslashes, which Mono keeps in the file name.
        Dim Folder As String = IO.Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location.Replace("\", "/"))
        For Each IniLine As String In IO.File.ReadAllLines(IO.Path.Combine(Folder, "fsxFOV.ini"))
            Pos = InStr(IniLine, "=")
            If Pos > 0 Then
                Key = Trim(IniLine.Substring(0, Pos - 1))
                If UCase(Key) = "FOV" Or UCase(Key) = "WFOV" Then Console.WriteLine(Key & " = " & Trim(IniLine.Substring(Pos)))
            End If
        Next
    End Sub

End Module
