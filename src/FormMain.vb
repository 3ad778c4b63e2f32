''' <summary>
''' Runs a step-by-step trainer for expanding a product of polynomials that the user types. Start
''' (or F1) checks the expression with IsOKAsFormula and InputControl. PolyMul then supplies a hint
''' per step in Adv and an expected answer per step in RightAns, with an "end" entry after the last
''' step. For each step, Next shows a hint and a masked line, and Judge or Through replaces the mask
''' with the expected answer and advances Odr; reaching "end" adds the underlined final answer. Text
''' lines kept in Process and Advice are turned by BuildPaintData into segment strings, which the
''' two Paint handlers draw shifted by the scroll offsets OY and OYAdvice.
''' </summary>
Public Class FormMain
    ''' <summary>
    ''' Index of the current step into RightAns and Adv; CorrectAnswerHandling advances it by one
    ''' per solved or skipped step.
    ''' </summary>
    Private Odr As Integer '現在の段階
    ''' <summary>
    ''' Expected answer per step from PolyMul; an entry equal to "end" follows the last step, so the
    ''' final answer sits just before it.
    ''' </summary>
    Private RightAns() As String '解答群
    ''' <summary>
    ''' Hint per step; the F1 path reads entries until an empty one, and BtnNext_Click reads the one
    ''' at Odr.
    ''' </summary>
    Private Adv() As String 'アドバイス
    Private Exp2 As String = "²" '<^> & <2>を変換した文字
    ''' <summary>
    ''' Help counts uses of Through and HelpTimes (from PolyMul) caps them; the button label shows
    ''' HelpTimes minus Help.
    ''' </summary>
    Private Help As Integer 'スルーしてもらった回数
    Private HelpTimes As Integer 'スルー可能数
    Private Warning As Boolean
    Private WarningMsg As String
    ''' <summary>
    ''' Set by a "^" key press and cleared by any other key except "2", so only an immediately
    ''' following "2" is turned into Exp2.
    ''' </summary>
    Private IsPushedHat As Boolean 'EXP2の変換時に使用する
    ''' <summary>
    ''' Main sets this to True when an error dialog has led to Reset, so the F1 handler can stop
    ''' before reading Adv and RightAns.
    ''' </summary>
    Private Err As Boolean 'false Errが発生していないことを意味する
    ''' <summary>
    ''' Numerals put in front of hints by step index; the array holds 12, one for each index 0 to
    ''' 11.
    ''' </summary>
    Private Nmbr() As String = {"①", "②", "③", "④", "⑤", "⑥", "⑦", "⑧", "⑨", "⑩", "⑪", "⑫"}
    ''' <summary>
    ''' When False, PicProcess_Paint only clears the box; Reset clears it and every rebuild of
    ''' ProcessData sets it.
    ''' </summary>
    Private Permit As Boolean 'PicProcessの再描画可否
    ''' <summary>
    ''' Vertical draw offsets that are zero or negative; the Paint handlers translate by them only
    ''' when below zero, which moves content up.
    ''' </summary>
    Private OY As Single '解き方の描画位置 Y
    Private OYAdvice As Single 'アドバイスの描画位置 Y
    ''' <summary>
    ''' If the first line of paint data contains this marker, both Paint handlers start drawing at y
    ''' 20 instead of 10.
    ''' </summary>
    Private Const Bar = "¥"

    ''' <summary>
    ''' Process holds the plain text lines of the working, and ProcessData holds the same lines
    ''' after BuildPaintData: one string per line, made of "#"-separated segments whose
    ''' "@"-separated fields are text, font code, colour code, x and y.
    ''' </summary>
    Private Process As New List(Of String) '解き方
    Private ProcessData As New List(Of String)

    ''' <summary>
    ''' The same pair for the hint box, drawn by PicAdvice_Paint.
    ''' </summary>
    Private Advice As New List(Of String) 'アドバイス
    Private AdviceData As New List(Of String)

    ''' <summary>
    ''' Each Paint handler assigns a new font here and disposes it at the end.
    ''' </summary>
    Private MyFont As Drawing.Font ' MathAppli.ttf
    Private pfc As New Drawing.Text.PrivateFontCollection ' 入力欄のフォントが使う間は破棄しない
    ''' <summary>
    ''' Font codes in the paint data: a segment whose code equals MyF is drawn with the private
    ''' font, and any other code uses the system font named in the Paint handlers.
    ''' </summary>
    Friend Const MyF = "MyF"
    Friend Const MeF = "MeF"

    '色コード
    Friend Const Blk = "ð"
    ''' <summary>
    ''' Colour codes in the paint data, compared with the third segment field to choose a brush.
    ''' </summary>
    Private Const Gry = "ñ"
    Private Const Blu = "ò"
    Private Const Red = "ó"
    Private Const Grn = "ô"
    Private Const Yel = "õ"
    ''' <summary>
    ''' Most negative allowed offset: box height minus content height. It is negative only when
    ''' content overflows, and the scroll range 0..Maximum then maps onto 0..MaxOY.
    ''' </summary>
    Private MaxOY As Single '解き方
    Private MaxOYAdvice As Single 'アドバイス
    ''' <summary>
    ''' Line feed heights: GetWorldHeight pads the content height with two LFU plus one LFH, and
    ''' FinalAnswer places the answer underline one LFU below the answer's lowest y.
    ''' </summary>
    Friend Const LFU = 22
    Private Const LFH = 11
    Private MouseValue As Integer

    Friend Const BaseFontName As String = "MathAppli.ttf"

    ''' <summary>
    ''' Right end and y of the answer underline; FinalAnswer measures them and PicProcess_Paint
    ''' reads them for lines containing 答 or 正.
    ''' </summary>
    Private KotaeLineMeasure As Single
    Private KotaeLineYL As Single

    Private Sub FormMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Each control is placed relative to the one before it, so these blocks must stay in this
        ' order; the left column holds the input and the working, the right column the hints and
        ' buttons.
        Dim Spacing As Integer = 12
        Dim TxtWidth As Integer = 230
        Dim TxtHeight As Integer = 27
        Dim PicProcessWidth As Integer = 340
        Dim PicProcessHeight As Integer = 300
        Dim PicAdviceWidth As Integer = 330
        Dim PicAdviceHeight As Integer = 150
        Dim BtnWidth As Integer = 80
        Dim BtnHeight As Integer = 30

        ' The font file is loaded from the Parts folder beside the executable, and AddFontFile
        ' throws if the file is missing, which stops the form from loading.
        pfc.AddFontFile(Application.StartupPath & "\Parts\" & BaseFontName)
        ' This one local font instance is assigned to both text boxes.
        Dim MyFont As New Drawing.Font(pfc.Families(0), 12.5F)

        With LblPolyMul
            .Location = New Point(Spacing, MenuStrip1.Location.Y + MenuStrip1.Height + Spacing)
        End With

        With TxtEq
            .Location = New Point(LblPolyMul.Location.X, LblPolyMul.Location.Y + LblPolyMul.Height)
            .Size = New Drawing.Size(TxtWidth, TxtHeight)
            .Font = MyFont
        End With

        With LblProcess
            .Location = New Point(TxtEq.Location.X, TxtEq.Location.Y + TxtEq.Height + Spacing)
        End With

        With PicProcess
            .Location = New Point(LblProcess.Location.X, LblProcess.Location.Y + LblProcess.Height)
            .Size = New Drawing.Size(PicProcessWidth, PicProcessHeight)
            .BorderStyle = BorderStyle.FixedSingle
        End With

        With VSBProcess
            ' The bar is parented to the picture box so it sits on its right edge and
            ' PictureBox_MouseWheel can find it among the box's Controls.
            .Parent = PicProcess
            .Location = New Point(PicProcess.Width - .Width, 0)
            .Enabled = False
        End With

        With LblAdvice
            .Location = New Point(PicProcess.Location.X + PicProcess.Width + Spacing, LblProcess.Location.Y)
        End With

        With PicAdvice
            .Location = New Point(LblAdvice.Location.X, PicProcess.Location.Y)
            .Size = New Drawing.Size(PicAdviceWidth, PicAdviceHeight)
            .BorderStyle = BorderStyle.FixedSingle
        End With

        With VSBAdvice
            .Parent = PicAdvice
            .Location = New Point(PicAdvice.Width - .Width, 0)
            .Height = PicAdvice.Height
            .Enabled = False
        End With

        With BtnStart
            .Location = New Point(PicAdvice.Location.X, PicAdvice.Location.Y + PicAdvice.Height + Spacing)
            .Size = New Drawing.Size(BtnWidth, BtnHeight)
        End With
        With LblDmy
            .Location = New Point(BtnStart.Location.X + BtnStart.Width + Spacing)
            .Visible = False
        End With

        With BtnNext
            .Location = New Point(BtnStart.Location.X, BtnStart.Location.Y + BtnStart.Height + Spacing)
            .Size = New Drawing.Size(BtnWidth, BtnHeight)
        End With

        With LblAns
            .Location = New Point(BtnNext.Location.X, BtnNext.Location.Y + BtnNext.Height + Spacing)
        End With

        With LblRemain
            .Location = New Point(LblAns.Location.X + LblAns.Width, LblAns.Location.Y)
        End With

        With TxtMyAns
            .Location = New Point(LblAns.Location.X, LblAns.Location.Y + LblAns.Height)
            .Size = New Drawing.Size(TxtWidth, TxtHeight)
            .Font = MyFont
        End With

        With BtnJudge
            .Location = New Point(TxtMyAns.Location.X, TxtMyAns.Location.Y + TxtMyAns.Height + Spacing)
            .Size = New Drawing.Size(BtnWidth, BtnHeight)
        End With

        With BtnThrough
            .Location = New Point(BtnJudge.Location.X + BtnJudge.Width + Spacing, BtnJudge.Location.Y)
            .Size = New Drawing.Size(BtnWidth, BtnHeight)
        End With

        ' PicProcess is stretched so its bottom lines up with BtnThrough, VSBProcess follows, and
        ' the client size below is computed from these final bounds.
        PicProcess.Height = BtnThrough.Location.Y + BtnThrough.Height - PicProcess.Location.Y
        VSBProcess.Height = PicProcess.Height

        ' Restores the position that FormMain_Closed saves.
        Me.Left = My.Settings.Left
        Me.Top = My.Settings.Top

        'formSize
        ClientSize = New Drawing.Size(PicAdvice.Location.X + PicAdvice.Width + Spacing, PicProcess.Location.Y + PicProcess.Height + Spacing)
        'formBorder
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False

        Reset()
    End Sub

    Private Sub Main()
        ' Any runtime error below, including one raised inside the helper classes' constructors,
        ' jumps to L0.
        On Error GoTo L0
        Dim OrgEq As String = Trim(TxtEq.Text)
        ' First check: the validator's messages are joined one per line and shown with a request
        ' to retype.
        Dim OK As New IsOKAsFormula(OrgEq)

        If (OK.ResultIsCorrect = False) Then
            BtnNext.Enabled = False
            Dim Msg As String = ""
            For Each n As String In OK.ResultErrorMessage
                Msg = Msg + n + vbCrLf
            Next
            Msg += "もう一度式を入れ直してください。"

            If MessageBoxShowResult(Msg) Then
                Reset()
                Err = True
                Exit Sub
            End If
        End If

        ' Second check, with the same message handling as the first.
        Dim InCtrl As New InputControl(OrgEq)

        If (InCtrl.ResultPermit = False) Then
            Dim Msg As String = ""
            For Each n As String In InCtrl.ResultMessage
                Msg = Msg + n + vbCrLf
            Next
            Msg += "もう一度式を入れ直してください。"

            If MessageBoxShowResult(Msg) Then
                Reset()
                Err = True
                Exit Sub
            End If
        End If

        ' PolyMul supplies the hints, step answers and skip count that are read below.
        Dim Poly As New PolyMul(OrgEq)

        ' The heading line is built and drawn now; the indented copy added after it appears on the
        ' next rebuild, together with the first step.
        Process.Add(OrgEq + "　を展開します。")
        Dim Data As New BuildPaintData(Process, PicProcess)
        ProcessData = Data.Result
        Permit = True
        PicProcess.Invalidate()
        SetVSBProcess()
        Process.Add(Space(2) + OrgEq)
        Adv = Poly.ResultAdv
        RightAns = Poly.ResultRightAns
        HelpTimes = Poly.ResultHelpTimes
        BtnThrough.Text = "スルー(" & HelpTimes & ")"
        ' Counters restart for the new problem.
        Odr = 0
        Help = 0
        Exit Sub
' Error exit: Next is disabled so that no step runs on partial data, and the form is reset once
' the dialog closes with OK.
L0:
        BtnNext.Enabled = False
        Dim Msg1 As String = "申し訳ありません。エラーです。" + vbCrLf + "問題を替えてください。"
        If MessageBoxShowResult(Msg1) Then
            Reset()
            Err = True
        End If
    End Sub

    ''' <summary>
    ''' Shows an OK-only warning box owned by the form and reports whether it was closed with OK.
    ''' </summary>
    Private Function MessageBoxShowResult(ByVal msg As String) As Boolean
        Dim dr As DialogResult = MessageBox.Show(Me, msg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        If dr = DialogResult.OK Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub Reset()
        ' Clearing the text can raise TxtEq_TextChanged, which enables BtnStart; disabling
        ' BtnStart on a later line keeps it off until the user types.
        TxtEq.Text = ""
        TxtEq.Enabled = True
        TxtEq.Select()
        BtnStart.Enabled = False
        BtnNext.Enabled = False
        BtnJudge.Enabled = False
        BtnThrough.Text = "スルー"
        BtnThrough.Enabled = False
        TxtMyAns.Text = ""
        TxtMyAns.Enabled = False
        LblRemain.Text = ""

        ' ProcessData is kept, but setting Permit to False stops it being drawn; AdviceData is
        ' cleared because PicAdvice_Paint checks its count.
        Process.Clear()
        Permit = False
        PicProcess.Invalidate()
        Advice.Clear()
        AdviceData.Clear()
        PicAdvice.Invalidate()
        VSBAdvice.Enabled = False
        OYAdvice = 0.0F

        VSBProcess.Enabled = False
        OY = 0.0F
    End Sub

    Private Sub PicProcess_Paint(sender As Object, e As PaintEventArgs) Handles PicProcess.Paint
        If Permit = False Then
            e.Graphics.Clear(SystemColors.Window)
        Else
            ' OY is at most zero, so moving the origin by OY shifts the content up by that many
            ' pixels.
            If OY < 0 Then
                e.Graphics.TranslateTransform(0.0F, OY)
            End If
            Dim wx As Single = 10 '初期x位置
            Dim wy As Single '初期y位置
            If ProcessData(0).Contains(Bar) Then
                wy = 20
            Else
                wy = 10
            End If
            Dim wh As Single = 10 '.Height
            ' cs is 1, so segment coordinates are pixels from (10, wy): a segment at x 30, y 44
            ' with wy 10 is drawn at (40, 54) before the scroll shift.
            Dim cs As Single = wh / 10

            ' A new font collection and new fonts are made for every paint and disposed at its
            ' end; this local pfc hides the field of the same name.
            Dim pfc As New Drawing.Text.PrivateFontCollection
            pfc.AddFontFile(Application.StartupPath & "\Parts\" & BaseFontName)
            MyFont = New Drawing.Font(pfc.Families(0), 12.5F)
            Dim MeFont As New Drawing.Font("メイリオ", wh)

            For Each PapD As String In ProcessData
                '式全部
                Dim sms() As String = PapD.Split("#"c)
                For Each sm As String In sms
                    ' Field order is 0 text, 1 font code, 2 colour code, 3 x, 4 y; a segment with
                    ' fewer than five fields throws here.
                    Dim mmb() As String = sm.Split("@"c) '1つの式
                    Dim strPap As String = mmb(0) '一部の式
                    Dim ff As String = mmb(1)
                    Dim SrchFont As Drawing.Font
                    If ff = MyF Then
                        SrchFont = MyFont
                    Else
                        SrchFont = MeFont
                    End If
                    Dim co As String = mmb(2)
                    ' Black stays in use when the colour code matches none of the constants.
                    Dim cpB As Drawing.Brush = Drawing.Brushes.Black
                    If co = Blk Then 'Black
                        cpB = Drawing.Brushes.Black
                    ElseIf co = Gry Then
                        cpB = Drawing.Brushes.Gray
                    ElseIf co = Blu Then
                        cpB = Drawing.Brushes.Blue
                    ElseIf co = Red Then
                        cpB = Drawing.Brushes.Crimson
                    ElseIf co = Grn Then
                        cpB = Drawing.Brushes.LimeGreen
                    ElseIf co = Yel Then
                        cpB = Drawing.Brushes.Yellow
                    End If
                    Dim px As Single = wx + CSng(mmb(3)) * cs
                    Dim py As Single = wy + CSng(mmb(4)) * cs
                    e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                    e.Graphics.DrawString(strPap, SrchFont, cpB, px, py)
                Next
                ' Lines with 答 or 正 get an underline from x 55 (wx 10 + 50 - 5) to 10 +
                ' KotaeLineMeasure + 55, at y KotaeLineYL + wy; for example, KotaeLineMeasure 100,
                ' KotaeLineYL 300 and wy 10 give a line from (55, 310) to (165, 310), black for 答
                ' and crimson otherwise.
                If PapD.Contains("答") OrElse PapD.Contains("正") Then
                    Dim ExL As Integer = 5
                    Dim p1 As Drawing.Point = New Drawing.Point(-ExL + CInt(wx) + 50, CInt(KotaeLineYL + wy))
                    Dim p2 As Drawing.Point = New Drawing.Point(CInt(wx + KotaeLineMeasure) + 50 + ExL, CInt(KotaeLineYL + wy))
                    Dim p As Drawing.Pen
                    If PapD.Contains("答") Then
                        p = New Drawing.Pen(Drawing.Color.Black)
                    Else
                        p = New Drawing.Pen(Drawing.Color.Crimson)
                    End If
                    e.Graphics.DrawLine(p, p1, p2)
                    p.Dispose()
                End If
            Next
            pfc.Dispose()
            MyFont.Dispose()
            MeFont.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Draws like PicProcess_Paint but for the hint box: drawing depends on AdviceData being
    ''' non-empty, no underline is drawn, and an unknown colour code is drawn yellow.
    ''' </summary>
    Private Sub PicAdvice_Paint(sender As Object, e As PaintEventArgs) Handles PicAdvice.Paint
        If AdviceData.Count = 0 Then
            e.Graphics.Clear(SystemColors.Window)
        Else
            If OYAdvice < 0 Then
                e.Graphics.TranslateTransform(0.0F, OYAdvice)
            End If
            Dim wx As Single = 10 '初期x位置
            Dim wy As Single = 10
            If AdviceData(0).Contains(Bar) Then wy = 20
            Dim wh As Single = 10 '.Height
            Dim cs As Single = wh / 10
            Dim pfc As New Drawing.Text.PrivateFontCollection
            pfc.AddFontFile(Application.StartupPath + "\Parts\" + BaseFontName)
            MyFont = New Drawing.Font(pfc.Families(0), 12.5F)
            Dim MeFont As New Drawing.Font("メイリオ", wh)

            For Each PapD As String In AdviceData
                '式全部
                Dim sms() As String = PapD.Split("#"c)
                For Each sm As String In sms
                    Dim mmb() As String = sm.Split("@"c) '1つの式
                    Dim strPap As String = mmb(0) '一部の式
                    Dim ff As String = mmb(1)
                    Dim SrchFont As Drawing.Font
                    If ff = MyF Then
                        SrchFont = MyFont
                    Else
                        SrchFont = MeFont
                    End If
                    Dim co As String = mmb(2)
                    Dim cpB As Drawing.Brush
                    If co = Blk Then 'Black
                        cpB = Drawing.Brushes.Black
                    ElseIf co = Gry Then
                        cpB = Drawing.Brushes.Gray
                    ElseIf co = Blu Then
                        cpB = Drawing.Brushes.Blue
                    ElseIf co = Red Then
                        cpB = Drawing.Brushes.Crimson
                    ElseIf co = Grn Then
                        cpB = Drawing.Brushes.LimeGreen
                    Else
                        cpB = Drawing.Brushes.Yellow
                    End If
                    Dim px As Single = wx + CSng(mmb(3)) * cs
                    Dim py As Single = wy + CSng(mmb(4)) * cs
                    e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                    e.Graphics.DrawString(strPap, SrchFont, cpB, px, py)
                Next
            Next
            pfc.Dispose()
            MyFont.Dispose()
            MeFont.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Height of the drawn content is the y of the last segment of the last line plus LFH plus two
    ''' line feeds. For example, y 200 gives 200+11+44 = 255. Enumerable.Last throws on an empty
    ''' list, so this is only called after a build.
    ''' </summary>
    Private Function GetWorldHeight(ByVal Data As List(Of String)) As Single
        Dim worldHeight As Single
        Dim Last() As String = Data.Last.Split("#"c)
        Dim lm() As String = Last.Last.Split("@"c)
        worldHeight = CSng(lm(4)) + LFH + LFU + LFU
        Return worldHeight
    End Function

    Private Sub SetVSBProcess()

        ' MaxOY is negative only when content overflows. For example, box height 400 and content
        ' height 520 give -120: the view jumps to the bottom (OY -120) with the bar at Maximum, so
        ' the newest line is visible.
        MaxOY = PicProcess.Height - GetWorldHeight(ProcessData)

        If MaxOY < 0 Then
            OY = MaxOY
            VSBProcess.Enabled = True
            VSBProcess.Value = VSBProcess.Maximum
        Else
            VSBProcess.Enabled = False
        End If
    End Sub

    Private Sub SetVSBAdvice()

        MaxOYAdvice = PicAdvice.Height - GetWorldHeight(AdviceData)

        If MaxOYAdvice < 0 Then
            OYAdvice = MaxOYAdvice
            VSBAdvice.Enabled = True
            VSBAdvice.Value = VSBAdvice.Maximum
        Else
            VSBAdvice.Enabled = False
        End If
    End Sub

    Private Sub VSBProcess_Scroll(sender As Object, e As ScrollEventArgs) Handles VSBProcess.Scroll
        ' Maps bar position to offset linearly: value 0 gives OY 0 (the top), Maximum gives MaxOY,
        ' and half of Maximum with MaxOY -120 gives -60.
        OY = VSBProcess.Value * MaxOY / VSBProcess.Maximum
        PicProcess.Invalidate()
    End Sub

    Private Sub VSBAdvice_Scroll(sender As Object, e As ScrollEventArgs) Handles VSBAdvice.Scroll
        OYAdvice = VSBAdvice.Value * MaxOYAdvice / VSBAdvice.Maximum
        PicAdvice.Invalidate()
    End Sub

    Private Sub PictureBox_MouseWheel(sender As Object, e As MouseEventArgs) Handles PicProcess.MouseWheel, PicAdvice.MouseWheel
        ' The bar is looked up among the picture box's child controls, where FormMain_Load
        ' parented it.
        Dim pb As PictureBox = CType(sender, PictureBox)
        Dim vsb As New VScrollBar
        For Each ctrl As Control In pb.Controls
            If TypeOf ctrl Is VScrollBar Then
                vsb = CType(ctrl, VScrollBar)
            End If
        Next
        If vsb.Enabled = False Then Exit Sub

        MouseValue = vsb.Value
        ' Wheel up (positive Delta) moves 5 units toward the top and wheel down 5 toward the
        ' bottom, clamped to the bar's range.
        If e.Delta > 0 Then
            MouseValue -= 5
        Else
            MouseValue += 5
        End If
        If MouseValue >= vsb.Maximum Then
            MouseValue = vsb.Maximum
        End If
        If MouseValue <= vsb.Minimum Then
            MouseValue = vsb.Minimum
        End If
        vsb.Value = MouseValue

        ' Applies the same mapping as the Scroll handlers to whichever bar was moved.
        If vsb Is VSBProcess Then
            OY = VSBProcess.Value * MaxOY / VSBProcess.Maximum
        Else
            OYAdvice = VSBAdvice.Value * MaxOYAdvice / VSBAdvice.Maximum
        End If
        pb.Invalidate()
    End Sub

    Private Sub TxtEq_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtEq.KeyPress
        Dim c As Char = e.KeyChar
        ' Only digits, lower-case letters, +, -, ) and Backspace pass through; any other key is
        ' swallowed.
        If (c >= "0"c AndAlso c <= "9"c) OrElse (c >= "a"c AndAlso c <= "z"c) OrElse c = "+"c OrElse c = "-"c OrElse c = ")"c OrElse c = ControlChars.Back Then
            e.KeyChar = e.KeyChar
        ElseIf c = "("c Then
            TxtEq.SelectedText = ")"
            With TxtEq
                .SelectionStart -= 1 '後退一回
            End With
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Masks an expected answer for display: up to 10 characters become one □ each (length 5 gives
    ''' □□□□□), and longer ones become □… plus the count, so 12 gives □…12文字.
    ''' </summary>
    Private Function Asterisk(ByVal Ltrs As String) As String
        Dim LtrsLength As Integer = Ltrs.Length

        Asterisk = ""
        If LtrsLength > 10 Then
            Asterisk = "□…" + CStr(LtrsLength) + "文字"
        Else
            For n = 1 To LtrsLength Step 1
                Asterisk = Asterisk & "□"
            Next n
        End If
    End Function

    ''' <summary>
    ''' Builds a run of ‾ just wider than the text by measuring with the hidden LblDmy: it appends ‾
    ''' until the label showing the run is wider than it was with the text, then adds one more; the
    ''' label keeps the run as its text afterwards.
    ''' </summary>
    Private Function UnderLine(ByVal Ltrs As String) As String
        LblDmy.Text = Ltrs
        Dim LtrsWidth As Integer = LblDmy.Width
        UnderLine = ""
        Do Until LblDmy.Width > LtrsWidth
            UnderLine = UnderLine + "‾"
            LblDmy.Text = UnderLine
        Loop
        UnderLine = UnderLine + "‾" '仕上げの長さ延長
    End Function

    ''' <summary>
    ''' "^" is swallowed and remembered, and a "2" typed next becomes "²", so x^2 is stored as x².
    ''' </summary>
    Private Sub TxtMyAns_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtMyAns.KeyPress
        ' Any key except "2" cancels a pending "^", so "^" followed by "3" produces no exponent.
        If e.KeyChar <> "2" Then IsPushedHat = False
        If e.KeyChar = "^" Then
            e.Handled = True
            IsPushedHat = True
        ElseIf IsPushedHat And e.KeyChar = "2" Then
            e.KeyChar = CChar(Exp2)
            IsPushedHat = False
        ElseIf (e.KeyChar >= "0"c AndAlso e.KeyChar <= "9"c) OrElse (e.KeyChar >= "a"c AndAlso e.KeyChar <= "z"c) OrElse e.KeyChar = "A"c OrElse e.KeyChar = "X"c OrElse e.KeyChar = "+"c OrElse e.KeyChar = "-"c OrElse e.KeyChar = ")"c OrElse e.KeyChar = "}"c OrElse e.KeyChar = "²"c OrElse e.KeyChar = ControlChars.Back Then
            e.KeyChar = e.KeyChar
        ElseIf e.KeyChar = "("c OrElse e.KeyChar = "{"c Then
            If e.KeyChar = "("c Then
                TxtMyAns.SelectedText = ")"
            ElseIf e.KeyChar = "{"c Then
                TxtMyAns.SelectedText = "}"
            End If
            With TxtMyAns
                .SelectionStart -= 1 '後退一回
            End With
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub RemainNmbr()
        ' Remaining count is the expected answer's length minus the typed length; a 7-character
        ' answer with 3 typed shows 4, and the count goes negative when too much is typed.
        Dim rn As Integer = RightAns(Odr).Length - TxtMyAns.Text.Length
        Dim rs As String = "(残り " & CStr(rn) & " 文字)"
        LblRemain.ForeColor = Drawing.Color.DarkGray
        LblRemain.Text = rs
    End Sub
    Private Sub TxtMyAns_LostFocus(sender As Object, e As EventArgs) Handles TxtMyAns.LostFocus
        LblRemain.Text = ""
    End Sub
    Private Sub TxtMyAns_GotFocus(sender As Object, e As EventArgs) Handles TxtMyAns.GotFocus
        RemainNmbr()
    End Sub
    Private Sub TxtMyAns_KeyUp(sender As Object, e As KeyEventArgs) Handles TxtMyAns.KeyUp
        RemainNmbr()
    End Sub

    Private Sub もう一度AToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles もう一度AToolStripMenuItem.Click
        Reset()
    End Sub

    Private Sub 閉じるCToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 閉じるCToolStripMenuItem.Click
        Close()
    End Sub

    Private Sub 操作説明MToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 操作説明MToolStripMenuItem.Click
        ' Starting a document path opens the manual in the program registered for its file type.
        System.Diagnostics.Process.Start(Application.StartupPath + "\Parts\多項式の乗法指南操作説明書.pdf")
    End Sub

    Private Sub バージョン情報AToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles バージョン情報AToolStripMenuItem.Click
        ' The default instance is shown modally and then disposed, so the next open creates a new
        ' one.
        With AboutBox1
            .ShowDialog(Me)
            .Dispose()
        End With
    End Sub

    Private Sub TxtEq_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles TxtEq.PreviewKeyDown
        ' F1 solves the whole problem at once: Main loads it, every hint up to the empty entry and
        ' every step up to "end" is added, both boxes are rebuilt, and the final answer follows.
        If e.KeyCode = Keys.F1 Then
            Err = False
            Main()
            ' Err is True only when Main has reset the form after an error dialog.
            If Err Then
                Err = False '次のErr発生時用にfalseに戻す
                Exit Sub
            End If
            Dim i As Integer = 0
            Do While Adv(i) <> ""
                Advice.Add(Nmbr(i) + Adv(i))
                i += 1
            Loop

            i = 0
            Do While RightAns(i) <> "end"
                Process.Add(Space(1) + "=" + RightAns(i))
                i += 1
            Loop
            Dim pd As New BuildPaintData(Process, PicProcess)
            ProcessData = pd.Result
            Permit = True
            PicProcess.Invalidate()
            SetVSBProcess()

            pd = New BuildPaintData(Advice, PicAdvice)
            AdviceData = pd.Result
            PicAdvice.Invalidate()
            SetVSBAdvice()
            ' After the loop RightAns(i) is "end", so i - 1 indexes the last step.
            FinalAnswer(RightAns(i - 1))

            BtnStart.Enabled = False
            TxtEq.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The answer line is built once unindented to measure its rightmost x and lowest y. It is then
    ''' replaced by a five-space indented copy.
    ''' </summary>
    Private Sub FinalAnswer(ByVal MyAns As String)
        Dim AnsLine As String = "答　" & MyAns
        ' A blank line separates the steps from the answer.
        Process.Add(" ")
        Process.Add(AnsLine)

        Dim Data As New BuildPaintData(Process, PicProcess)
        ProcessData = Data.Result
        Dim PA() As String = ProcessData.Last.Split("#"c)

        ' Scans every segment of the answer line for its largest x and y.
        Dim MaxX As Single = 0
        Dim MaxY As Single = 0
        For Each mw As String In PA
            Dim mm() As String = mw.Split("@"c)
            Dim X As Single = CSng(mm(3))
            If X > MaxX Then
                MaxX = X
            End If
            Dim Y As Single = CSng(mm(4))
            If Y > MaxY Then
                MaxY = Y
            End If
        Next
        ' The underline reaches 14.3 past the start of the rightmost segment and lies one LFU
        ' below the lowest y; for example, MaxX 80 and MaxY 300 give 94.3 and 322.
        KotaeLineMeasure = MaxX + 14.3F
        KotaeLineYL = MaxY + LFU

        ' The unindented copy was needed only for measuring.
        Process.Remove(Process.Last)
        Process.Add(Space(5) + AnsLine)
        Data = New BuildPaintData(Process, PicProcess)
        ProcessData = Data.Result
        Permit = True
        PicProcess.Invalidate()
        SetVSBProcess()
    End Sub

    Private Sub TxtMyAns_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles TxtMyAns.PreviewKeyDown
        ' Ctrl+T acts as Through; PerformClick raises no click while the button is disabled.
        If (e.Modifiers And Keys.Control) = Keys.Control And e.KeyCode = Keys.T Then
            BtnThrough.PerformClick()
        End If
    End Sub

    Private Sub BtnStart_Click(sender As Object, e As EventArgs) Handles BtnStart.Click
        ' TxtEq is locked first, and an empty box unlocks it again.
        TxtEq.Enabled = False

        If TxtEq.Text = "" Then
            TxtEq.Enabled = True
            TxtEq.Select()
        Else
            BtnNext.Enabled = True
            BtnStart.Enabled = False
            BtnNext.Select()
            ' Main runs after Next is enabled and disables it again if a check fails.
            Main()
        End If
    End Sub

    Private Sub BtnNext_Click(sender As Object, e As EventArgs) Handles BtnNext.Click
        ' Enter now triggers Judge.
        AcceptButton = BtnJudge
        BtnNext.Enabled = False
        BtnJudge.Enabled = True
        ' Through is offered only while skips remain.
        If Help < HelpTimes Then
            BtnThrough.Enabled = True
        Else
            BtnThrough.Enabled = False
        End If
        TxtMyAns.Enabled = True
        TxtMyAns.Focus()

        ' Shows the hint for the current step, numbered with the same index.
        Advice.Add(Nmbr(Odr) + Adv(Odr))
        Dim Data As New BuildPaintData(Advice, PicAdvice)
        AdviceData = Data.Result
        PicAdvice.Invalidate()
        SetVSBAdvice()

        ' The step's line is added masked; CorrectAnswerHandling later replaces this last entry
        ' with the expected answer.
        Process.Add(Space(1) + "=" + Asterisk(RightAns(Odr)))
        Data = New BuildPaintData(Process, PicProcess)
        ProcessData = Data.Result
        Permit = True
        PicProcess.Invalidate()
        SetVSBProcess()
    End Sub

    Private Sub BtnJudge_Click(sender As Object, e As EventArgs) Handles BtnJudge.Click
        Dim MyAns As String = TxtMyAns.Text
        ' Uses an exact string match, so the same terms in another order or with other spacing
        ' count as wrong.
        If MyAns = RightAns(Odr) Then
            CorrectAnswerHandling(MyAns)
        Else
            TxtMyAns.SelectAll()
            TxtMyAns.Select()
            WrongAnswerShow(MyAns)
        End If
    End Sub

    Private Sub BtnThrough_Click(sender As Object, e As EventArgs) Handles BtnThrough.Click
        ' The label shows the skips left; for example, HelpTimes 2 after one skip shows スルー(1).
        Help += 1
        If Help <= HelpTimes Then
            BtnThrough.Enabled = False
            BtnThrough.Text = "スルー(" + (CStr(HelpTimes - Help)) + ")"
            ' A skip is handled like a correct answer, with the expected text filled in.
            CorrectAnswerHandling(RightAns(Odr))
        End If
        ToolTip1.Hide(TxtMyAns)
    End Sub

    Private Sub WrongAnswerShow(ByVal Message As String)
        ' The message appears just below the input box.
        Dim BasePoint As Point = New Point(0, 0 + TxtMyAns.Height) '内容を表示するウインドウの表示位置
        Dim WrgMsg As String
        If Message = "" Then
            WrgMsg = "式を入れてください。"
        Else
            WrgMsg = Message + "　は、まちがいです。"
        End If
        ' OwnerDraw routes the drawing to ToolTip1_Draw; TxtMyAns_TextChanged and Through hide the
        ' tooltip.
        ToolTip1.OwnerDraw = True
        ToolTip1.Show(WrgMsg, TxtMyAns, BasePoint)
    End Sub

    Private Sub CorrectAnswerHandling(ByVal MyAns As String)
        ' Replaces the masked line added by BtnNext_Click with the expected answer.
        Process.Remove(Process.Last)
        Process.Add(Space(1) + "=" + RightAns(Odr))

        Dim Data As New BuildPaintData(Process, PicProcess)
        ProcessData = Data.Result
        Permit = True
        PicProcess.Invalidate()
        SetVSBProcess()

        BtnJudge.Enabled = False
        BtnThrough.Enabled = False
        TxtMyAns.Text = ""
        TxtMyAns.Enabled = False
        BtnNext.Enabled = True

        BtnNext.Select()
        ' Moves to the next step; when that entry is "end", the problem ends with the final answer
        ' taken from the step just solved.
        Odr += 1
        If RightAns(Odr) = "end" Then
            FinalAnswer(RightAns(Odr - 1))
            BtnNext.Enabled = False
            TxtMyAns.Enabled = False
        End If
    End Sub

    Private Sub FormMain_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' Stores the position that FormMain_Load restores.
        My.Settings.Left = Me.Left
        My.Settings.Top = Me.Top
        'ソフトウェアキーボードのシャットダウン
        Dim selProc As System.Diagnostics.Process = Nothing

        ' The keyboard started from the menu is found by its window title; it is asked to close
        ' its main window, and is killed if CloseMainWindow returns False.
        For Each p As System.Diagnostics.Process In System.Diagnostics.Process.GetProcesses()
            If p.MainWindowTitle = "SoftwareKeyboard" Then
                selProc = p
                Exit For
            End If
        Next

        'プロセスが見つからなければ何もしない
        If selProc Is Nothing Then Exit Sub

        'メインウィンドウを閉じてみる
        If selProc.CloseMainWindow = False Then
            'それでも閉じなければプロセスを強制終了する
            selProc.Kill()
        End If

    End Sub

    ''' <summary>
    ''' The hint points at the input label; FormMain_Move hides it when the form moves and
    ''' TxtEq_TextChanged hides it when text is typed.
    ''' </summary>
    Private Sub FormMain_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        '表示
        ToolTip1.Show("ここに解きたい多項式の積を入力します。", LblPolyMul, 0, 0)
    End Sub

    Private Sub FormMain_Move(sender As Object, e As EventArgs) Handles Me.Move
        ToolTip1.Hide(LblPolyMul)
    End Sub

    Private Sub TxtEq_TextChanged(sender As Object, e As EventArgs) Handles TxtEq.TextChanged
        ' Typing enables Start and makes Enter trigger it.
        BtnStart.Enabled = True
        AcceptButton = BtnStart
        With ToolTip1
            .Hide(LblPolyMul)
        End With
    End Sub

    Private Sub ソフトウェアキーボードKToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ソフトウェアキーボードKToolStripMenuItem.Click
        ' The form's bottom-left corner is passed as the single argument "x,y"; a form at left
        ' 100, top 50 and height 600 gives "100,650".
        Dim bpX As Integer = Me.Left
        Dim bpY As Integer = Me.Top + Me.Height
        Dim BottomLeft As String = CStr(bpX) & "," & CStr(bpY)
        System.Diagnostics.Process.Start(Application.StartupPath + "\Parts\SKPoMu.exe", BottomLeft)
    End Sub

    Private Sub ToolTip1_Draw(sender As Object, e As DrawToolTipEventArgs) Handles ToolTip1.Draw
        e.DrawBackground()
        ToolTip1.BackColor = Color.AliceBlue
        ToolTip1.ForeColor = Color.Red
        e.DrawText()
    End Sub

    Private Sub TxtMyAns_TextChanged(sender As Object, e As EventArgs) Handles TxtMyAns.TextChanged
        ToolTip1.Hide(TxtMyAns)
    End Sub

    Private Sub 問題シートToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 問題シートToolStripMenuItem.Click
        Dim FmSheet As New List(Of String)
        ' The problem sheet is a text file in Parts with one expression per line.
        Dim FilePath As String = Application.StartupPath + "\Parts\PolyMulSheet.txt"

        If System.IO.File.Exists(FilePath) = False Then
            Dim Msg As String = "問題シートが見つかりません。"
            MessageBox.Show(Me, Msg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        End If

        Dim rd As New IO.StreamReader(FilePath)
        ' Every line is read; only lines that are exactly empty are dropped afterwards, so lines
        ' holding spaces remain.
        Do While rd.EndOfStream = False
            FmSheet.Add(rd.ReadLine)
        Loop
        rd.Close()

        '空の文字列""を除く
        FmSheet.RemoveAll(Function(S As String) As Boolean
                              Return S = ""
                          End Function)

        '20問を超える場合は処理を終了する
        If FmSheet.Count > 20 Then
            Dim Msg As String = "問題数が20問を超えています。"
            MessageBox.Show(Me, Msg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        End If

        ' At most 20 lines reach this point; the list is handed to the PolyMulSheet default form,
        ' which is shown without blocking this one.
        With PolyMulSheet
            .Formulas = FmSheet
            .Show()
        End With
    End Sub

    Private Sub ツールTToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ツールTToolStripMenuItem.Click

    End Sub
End Class
