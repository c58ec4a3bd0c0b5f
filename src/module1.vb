Module Module1

    ''' <summary>
    ''' mem is declared with upper bound memsize, so its valid indices run from 0 to 65536, one more
    ''' cell than memsize.
    ''' </summary>
    Const memsize As Integer = 65536
    ''' <summary>
    ''' Error codes for EEnd, each selecting one console message; code 6 has no case of its own and
    ''' falls into EEnd's Case Else.
    ''' </summary>
    Const ECode_Synerr As Short = 0
    Const ECode_Overflow As Short = 1
    Const ECode_DivideByZero As Short = 2
    Const ECode_IndexOutOfRange As Short = 3
    Const ECode_WrongVal As Short = 4
    Const ECode_LabelNotFound As Short = 5
    Const ECode_Undefined As Short = 6
    Dim mem(memsize) As Double

    Dim pointer As Integer = 0 'the pointer
    ''' <summary>
    ''' Characters typed but not yet used by INPUT. It is kept across INPUT instructions, so one
    ''' typed line can feed several of them.
    ''' </summary>
    Dim negin As String = "" 'input strings

    ''' <summary>
    ''' Instruction list built by internalroad, one entry per semicolon-separated command. Run walks
    ''' it by index, and jumps and loops rewrite that index.
    ''' </summary>
    Dim programs() As String

    'syntaxcheck()での追記用
    Dim DWECHK As Integer = 0 'DOUNTIL:LOOPは同数必要
    ''' <summary>
    ''' DWECHK counts DOUNTILEQUAL and LPCHK counts LOOP during syntaxcheck. Only the two totals are
    ''' compared, not their order or nesting.
    ''' </summary>
    Dim LPCHK As Integer = 0 'DOUNTIL:LOOPは同数必要

    ''' <summary>
    ''' Turns the loaded text into programs and validates every instruction before anything runs.
    ''' The first failing check ends the process, so later instructions are not examined.
    ''' </summary>
    Sub internalroad(ByVal p As String)

        If p = "" Then EEnd(ECode_Synerr)
        If p.EndsWith("END;") = False Then EEnd(ECode_Synerr)

        programs = p.Split(";")

        ' The split leaves an empty entry after the final semicolon, and shrinking the array by
        ' one drops it, because syntaxcheck would reject an empty entry. Example:
        ' "HELLOWORLD;END;" splits into HELLOWORLD, END and "", and becomes HELLOWORLD, END.
        ReDim Preserve programs(programs.Length - 2)

        For i As Integer = 0 To programs.Length - 1
            syntaxcheck(programs(i))
        Next

        If DWECHK <> LPCHK Then EEnd(ECode_Synerr) 'DOUNTILEQUAL:LOOP不一致 

    End Sub

    ''' <summary>
    ''' Checks one instruction. Commands without operands must match exactly, and the others are
    ''' recognised by prefix and then checked for operand count and form. The forms are # for a
    ''' literal, @ for a memory cell and RorP for either. Any other text stops loading with the
    ''' syntax error.
    ''' </summary>
    Sub syntaxcheck(ByVal param As String)

        If param = "" Then EEnd(ECode_Synerr)
        Select Case param
            Case "END", "HELLOWORLD", "WRITEENTER", "SETALLZERO", "NEGISHOW", "NEGIUP", "NEGIDOWN"       'パラメータがいらない命令
            Case "LOOP" '引数のない命令でも、固有の操作がある場合には例外としてここに追記すること
                LPCHK += 1
            Case Else
                ' No listed command name is a prefix of another, so the order of this ElseIf chain
                ' does not change which branch is taken.
                If param.StartsWith("LABEL") Then 'LABEL命令検出
                    paramlenchk(param, 1)
                    ' LABEL and JUMP accept only a # literal, so every jump target is a fixed
                    ' number; for example, JUMP,#2 goes to LABEL,#2.
                    paramsynchk(param, "#")

                ElseIf param.StartsWith("JUMP") Then 'JUMP命令検出
                    paramlenchk(param, 1)
                    paramsynchk(param, "#")

                ElseIf param.StartsWith("WRITEASASCII") Then 'WRITEASASCII命令検出
                    paramlenchk(param, 1)
                    paramsynchk(param, "RorP")

                ElseIf param.StartsWith("WRITEASNUMBER") Then 'WRITEASNUMBER命令検出
                    paramlenchk(param, 1)
                    paramsynchk(param, "RorP")

                ElseIf param.StartsWith("INPUT") Then 'INPUT命令検出
                    paramlenchk(param, 1)
                    paramsynchk(param, "@")

                ElseIf param.StartsWith("RANDOM") Then 'RANDOM命令検出
                    paramlenchk(param, 1)
                    paramsynchk(param, "@")

                ElseIf param.StartsWith("DOUNTILEQUAL") Then 'DOUNTILEQUAL命令検出
                    DWECHK += 1
                    paramlenchk(param, 2)
                    paramsynchk(param, "RorP,RorP")

                ElseIf param.StartsWith("MOVE") Then 'MOVE命令検出
                    paramlenchk(param, 2)
                    paramsynchk(param, "@,@")

                ElseIf param.StartsWith("COPY") Then 'COPY命令検出
                    paramlenchk(param, 2)
                    paramsynchk(param, "@,@")

                ElseIf param.StartsWith("FIND") Then 'FIND命令検出
                    paramlenchk(param, 2)
                    paramsynchk(param, "RorP,@")

                ElseIf param.StartsWith("SQUAREROOT") Then 'SQUAREROOT命令検出
                    paramlenchk(param, 2)
                    paramsynchk(param, "RorP,@")

                ElseIf param.StartsWith("SUBSTITUTION") Then 'SUBSTITUTION命令検出
                    paramlenchk(param, 2)
                    paramsynchk(param, "RorP,@")

                ElseIf param.StartsWith("ADDITION") Then 'ADDITION命令検出
                    paramlenchk(param, 3)
                    paramsynchk(param, "RorP,RorP,@")

                ElseIf param.StartsWith("SUBTRACTION") Then 'SUBTRACTION命令検出
                    paramlenchk(param, 3)
                    paramsynchk(param, "RorP,RorP,@")

                ElseIf param.StartsWith("MULTIPLICATION") Then 'MULTIPLICATION命令検出
                    paramlenchk(param, 3)
                    paramsynchk(param, "RorP,RorP,@")

                ElseIf param.StartsWith("DIVISION") Then 'DIVISION命令検出
                    paramlenchk(param, 3)
                    paramsynchk(param, "RorP,RorP,@")

                ElseIf param.StartsWith("QUOTIENT") Then 'QUOTIENT命令検出
                    paramlenchk(param, 3)
                    paramsynchk(param, "RorP,RorP,@")

                ElseIf param.StartsWith("SURPLUS") Then 'SURPLUS命令検出
                    paramlenchk(param, 3)
                    paramsynchk(param, "RorP,RorP,@")

                ElseIf param.StartsWith("TAX") Then 'TAX命令検出
                    paramlenchk(param, 3)
                    paramsynchk(param, "RorP,RorP,@")
                Else 'ありえない命令コード検出
                    EEnd(ECode_Synerr)

                End If
        End Select
    End Sub

    Sub paramlenchk(ByVal param As String, ByVal paramlength As Integer) 'パラメータ数検証

        Dim tmp() As String
        tmp = param.Split(",")

        If (tmp.Length - 1 <> paramlength) Then
            EEnd(ECode_Synerr)
        End If
    End Sub

    Sub paramsynchk(ByVal param As String, ByVal req As String) 'パラメータ記述検証

        Dim tmp() As String
        Dim rq() As String

        tmp = param.Split(",")
        rq = req.Split(",")

        If rq.Length = 1 Then 'LABEL命令とか

            ' Example: with # required, #12 passes, a bare # fails on the next line, and #x fails
            ' IsNumeric. IsNumeric also accepts forms such as #-1.5, so literals can be negative
            ' or fractional.
            If tmp(1).StartsWith(rq(0)) Then '先頭文字がレジスタ指定文字
                If tmp(1) = rq(0) Then EEnd(ECode_Synerr)

                If IsNumeric(Replace(tmp(1), rq(0), "")) = False Then EEnd(ECode_Synerr) 'それ以降が全てナンバーかどうか
            ElseIf rq(0) = "RorP" Then
                ' For RorP both removals are tried. #12 is not numeric once @ is removed, but it
                ' gives 12 once # is removed, so it passes; the next line then requires one of the
                ' two prefixes.
                If IsNumeric(Replace(tmp(1), "@", "")) = False And IsNumeric(Replace(tmp(1), "#", "")) = False Then EEnd(ECode_Synerr) 'それ以降が全てナンバーかどうか
                If tmp(1).StartsWith("#") = False And tmp(1).StartsWith("@") = False Then EEnd(ECode_Synerr) '先頭文字がレジスタ指定文字でRorPなら#指定or@指定のみをチェック
            Else
                ' Reached when a fixed prefix is required but missing, such as a # literal where
                ' an @ destination is expected.
                EEnd(ECode_Synerr)

            End If

        ElseIf rq.Length = 2 Then 'MOVE命令とか

            If tmp(1).StartsWith(rq(0)) Then '先頭文字がレジスタ指定文字
                If tmp(1) = rq(0) Then EEnd(ECode_Synerr)

                If IsNumeric(Replace(tmp(1), rq(0), "")) = False Then EEnd(ECode_Synerr) 'それ以降が全てナンバーかどうか
            ElseIf rq(0) = "RorP" Then
                If IsNumeric(Replace(tmp(1), "@", "")) = False And IsNumeric(Replace(tmp(1), "#", "")) = False Then EEnd(ECode_Synerr) 'それ以降が全てナンバーかどうか
                If tmp(1).StartsWith("#") = False And tmp(1).StartsWith("@") = False Then EEnd(ECode_Synerr) '先頭文字がレジスタ指定文字でRorPなら#指定or@指定のみをチェック
            Else
                EEnd(ECode_Synerr)

            End If

            ' The second operand gets the same test against rq(1).
            If tmp(2).StartsWith(rq(1)) Then '先頭文字がレジスタ指定文字
                If tmp(2) = rq(1) Then EEnd(ECode_Synerr)

                If IsNumeric(Replace(tmp(2), rq(1), "")) = False Then EEnd(ECode_Synerr) 'それ以降が全てナンバーかどうか
            ElseIf rq(1) = "RorP" Then
                If IsNumeric(Replace(tmp(2), "@", "")) = False And IsNumeric(Replace(tmp(2), "#", "")) = False Then EEnd(ECode_Synerr) 'それ以降が全てナンバーかどうか
                If tmp(2).StartsWith("#") = False And tmp(2).StartsWith("@") = False Then EEnd(ECode_Synerr) '先頭文字がレジスタ指定文字でRorPなら#指定or@指定のみをチェック
            Else
                EEnd(ECode_Synerr)

            End If

        ElseIf rq.Length = 3 Then 'ADDITION命令とか

            If tmp(1).StartsWith(rq(0)) Then '先頭文字がレジスタ指定文字
                If tmp(1) = rq(0) Then EEnd(ECode_Synerr)

                If IsNumeric(Replace(tmp(1), rq(0), "")) = False Then EEnd(ECode_Synerr) 'それ以降が全てナンバーかどうか
            ElseIf rq(0) = "RorP" Then
                If IsNumeric(Replace(tmp(1), "@", "")) = False And IsNumeric(Replace(tmp(1), "#", "")) = False Then EEnd(ECode_Synerr) 'それ以降が全てナンバーかどうか
                If tmp(1).StartsWith("#") = False And tmp(1).StartsWith("@") = False Then EEnd(ECode_Synerr) '先頭文字がレジスタ指定文字でRorPなら#指定or@指定のみをチェック
            Else
                EEnd(ECode_Synerr)

            End If

            If tmp(2).StartsWith(rq(1)) Then '先頭文字がレジスタ指定文字
                If tmp(2) = rq(1) Then EEnd(ECode_Synerr)

                If IsNumeric(Replace(tmp(2), rq(1), "")) = False Then EEnd(ECode_Synerr) 'それ以降が全てナンバーかどうか
            ElseIf rq(1) = "RorP" Then
                If IsNumeric(Replace(tmp(2), "@", "")) = False And IsNumeric(Replace(tmp(2), "#", "")) = False Then EEnd(ECode_Synerr) 'それ以降が全てナンバーかどうか
                If tmp(2).StartsWith("#") = False And tmp(2).StartsWith("@") = False Then EEnd(ECode_Synerr) '先頭文字がレジスタ指定文字でRorPなら#指定or@指定のみをチェック
            Else
                EEnd(ECode_Synerr)

            End If

            ' The third operand is the @ destination in every three-operand pattern.
            If tmp(3).StartsWith(rq(2)) Then '先頭文字がレジスタ指定文字
                If tmp(3) = rq(2) Then EEnd(ECode_Synerr)

                If IsNumeric(Replace(tmp(3), rq(2), "")) = False Then EEnd(ECode_Synerr) 'それ以降が全てナンバーかどうか
            ElseIf rq(2) = "RorP" Then
                If IsNumeric(Replace(tmp(3), "@", "")) = False And IsNumeric(Replace(tmp(3), "#", "")) = False Then EEnd(ECode_Synerr) 'それ以降が全てナンバーかどうか
                If tmp(3).StartsWith("#") = False And tmp(3).StartsWith("@") = False Then EEnd(ECode_Synerr) '先頭文字がレジスタ指定文字でRorPなら#指定or@指定のみをチェック
            Else
                EEnd(ECode_Synerr)

            End If

        End If


    End Sub

    Function GetValue(ByVal Param As String) As Double

        ' A bare prefix would leave an empty string for conversion, so it is rejected here
        ' together with empty text.
        If Param = "@" Or Param = "#" Or Param = "" Then EEnd(ECode_Synerr)

        If Param.StartsWith("#") Then Return Param.Replace("#", "")
        If Param.StartsWith("@") Then Return mem(Param.Replace("@", ""))
        ' EEnd ends the process, so the Return below only gives the function a value on this path.
        EEnd(ECode_Synerr)
        Return 0

    End Function

    ''' <summary>
    ''' Zeroes the cells before a run. Main calls it after the file is read and before the text is
    ''' parsed.
    ''' </summary>
    Sub init()

        For i As Integer = 0 To memsize - 1
            mem(i) = 0
        Next

    End Sub

    ''' <summary>
    ''' Builds the program file path in the executable's folder. The last backslash segment of
    ''' args(0) is removed and args(1) is appended, so dir\app.exe with prog.txt reads dir\prog.txt.
    ''' </summary>
    Sub Main()
        ' An exception not handled deeper, including a missing file argument in args(1), ends with
        ' the undefined error.
        Try '全ルーチンの反射的(?)トラップ
            Dim args() As String = Environment.GetCommandLineArgs()
            Dim pathParts() As String = Split(args(0), "\")
            Module2.roading(Replace(args(0), pathParts(pathParts.Length - 1), "") & args(1))
            init()
            ' Parsing uses Module2.source after Module2.roading has been called with the path, and
            ' Run needs programs filled by this step.
            internalroad(Module2.source)
            Run()
            Console.WriteLine(vbCrLf & "全ての実行を完了しました (`･ω･´)ｼｬｷｰﾝ" & vbCrLf & "Enterで終了")
            Console.ReadLine()
        Catch ex As Exception
            EEnd(ECode_Undefined)
        End Try

    End Sub

    ''' <summary>
    ''' Executes programs with index i. Control-flow instructions change i inside the For body, and
    ''' Next then adds one, so setting i to k - 1 makes entry k run next. Conversion and indexing
    ''' errors are mapped to EEnd codes by the handlers at the end.
    ''' </summary>
    Sub Run()

        Try
            For i As Integer = 0 To programs.Length - 1 '>Execution of internal command

                If programs(i) = "" Then EEnd(ECode_Synerr)

                Select Case programs(i)
                    Case "END" '正常終了
                        Exit Sub

                    Case "NEGISHOW"
                        NEGS()

                    Case "NEGIUP"
                        NEGU()

                    Case "NEGIDOWN"
                        NEGD()

                    Case "HELLOWORLD"
                        HEL()

                    Case "WRITEENTER" ' \r + \n
                        Console.Write(vbCrLf)

                    ' Scans backwards for the matching DOUNTILEQUAL, counting inner LOOPs up and
                    ' inner DOUNTILEQUALs down; the entry that takes the count to -1 is the match.
                    ' The match runs next, so its condition is tested again. Example: with 0
                    ' DOUNTILEQUAL, 1 body, 2 LOOP, the scan at i = 2 reaches 0 with the count at
                    ' -1, i becomes -1, and Next returns to 0.
                    Case "LOOP"
                        Dim _i As Integer = i
                        Dim fChk As Integer = 0
                        Do
                            _i -= 1

                            If programs(_i) = "LOOP" Then
                                fChk += 1 'ネストの際の処理

                            ElseIf programs(_i).StartsWith("DOUNTILEQUAL") Then
                                fChk -= 1 'ネストの際の処理

                                If fChk = -1 Then
                                    i = _i - 1
                                    Exit Do
                                End If
                            End If
                        Loop

                    Case "SETALLZERO"
                        SAZ()

                    Case Else

                        ' LABEL does nothing when reached; it only marks a target for JUMP.
                        If programs(i).StartsWith("LABEL") Then 'LABEL命令検出

                        ElseIf programs(i).StartsWith("JUMP") Then 'JUMP命令検出

                            ' Searches from the first entry for a LABEL whose operand equals the
                            ' jump operand as a number, so #2 matches #02 and the earliest of
                            ' duplicate labels wins. The label then runs next as a no-op, and
                            ' reaching the end without a match stops with the label error.
                            Dim tmp() As String
                            tmp = programs(i).Split(",")

                            Dim _i As Integer = 0
                            Do

                                If programs(_i).StartsWith("LABEL") Then
                                    Dim tmp2() As String
                                    tmp2 = programs(_i).Split(",")
                                    If GetValue(tmp(1)) = GetValue(tmp2(1)) Then
                                        i = _i - 1
                                        Exit Do
                                    End If
                                    _i += 1
                                    If _i = programs.Length Then EEnd(ECode_LabelNotFound) '万一ラベルが見つからなければ停止

                                Else
                                    _i += 1
                                    If _i = programs.Length Then EEnd(ECode_LabelNotFound) '万一ラベルが見つからなければ停止
                                End If

                            Loop

                        ElseIf programs(i).StartsWith("WRITEASASCII") Then 'WRITEASASCII命令検出
                            Dim tmp() As String
                            tmp = programs(i).Split(",")

                            ' A # literal is turned into a character directly; otherwise the
                            ' operand is @n and that cell's value is used. Chr takes an Integer,
                            ' so a fractional value is rounded on conversion, and a code out of
                            ' range ends with an error.
                            If tmp(1).StartsWith("#") Then 'パラメータが#で開始している場合
                                Console.Write(Chr(GetValue(tmp(1))))
                            Else
                                Console.Write(Chr(mem(Int(tmp(1).Replace("@", "")))))
                            End If

                        ElseIf programs(i).StartsWith("WRITEASNUMBER") Then 'WRITEASNUMBER命令検出
                            ' Prints the value with Double's default formatting and no separator,
                            ' so consecutive numbers run together unless WRITEENTER or
                            ' WRITEASASCII comes between them.
                            Dim tmp() As String
                            tmp = programs(i).Split(",")

                            If tmp(1).StartsWith("#") Then 'パラメータが#で開始している場合
                                Console.Write(GetValue(tmp(1)))
                            Else
                                Console.Write(mem(Int(tmp(1).Replace("@", ""))))
                            End If

                        ElseIf programs(i).StartsWith("INPUT") Then 'INPUT命令検出
                            Dim tmp() As String
                            tmp = programs(i).Split(",")

                            ' Unread characters stay in negin between INPUT commands. Empty lines
                            ' are read again until something is typed. Example: typing "AB" fills
                            ' two cells with 65 and 66 over two INPUTs, with only one prompt. At
                            ' the end of input the program stops with the undefined error.
                            Do While negin = "" '入力文字列が空である現状の制約
                                negin = Console.ReadLine()
                                If negin Is Nothing Then EEnd(ECode_Undefined)
                            Loop
                            mem(Int(tmp(1).Replace("@", ""))) = Asc(Left(negin, 1)) '先頭の 1 文字の文字コードを格納
                            negin = Right(negin, negin.Length - 1) '先頭の 1 文字のみを消去

                        ElseIf programs(i).StartsWith("RANDOM") Then
                            ' Reseeds from the system timer on every RANDOM. Rnd is below 1, so
                            ' Int of Rnd times 10 is a whole number from 0 to 9.
                            Randomize() '初期化
                            Dim tmp() As String
                            tmp = programs(i).Split(",")
                            mem(Int(tmp(1).Replace("@", ""))) = Int(Rnd() * 10) '0〜9

                        ElseIf programs(i).StartsWith("MOVE") Then
                            Dim tmp() As String
                            tmp = programs(i).Split(",")
                            ' The value is copied first and then the source is cleared, so with
                            ' the same cell on both sides the value is lost: MOVE,@1,@1 leaves
                            ' cell 1 at 0.
                            mem(Int(tmp(2).Replace("@", ""))) = mem(Int(tmp(1).Replace("@", "")))
                            mem(Int(tmp(1).Replace("@", ""))) = 0

                        ElseIf programs(i).StartsWith("COPY") Then
                            Dim tmp() As String
                            tmp = programs(i).Split(",")
                            mem(Int(tmp(2).Replace("@", ""))) = mem(Int(tmp(1).Replace("@", "")))

                        ElseIf programs(i).StartsWith("FIND") Then
                            ' Stores the index of the first cell, counting from 0, that equals the
                            ' value, or -1 when no cell matches. For example, FIND,#0,@5 on
                            ' freshly cleared memory stores 0.
                            Dim tmp() As String, e As Integer
                            tmp = programs(i).Split(",")
                            e = 0
                            For j As Integer = 0 To mem.Length - 1

                                If GetValue(tmp(1)) = mem(j) Then
                                    e = j
                                    Exit For
                                Else
                                    ' e stays 0 until the final cell fails to match, so -1 only
                                    ' marks a full search with no hit.
                                    If j = mem.Length - 1 Then e = -1
                                End If

                            Next

                            mem(Int(tmp(2).Replace("@", ""))) = e

                        ElseIf programs(i).StartsWith("SQUAREROOT") Then
                            Dim tmp() As String
                            tmp = programs(i).Split(",")
                            ' Math.Sqrt returns NaN for a negative argument instead of throwing,
                            ' so that case is stopped here with the wrong-value error.
                            If GetValue(tmp(1)) < 0 Then EEnd(ECode_WrongVal)
                            mem(Int(tmp(2).Replace("@", ""))) = Math.Sqrt(GetValue(tmp(1)))

                        ElseIf programs(i).StartsWith("SUBSTITUTION") Then
                            Dim tmp() As String
                            tmp = programs(i).Split(",")
                            mem(Int(tmp(2).Replace("@", ""))) = GetValue(tmp(1))

                        ElseIf programs(i).StartsWith("DOUNTILEQUAL") Then
                            Dim tmp() As String
                            tmp = programs(i).Split(",")
                            Dim _i As Integer = i
                            ' The loop repeats while its two values differ. When they are equal,
                            ' the scan moves forward to the matching LOOP, counting inner
                            ' DOUNTILEQUALs up and LOOPs down. i is set to that LOOP, so execution
                            ' continues after it. When they differ nothing happens here and the
                            ' body follows.
                            If GetValue(tmp(1)) = GetValue(tmp(2)) Then
                                Dim fChk As Integer = 0
                                Do
                                    _i += 1
                                    If programs(_i) = "LOOP" Then
                                        fChk -= 1

                                        If fChk = -1 Then
                                            i = _i
                                            Exit Do
                                        End If

                                    ElseIf programs(_i).StartsWith("DOUNTILEQUAL") Then
                                        fChk += 1

                                    End If

                                Loop

                            End If

                        ElseIf programs(i).StartsWith("ADDITION") Then
                            Dim tmp() As String
                            tmp = programs(i).Split(",")
                            ' Arithmetic is done in Double, and the result goes to the @ cell
                            ' named by the third operand.
                            mem(Int(tmp(3).Replace("@", ""))) = GetValue(tmp(1)) + GetValue(tmp(2))

                        ElseIf programs(i).StartsWith("SUBTRACTION") Then
                            Dim tmp() As String
                            tmp = programs(i).Split(",")
                            mem(Int(tmp(3).Replace("@", ""))) = GetValue(tmp(1)) - GetValue(tmp(2))

                        ElseIf programs(i).StartsWith("MULTIPLICATION") Then
                            Dim tmp() As String
                            tmp = programs(i).Split(",")
                            mem(Int(tmp(3).Replace("@", ""))) = GetValue(tmp(1)) * GetValue(tmp(2))

                        ElseIf programs(i).StartsWith("DIVISION") Then
                            Dim tmp() As String
                            tmp = programs(i).Split(",")
                            ' Dividing Doubles by zero gives Infinity or NaN rather than an
                            ' exception, so a zero divisor is tested explicitly here and in
                            ' QUOTIENT and SURPLUS.
                            If GetValue(tmp(2)) = 0 Then EEnd(ECode_DivideByZero)
                            mem(Int(tmp(3).Replace("@", ""))) = GetValue(tmp(1)) / GetValue(tmp(2))

                        ElseIf programs(i).StartsWith("QUOTIENT") Then
                            Dim tmp() As String
                            tmp = programs(i).Split(",")
                            If GetValue(tmp(2)) = 0 Then EEnd(ECode_DivideByZero)
                            ' Subtracting the remainder leaves an exact multiple, giving the
                            ' quotient truncated toward zero. 7 and 2 give (7 - 1) / 2 = 3, and -7
                            ' and 2 give (-7 + 1) / 2 = -3.
                            mem(Int(tmp(3).Replace("@", ""))) = (GetValue(tmp(1)) - (GetValue(tmp(1)) Mod GetValue(tmp(2)))) / GetValue(tmp(2))

                        ElseIf programs(i).StartsWith("SURPLUS") Then
                            Dim tmp() As String
                            tmp = programs(i).Split(",")
                            If GetValue(tmp(2)) = 0 Then EEnd(ECode_DivideByZero)
                            ' Mod takes the sign of the dividend, so -7 and 2 give -1.
                            mem(Int(tmp(3).Replace("@", ""))) = GetValue(tmp(1)) Mod GetValue(tmp(2))

                        ElseIf programs(i).StartsWith("TAX") Then
                            Dim tmp() As String
                            tmp = programs(i).Split(",")
                            ' Adds the second value as a percentage of the first: 1000 at rate 8
                            ' gives 1000 + 1000 * 0.08 = 1080.
                            mem(Int(tmp(3).Replace("@", ""))) = GetValue(tmp(1)) + (GetValue(tmp(1)) * (GetValue(tmp(2)) / 100)) '消費税率計算

                        Else '予期しない命令
                            EEnd(ECode_Synerr)

                        End If

                End Select
            Next

        Catch ex As OverflowException
            ' Double arithmetic does not throw on overflow, so this mainly catches too-large
            ' values converted to Integer, such as an operand like @99999999999 used as an index.
            EEnd(ECode_Overflow)

        Catch ex As DivideByZeroException
            EEnd(ECode_DivideByZero)

        Catch ex As IndexOutOfRangeException
            ' Raised by @ indexes outside mem, such as @-1 or @70000, which pass the syntax check
            ' because IsNumeric accepts them. Also raised when a LOOP scan runs past the first
            ' entry.
            EEnd(ECode_IndexOutOfRange)

        Catch ex As Exception '万一ログラミングミスしちゃったとき用
            EEnd(ECode_Undefined)

        End Try

    End Sub

    ''' <summary>
    ''' Prints the message for the code, waits for Enter, then runs End, which terminates the whole
    ''' process. Callers never resume, so a call to EEnd is the last statement of any path that
    ''' reaches it.
    ''' </summary>
    Sub EEnd(ByVal ecode As Short)

        Select Case ecode
            Case ECode_Synerr
                Console.WriteLine("プログラムロードの際にエラーを検出しました (´･ω･`) ｼｮﾎﾞｰﾝ" & vbCrLf & "Enterで終了")
            Case ECode_Overflow
                Console.WriteLine("計算過程でオーバーフローを検出しました (´･ω･`) ｼｮﾎﾞｰﾝ" & vbCrLf & "Enterで終了")
            Case ECode_DivideByZero
                Console.WriteLine("計算過程でゼロ除算を検出しました (´･ω･`) ｼｮﾎﾞｰﾝ" & vbCrLf & "Enterで終了")
            Case ECode_IndexOutOfRange
                Console.WriteLine("参照先が無効です (´･ω･`) ｼｮﾎﾞｰﾝ" & vbCrLf & "Enterで終了")
            Case ECode_WrongVal
                Console.WriteLine("実数以外の値の出現を検出しました (´･ω･`) ｼｮﾎﾞｰﾝ" & vbCrLf & "Enterで終了")
            Case ECode_LabelNotFound
                Console.WriteLine("ジャンプ先のラベルが見つかりませんでした (´･ω･`) ｼｮﾎﾞｰﾝ" & vbCrLf & "Enterで終了")
            Case Else
                Console.WriteLine("その他の内部エラーを検出しました (´･ω･`) ｼｮﾎﾞｰﾝ" & vbCrLf & "Enterで終了")
        End Select
        Console.ReadLine()
        End
    End Sub

    ''' <summary>
    ''' Writes a marker ending in y. NEGIUP and NEGIDOWN back up over the last character written and
    ''' replace it, so they affect this marker only while it is still the last output.
    ''' </summary>
    Sub NEGS()
        Console.Write("∵ y")
    End Sub

    Sub NEGU()
        ' vbBack is a backspace, so the last printed character is overwritten in place.
        Console.Write(vbBack)
        Console.Write("y")
    End Sub

    ''' <summary>
    ''' Uses the same backspace overwrite as NEGIUP, but replaces the last character with an
    ''' underscore.
    ''' </summary>
    Sub NEGD()
        Console.Write(vbBack)
        Console.Write("_")
    End Sub

    ''' <summary>
    ''' Clears every element of mem, with mem.Length as the bound; it is reached through SETALLZERO
    ''' during a run.
    ''' </summary>
    Private Sub SAZ()
        For i As Integer = 0 To mem.Length - 1
            mem(i) = 0
        Next
    End Sub

    Sub HEL()
        Console.WriteLine("☆*｡:ﾟ*HELLOヾ(*ﾟ∀ﾟ*)ﾉWORLD.ﾟ｡+*☆")
    End Sub

End Module
