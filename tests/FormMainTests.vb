Imports System.Drawing.Text

Public Class FormMainTests
    Inherits FormMainTest

    <Fact>
    Sub Start_PutsThePrivateFontIntoBothFormulaBoxes()
        Using Pfc As New PrivateFontCollection
            Pfc.AddFontFile(IO.Path.Combine(Application.StartupPath, "Parts", "MathAppli.ttf"))
            ' Both formula boxes must carry the family loaded from Parts\MathAppli.ttf at 12.5
            ' points, the same size BuildPaintData gives formula characters.
            For Each Box In {F.TxtEq, F.TxtMyAns}
                Assert.Equal(Pfc.Families(0).Name, Box.Font.FontFamily.Name)
                Assert.Equal(12.5F, Box.Font.Size)
            Next
        End Using
    End Sub

    <Fact>
    Sub Close_StoresThePositionThatTheNextStartRestores()
        F.Location = New Point(123, 45)
        ' Closing is expected to store the location; Save and then Reload make the reopened form
        ' read it back from the stored settings, not from memory.
        F.Close()
        Dim Settings = Global.多項式の乗法指南.My.MySettings.Default
        Settings.Save()
        Settings.Reload()
        F = Forms.FormMain
        F.Show()
        Assert.Equal(New Point(123, 45), F.Location)
    End Sub

    <Fact>
    Sub StartProblem_ShowsTheHeaderAndTheProduct()
        Start("(x+2)(x+3)")
        Assert.Equal({"(x+2)(x+3)　を展開します。"}, Lines("ProcessData"))
        Assert.False(F.TxtEq.Enabled)
        Assert.True(F.BtnNext.Enabled)
    End Sub

    <Fact>
    Sub StartProblem_Invalid_ShowsTheChecksMessagesThenResets()
        ' CloseDialog presses OK on the message box so the modal Start call returns; an unclosed
        ' bracket gives two check messages, then the retry line.
        Dim Box = CloseDialog(Sub() Start("(x+2)(x+3"))
        Assert.Equal("「(」と「)」の数が一致していません。" & vbCrLf & "「(」、「)」の使い方が不適切です。" & vbCrLf & "もう一度式を入れ直してください。", Message(Box))
        Box = CloseDialog(Sub() Start("(xy+1)(x+2)"))
        Assert.Equal("項の中に変数が２文字含まれています。" & vbCrLf & "もう一度式を入れ直してください。", Message(Box))
        ' After a refused product the box is emptied and enabled for another try.
        Assert.Equal("", F.TxtEq.Text)
        Assert.True(F.TxtEq.Enabled)
    End Sub

    <Fact>
    Sub ProductBox_PassesOnlyFormulaKeysAndClosesABracket()
        ' Handled stays False for digits, lowercase letters, signs and ")", so the box would
        ' insert them; capitals, "*" and "²" are swallowed below.
        For Each Key In "0z+-)"
            Dim E As New KeyPressEventArgs(Key)
            Run(F, "TxtEq_KeyPress", F.TxtEq, E)
            Assert.False(E.Handled)
        Next
        For Each Key In "A*²"
            Dim E As New KeyPressEventArgs(Key)
            Run(F, "TxtEq_KeyPress", F.TxtEq, E)
            Assert.True(E.Handled)
        Next
        ' Calling the handler directly types no "(" itself, so the text holds only the ")" the
        ' handler adds, with the caret put back in front of it.
        Run(F, "TxtEq_KeyPress", F.TxtEq, New KeyPressEventArgs("("c))
        Assert.Equal(")", F.TxtEq.Text)
        Assert.Equal(0, F.TxtEq.SelectionStart)
    End Sub

    <Fact>
    Sub StepThrough_HintMaskJudgeAndFinalAnswer()
        Dim Shown As String = ""
        ' The judgement is read from the tooltip's Draw event; the DoEvents calls let it draw
        ' before Shown is checked.
        AddHandler F.ToolTip1.Draw, Sub(s, e) Shown = e.ToolTipText
        Start("(x+2)(x+3)")
        F.BtnNext.PerformClick()
        Assert.StartsWith("①乗法公式１", Lines("AdviceData")(0))
        ' x²+5x+6 has seven characters, so the hidden step shows seven □ and the label counts
        ' seven left.
        Assert.Equal(" =□□□□□□□", Lines("ProcessData").Last)
        Assert.Equal("(残り 7 文字)", F.LblRemain.Text)

        F.TxtMyAns.Text = "x+5x"
        F.BtnJudge.PerformClick()
        Application.DoEvents()
        Assert.Equal("x+5x　は、まちがいです。", Shown)
        F.TxtMyAns.Text = ""
        F.BtnJudge.PerformClick()
        Application.DoEvents()
        Assert.Equal("式を入れてください。", Shown)

        F.TxtMyAns.Text = "x²+5x+6"
        F.BtnJudge.PerformClick()
        ' A right answer on the last step adds a blank line and the answer line, and Next is
        ' disabled.
        Assert.Equal({"(x+2)(x+3)　を展開します。", "  (x+2)(x+3)", " =x²+5x+6", " ", "     答　x²+5x+6"}, Lines("ProcessData"))
        Assert.False(F.BtnNext.Enabled)
    End Sub

    <Fact>
    Sub AnswerBox_TurnsHatTwoIntoSquareAndClosesBrackets()
        Start("(x+2)(x+3)")
        F.BtnNext.PerformClick()
        Dim Hat As New KeyPressEventArgs("^"c)
        ' The handler swallows "^" and rewrites the "2" that follows into "²"; "{" gets its "}"
        ' just as "(" gets ")".
        Run(F, "TxtMyAns_KeyPress", F.TxtMyAns, Hat)
        Assert.True(Hat.Handled)
        Dim Two As New KeyPressEventArgs("2"c)
        Run(F, "TxtMyAns_KeyPress", F.TxtMyAns, Two)
        Assert.Equal("²"c, Two.KeyChar)
        Run(F, "TxtMyAns_KeyPress", F.TxtMyAns, New KeyPressEventArgs("{"c))
        Assert.Equal("}", F.TxtMyAns.Text)
    End Sub

    <Fact>
    Sub Skip_FillsTheStepWithinResultHelpTimes()
        Start("(2x+3)(x+1)")
        ' (2x+3)(x+1) allows one skip; Ctrl+T fills the step and takes the count to 0, after which
        ' the button is disabled on the next step.
        Assert.Equal("スルー(1)", F.BtnThrough.Text)
        F.BtnNext.PerformClick()
        Run(F, "TxtMyAns_PreviewKeyDown", F.TxtMyAns, New PreviewKeyDownEventArgs(Keys.Control Or Keys.T))
        Assert.Equal(" =2x²+2x+3x+3", Lines("ProcessData").Last)
        Assert.Equal("スルー(0)", F.BtnThrough.Text)
        F.BtnNext.PerformClick()
        Assert.False(F.BtnThrough.Enabled)
    End Sub

    <Fact>
    Sub F1_ShowsTheWholeSolution()
        F.TxtEq.Text = "(2x+3)(x+1)"
        ' F1 solves the product in the box without Start: all hints, all steps and the answer,
        ' with the box locked.
        Run(F, "TxtEq_PreviewKeyDown", F.TxtEq, New PreviewKeyDownEventArgs(Keys.F1))
        Assert.Equal({"①順番にかけていきます。", "②同類項をまとめます。"}, Lines("AdviceData"))
        Assert.Equal({"(2x+3)(x+1)　を展開します。", "  (2x+3)(x+1)", " =2x²+2x+3x+3", " =2x²+5x+3", " ", "     答　2x²+5x+3"}, Lines("ProcessData"))
        Assert.False(F.TxtEq.Enabled)
    End Sub

    <Fact>
    Sub Scroll_MovesTallContentByWheelAndBar()
        ' Six steps fill the advice pane past its height, so the bar is enabled and the offset
        ' sits below 0.
        F.TxtEq.Text = "(x+y+1)(-x-y+2)"
        Run(F, "TxtEq_PreviewKeyDown", F.TxtEq, New PreviewKeyDownEventArgs(Keys.F1))
        Assert.True(F.VSBAdvice.Enabled)
        Dim Bottom = CSng(Field(F, "OYAdvice"))
        Assert.True(Bottom < 0)
        ' A wheel delta of +120 scrolls up and raises the offset; the bar's Scroll at value 0
        ' brings it back to the top, 0.
        Run(F, "PictureBox_MouseWheel", F.PicAdvice, New MouseEventArgs(MouseButtons.None, 0, 0, 0, 120))
        Assert.True(CSng(Field(F, "OYAdvice")) > Bottom)
        F.VSBAdvice.Value = 0
        Run(F, "VSBAdvice_Scroll", F.VSBAdvice, New ScrollEventArgs(ScrollEventType.First, 0))
        Assert.Equal(0.0F, CSng(Field(F, "OYAdvice")))
    End Sub

    <Fact>
    Sub Reset_ClearsBothPanes()
        Start("(x+2)(x+3)")
        F.BtnNext.PerformClick()
        ' Reset clears the advice lines and Permit and leaves an empty, enabled product box.
        F.もう一度AToolStripMenuItem.PerformClick()
        Assert.Empty(CType(Field(F, "AdviceData"), List(Of String)))
        Assert.False(CBool(Field(F, "Permit")))
        Assert.True(F.TxtEq.Enabled)
        Assert.Equal("", F.TxtEq.Text)
    End Sub
End Class
