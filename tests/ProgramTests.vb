''' <summary>
''' These tests run the built program as a separate process through Execute and RunProgram.
''' RunProgram draws a source text in glyphs to a temporary file first. Runs that succeed must print
''' the expected text and then end with the Done message. Runs that fail must print their error
''' message and must not print Done. The expected multi-line outputs are joined with CRLF.
''' </summary>
Public Class ProgramTests

    ''' <summary>
    ''' Done is the message printed after a run completes, and its absence is how the error tests
    ''' show that a run stopped early.
    ''' </summary>
    Const Done As String = "全ての実行を完了しました"
    Const LoadError As String = "プログラムロードの際にエラー"

    <Fact>
    Public Sub StartRunsTheExample()
        ' Setting reads the example program's path from the assembly metadata under the key
        ' "Example".
        Dim output As String = Execute(Setting("Example"))
        Assert.StartsWith("☆*｡:ﾟ*HELLOヾ(*ﾟ∀ﾟ*)ﾉWORLD.ﾟ｡+*☆", output)
        Assert.Contains(Done, output)
    End Sub

    <Fact>
    Public Sub ReadingTheFileStopsOnAMissingFileAnUnknownGlyphOrNoArgument()
        Assert.Contains("ファイルが見つかりません", Execute("/nonexistent/program.txt"))
        Dim unknown As String = Path.GetTempFileName()
        ' Five rows of 110 "x" characters form one block that matches no glyph, because every
        ' glyph uses only "#" and ".".
        File.WriteAllText(unknown, Join(Enumerable.Repeat(StrDup(110, "x"c), 5).ToArray(), vbCrLf))
        Assert.Contains("無効なトークン", Execute(unknown))
        File.Delete(unknown)
        ' Passing Nothing makes Execute start the program with no file argument at all.
        Assert.Contains("その他の内部エラー", Execute(Nothing))
    End Sub

    ''' <summary>
    ''' Compared with the valid uses in the tests below, each source breaks a command's shape.
    ''' Examples are ADDITION with two operands, MOVE from a literal, or DOUNTILEQUAL without LOOP.
    ''' </summary>
    <Theory>
    <InlineData("HELLOWORLD;")>
    <InlineData("HELLOWORLD;KICK;END;")>
    <InlineData("HELLOWORLD;ADDITION,#1,#2;END;")>
    <InlineData("HELLOWORLD;MOVE,#1,@2;END;")>
    <InlineData("HELLOWORLD;INPUT,@;END;")>
    <InlineData("HELLOWORLD;DOUNTILEQUAL,#1,#1;END;")>
    Public Sub SyntaxCheckRejectsTheWholeProgram(source As String)
        Dim output As String = RunProgram(source)
        Assert.Contains(LoadError, output)
        ' HELLOWORLD is the first command in each source. Its missing output shows that the load
        ' rejects the whole program before anything runs.
        Assert.DoesNotContain("HELLO", output)
    End Sub

    <Fact>
    Public Sub OutputCommandsWrite()
        ' WRITEASASCII writes 72 as "H" and the value 105 in @3 as "i". The two WRITEASNUMBER
        ' calls then print "42105" with no separator between the numbers.
        Dim output As String = RunProgram("WRITEASASCII,#72;SUBSTITUTION,#105,@3;WRITEASASCII,@3;WRITEENTER;" &
                                          "WRITEASNUMBER,#42;WRITEASNUMBER,@3;NEGISHOW;NEGIUP;NEGIDOWN;END;")
        Assert.StartsWith("Hi" & vbCrLf & "42105∵ y" & ChrW(8) & "y" & ChrW(8) & "_" & vbCrLf & Done, output)
    End Sub

    <Fact>
    Public Sub ArithmeticComputes()
        ' SUBTRACTION,#2,#5 gives -3, so the result is the first operand minus the second.
        ' QUOTIENT of -7 by 2 gives -3, which rounds toward zero, and TAX of 1000 at 8 gives 1080.
        Dim output As String = RunProgram(
            "ADDITION,#1,#2,@0;WRITEASNUMBER,@0;WRITEENTER;SUBTRACTION,#2,#5,@0;WRITEASNUMBER,@0;WRITEENTER;" &
            "MULTIPLICATION,#3,#4,@0;WRITEASNUMBER,@0;WRITEENTER;DIVISION,#7,#2,@0;WRITEASNUMBER,@0;WRITEENTER;" &
            "QUOTIENT,#7,#2,@0;WRITEASNUMBER,@0;WRITEENTER;SUBTRACTION,#0,#7,@1;QUOTIENT,@1,#2,@0;WRITEASNUMBER,@0;WRITEENTER;" &
            "SURPLUS,#7,#2,@0;WRITEASNUMBER,@0;WRITEENTER;SQUAREROOT,#16,@0;WRITEASNUMBER,@0;WRITEENTER;" &
            "TAX,#1000,#8,@0;WRITEASNUMBER,@0;END;")
        Assert.StartsWith(Join({"3", "-3", "12", "3.5", "3", "-3", "1", "4", "1080", Done}, vbCrLf), output)
    End Sub

    <Fact>
    Public Sub MemoryCommandsMoveAndFindValues()
        ' MOVE leaves @2 at 0 while COPY keeps @1 at 5. FIND returns 1 even though @3 also holds
        ' 5, and it returns -1 for a missing value.
        Dim output As String = RunProgram(
            "SUBSTITUTION,#5,@1;COPY,@1,@2;MOVE,@2,@3;WRITEASNUMBER,@1;WRITEENTER;WRITEASNUMBER,@2;WRITEENTER;" &
            "WRITEASNUMBER,@3;WRITEENTER;FIND,#5,@4;WRITEASNUMBER,@4;WRITEENTER;FIND,#9,@4;WRITEASNUMBER,@4;WRITEENTER;" &
            "SETALLZERO;WRITEASNUMBER,@1;END;")
        Assert.StartsWith(Join({"5", "0", "5", "1", "-1", "0", Done}, vbCrLf), output)
    End Sub

    <Fact>
    Public Sub InputReadsOneCharacterACellAndRandomGivesADigit()
        ' The leading line feed does not reach a cell, so @0 and @1 get the codes of "A" and "B".
        Dim output As String = RunProgram("INPUT,@0;INPUT,@1;RANDOM,@2;WRITEASNUMBER,@0;WRITEENTER;" &
                                          "WRITEASNUMBER,@1;WRITEENTER;WRITEASNUMBER,@2;END;", vbLf & "AB" & vbLf)
        Assert.Matches("^65\r\n66\r\n[0-9]\r\n" & Done, output)
    End Sub

    <Fact>
    Public Sub JumpSkipsToItsLabelAndNestedLoopsCount()
        ' The outer loop counts @0 up to 2 and the inner loop counts @1 up to 3, so @2 is
        ' incremented 2×3 = 6 times.
        Dim output As String = RunProgram(
            "JUMP,#3;HELLOWORLD;LABEL,#3;SUBSTITUTION,#0,@0;DOUNTILEQUAL,@0,#2;SUBSTITUTION,#0,@1;DOUNTILEQUAL,@1,#3;" &
            "ADDITION,@2,#1,@2;ADDITION,@1,#1,@1;LOOP;ADDITION,@0,#1,@0;LOOP;WRITEASNUMBER,@2;END;")
        Assert.StartsWith("6" & vbCrLf & Done, output)
    End Sub

    <Theory>
    <InlineData("WRITEASNUMBER,@70000;END;", "参照先が無効です")>
    <InlineData("WRITEASNUMBER,@99999999999;END;", "オーバーフロー")>
    <InlineData("JUMP,#9;END;", "ジャンプ先のラベルが見つかりませんでした")>
    <InlineData("SUBTRACTION,#0,#4,@0;SQUAREROOT,@0,@1;END;", "実数以外の値")>
    Public Sub RunTimeErrorsStopWithTheirMessage(source As String, message As String)
        Dim output As String = RunProgram(source)
        Assert.Contains(message, output)
        Assert.DoesNotContain(Done, output)
    End Sub
End Class
