' Stand-in for Windows Notepad as ResiViewer.PrintCSVCountries starts it: "notepad.exe <file>" from
' the working folder. Shows the file's text, read only, until the window is closed.
Module Notepad

    Sub Main(ByVal args As String())
        Dim window As New Form With {.Text = Path.GetFileName(args(0).Replace("\", "/")) & " - Notepad", .Width = 600, .Height = 400}
        window.Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill, .Text = File.ReadAllText(args(0))})
        Application.Run(window)
    End Sub

End Module
