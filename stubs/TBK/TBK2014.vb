' Stand-in for TBK2014.exe, the calculation program that OpenModul starts with -module=NAME and,
' when there is data, -calculationFile="FILE". It calculates nothing: it shows the module it was
' asked for and the calculation file it got, with the file's content, and appends its process id and
' arguments as one line to TBK2014.log in its working directory (the tbk folder that OpenModul
' starts it in), where a test reads what it was given.
Imports System.IO

Module Program
    <STAThread>
    Sub Main(args As String())
        File.AppendAllText("TBK2014.log", Process.GetCurrentProcess().Id & " " & String.Join(" ", args) & Environment.NewLine)
        Dim moduleName = "", calculationFile = ""
        For Each arg In args
            If arg.StartsWith("-module=") Then moduleName = arg.Substring("-module=".Length)
            If arg.StartsWith("-calculationFile=") Then calculationFile = arg.Substring("-calculationFile=".Length)
        Next
        Dim form As New Form With {.Text = "TBK2014 (stand-in): " & moduleName, .ClientSize = New Size(700, 400)}
        form.Controls.Add(New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both,
                                            .Text = If(File.Exists(calculationFile), File.ReadAllText(calculationFile), "")})
        form.Controls.Add(New Label With {.Dock = DockStyle.Top, .Height = 40,
                                          .Text = "Module: " & moduleName & vbLf & "Calculation file: " & If(calculationFile = "", "(none)", calculationFile)})
        Application.Run(form)
    End Sub
End Module
