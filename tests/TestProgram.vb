' Test helper: draws a source text in the glyphs of src/Glyphs.vb and runs the built program on it
' under Mono, as its users do.
Partial Module Module2

    Friend Function Setting(key As String) As String
        Return GetType(Module2).Assembly.GetCustomAttributes(Of AssemblyMetadataAttribute)().First(Function(attr) attr.Key = key).Value
    End Function

    ' One 110-column block a character, its 5 rows joined with CRLF.
    Friend Function Draw(text As String) As String
        Dim glyphs() As String = {a, b, c, d, e, f, g, h, i, j, k, l, m, n, o, p, q, r, s, t, u, v, w, x, y, z,
                                  n0, n1, n2, n3, n4, n5, n6, n7, n8, n9, na, nc, nd, ns, sh}
        Dim rows(4) As String
        For Each ch As Char In text
            Dim glyph As String = glyphs(InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789@,.;#", ch) - 1)
            For row As Integer = 0 To 4
                rows(row) += Mid(glyph, row * 110 + 1, 110)
            Next
        Next
        Return Join(rows, vbCrLf)
    End Function

    Friend Function RunProgram(source As String, Optional input As String = "") As String
        Dim drawn As String = Path.GetTempFileName()
        File.WriteAllText(drawn, Draw(source))
        Try
            Return Execute(drawn, input)
        Finally
            File.Delete(drawn)
        End Try
    End Function

    ' Runs `mono <exe> <file>` (no file argument when programFile is Nothing), writes input and closes
    ' standard input, and returns what the program printed.
    Friend Function Execute(programFile As String, Optional input As String = "") As String
        Dim start As New ProcessStartInfo("mono") With {
            .RedirectStandardInput = True, .RedirectStandardOutput = True,
            .StandardOutputEncoding = System.Text.Encoding.UTF8}
        start.ArgumentList.Add(Setting("Exe"))
        If programFile IsNot Nothing Then start.ArgumentList.Add(programFile)
        start.Environment("LANG") = "C.UTF-8"
        Using run As Process = Process.Start(start)
            Dim output = run.StandardOutput.ReadToEndAsync()
            run.StandardInput.Write(input)
            run.StandardInput.Close()
            If Not run.WaitForExit(30000) Then run.Kill()
            Return output.Result
        End Using
    End Function
End Module
