''' <summary>
''' Checks the parts that need no shown form, one case per InlineData row. BuildPaintData runs
''' against a bare PictureBox, and its paint lines are split by "#" into segments and by "@" into
''' text, font, color, x and y, so fields are asserted by index. PolyMul rows give a product, its
''' steps packed with "|" and the number of skips it allows; the expected steps get the "end" entry
''' appended. IsOKAsFormula and InputControl rows give a formula and the messages it must produce,
''' an empty row meaning accepted.
''' </summary>
Public Class BuildPaintDataTests
    Private Function Segments(Line As String) As String()()
        Return Line.Split("#"c).Select(Function(S) S.Split("@"c)).ToArray
    End Function

    <Fact>
    Sub LinesFeedsAndFonts()
        Using Pic = Pane(200)
            ' With a line height of 22: the second entry starts at y 22, its vbCr moves "b" to x 0
            ' and y 44, and the empty third entry gets one blank segment at 66.
            Dim Data = New BuildPaintData(New List(Of String) From {"x²あ", "a" & vbCr & "b", ""}, Pic).Result
            Dim First = Segments(Data(0))
            ' "x" opens the first line at 0,0 in the formula font; "²" also takes the formula font
            ' and "あ" the other font.
            Assert.Equal({"x", "MyF", "ð", "0", "0"}, First(0))
            Assert.Equal("MyF", First(1)(1))
            Assert.Equal("MeF", First(2)(1))
            ' x grows by each measured width, so "あ" stands to the right of "²".
            Assert.True(CSng(First(2)(3)) > CSng(First(1)(3)))
            Dim Second = Segments(Data(1))
            Assert.Equal({"a", "22", "b", "0", "44"}, {Second(0)(0), Second(0)(4), Second(1)(0), Second(1)(3), Second(1)(4)})
            Assert.Equal({"", "66"}, {Segments(Data(2))(0)(0), Segments(Data(2))(0)(4)})
        End Using
    End Sub

    <Fact>
    Sub WideTextWrapsWithinThePaneLessItsScrollBar()
        Using Pic = Pane(200)
            Dim Segs = Segments(New BuildPaintData(New List(Of String) From {New String("x"c, 60)}, Pic).Result(0))
            ' The wrap width is the pane less the scroll bar and the 10-pixel margin.
            Dim Limit = 200 - SystemInformation.VerticalScrollBarWidth - 10
            ' A character whose width would cross Limit moves to x 0 on the next line, so no
            ' segment starts at or past it.
            Assert.All(Segs, Sub(S) Assert.True(CSng(S(3)) < Limit))
            ' The first segment off y 0 is the first wrapped "x", at the line start one line down.
            Dim Wrapped = Segs.First(Function(S) S(4) <> "0")
            Assert.Equal({"0", "22"}, {Wrapped(3), Wrapped(4)})
        End Using
    End Sub
End Class

