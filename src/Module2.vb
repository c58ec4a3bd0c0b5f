' Converts a text file that draws characters as blocks 110 columns wide into a string of letters,
' digits and a few symbols. roading reads the file and cuts every line into 110-character pieces.
' It joins each block's pieces from top to bottom and tests the joined block against module-level
' patterns in a fixed order, appending the matching character to source. A block that matches
' nothing hands control to reend, which stops the program once the user presses Enter.
Imports System.IO
Partial Module Module2

    Private txt As String = ""
    ''' <summary>
    ''' Collects the decoded characters, and roading appends without clearing, so a second call adds
    ''' to the earlier result.
    ''' </summary>
    Public source As String = ""


    Friend Sub roading(ByVal fn As String)
        ' A missing file ends the process here with End after Enter is pressed, so nothing below
        ' runs.
        If Not File.Exists(fn) Then
            Console.WriteLine("ファイルが見つかりません (´･ω･`) ｼｮﾎﾞｰﾝ" + vbCrLf + "Enterで終了")
            Console.ReadLine()
            End
        End If
        txt = My.Computer.FileSystem.ReadAllText(fn)
        Dim mensuu As Integer
        Dim lc() As String
        Dim sprtline() As String = Split(txt, vbCrLf)
        Dim temp As String
        ' The block count comes only from the first line, so a 330-character first line gives 330
        ' / 110 = 3 blocks. CInt rounds the quotient, so a length that is not a multiple of 110
        ' can add or drop a block.
        mensuu = CInt(sprtline(0).Length / 110)
        ReDim lc(mensuu)
        For vari As Integer = 0 To mensuu - 1
            lc(vari) = ""
        Next
        ' ReDim made mensuu + 1 slots, and this trims them to exactly mensuu, dropping the one
        ' slot the loop above left unset.
        ReDim Preserve lc(lc.Length - 2)
        For Each temp In sprtline
            For vari As Integer = 0 To lc.Length - 1
                ' Block vari takes characters from 1 + vari * 110, and Mid returns a shorter or
                ' empty piece when a line ends early.
                lc(vari) += Mid(temp, 1 + (vari * 110), 110)
            Next
        Next

        For Each temp In lc
            ' The first equal pattern in this chain decides the character, so the order of the
            ' tests matters.
            If temp = a Then
                source += "A"
            ElseIf temp = b Then
                source += "B"
            ElseIf temp = c Then
                source += "C"
            ElseIf temp = d Then
                source += "D"
            ElseIf temp = e Then
                source += "E"
            ElseIf temp = f Then
                source += "F"
            ElseIf temp = g Then
                source += "G"
            ElseIf temp = h Then
                source += "H"
            ElseIf temp = i Then
                source += "I"
            ElseIf temp = j Then
                source += "J"
            ElseIf temp = k Then
                source += "K"
            ElseIf temp = l Then
                source += "L"
            ElseIf temp = m Then
                source += "M"
            ElseIf temp = n Then
                source += "N"
            ElseIf temp = o Then
                source += "O"
            ElseIf temp = p Then
                source += "P"
            ElseIf temp = q Then
                source += "Q"
            ElseIf temp = r Then
                source += "R"
            ElseIf temp = s Then
                source += "S"
            ElseIf temp = t Then
                source += "T"
            ElseIf temp = u Then
                source += "U"
            ElseIf temp = v Then
                source += "V"
            ElseIf temp = w Then
                source += "W"
            ElseIf temp = x Then
                source += "X"
            ElseIf temp = y Then
                source += "Y"
            ElseIf temp = z Then
                source += "Z"
            ElseIf temp = n0 Then
                source += "0"
            ElseIf temp = n1 Then
                source += "1"
            ElseIf temp = n2 Then
                source += "2"
            ElseIf temp = n3 Then
                source += "3"
            ElseIf temp = n4 Then
                source += "4"
            ElseIf temp = n5 Then
                source += "5"
            ElseIf temp = n6 Then
                source += "6"
            ElseIf temp = n7 Then
                source += "7"
            ElseIf temp = n8 Then
                source += "8"
            ElseIf temp = n9 Then
                source += "9"
            ElseIf temp = na Then
                source += "@"
            ElseIf temp = nc Then
                source += ","
            ElseIf temp = nd Then
                source += "."
            ElseIf temp = ns Then
                source += ";"
            ElseIf temp = sh Then
                source += "#"
            Else
                ' Decoding stops at the first unmatched block, and the characters appended before
                ' it stay in source.
                reend()
            End If
        Next
    End Sub
    ''' <summary>
    ''' End terminates the whole application, so callers such as roading never get control back.
    ''' </summary>
    Public Sub reend()
        Console.WriteLine("ファイルのロード中に無効なトークンを発見しました (´･ω･`) ｼｮﾎﾞｰﾝ" + vbCrLf + "Enterで終了")
        Console.ReadLine()
        End
    End Sub
End Module