Public Class PolyMulTests
    ''' <summary>Each row takes another path of MethodJudge: its steps, then the skips allowed.</summary>
    <Theory>
    <InlineData("(3+x)(x+1)", "(x+3)(x+1)|x²+4x+3", 1)>
    <InlineData("(x+3)²", "x²+6x+9", 0)>
    <InlineData("(x-4)²", "x²-8x+16", 0)>
    <InlineData("(x+5)(x-5)", "x²-25", 0)>
    <InlineData("(a+b+c)²", "(X+c)²|X²+2cX+c²|(a+b)²+2c(a+b)+c²|a²+2ab+b²+2ac+2bc+c²|a²+b²+c²+2ab+2bc+2ca", 2)>
    <InlineData("(x+y)(x+y+3)", "A(A+3)|A²+3A|(x+y)²+3(x+y)|x²+2xy+y²+3x+3y", 2)>
    <InlineData("(x+y+1)(x+y-1)", "(A+1)(A-1)|A²-1|(x+y)²-1|x²+2xy+y²-1", 2)>
    <InlineData("(x+y-1)(x-y+1)", "{x+(y-1)}{x-(y-1)}|(x+A)(x-A)|x²-A²|x²-(y-1)²|x²-(y²-2y+1)|x²-y²+2y-1", 3)>
    <InlineData("(x+y+1)(-x-y+2)", "-(x+y+1)(x+y-2)|-(A+1)(A-2)|-(A²-A-2)|-{(x+y)²-(x+y)-2}|-(x²+2xy+y²-x-y-2)|-x²-2xy-y²+x+y+2", 3)>
    <InlineData("(x+y+1)(x+y+z)", "(A+1)(A+z)|A²+(1+z)A+z|(x+y)²+(1+z)(x+y)+z|x²+2xy+y²+(x+y+xz+yz)+z|x²+2xy+y²+x+y+xz+yz+z|x²+y²+2xy+yz+zx+x+y+z", 3)>
    <InlineData("(x+y+1)(x+y+1)", "(x+y+1)²|(A+1)²|A²+2A+1|(x+y)²+2(x+y)+1|x²+2xy+y²+2x+2y+1", 2)>
    <InlineData("(x+2)(x+y)", "x²+(2+y)x+2y|x²+2x+xy+2y|x²+xy+2x+2y", 1)>
    <InlineData("(x-3)(-x+2)", "-(x-3)(x-2)|-(x²-5x+6)|-x²+5x-6", 1)>
    <InlineData("(x-3)(-x+3)", "-(x-3)(x-3)|-(x-3)²|-(x²-6x+9)|-x²+6x-9", 2)>
    <InlineData("(2x+3)(x+1)", "2x²+2x+3x+3|2x²+5x+3", 1)>
    <InlineData("(a-b)(a+b-c)", "a²+ab-ac-ab-b²+bc|a²-ac-b²+bc|a²-b²+bc-ca", 1)>
    <InlineData("(y+1)(x+1)", "xy+y+x+1|xy+x+y+1", 1)>
    <InlineData("(a+b)(b+c)", "(b+a)(b+c)|b²+(a+c)b+ac|b²+ab+bc+ac|b²+ab+bc+ca", 2)>
    Sub StepsOfEachMethod(Product As String, Steps As String, HelpTimes As Integer)
        Dim Poly As New PolyMul(Product)
        ' ResultRightAns holds every step's right answer and ends with "end"; ResultAdv keeps one
        ' hint per entry, so both lengths match.
        Assert.Equal(Steps.Split("|"c).Concat({"end"}), Poly.ResultRightAns)
        Assert.Equal(Poly.ResultRightAns.Length, Poly.ResultAdv.Length)
        ' ResultHelpTimes is the number of skips allowed, e.g. 1 for (2x+3)(x+1), which the main
        ' form shows as スルー(1).
        Assert.Equal(HelpTimes, Poly.ResultHelpTimes)
    End Sub

    <Fact>
    Sub SquareOfThreeTerms_NamesTheFormulaOfItsFirstTwoTerms()
        ' For a square of three terms, the fourth hint, at index 3, names the formula applied to
        ' the first two terms.
        Assert.Equal("次に乗法公式３で第１項を展開、第２項を分配法則で括弧をはずします。", New PolyMul("(x-y+3)²").ResultAdv(3))
    End Sub
End Class

Public Class InputCheckTests
    ''' <summary>One row a rule of IsOKAsFormula, with the messages it gives.</summary>
    <Theory>
    <InlineData("(x+2)(x+3)", "")>
    <InlineData("(x+2)(x+3)&", "数式に使われない文字が含まれています。例「&」")>
    <InlineData("(x+2)(x+03)", "「03」 が数として不適切です。")>
    <InlineData("(x+2)=(x+3)=", "「=」が2個あります。|「=」が式の終わりにあります。")>
    <InlineData("(x+2=(x+3)", "左辺で「(」と「)」の数が一致していません。|「(」、「)」の使い方が不適切です。")>
    <InlineData("(x+2)(x+3", "「(」と「)」の数が一致していません。|「(」、「)」の使い方が不適切です。")>
    <InlineData("+(x+2)(x+3)", "「+」が式の始めにあります。")>
    <InlineData("(x2+1)(x+3)", "「x2」が不適切です。")>
    <InlineData("(x+-2)(x+3)", "「+-」が不適切です。")>
    <InlineData("(x+2)3", "「)3」が不適切です。")>
    <InlineData("(x+2)(3)", "「(3)」が不適切です。")>
    <InlineData("(a)²", "「(a)」が不適切です。")>
    <InlineData("", "式がありません。")>
    Sub IsOKAsFormulaRules(Fm As String, Messages As String)
        Dim OK As New IsOKAsFormula(Fm)
        ' An empty Messages row means the formula is accepted; otherwise each "|" part is one
        ' message, in order.
        Assert.Equal(Messages = "", OK.ResultIsCorrect)
        ' Where drops the single empty piece that splitting "" gives, so an accepted formula
        ' expects no messages.
        Assert.Equal(Messages.Split("|"c).Where(Function(M) M <> ""), OK.ResultErrorMessage)
    End Sub

    ''' <summary>One row a rule of InputControl, with the messages it gives.</summary>
    <Theory>
    <InlineData("(x+y+1)²", "")>
    <InlineData("(x+1)(x+2)(x+3)", "(   )(   )または(   )²という形になっていません。")>
    <InlineData("(x²+1)(x+2)", "項の中に「²」があります。")>
    <InlineData("(xy+1)(x+2)", "項の中に変数が２文字含まれています。")>
    <InlineData("(xyz+1)(x+2)", "項の中に変数が２文字含まれています。")>
    <InlineData("(x+1)", "(   )(   )または(   )²という形になっていません。")>
    <InlineData("(x+y+z+1)(x+2)", "括弧の中の項が３を超えています。")>
    <InlineData("(x+y+z+1)²", "括弧の中の項が３を超えています。")>
    <InlineData("(x+0.5)(x+1)", "小数が含まれています。")>
    <InlineData("(x+1/2)(x+1)", "分数が含まれています。")>
    Sub InputControlRules(Fm As String, Messages As String)
        Dim InCtrl As New InputControl(Fm)
        ' Same pattern for InputControl: ResultPermit is True only when no message is expected.
        Assert.Equal(Messages = "", InCtrl.ResultPermit)
        Assert.Equal(Messages.Split("|"c).Where(Function(M) M <> ""), InCtrl.ResultMessage)
    End Sub
End Class
