' Expands a product of two bracketed polynomials, or a bracketed polynomial squared, step by step.
' Each intermediate expression goes into RightAns and the matching instruction text into Adv. Main
' tidies the input with Make, MethodJudge classifies it and queues tags in Method, and each tag is
' dispatched to one expansion routine per pattern, with plain distribution in Method99 when no
' pattern fits. The routines share the step counter Nm, the sign flag Sign and the scratch array
' Element filled by TakeApart, and several of them clear NeedAdvice before calling Method1,
' Method2_3, Method4 or Method99 so those record nothing themselves. Terms are handled internally
' in restored form (explicit sign and coefficient, powers as repeated letters) and turned back
' into display form by Make, and Main may finish with one reordering step and an "end" entry.
Imports System.Text.RegularExpressions

''' <summary>
''' Each instance handles one expression: all work happens in the constructor, and the Result
''' functions only hand back what it filled in.
''' </summary>
Public Class PolyMul
    ''' <summary>
    ''' Scratch output of TakeApart, replaced on every call; callers copy it into a local (Ele1 =
    ''' Element) before the next TakeApart or any helper that calls it, such as GetMatchTerms or
    ''' InOrderPoly.
    ''' </summary>
    Dim Element() As String
    ''' <summary>
    ''' Indexed by Nm in step with Adv: Adv(k) tells the learner what to do and RightAns(k) is the
    ''' expression expected after it. Slots 0 to 50 exist, so a run can record at most 50 steps
    ''' before the closing "end" entry.
    ''' </summary>
    Dim RightAns(50) As String '正解を配列にして入れておく
    ''' <summary>
    ''' Index of the next step slot; every routine that records an answer writes RightAns(Nm) and
    ''' then increments it, so at the end it equals the number of recorded steps.
    ''' </summary>
    Dim Nm As Integer '問題数
    Dim Adv(50) As String 'アドバイス
    ''' <summary>
    ''' True on entry; Method6, Method9 to Method12 and Method14 set it False so the formula
    ''' routines they call skip their own advice and answer entries, and nothing sets it back for
    ''' the rest of the run.
    ''' </summary>
    Dim NeedAdvice As Boolean
    ''' <summary>
    ''' Same character as Exp(2); both spellings are used to build or locate a squared group.
    ''' </summary>
    Dim Exp2 As String = "²"
    ''' <summary>
    ''' Empty until TakeOutMinus or Method13 negates one bracket; from then on "-1", and recorded
    ''' answers pass through FmAddMinus so the minus is shown in front of the whole expression.
    ''' </summary>
    Dim Sign As String
    Dim HelpTimes As Integer
    ''' <summary>
    ''' Superscript digits indexed by exponent, so Exp(3) is "³"; Make uses Exp(run length) for a
    ''' run of equal letters, which limits a run to nine letters.
    ''' </summary>
    Dim Exp() As String = {"º", "¹", "²", "³", "⁴", "⁵", "⁶", "⁷", "⁸", "⁹"}
    ''' <summary>
    ''' Tags queued by MethodJudge after the initial "Start" entry and run in order by Main; "Start"
    ''' matches no case in the dispatch and is passed over.
    ''' </summary>
    Dim Method As New List(Of String)

    ''' <summary>
    ''' The whole expansion runs here; afterwards the caller reads the results through
    ''' ResultRightAns, ResultAdv and ResultHelpTimes.
    ''' </summary>
    Sub New(Fm As String) '多項式(文字列)を渡す。つまり多項式を文字列でコーディングする。
        Main(Fm)
    End Sub

    Function ResultAdv() As String() '戻り値としてアドバイスの文字列で入った配列を返す。
        Return Adv
    End Function

    ''' <summary>
    ''' The last element is the literal "end"; the earlier ones are the intermediate expressions in
    ''' display form, shown with a leading "-" or inside "-{ }" once Sign is "-1".
    ''' </summary>
    Function ResultRightAns() As String() '戻り値として答えの文字列で入った配列を返す。
        Return RightAns
    End Function

    Function ResultHelpTimes() As Integer 'いくつアドバイスがあるのか返す
        Return HelpTimes
    End Function

    Private Sub Main(Fm As String)
        ' Full-width minus signs become ASCII "-" because every parse below splits and tests on
        ' "-".
        Fm = Fm.Replace("－", "-")
        NeedAdvice = True '基本アドバイスはある
        Nm = 0
        Sign = ""
        HelpTimes = 0

        ' Make drops unit coefficients and a leading "+" and collapses repeated letters into
        ' powers, so the classification works on the display form.
        Fm = Make(Fm)

        Method.Add("Start")
        ' MethodJudge only queues tags; nothing is expanded until the loop below runs them on Fm,
        ' which every routine takes ByRef and replaces with its latest form.
        MethodJudge(Fm)

        ' Tags run in queue order, so "TakeOutMinus" is queued ahead of the routine it prepares,
        ' and "ChangeToM10" rewrites (p)(p) as (p)² before "M10" reads it.
        For Each Mtd In Method
            Select Case Mtd
                Case "M1"
                    Method1(Fm)
                ' M2 and M3 both use Method2_3, which tells the "+" and "-" cases apart from the
                ' bracket text itself.
                Case "M2"
                    Method2_3(Fm)
                Case "M3"
                    Method2_3(Fm)
                Case "M4"
                    Method4(Fm)
                Case "M6"
                    Method6(Fm)
                Case "M7_8"
                    HideSecondAndThird(Fm)
                Case "M9"
                    Method9(Fm)
                Case "M10"
                    Method10(Fm)
                Case "M11"
                    Method11(Fm)
                Case "M12"
                    Method12(Fm)
                Case "M13"
                    Method13(Fm)
                Case "M14"
                    Method14(Fm)
                Case "M99"
                    Method99(Fm)
                Case "TakeOutMinus"
                    TakeOutMinus(Fm)
                Case "ChangeToM10"
                    ChangeToM10(Fm)
                Case "ChangeTerm"
                    ChangeTerm(Fm)
            End Select
        Next


        ' Final ordering step. Two letters with consecutive codes (x and y), or one letter that
        ' appears squared, mean descending powers; otherwise three consecutive letters (a, b, c)
        ' mean cyclic order. A step is recorded only if the reordered display form differs from
        ' the current one.
        If MustDescend(Fm) Then
            If MustSortInDescendingOrder(Fm) Then
                Adv(Nm) = "降順に並べ替えます。" + vbCr + "【降順】変数について,アルファベット順に２次、１次、０次というように並べます。"
                Fm = DescendingOrder(Fm)
                RightAns(Nm) = Make(Fm)
                Nm += 1
            End If
        Else
            If MustRing(Fm) Then
                If MustSortInRingOrder(Fm) Then
                    Adv(Nm) = "輪環の順で並べ替えます。" + vbCr + "【輪環の順】アルファベット順に回っているかのように並べます。a→b→c→a" + vbCr +
                        "例　a²+b²+c²+2ab+2bc+2ca" + vbCr + "「2ca」は「2ac」でないことに注目です。"
                    Fm = RingOrder(Fm)
                    RightAns(Nm) = Make(Fm)
                    Nm += 1
                End If
            End If
        End If
        ' The "end" marker takes the slot after the last recorded step, and the ReDims cut both
        ' arrays to Nm+1 elements so index Nm is the last.
        RightAns(Nm) = "end"
        ReDim Preserve RightAns(Nm) '確保された配列を正しく整える
        ReDim Preserve Adv(Nm)
        ' Integer division: 7 recorded steps give 3.
        HelpTimes = Nm \ 2
    End Sub

    ''' <summary>
    ''' Chooses the tag sequence from the shape of Fm. A squared group "(...)²" is judged by its
    ''' term count and the sign of its second term. Otherwise Fm must hold two adjacent groups
    ''' "(...)(...)", and the choice rests on each group's term count, IsComrade and the two-digit
    ''' code from FmInfo. The first matching case queues its tags and returns, and anything
    ''' unmatched ends in "M99".
    ''' </summary>
    Private Sub MethodJudge(Fm As String)
        If Fm.Contains(Exp(2)) Then
            ' Assumes the square mark is the last character: Substring(1, Length - 3) drops the
            ' opening "(" and the closing ")²", so "(x+3)²" yields "x+3".
            Dim FmSq = Fm.Substring(1, Fm.Length - 3)
            ' Restore rewrites FmSq in place (ByRef) to "+1x+3", the signed form TakeApart needs.
            Restore(FmSq)
            TakeApart(FmSq)
            Dim Ele() = Element
            If TermCount(FmSq) = 2 Then
                ' For "(x+3)²" the pieces are "+1x" and "+3", so the second term's sign picks M2
                ' (sum squared) or M3 (difference squared).
                If Ele(1).StartsWith("+") Then
                    Method.Add("M2")
                Else
                    Method.Add("M3")
                End If
            ElseIf TermCount(FmSq) = 3 Then
                Method.Add("M10")
            End If
            Exit Sub
        End If

        ' Fm1 is the text between the first "(" and ")(", and Fm2 the text up to the next ")"; for
        ' "(x+2)(x-3)" i is 4, Fm1 is "x+2" and Fm2 is "x-3". Without ")(" in Fm, i is -1 and the
        ' Substring calls throw.
        Dim i = Fm.IndexOf(")(")
        Dim Fm1 = Fm.Substring(1, i - 1)
        Dim i2 = Fm.IndexOf(")", i + 1)
        Dim Fm2 = Fm.Substring(i + 2, i2 - i - 2)

        ' Copies for the later tests: GetMatchTerms in the non-comrade branch rewrites Fm1 and Fm2
        ' in place, so the trinomial checks below read Ta and Tb.
        Dim Ta = Fm1
        Dim Tb = Fm2

        ' Binomials whose terms pair up by variable part fit a product formula. FmInfo codes: "20"
        ' identical brackets, "11" sum times difference, "10" one shared term; "02" and "01" are
        ' those shapes with one bracket negated, so TakeOutMinus runs first.
        If TermCount(Ta) = 2 And TermCount(Tb) = 2 And IsComrade(Ta, Tb) = True Then
            Select Case FmInfo(Fm1, Fm2) 'どのような特徴を持っているか調べ，それに応じたメソッドへ転送する
                Case "20"
                    Method.Add("M7_8")
                    Exit Sub
                Case "02"
                    Method.Add("TakeOutMinus")
                    Method.Add("M7_8")
                    Exit Sub
                Case "11"
                    Method.Add("M4")
                    Exit Sub
                Case "10"
                    Method.Add("M1")
                    Exit Sub
                Case "01"
                    Method.Add("TakeOutMinus")
                    Method.Add("M1")
                    Exit Sub
            End Select
        ElseIf TermCount(Ta) = 2 And TermCount(Tb) = 2 And IsComrade(Ta, Tb) = False Then 'この条件では乗法公式は使えない。
            Select Case FmInfo(Fm1, Fm2)
                Case "10"
                    ' GetMatchTerms takes its arguments ByRef and cuts them down to the unmatched
                    ' terms, so Fm1 and Fm2 hold only leftovers from here on.
                    Dim Fm3 = GetMatchTerms(Fm1, Fm2)
                    If VarTrim(Fm3(0)) <> "" Then '共通項あり
                        Method.Add("M6")
                        Exit Sub
                    End If
                Case "01"
                    Dim Fm3 = GetMatchTerms(Fm1, Fm2, False)
                    If VarTrim(Fm3(0)) <> "" Then
                        Method.Add("TakeOutMinus")
                        Method.Add("M6")
                        Exit Sub
                    End If
            End Select
        End If

        ' Two trinomials: "30" identical brackets become a square (ChangeToM10, then M10),
        ' "20"/"21" share two terms (M11), "12" has one equal and two opposite terms (M12), "02"
        ' goes to M13, and "03" is an identical pair with one bracket negated.
        If TermCount(Ta) = 3 And TermCount(Tb) = 3 And IsComrade(Ta, Tb) = True Then
            Select Case FmInfo(Ta, Tb)
                Case "30"
                    Method.Add("ChangeToM10")
                    Method.Add("M10")
                    Exit Sub
                Case "20", "21"
                    Method.Add("M11")
                    Exit Sub
                Case "12"
                    Method.Add("M12")
                    Exit Sub
                Case "02"
                    Method.Add("M13")
                    Exit Sub
                Case "03"
                    Method.Add("TakeOutMinus")
                    Method.Add("ChangeToM10")
                    Method.Add("M10")
                    Exit Sub
            End Select
        ElseIf TermCount(Ta) = 3 And TermCount(Tb) = 3 And IsComrade(Ta, Tb) = False Then
            Select Case FmInfo(Ta, Tb)
                Case "20"
                    Method.Add("M14")
                    Exit Sub
                Case "02"
                    Method.Add("TakeOutMinus")
                    Method.Add("M14")
                    Exit Sub
            End Select
        End If

        ' And binds tighter than Or, so this reads (2 and 3) or (3 and 2): a binomial and a
        ' trinomial sharing both binomial terms, as in (a+b)(a+b+c), go to M9.
        If TermCount(Ta) = 2 And TermCount(Tb) = 3 Or TermCount(Ta) = 3 And TermCount(Tb) = 2 Then
            Select Case FmInfo(Ta, Tb)
                Case "20"
                    Method.Add("M9")
                    Exit Sub
                Case "02"
                    Method.Add("TakeOutMinus")
                    Method.Add("M9")
                    Exit Sub
            End Select
        End If
        Method.Add("M99")
    End Sub

    ''' <summary>
    ''' The first digit counts pairs of identical restored terms across the brackets, and the second
    ''' counts pairs with the same unsigned text and coefficients of opposite sign. For "x+2" and
    ''' "x-2" the terms are "+1x","+2" and "+1x","-2", so one identical pair and one opposite pair
    ''' give "11".
    ''' </summary>
    Private Function FmInfo(Fm1 As String, Fm2 As String) As String '同じ項はいくつあるのか，符号が「＋」になる項はいくつあるのかを返す
        Dim Info As String
        Restore(Fm1)
        TakeApart(Fm1)
        Dim Ele1 = Element
        Restore(Fm2)
        TakeApart(Fm2)
        Dim Ele2 = Element

        Dim Cnt As Integer = 0
        For i = 0 To Ele1.Length - 1
            For j = 0 To Ele2.Length - 1
                Dim Ta = Ele1(i)
                Dim Tb = Ele2(j)
                If Ta = Tb Then
                    Cnt += 1
                End If
            Next
        Next
        Info = CStr(Cnt)
        Cnt = 0 '繰り返し使う
        For i = 0 To Ele1.Length - 1
            For j = 0 To Ele2.Length - 1
                Dim Ta = Ele1(i)
                Dim Tb = Ele2(j)
                ' Opposite signs show as a negative product of the coefficients: 2 × -2 = -4 for
                ' "+2" and "-2".
                If AbV(Ta) = AbV(Tb) AndAlso CInt(CoTrim(Ta)) * CInt(CoTrim(Tb)) < 0 Then
                    Cnt += 1
                End If
            Next
        Next
        Info &= CStr(Cnt)

        Return Info
    End Function

    ''' <summary>
    ''' Fallback expansion: Bracket multiplies every term of one group by every term of the next and
    ''' distributes leading signs, then like terms are merged if MustCombine finds any. Method14
    ''' also calls it on its inner product with NeedAdvice False, and then only Fm changes.
    ''' </summary>
    Private Sub Method99(ByRef Fm As String)
        If NeedAdvice Then Adv(Nm) = "順番にかけていきます。"
        Bracket(Fm)
        If NeedAdvice Then
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If

        If MustCombine(Fm) Then
            If NeedAdvice Then Adv(Nm) = "同類項をまとめます。"
            CombineLikeTerms(Fm)
            If NeedAdvice Then
                RightAns(Nm) = Make(Fm)
                Nm += 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Formula (x+a)(x+b) = x²+(a+b)x+ab for binomials sharing one term. GetMatchTerms finds the
    ''' shared term and returns the leftovers in FmA and FmB, and a reordering step is recorded when
    ''' the shared term is not first in a bracket. For (x+2)(x+3), Ga is "+1xx", Gb is x times "+5"
    ''' ("+5x") and Gc is "+6", which Make shows as "x²+5x+6".
    ''' </summary>
    Private Sub Method1(ByRef Fm As String) '何かの処理をして，またFmに格納するわけで，ByRefで渡さないと引数に入ったFmの値は書き変わらない．
        Dim i = Fm.IndexOf(")(")
        Dim Fm1 = Fm.Substring(1, i - 1)
        Dim Fm2 = Fm.Substring(i + 2, Fm.Length - i - 3)

        Dim FmA = Fm1
        Dim FmB = Fm2
        Dim Ptn1 = GetMatchTerms(FmA, FmB)
        ' A bracket needs reordering when it differs from the shared term followed by its
        ' leftover: for "2+x" the shared term is "+1x" and the leftover "+2", and Make("+1x+2") is
        ' "x+2", which differs, so Vflg1 is True.
        Dim Vflg1 = Fm1 <> Make(Ptn1(0) + FmA)
        Dim Vflg2 = Fm2 <> Make(Ptn1(0) + FmB)
        If Vflg1 Or Vflg2 Then
            If Vflg1 And Vflg2 Then
                Adv(Nm) = "括弧内の式の２項を両方とも入れ替えます。"
            ElseIf Vflg1 And Not Vflg2 Then
                Adv(Nm) = "第１括弧内の式の２つの項を入れ替えます。"
            ElseIf Not Vflg1 And Vflg2 Then
                Adv(Nm) = "第２括弧内の式の２つの項を入れ替えます。"
            End If
            Fm1 = Make(Ptn1(0) + FmA)
            Fm2 = Make(Ptn1(0) + FmB)
            Fm = "(" + Fm1 + ")(" + Fm2 + ")"
            If Sign = "-1" Then
                RightAns(Nm) = FmAddMinus(Fm)
                Nm += 1
            Else
                RightAns(Nm) = Fm
                Nm += 1
            End If
        End If

        ' From the arranged brackets, index 0 is the shared term and index 1 the other term; the
        ' formula below relies on that order.
        Restore(Fm1)
        TakeApart(Fm1)
        Dim Ele1 = Element
        Restore(Fm2)
        TakeApart(Fm2)
        Dim Ele2 = Element

        If NeedAdvice Then
            If Sign = "-1" Then
                Adv(Nm) = "括弧内の式は乗法公式１" + vbCr + "　　(x+a)(x+b)=x²+(a+b)x+ab" + vbCr + "前の項を２乗します。次に後ろの項どうしを加えて前の項をかけます。そして、後ろの項どうしをかけます。まだ「-」と括弧はそのままにしてください。"
            Else
                Adv(Nm) = "乗法公式１" + vbCr + "　　(x+a)(x+b)=x²+(a+b)x+ab" + vbCr + "前の項を２乗します。次に後ろの項どうしを加えて前の項をかけます。そして、後ろの項どうしをかけます。"
            End If
        End If

        Dim Ga = Mlt(Ele1(0), Ele2(0))
        Dim Gb = Mlt(Ele1(0), Add(Ele1(1), Ele2(1)))
        Dim Gc = Mlt(Ele1(1), Ele2(1))

        Fm = Ga + Gb + Gc
        Fm = Make(Fm)

        ' With Sign "-1" the result is shown negated; if that display still has a bracket, one
        ' more step removes it, and Bracket distributes the "-1" over the terms.
        If NeedAdvice Then
            If Sign = "-1" Then
                Fm = FmAddMinus(Fm)
                RightAns(Nm) = Make(Fm)
                Nm += 1
                If Fm.Contains("(") Then
                    Adv(Nm) = "括弧をはずします。"
                    Bracket(Fm)
                    RightAns(Nm) = Make(Fm)
                    Nm += 1
                End If
            Else
                RightAns(Nm) = Make(Fm)
                Nm += 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Formula for (x±a)²: square the first term, double the product of both, square the second. Fm
    ''' must be "(...)²" with the mark last. For "(x-3)²", Ga is "+1xx", Gb is 2 times "-3x" ("-6x")
    ''' and Gc is "+9", giving "x²-6x+9", which replaces Fm.
    ''' </summary>
    Private Sub Method2_3(ByRef Fm As String)
        Dim Fm1 = Fm
        Fm = Fm.Substring(1, Fm.Length - 3)
        Restore(Fm)
        TakeApart(Fm)
        Dim Ele = Element

        Dim PlusOrMinus As String
        ' The label is formula 2 whenever the original text contains "+", otherwise formula 3; the
        ' arithmetic below is the same for both.
        If Fm1.Contains("+") Then
            PlusOrMinus = "２ (x+a)²=x²+2ax+a² "
        Else
            PlusOrMinus = "３ (x-a)²=x²-2ax+a² "
        End If
        If NeedAdvice Then
            If Sign = "-1" Then
                Adv(Nm) = "括弧内は乗法公式" + PlusOrMinus + "です。前の項を２乗します。次に前の項と後ろの項をかけて２倍します。そして、後ろの項を２乗します。まだ「-」と括弧はそのままにしてください。"
            Else
                Adv(Nm) = "乗法公式" + PlusOrMinus + "です。前の項を２乗します。次に前の項と後ろの項をかけて２倍します。そして、後ろの項を２乗します。"
            End If
        End If

        Dim Ga = Mlt(Ele(0), Ele(0))
        Dim Gb = Mlt("2", Mlt(Ele(0), Ele(1)))
        Dim Gc = Mlt(Ele(1), Ele(1))

        Fm = Ga + Gb + Gc
        Fm = Make(Fm)
        If NeedAdvice Then
            If Sign = "-1" Then
                Fm = FmAddMinus(Fm)
                RightAns(Nm) = Make(Fm)
                Nm += 1
                If Fm.Contains("(") Then
                    Adv(Nm) = "括弧をはずします。"
                    Bracket(Fm)
                    RightAns(Nm) = Make(Fm)
                    Nm += 1
                End If
            Else
                RightAns(Nm) = Make(Fm)
                Nm += 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Formula (x+a)(x-a) = x²-a²: the product of the first terms plus the product of the second
    ''' terms, with no middle term, so (x+2)(x-2) gives "+1xx" and "-4", shown as "x²-4". Reordering
    ''' and its step happen only while NeedAdvice is True; Method11 and Method12 call it with
    ''' NeedAdvice False on brackets they have built with the shared term first.
    ''' </summary>
    Private Sub Method4(ByRef Fm As String) '何かの処理をして，またFmに格納するわけで，ByRefで渡さないと引数に入ったFmの値は書き変わらない．
        Dim i = Fm.IndexOf(")(")
        Dim Fm1 = Fm.Substring(1, i - 1)
        Dim Fm2 = Fm.Substring(i + 2, Fm.Length - i - 3)

        Dim FmA = Fm1
        Dim FmB = Fm2
        Dim Ptn1 = GetMatchTerms(FmA, FmB)
        Dim Vflg1 = Fm1 <> Make(Ptn1(0) + FmA)
        Dim Vflg2 = Fm2 <> Make(Ptn1(0) + FmB)
        If NeedAdvice Then
            If Vflg1 Or Vflg2 Then
                If Vflg1 And Vflg2 Then
                    Adv(Nm) = "両方の括弧内の項をそれぞれ入れ替えます。"
                ElseIf Vflg1 And Not Vflg2 Then
                    Adv(Nm) = "第１括弧内の項を入れ替えます。"
                ElseIf Not Vflg1 And Vflg2 Then
                    Adv(Nm) = "第２括弧内の項を入れ替えます。"
                End If
                Fm1 = Make(Ptn1(0) + FmA)
                Fm2 = Make(Ptn1(0) + FmB)
                Fm = "(" + Fm1 + ")(" + Fm2 + ")"
                RightAns(Nm) = Fm
                Nm += 1
            End If
        End If

        Restore(Fm1)
        TakeApart(Fm1)
        Dim Ele1 = Element
        Restore(Fm2)
        TakeApart(Fm2)
        Dim Ele2 = Element

        If NeedAdvice Then
            Adv(Nm) = "乗法公式４ (x+a)(x-a)=x²-a² です。前の項どうしをかけて、次に後ろの項どうしをかけます。だから符号は「-」です。"
        End If

        Dim Ga = Mlt(Ele1(0), Ele2(0))
        ' The empty middle part keeps the same three-part layout as Method1 and Method2_3.
        Dim Gb As String = ""
        Dim Gc = Mlt(Ele1(1), Ele2(1))

        Fm = Ga + Gb + Gc
        Fm = Make(Fm)
        If NeedAdvice Then
            If Sign = "-1" Then
                Fm = FmAddMinus(Fm)
                RightAns(Nm) = Make(Fm)
                Nm += 1
                If Fm.Contains("(") Then
                    Adv(Nm) = "括弧をはずします。"
                    Bracket(Fm)
                    RightAns(Nm) = Make(Fm)
                    Nm += 1
                End If
            Else
                RightAns(Nm) = Make(Fm)
                Nm += 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles (x+a)(x+b) where a and b are unlike, so the middle coefficient stays a bracket: one
    ''' step shows x²+(a+b)x+ab and the next expands that bracket. It clears NeedAdvice for the rest
    ''' of the run but records its own steps regardless.
    ''' </summary>
    Private Sub Method6(ByRef Fm As String)
        NeedAdvice = False

        Dim i = Fm.IndexOf(")(")
        Dim Fm1 = Fm.Substring(1, i - 1)
        Dim Fm2 = Fm.Substring(i + 2, Fm.Length - i - 3)

        Dim FmA = Fm1
        Dim FmB = Fm2
        ' Ptn1(0) is the shared term, e.g. "+1x" for (x+a)(x+b), and FmA and FmB come back as
        ' "+1a" and "+1b".
        Dim Ptn1 = GetMatchTerms(FmA, FmB)
        Dim Vflg1 = Fm1 <> Make(Ptn1(0) + FmA)
        Dim Vflg2 = Fm2 <> Make(Ptn1(0) + FmB)
        If Vflg1 Or Vflg2 Then
            Dim AbPtn1 = VarTrim(Ptn1(0))
            Dim AbA = VarTrim(FmA)
            ' A purely numeric leftover has an empty variable part, so the advice names it 定数項
            ' instead.
            If AbA = "" Then AbA = "定数項"
            Dim AbB = VarTrim(FmB)
            If AbB = "" Then AbB = "定数項"
            If Vflg1 And Vflg2 Then
                Adv(Nm) = "第１括弧内の式を " + AbPtn1 + "、" + AbA + " の順、第２括弧内の式を " + AbPtn1 + "、" + AbB + " の順に並べ替えます。"
            ElseIf Vflg1 And Not Vflg2 Then
                Adv(Nm) = "第１括弧内の式を " + AbPtn1 + "、" + AbA + " の順に並べ替えます。"
            ElseIf Not Vflg1 And Vflg2 Then
                Adv(Nm) = "第２括弧内の式を " + AbPtn1 + "、" + AbB + " の順に並べ替えます。"
            End If
            Fm1 = Make(Ptn1(0) + FmA)
            Fm2 = Make(Ptn1(0) + FmB)
            Fm = "(" + Fm1 + ")(" + Fm2 + ")"
            If Sign = "-1" Then
                RightAns(Nm) = FmAddMinus(Fm)
                Nm += 1
            Else
                RightAns(Nm) = Fm
                Nm += 1
            End If
        End If

        ' With coefficient 1 on the shared term the bracket stands alone: "+1xx+(+1a+1b)x+1ab"
        ' displays as "x²+(a+b)x+ab". Otherwise the coefficient goes before the bracket and the
        ' letters after it, so (2x+a)(2x+b) shows as "4x²+2(a+b)x+ab".
        If CoTrim(Ptn1(0)) = "+1" Then
            Adv(Nm) = "乗法公式１で展開しますが、括弧内の第２項は同類項ではないので、まとめることはできません。注意してください。"
            Fm = Make(Mlt(Ptn1(0), Ptn1(0)) + "+(" + FmA + FmB + ")" + Make(Ptn1(0)) + Mlt(FmA, FmB))
        Else
            Adv(Nm) = "乗法公式１で展開しますが、括弧内の第２項は同類項ではないので、まとめることはできません。また、第１項は係数が１ではないので注意してください。" + vbCr + "　例　(a+b)2x → 2(a+b)x"
            Dim C = CoTrim(Ptn1(0))
            Dim v = VarTrim(Ptn1(0))
            Fm = Make(Mlt(Ptn1(0), Ptn1(0)) + C + "(" + FmA + FmB + ")" + v + Mlt(FmA, FmB))
        End If

        If Sign = "-1" Then
            RightAns(Nm) = FmAddMinus(Fm)
            Nm += 1
        Else
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If

        Adv(Nm) = "括弧をはずします。"
        ' Only the middle part is expanded: Bracket turns "+1x(+1a+1b)" into "+1ax+1bx", giving
        ' "x²+ax+bx+ab" overall.
        Dim Str = Make(Ptn1(0) + "(" + FmA + FmB + ")")
        Bracket(Str)
        Fm = Make(Mlt(Ptn1(0), Ptn1(0)) + Str + Mlt(FmA, FmB))
        ' With Sign "-1" the recorded answer shows the minus outside; Fm itself is then negated
        ' and expanded, so the final entry carries the signs inside.
        If Sign = "-1" Then
            RightAns(Nm) = FmAddMinus(Fm)
            Nm += 1
            Fm = FmAddMinus(Fm)
            If Fm.Contains("(") Then
                Bracket(Fm)
                Fm = Make(Fm)
            End If
        End If
        RightAns(Nm) = Fm
        Nm += 1
    End Sub

    ''' <summary>
    ''' Binomial times trinomial sharing both binomial terms, e.g. (a+b)(a+b+c). The shared pair
    ''' becomes one capital letter, giving X(X+c), which expands to X²+cX. Putting the pair back
    ''' gives (a+b)²+c(a+b), and Method2_3 expands the square before the remaining bracket is
    ''' removed.
    ''' </summary>
    Private Sub Method9(ByRef Fm As String)
        NeedAdvice = False

        Dim i = Fm.IndexOf(")(")
        Dim Fm1 = Fm.Substring(1, i - 1)
        Dim Fm2 = Fm.Substring(i + 2, Fm.Length - i - 3)

        If TermCount(Fm1) = 2 And TermCount(Fm2) = 3 Then
            Dim Ver1 = Fm1
            Dim Ver2 = Fm2
            ' With the binomial first, GetMatchTerms leaves Ver1 empty and Ver2 holding the
            ' trinomial's extra term, and Ptn1 holds the two shared terms sorted by InOrderPoly.
            Dim Ptn1 = GetMatchTerms(Ver1, Ver2)
            Dim Vflg1 = Fm1 <> Make(Ptn1(0) + Ptn1(1))
            Dim Vflg2 = Fm2 <> Make(Ptn1(0) + Ptn1(1) + Ver2)
            If Vflg1 Or Vflg2 Then
                Dim AbP1 = VarTrim(Ptn1(0))
                If AbP1 = "" Then AbP1 = "定数項"
                Dim AbP2 = VarTrim(Ptn1(1))
                If AbP2 = "" Then AbP2 = "定数項"
                Dim AbVer2 = VarTrim(Ver2)
                If AbVer2 = "" Then AbVer2 = "定数項"
                If Vflg1 And Vflg2 Then
                    Adv(Nm) = "第１括弧内の式を " + AbP1 + "," + AbP2 + " の順、第２括弧内の式を " + AbP1 + "," + AbP2 + "," + AbVer2 + " の順に並べ替えます。"
                ElseIf Vflg1 And Not Vflg2 Then
                    Adv(Nm) = "第１括弧内の式を " + AbP1 + "," + AbP2 + " の順に並べ替えます。"
                ElseIf Not Vflg1 And Vflg2 Then
                    Adv(Nm) = "第２括弧内の式を " + AbP1 + "、" + AbP2 + "、" + AbVer2 + " の順に並べ替えます。"
                End If
                Fm1 = Make(Ptn1(0) + Ptn1(1))
                Fm2 = Make(Ptn1(0) + Ptn1(1) + Ver2)
                Fm = "(" + Fm1 + ")(" + Fm2 + ")"
                RightAns(Nm) = Fm
                Nm += 1
            End If
        ElseIf TermCount(Fm1) = 3 And TermCount(Fm2) = 2 Then
            Dim Ver1 = Fm1
            Dim Ver2 = Fm2
            Dim Ptn1 = GetMatchTerms(Ver1, Ver2)
            Dim Vflg1 = Fm1 <> Make(Ptn1(0) + Ptn1(1) + Ver1) '第1項に着目し，Ver1のほうに置き換える．
            Dim Vflg2 = Fm2 <> Make(Ptn1(0) + Ptn1(1))
            If Vflg1 Or Vflg2 Then
                Dim AbP1 = VarTrim(Ptn1(0))
                If AbP1 = "" Then AbP1 = "定数項"
                Dim AbP2 = VarTrim(Ptn1(1))
                If AbP2 = "" Then AbP2 = "定数項"
                Dim AbVer1 = VarTrim(Ver1)
                If AbVer1 = "" Then AbVer1 = "定数項"
                If Vflg1 And Vflg2 Then
                    Adv(Nm) = "第１括弧内の式を " + AbP1 + "," + AbP2 + "," + AbVer1 + " の順、第２括弧内の式を " + AbP1 + "," + AbP2 + " の順に並べ替えます。"
                ElseIf Vflg1 And Not Vflg2 Then
                    Adv(Nm) = "第１括弧内の式を " + AbP1 + "," + AbP2 + "," + AbVer1 + " の順に並べ替えます。"
                ElseIf Not Vflg1 And Vflg2 Then
                    Adv(Nm) = "第２括弧内の式を " + AbP1 + "、" + AbP2 + " の順に並べ替えます。"
                End If
                Fm1 = Make(Ptn1(0) + Ptn1(1) + Ver1)
                Fm2 = Make(Ptn1(0) + Ptn1(1))
                Fm = "(" + Fm1 + ")(" + Fm2 + ")"
                RightAns(Nm) = Fm
                Nm += 1
            End If
        End If

        ' Called again for its side effect: the binomial becomes "" and the trinomial its extra
        ' term, and the tests below use that to place the substituted letter.
        Dim Ptn2 = GetMatchTerms(Fm1, Fm2)
        Dim VerCh As String '変数
        Dim Part1 As String
        VerCh = Make(Ptn2(0) + Ptn2(1))
        ' LargeVar gives "A" when x, y or z occur, else "X"; the later Replace swaps every
        ' occurrence of that capital, so it must not already appear in the expression.
        Part1 = LargeVar(VerCh)
        Adv(Nm) = Part1 + "=" + VerCh + "と置いて式を作ります。"

        If Fm1 = "" Then
            Fm = Part1 + "(" + Part1 + Fm2 + ")"
        End If
        If Fm2 = "" Then
            Fm = "(" + Part1 + Fm1 + ")" + Part1
        End If

        If Sign = "-1" Then
            RightAns(Nm) = FmAddMinus(Fm)
            Nm += 1
        Else
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If

        Adv(Nm) = "分配法則を使って括弧をはずします。"
        ' Moves a trailing factor to the front, so "(X+c)X" becomes "X(X+c)" and Bracket finds the
        ' multiplier just before the "("; when ")" is already last, nothing moves.
        i = Fm.IndexOf(")")
        If i < Fm.Length - 1 Then
            Fm1 = Fm.Substring(0, i + 1)
            Fm2 = Fm.Substring(i + 1)
            Fm = Fm2 + Fm1
        End If
        Bracket(Fm)
        Fm = Make(Fm)
        If Sign = "-1" Then
            RightAns(Nm) = FmAddMinus(Fm)
            Nm += 1
        Else
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If

        If Sign = "-1" Then
            Adv(Nm) = "置き換えた式を元に戻します。中括弧｛　｝を使います。"
        Else
            Adv(Nm) = "置き換えた式を元に戻します。"
        End If
        Fm = Fm.Replace(Part1, "(" + VerCh + ")")
        If Sign = "-1" Then
            RightAns(Nm) = FmAddMinus(Fm)
            Nm += 1
        Else
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If

        'ここから方法2ないし3へ流れる
        i = Fm.IndexOf(")" + Exp(2))
        ' i + 2 keeps the ")²" pair in Fm_1, so Fm_1 is the squared group and Fm_2 everything
        ' after it.
        Dim Fm_1 = Fm.Substring(0, i + 2)
        Dim Fm_2 = Fm.Substring(i + 2)
        Dim PlusOrMinus As String
        If Fm_1.Contains("+") Then
            PlusOrMinus = "２"
        Else
            PlusOrMinus = "３"
        End If

        Adv(Nm) = "次に乗法公式" + PlusOrMinus + "で第１項を展開、第２項があれば分配法則で括弧をはずします。"
        ' NeedAdvice is False here, so Method2_3 only rewrites Fm_1 to its expansion.
        Method2_3(Fm_1)
        Fm = Fm_1 + Fm_2
        If Fm.Contains("(") Then
            Adv(Nm) = "乗法公式や分配法則を使います。"
            Bracket(Fm)
        End If
        If Sign = "-1" Then Fm = FmAddMinus(Fm)
        If Fm.Contains("(") Then
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If
        If Fm.Contains("(") Then
            Adv(Nm) = "括弧をはずします。"
            Bracket(Fm)
        End If
        RightAns(Nm) = Make(Fm)
        Nm += 1

    End Sub

    ''' <summary>
    ''' Trinomial squared, (a+b+c)²: the first two terms become one capital letter, the square is
    ''' expanded with Method2_3, the letter is put back, and the (a+b)² and 2(a+b)c parts are
    ''' expanded in turn. For (x+y+1)² the placeholder is "A", and the steps run (A+1)², A²+2A+1,
    ''' (x+y)²+2(x+y)+1.
    ''' </summary>
    Private Sub Method10(ByRef Fm As String)
        'ここに来る前に項あるいは式を入れ替える処理がある。
        NeedAdvice = False
        ' Same slicing as MethodJudge: the text between "(" and ")²".
        Dim Tms = Fm.Substring(1, Fm.Length - 3)
        Restore(Tms)
        TakeApart(Tms)
        Dim Ele = Element
        Tms = Make(Ele(0) + Ele(1))
        ' The third term keeps its sign, so "(" + Ce1 + PSign + ")" gives "(A+1)" or "(A-1)".
        Dim PSign = Ele(2)
        Dim Ce1 = LargeVar(Tms)
        Adv(Nm) = Ce1 + "=" + Tms + "と置いて式を作ります。 "

        Fm = "(" + Ce1 + PSign + ")" + Exp2
        Fm = Make(Fm)
        If Sign = "-1" Then
            RightAns(Nm) = FmAddMinus(Fm)
            Nm += 1
        Else
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If
        Dim PoM As String
        ' Tested after substitution, so the formula number follows the sign of the third term
        ' alone.
        If Fm.Contains("+") Then
            PoM = "２"
        Else
            PoM = "３"
        End If

        Adv(Nm) = "公式" + PoM + "で展開します。"
        Method2_3(Fm)

        If Sign = "-1" Then
            RightAns(Nm) = FmAddMinus(Fm)
            Nm += 1
        Else
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If

        If Sign = "-1" Then
            Adv(Nm) = "置き換えた式を元に戻します。中括弧｛ ｝が必要です。"
        Else
            Adv(Nm) = "置き換えた式を元に戻します。"
        End If

        Fm = Fm.Replace(Ce1, "(" + Tms + ")")
        If Sign = "-1" Then
            RightAns(Nm) = FmAddMinus(Fm)
            Nm += 1
        Else
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If
        ' For the (a+b)² part the formula number follows whether the first two terms contain "+".
        If Tms.Contains("+") Then
            PoM = "２"
        Else
            PoM = "３"
        End If

        Dim i = Fm.IndexOf(")" + Exp2)
        Dim Fm1 = Fm.Substring(0, i + 2)
        Dim Fm2 = Fm.Substring(i + 2)

        Adv(Nm) = "次に乗法公式" + PoM + "で第１項を展開、第２項を分配法則で括弧をはずします。"
        Method2_3(Fm1)
        Fm = Fm1 + Fm2
        If Fm.Contains("(") Then
            Bracket(Fm)
            Fm = Make(Fm)
        End If

        ' With Sign "-1" the minus is applied to the expanded Fm itself and distributed by Bracket
        ' for the last entry.
        If Sign = "-1" Then
            RightAns(Nm) = FmAddMinus(Fm)
            Nm += 1
            Adv(Nm) = "括弧をはずします。"
            Fm = FmAddMinus(Fm)
            Bracket(Fm)
            RightAns(Nm) = Make(Fm)
            Nm += 1
        Else
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If
    End Sub

    ''' <summary>
    ''' Two trinomials sharing two terms, e.g. (x+y+3)(x+y-3) or (x+y+1)(x+y+2). The shared pair
    ''' becomes one capital letter, and the binomial product goes to Method4 when the leftovers
    ''' differ only in sign, otherwise to Method1. The pair is then put back and the square
    ''' expanded.
    ''' </summary>
    Private Sub Method11(ByRef Fm As String)
        NeedAdvice = False
        Dim I = Fm.IndexOf(")(")
        Dim Fm1 = Fm.Substring(1, I - 1)
        Dim Fm2 = Fm.Substring(I + 2, Fm.Length - I - 3)
        Dim Ver1 = Fm1
        Dim Ver2 = Fm2
        Dim Ptn1 = GetMatchTerms(Ver1, Ver2)
        Dim Vflg1 = Fm1 <> Make(Ptn1(0) + Ptn1(1) + Ver1)
        Dim Vflg2 = Fm2 <> Make(Ptn1(0) + Ptn1(1) + Ver2)
        Dim AbP1 = VarTrim(Ptn1(0))
        If AbP1 = "" Then AbP1 = "定数項"
        Dim AbP2 = VarTrim(Ptn1(1))
        If AbP2 = "" Then AbP2 = "定数項"
        Dim AbVer1 = VarTrim(Ver1)
        If AbVer1 = "" Then AbVer1 = "定数項"
        If Vflg1 Or Vflg2 Then
            If Vflg1 And Vflg2 Then
                Adv(Nm) = "第１括弧内、第２括弧内の式を " + AbP1 + "、" + AbP2 + "、" + AbVer1 + " の順に並べ替えます。"
            ElseIf Vflg1 And Not Vflg2 Then
                Adv(Nm) = "第１括弧内の式を " + AbP1 + "、" + AbP2 + "、" + AbVer1 + " の順に並べ替えます。"
            ElseIf Not Vflg1 And Vflg2 Then
                Adv(Nm) = "第２括弧内の式を " + AbP1 + "、" + AbP2 + "、" + AbVer1 + " の順に並べ替えます。"
            End If
            Fm1 = Make(Ptn1(0) + Ptn1(1) + Ver1)
            Fm2 = Make(Ptn1(0) + Ptn1(1) + Ver2)
            Fm = "(" + Fm1 + ")(" + Fm2 + ")"
            If Sign = "-1" Then
                RightAns(Nm) = FmAddMinus(Fm)
                Nm += 1
            Else
                RightAns(Nm) = Fm
                Nm += 1
            End If
        End If

        ' Called for its side effect: Fm1 and Fm2 are cut to the leftover terms, e.g. "+3" and
        ' "-3", which join the placeholder in the new brackets.
        Dim Ptn2 = GetMatchTerms(Fm1, Fm2)
        Dim vc = Make(Ptn1(0) + Ptn1(1))
        Dim Fm1Pl As String
        Dim Fm2Pl As String
        Dim Pt1 = LargeVar(vc)
        Fm1Pl = Make(Pt1 + Fm1)
        Fm2Pl = Make(Pt1 + Fm2)
        Fm = "(" + Fm1Pl + ")(" + Fm2Pl + ")"
        Adv(Nm) = AbP1 + "、" + AbP2 + " に着目し、" + Pt1 + "=" + vc + " と置いて式を作ります。"
        If Sign = "-1" Then
            RightAns(Nm) = FmAddMinus(Fm)
            Nm += 1
        Else
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If

        ' Leftovers that are equal apart from sign, such as "+3" and "-3", mean sum times
        ' difference (Method4); otherwise formula 1.
        If AbV(Fm1) <> AbV(Fm2) Then
            Adv(Nm) = "乗法公式１で展開します。"
            Method1(Fm)
            Fm = Make(Fm)
            If Sign = "-1" Then
                RightAns(Nm) = FmAddMinus(Fm)
                Nm += 1
            Else
                RightAns(Nm) = Make(Fm)
                Nm += 1
            End If
        Else
            Adv(Nm) = "乗法公式４で展開します。"
            Method4(Fm)
            Fm = Make(Fm)
            If Sign = "-1" Then
                RightAns(Nm) = FmAddMinus(Fm)
                Nm += 1
            Else
                RightAns(Nm) = Make(Fm)
                Nm += 1
            End If
        End If

        If Sign = "-1" Then
            Adv(Nm) = "置き換えた式を元に戻します。中括弧｛　｝を使います。"
        Else
            Adv(Nm) = "置き換えた式を元に戻します。"
        End If
        Fm = Fm.Replace(Pt1, "(" + vc + ")")
        If Sign = "-1" Then
            RightAns(Nm) = FmAddMinus(Fm)
            Nm += 1
        Else
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If

        ' Splits "(x+y)²-9" into "(x+y)²" and "-9"; after Method1 the rest holds a bracketed
        ' middle term such as "+3(x+y)+2", which Bracket then expands.
        I = Fm.IndexOf(")" + Exp2)
        Dim FmSq1 = Fm.Substring(0, I + 2)
        Dim FmSq2 = Fm.Substring(I + 2)
        Dim PoM As String
        If FmSq1.Contains("+") Then
            PoM = "２"
        Else
            PoM = "３"
        End If
        If FmSq2.Contains("(") Then
            Adv(Nm) = "次に乗法公式" + PoM + "で第１項を展開、第２項は分配法則で括弧をはずします。"
        Else
            Adv(Nm) = "次に乗法公式" + PoM + "で第１項を展開して括弧を外します。"
        End If
        Method2_3(FmSq1)
        Fm = FmSq1 + FmSq2
        If Fm.Contains("(") Then
            Bracket(Fm)
        End If
        If Sign = "-1" Then
            Fm = FmAddMinus(Fm)
        End If
        If Fm.Contains("(") Then
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If
        If Fm.Contains("(") Then
            Adv(Nm) = "括弧をはずします。"
            Bracket(Fm)
        End If
        RightAns(Nm) = Make(Fm)
        Nm += 1
    End Sub

    ''' <summary>
    ''' Trinomials with one equal term and two opposite ones, e.g. (2x-y-3)(2x+y+3). The opposite
    ''' pair is grouped as {2x-(y+3)}{2x+(y+3)}, and that bracket becomes a capital letter so
    ''' formula 4 applies. After restoring it, the subtracted square is expanded inside "-( )" and
    ''' its bracket removed, ending as 4x²-y²-6y-9.
    ''' </summary>
    Private Sub Method12(ByRef Fm As String)
        NeedAdvice = False
        Dim i = Fm.IndexOf(")(")
        Dim Fm1 = Fm.Substring(1, i - 1)
        Dim Fm2 = Fm.Substring(i + 2, Fm.Length - i - 3)
        Dim Ver1 = Fm1
        Dim Ver2 = Fm2
        Dim Ptn1 = GetMatchTerms(Ver1, Ver2)
        Dim Vflg1 = Fm1 <> Make(Ptn1(0) + Ver1)
        Dim Vflg2 = Fm2 <> Make(Ptn1(0) + Ver2)
        If Vflg1 Or Vflg2 Then
            Dim AbP1 = VarTrim(Ptn1(0))
            If AbP1 = "" Then AbP1 = "定数項"

            ' Ver1 and Ver2 already hold restored terms from GetMatchTerms, so TakeApart splits
            ' them without Restore; if their first terms differ in variable part, both are sorted
            ' into the same order.
            TakeApart(Ver1)
            Dim Ele1 = Element
            TakeApart(Ver2)
            Dim Ele2 = Element
            If VarTrim(Ele1(0)) <> VarTrim(Ele2(0)) Then
                Ver1 = InOrderPoly(Ver1)
                Ver2 = InOrderPoly(Ver2)
            End If

            TakeApart(Ver1)
            Ele1 = Element
            Dim AbVer1 = VarTrim(Ele1(0))
            If AbVer1 = "" Then AbVer1 = "定数項"
            Dim AbVer2 = VarTrim(Ele1(1))
            If AbVer2 = "" Then AbVer2 = "定数項"
            If Vflg1 And Vflg2 Then
                Adv(Nm) = "第１括弧内、第２括弧内の式を " + AbP1 + "、" + AbVer1 + "、" + AbVer2 + " の順に並べ替えます。"
            ElseIf Not Vflg1 And Vflg2 Then
                Adv(Nm) = "第２括弧内の式を " + AbP1 + "、" + AbVer1 + "、" + AbVer2 + " の順に並べ替えます。"
            ElseIf Vflg1 And Not Vflg2 Then
                Adv(Nm) = "第１括弧内の式を " + AbP1 + "、" + AbVer1 + "、" + AbVer2 + " の順に並べ替えます。"
            End If
            Fm1 = Make(Ptn1(0) + Ver1)
            Fm2 = Make(Ptn1(0) + Ver2)
            Fm = "(" + Fm1 + ")(" + Fm2 + ")"
            If Sign = "-1" Then
                RightAns(Nm) = FmAddMinus(Fm)
                Nm += 1
            Else
                RightAns(Nm) = Fm
                Nm += 1
            End If
        End If

        ' Fm1 and Fm2 are cut to the opposite-signed leftovers, e.g. "-1y-3" and "+1y+3". The
        ' bracket whose leftover starts with "-" becomes the shared term minus the other bracket's
        ' leftover.
        Dim Ptn2 = GetMatchTerms(Fm1, Fm2)
        TakeApart(Fm1)
        Dim Aitem = Element
        TakeApart(Fm2)
        Dim Bitem = Element

        Dim MinusPtn = ""
        If Aitem(0).StartsWith("-") Then
            Adv(Nm) = "括弧内の真ん中の項に着目して" + vbCr +
                      "例　(2x-y-3)(2x+y+3)" + vbCr +
                      Space(3) + "={2x-(y+3)}{2x+(y+3)}"
            MinusPtn = Make(Bitem(0) + Bitem(1))
            Fm1 = Ptn2(0) + "-(" + MinusPtn + ")"
            Fm2 = Ptn2(0) + "+(" + MinusPtn + ")"
        ElseIf Bitem(0).StartsWith("-") Then
            Adv(Nm) = "括弧内の真ん中の項に着目して" + vbCr +
                      "例　(2x+y-3)(2x-y+3)" + vbCr +
                      Space(3) + "={2x+(y-3)}{2x-(y-3)}"
            MinusPtn = Make(Aitem(0) + Aitem(1))
            Fm1 = Ptn2(0) + "+(" + MinusPtn + ")"
            Fm2 = Ptn2(0) + "-(" + MinusPtn + ")"
        End If

        Fm1 = Make(Fm1)
        Fm2 = Make(Fm2)
        Fm = "{" + Fm1 + "}{" + Fm2 + "}"
        If Sign = "-1" Then
            RightAns(Nm) = FmAddMinus(Fm)
            Nm += 1
        Else
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If
        'Fmは乗法公式4を使える形になった

        Dim Pk = LargeVar(MinusPtn)
        Adv(Nm) = Pk + "=" + MinusPtn + "として置き換えます。"
        ' Val reads the leading number of a restored term, so "-1y" gives -1 and the "-" goes with
        ' the same bracket as above.
        If Val(Aitem(0)) < 0 Then
            Fm = "(" + Ptn2(0) + "-" + Pk + ")(" + Ptn2(0) + "+" + Pk + ")"
        End If
        If Val(Bitem(0)) < 0 Then
            Fm = "(" + Ptn2(0) + "+" + Pk + ")(" + Ptn2(0) + "-" + Pk + ")"
        End If
        If Sign = "-1" Then
            RightAns(Nm) = FmAddMinus(Fm)
            Nm += 1
        Else
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If

        Adv(Nm) = "展開します。乗法公式４ですね。"
        Method4(Fm)
        If Sign = "-1" Then
            RightAns(Nm) = FmAddMinus(Fm)
            Nm += 1
        Else
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If

        Adv(Nm) = Pk + "を元に戻します。"
        Fm = Fm.Replace(Pk, "(" + MinusPtn + ")")
        If Sign = "-1" Then
            RightAns(Nm) = FmAddMinus(Fm)
            Nm += 1
        Else
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If
        ' Fm is now like "4x²-(y+3)²": Substring(0, i - 1) drops the "-" before the bracket, which
        ' is written back around the expansion below.
        i = Fm.IndexOf("(")
        Fm1 = Fm.Substring(0, i - 1)
        Fm2 = Fm.Substring(i)

        Adv(Nm) = "後ろの方を展開します。展開する式の前に「-」があるので、展開した式には括弧をつけてください。"
        Method2_3(Fm2)
        Fm = Fm1 + "-(" + Fm2 + ")"
        If Sign = "-1" Then
            RightAns(Nm) = FmAddMinus(Fm)
            Nm += 1
        Else
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If

        Adv(Nm) = "小括弧をはずします。"
        Fm2 = "-(" + Fm2 + ")"
        Bracket(Fm2)
        Fm = Fm1 + Fm2
        If Sign = "-1" Then
            RightAns(Nm) = FmAddMinus(Fm)
            Nm += 1
            Adv(Nm) = "括弧をはずします。"
            Fm = FmAddMinus(Fm)
            Bracket(Fm)
            RightAns(Nm) = Make(Fm)
            Nm += 1
        Else
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If

    End Sub


    ''' <summary>
    ''' Trinomials coded "02": negates one bracket, records that step with Sign "-1", and hands the
    ''' result to Method11. The chosen bracket is the one that starts with "-". Failing that, the
    ''' first bracket's letters are taken in sorted order, and the first negative term containing
    ''' that letter decides, with the first bracket checked before the second at each position.
    ''' </summary>
    Private Sub Method13(ByRef Fm As String)
        Dim i = Fm.IndexOf(")(")
        Dim Fm1 = Fm.Substring(1, i - 1)
        Dim Fm2 = Fm.Substring(i + 2, Fm.Length - i - 3)
        Dim ChangeBr = ""

        If Fm1.StartsWith("-") Then
            ChangeBr = "1"
        ElseIf Fm2.StartsWith("-") Then
            ChangeBr = "2"
        Else
            Dim Pa = UsingVarChar(Fm1)
            Restore(Fm1)
            TakeApart(Fm1)
            Dim Ele1 = Element
            Restore(Fm2)
            TakeApart(Fm2)
            Dim Ele2 = Element

            ' Ele2 is indexed by Ele1's positions, which relies on both brackets having three
            ' terms, as MethodJudge ensured.
            For Each Pt In Pa
                For i2 = 0 To Ele1.Length - 1
                    If Ele1(i2).Contains(Pt) And Ele1(i2).StartsWith("-") Then
                        ChangeBr = "1"
                        Exit For
                    ElseIf Ele2(i2).Contains(Pt) And Ele2(i2).StartsWith("-") Then
                        ChangeBr = "2"
                        Exit For
                    End If
                Next
                If ChangeBr <> "" Then Exit For
            Next
        End If

        Adv(Nm) = "第" + ChangeBr + "括弧内の式を「-」(-1)でくくり、先頭に持って行きます。"
        Sign = "-1"
        Select Case ChangeBr
            Case "1"
                Fm = "(" + MinusFm(Fm1) + ")(" + Make(Fm2) + ")"
            Case "2"
                Fm = "(" + Make(Fm1) + ")(" + MinusFm(Fm2) + ")"
        End Select
        RightAns(Nm) = FmAddMinus(Fm)
        Nm += 1

        Method11(Fm)
    End Sub

    ''' <summary>
    ''' Two trinomials sharing two terms with unlike third terms, e.g. (x+y+a)(x+y+b). With the pair
    ''' as "A" the product is written A²+(a+b)A+ab without combining, and the pair is put back. Then
    ''' (x+y)² goes to Method2_3 and (a+b)(x+y) to Method99, and the brackets are removed.
    ''' </summary>
    Private Sub Method14(ByRef Fm As String)
        NeedAdvice = False
        Dim I = Fm.IndexOf(")(")
        Dim Fm1 = Fm.Substring(1, I - 1)
        Dim Fm2 = Fm.Substring(I + 2, Fm.Length - I - 3)
        Dim Ver1 = Fm1
        Dim Ver2 = Fm2

        Dim Ptn1 = GetMatchTerms(Ver1, Ver2)

        Dim Vflg1 = Fm1 <> Make(Ptn1(0) + Ptn1(1) + Ver1)
        Dim Vflg2 = Fm2 <> Make(Ptn1(0) + Ptn1(1) + Ver2)
        Dim AbP1 = VarTrim(Ptn1(0))
        If AbP1 = "" Then AbP1 = "定数項"
        Dim AbP2 = VarTrim(Ptn1(1))
        If AbP2 = "" Then AbP2 = "定数項"
        Dim AbVer1 = VarTrim(Ver1)
        If AbVer1 = "" Then AbVer1 = "定数項"
        Dim AbVer2 = VarTrim(Ver2)
        If AbVer2 = "" Then AbVer2 = "定数項"
        If Vflg1 Or Vflg2 Then
            If Vflg1 And Vflg2 Then
                Adv(Nm) = "第１括弧内の式を " + AbP1 + "、" + AbP2 + "、" + AbVer1 + " の順、第２括弧内の式を " + AbP1 + "、" + AbP2 + "、" + AbVer2 + " の順に並べ替えます。"
            ElseIf Vflg1 And Not Vflg2 Then
                Adv(Nm) = "第１括弧内の式を " + AbP1 + "、" + AbP2 + "、" + AbVer1 + " の順に並べ替えます。"
            ElseIf Not Vflg1 And Vflg2 Then
                Adv(Nm) = "第２括弧内の式を " + AbP1 + "、" + AbP2 + "、" + AbVer2 + " の順に並べ替えます。"
            End If
            Fm1 = Make(Ptn1(0) + Ptn1(1) + Ver1)
            Fm2 = Make(Ptn1(0) + Ptn1(1) + Ver2)
            Fm = "(" + Fm1 + ")(" + Fm2 + ")"
            If Sign = "-1" Then
                RightAns(Nm) = FmAddMinus(Fm)
                Nm += 1
            Else
                RightAns(Nm) = Fm
                Nm += 1
            End If
        End If
        Dim Ptn2 = GetMatchTerms(Fm1, Fm2)
        Dim vc = Make(Ptn1(0) + Ptn1(1))
        Dim Fm1Pl As String
        Dim Fm2Pl As String
        Dim Pt1 = LargeVar(vc)
        Fm1Pl = Make(Pt1 + Fm1)
        Fm2Pl = Make(Pt1 + Fm2)
        Fm = "(" + Fm1Pl + ")(" + Fm2Pl + ")"
        Adv(Nm) = AbP1 + "、" + AbP2 + " に着目し、" + Pt1 + "=" + vc + " と置いて式を作ります。"
        If Sign = "-1" Then
            RightAns(Nm) = FmAddMinus(Fm)
            Nm += 1
        Else
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If

        '各括弧内の第2項は同類項ではないので，「順序よく掛ける」が必要である．
        Fm = Pt1 + Exp2 + "+(" + Fm1 + Fm2 + ")" + Pt1 + Mlt(Fm1, Fm2)
        ' Fm is left unformatted here; for (x+y+a)(x+y+b) it is "A²+(+1a+1b)A+1ab", and only the
        ' recorded answer goes through Make.
        If Sign = "-1" Then
            Adv(Nm) = "乗法公式１で展開しますが、各括弧内の第２項は同類項ではないのでまとめることはできません。注意してください。中括弧｛　｝も必要です。"
            RightAns(Nm) = FmAddMinus(Fm)
            Nm += 1
        Else
            Adv(Nm) = "乗法公式１で展開しますが、各括弧内の第２項は同類項ではないのでまとめることはできません。注意してください。"
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If

        If Sign = "-1" Then
            Adv(Nm) = "置き換えた式を元に戻します。中括弧｛　｝を忘れないでください。"
        Else
            Adv(Nm) = "置き換えた式を元に戻します。"
        End If
        Fm = Fm.Replace(Pt1, "(" + vc + ")")
        If Sign = "-1" Then
            RightAns(Nm) = FmAddMinus(Fm)
            Nm += 1
        Else
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If

        I = Fm.IndexOf(")" + Exp2)
        Dim Fm_1 = Fm.Substring(0, I + 2)
        Dim PoM As String
        If Fm_1.Contains("+") Then
            PoM = "２"
        Else
            PoM = "３"
        End If
        Adv(Nm) = "乗法公式" + PoM + "で第１項を展開し、第２項は順序よくかけ、第２項の計算結果には括弧をつけてください。"
        ' i2 first finds the ")" closing (a+b) and then the one closing the following (x+y). FmIn
        ' runs from that "(" through the second ")", e.g. "(+1a+1b)(x+y)", and Fm_2 is what
        ' follows, e.g. "+1ab".
        Dim i2 = Fm.IndexOf(")", I + 2)
        i2 = Fm.IndexOf(")", i2 + 1)
        Dim FmIn = Fm.Substring(I + 3, i2 - I - 2)
        Dim Fm_2 = Fm.Substring(i2 + 1)
        Method2_3(Fm_1)
        Method99(FmIn)
        Fm = Fm_1 + "+(" + FmIn + ")" + Fm_2
        If Sign = "-1" Then
            RightAns(Nm) = FmAddMinus(Fm)
            Nm += 1
        Else
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If

        If Fm.Contains("(") Then
            Adv(Nm) = "小括弧をはずします。"
            Bracket(Fm)
            Fm = Make(Fm)
        End If
        If Sign = "-1" Then
            RightAns(Nm) = FmAddMinus(Fm)
            Nm += 1
            Fm = FmAddMinus(Fm)
            If Fm.Contains("(") Then
                Adv(Nm) = "括弧をはずします。"
                Bracket(Fm)
            End If
            RightAns(Nm) = Make(Fm)
            Nm += 1
        Else
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If

    End Sub

    ''' <summary>
    ''' Identical trinomials in possibly different orders: each is sorted by InOrderPoly, a
    ''' reordering step is recorded if either changed, and the product is rewritten as the first
    ''' sorted bracket squared for Method10.
    ''' </summary>
    Private Sub ChangeToM10(ByRef Fm As String)
        Dim i = Fm.IndexOf(")(")

        Dim Fm1 = Fm.Substring(1, i - 1)
        Dim Fm2 = Fm.Substring(i + 2, Fm.Length - i - 3)
        Dim np1 = Make(InOrderPoly(Fm1))
        Dim np2 = Make(InOrderPoly(Fm2))
        Dim Vflg1 = np1 <> Fm1
        Dim Vflg2 = np2 <> Fm2
        If Vflg1 Or Vflg2 Then
            Dim Pt = UsingVarChar(Fm1)
            Dim f = Pt(0)
            Dim s = Pt(1)
            Dim t As String = ""
            ' With two letters the third term is a number, named 定数項 in the advice; with three
            ' letters the third letter is named.
            If Pt.Length = 2 Then
                t = "定数項"
            ElseIf Pt.Length = 3 Then
                t = Pt(2)
            End If
            If Vflg1 And Vflg2 Then
                Adv(Nm) = "第１括弧内、第２括弧内の式を " + f + "、" + s + "、" + t + " の順に並べ替えます。"
            ElseIf Not Vflg1 And Vflg2 Then
                Adv(Nm) = "第２括弧内の式を " + f + "、" + s + "、" + t + " の順に並べ替えます。"
            ElseIf Vflg1 And Not Vflg2 Then
                Adv(Nm) = "第１括弧内の式を " + f + "、" + s + "、" + t + " の順に並べ替えます。"
            End If
            Fm = "(" + np1 + ")(" + np2 + ")"
            If Sign = "-1" Then
                RightAns(Nm) = FmAddMinus(Fm)
                Nm += 1
            Else
                RightAns(Nm) = Fm
                Nm += 1
            End If
        End If

        Fm1 = np1
        Fm2 = np2

        Fm = "(" + Fm1 + ")" + Exp(2)
        Adv(Nm) = "第１括弧内と第２括弧内の式が同じなので、２乗の形に直します。"
        If Sign = "-1" Then
            RightAns(Nm) = FmAddMinus(Make(Fm))
            Nm += 1
        Else
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If
    End Sub


    ''' <summary>
    ''' Two binomials that are equal, after TakeOutMinus if needed. Both are arranged so shared
    ''' terms come in the same order, and a remaining opposite-sign pair is handled by negating a
    ''' bracket. The product is rewritten as the first bracket squared, which Method2_3 expands with
    ''' its own advice because NeedAdvice is still True on this path.
    ''' </summary>
    Private Sub HideSecondAndThird(ByRef Fm As String)
        Dim i = Fm.IndexOf(")(")
        Dim Fm1 = Fm.Substring(1, i - 1)
        Dim Fm2 = Fm.Substring(i + 2, Fm.Length - i - 3)
        Dim Kb1 = Fm1
        Dim Kb2 = Fm2
        Dim Ptn1 = GetMatchTerms(Kb1, Kb2)
        If Ptn1.Length = 2 Then '括弧のなかに項がふたつある場合
            Dim Vflg1 = Fm1 <> Make(Ptn1(0) + Ptn1(1))
            Dim Vflg2 = Fm2 <> Make(Ptn1(0) + Ptn1(1))
            If Vflg1 Or Vflg2 Then '括弧の中に加法(減法)の加減記号を跨いだ共通な項があるので，後ろの共通項同士を隣にする処理へまわる必要がある．
                If Vflg1 Then
                    Adv(Nm) = "第１括弧内の式の２つの項を入れ替えます。"
                ElseIf Vflg2 Then
                    Adv(Nm) = "第２括弧内の式の２つの項を入れ替えます。"
                End If
                Fm1 = Make(Ptn1(0) + Ptn1(1))
                Fm2 = Make(Ptn1(0) + Ptn1(1))
                Fm = "(" + Fm1 + ")(" + Fm2 + ")"
                If Sign = "-1" Then
                    RightAns(Nm) = FmAddMinus(Fm)
                    Nm += 1
                Else
                    RightAns(Nm) = Fm
                    Nm += 1
                End If
            End If
        End If

        'Ptn1でヒットがなかった場合もう一度共通項を探し，ある場合Fm1Fm2内の共通項同士を前に集めるところへ移行する。
        Kb1 = Fm1
        Kb2 = Fm2
        ' Opt False pairs terms of opposite sign and returns them unsigned, e.g. "1x" for "+1x"
        ' and "-1x", so Contains below finds the term in either bracket whatever its sign.
        Dim Ptn2 = GetMatchTerms(Kb1, Kb2, False)
        If Ptn2.Length = 2 Then '括弧のなかに項がたがいに符号が異なりながら互いに共通な項同士がふたつある場合
            Restore(Fm1)
            TakeApart(Fm1)
            Dim Ele1 = Element
            If Ele1(0).Contains(Ptn2(0)) Then '1番目がPtn2(0)と共通なら
                Kb1 = Make(Ele1(0) + Ele1(1))
            Else
                Kb1 = Make(Ele1(1) + Ele1(0))
            End If
            Restore(Fm2)
            TakeApart(Fm2)
            Dim Ele2 = Element
            If Ele2(0).Contains(Ptn2(0)) Then
                Kb2 = Make(Ele2(0) + Ele2(1))
            Else
                Kb2 = Make(Ele2(1) + Ele2(0))
            End If

            Dim Vflg1 = Make(Fm1) <> Make(Kb1)
            Dim Vflg2 = Make(Fm2) <> Make(Kb2)
            If Vflg1 Or Vflg2 Then '括弧の中に加法(減法)の加減記号を跨いだ共通な項があるので，後ろの共通項同士を隣にする処理へまわる必要がある．
                If Vflg1 Then
                    Adv(Nm) = "第１括弧内の式の２つの項を入れ替えます。"
                ElseIf Vflg2 Then
                    Adv(Nm) = "第２括弧内の式の２つの項を入れ替えます。"
                End If
                Restore(Fm1)
                TakeApart(Fm1)
                Ele1 = Element
                If Ele1(0).Contains(Ptn2(0)) Then '1番目がPtn2(0)と共通なら
                    Fm1 = Make(Ele1(0) + Ele1(1))
                Else
                    Fm1 = Make(Ele1(1) + Ele1(0))
                End If
                Restore(Fm2)
                TakeApart(Fm2)
                Ele2 = Element
                If Ele2(0).Contains(Ptn2(0)) Then
                    Fm2 = Make(Ele2(0) + Ele2(1))
                Else
                    Fm2 = Make(Ele2(1) + Ele2(0))
                End If
                Fm = "(" + Fm1 + ")(" + Fm2 + ")"
                If Sign = "-1" Then
                    RightAns(Nm) = FmAddMinus(Fm)
                    Nm += 1
                Else
                    RightAns(Nm) = Fm
                    Nm += 1
                End If
            End If
            ' Negates one bracket (setting Sign to "-1") and re-reads both brackets from the new
            ' Fm.
            TakeOutMinus(Fm)
            i = Fm.IndexOf(")(")
            Fm1 = Fm.Substring(1, i - 1)
            Fm2 = Fm.Substring(i + 2, Fm.Length - i - 3)
        End If

        If Fm1 = Fm2 Then
            Restore(Fm1)
            TakeApart(Fm1)
            Dim Element = Me.Element
            If Element(1).StartsWith("+") Then
                Adv(Nm) = "実は乗法公式２を使えます。第１括弧内と第２括弧内の前の項、後ろの項がそれぞれ等しく、後ろの項の符号が「+」だからです。直します。"
            ElseIf Element(1).StartsWith("-") Then
                Adv(Nm) = "実は乗法公式３を使えます。第１括弧内と第２括弧内の前の項、後ろの項がそれぞれ等しく、後ろの項の符号が「-」だからです。直します。"
            End If
        End If

        ' Only the first bracket is kept, so "(x+3)(x+3)" becomes "(x+3)²".
        i = Fm.IndexOf(")(")
        Fm = Fm.Substring(1, i - 1)
        Fm = "(" + Fm + ")" + Exp2
        If Sign = "-1" Then
            RightAns(Nm) = FmAddMinus(Fm)
            Nm += 1
        Else
            RightAns(Nm) = Make(Fm)
            Nm += 1
        End If
        Method2_3(Fm) '対象の式は必ず乗法公式２か３を使う形にまでもっていけているはずである
    End Sub

    ''' <summary>
    ''' Negates one bracket and sets Sign to "-1" so later answers show a leading minus. When both
    ''' brackets contain "-", the one starting with "-" is chosen, the first by default; when only
    ''' one does, that one is chosen. ChangeBr holds a full-width digit that goes straight into the
    ''' advice text.
    ''' </summary>
    Private Sub TakeOutMinus(ByRef Fm As String)
        Dim i = Fm.IndexOf(")(")

        Dim Fm1 = Fm.Substring(1, i - 1)
        Dim Fm2 = Fm.Substring(i + 2, Fm.Length - i - 3)
        Dim ChangeBr = ""
        If Fm1.Contains("-") And Fm2.Contains("-") Then
            If Fm1.StartsWith("-") Then
                ChangeBr = "１"
            ElseIf Fm2.StartsWith("-") Then
                ChangeBr = "２"
            Else
                ChangeBr = "１"
            End If
        ElseIf Fm1.Contains("-") And Not Fm2.Contains("-") Then
            ChangeBr = "１"
        ElseIf Not Fm1.Contains("-") And Fm2.Contains("-") Then
            ChangeBr = "２"
        End If

        If ChangeBr = "１" Then
            Fm1 = MinusFm(Fm1)
        ElseIf ChangeBr = "２" Then
            Fm2 = MinusFm(Fm2)
        End If
        Fm = "(" + Fm1 + ")(" + Fm2 + ")"
        Sign = "-1"
        Adv(Nm) = "第" + ChangeBr + "括弧内の式を「-」(-1)でくくり、先頭に持って行きます。"
        RightAns(Nm) = FmAddMinus(Fm)
        Nm += 1
    End Sub

    ''' <summary>
    ''' Rebuilds both brackets with their shared term in front: GetMatchTerms returns it and leaves
    ''' the leftovers, so "(x+2)(3+x)" is recorded as "(x+2)(x+3)".
    ''' </summary>
    Private Sub ChangeTerm(ByRef Fm As String)
        Dim i = Fm.IndexOf(")(")
        Dim Fm1 = Fm.Substring(1, i - 1)
        Dim i2 = Fm.IndexOf(")", i + 1)
        Dim Fm2 = Fm.Substring(i + 2, i2 - i - 2)
        Fm1 = Make(Fm1)
        Fm2 = Make(Fm2)
        Dim Va = GetMatchTerms(Fm1, Fm2)
        Adv(Nm) = Make(Va(0)) + "を先頭にして式を作り直します。"
        Fm = "(" + Va(0) + Fm1 + ")(" + Va(0) + Fm2 + ")"
        RightAns(Nm) = Make(Fm)
        Nm += 1
    End Sub

    Private Function MinusFm(ByVal Fm As String) As String
        '「-」を参照して，まず括弧をはずす，次に「-」をつける処理の直前で使われる．
        Restore(Fm)
        ' "#" is a temporary marker that keeps the two swaps apart: "+1x-3" becomes "+1x#3", then
        ' "-1x#3", then "-1x+3", shown as "-x+3". Restore first gives the leading term an explicit
        ' sign so it flips too.
        Fm = Fm.Replace("-", "#")
        Fm = Fm.Replace("+", "-")
        Fm = Fm.Replace("#", "+")
        Fm = Make(Fm)
        Return Fm
    End Function

    ''' <summary>
    ''' Needs a restored string that starts with a sign, because the first split piece is dropped as
    ''' the empty text before the first comma. "+1x-3" gives ",+1x,-3" and so the terms "+1x" and
    ''' "-3", with brackets as pieces of their own. Unrestored input such as "x-3" would lose its
    ''' first term.
    ''' </summary>
    Private Sub TakeApart(ByVal Fm As String)
        '多項式を項ごとにバラバラにする。
        Fm = Fm.Replace("-", "," + "-")
        Fm = Fm.Replace("+", "," + "+")
        Fm = Fm.Replace("(", "," + "(")
        Fm = Fm.Replace(")", "," + ")")
        Dim List As List(Of String) = Fm.Split(","c).ToList
        List.RemoveAt(0)
        Element = List.ToArray
        '配列Elementの1つの要素は1つの項になっている．
    End Sub

    Private Sub Restore(ByRef Fm As String)
        'アルファベットにかかる係数が1あるいは-1のとき，その1を書いていない場合に，その１を復活させる処理，計算があるときの最初の非係数を復活させる処理をする

        'アルファベット一覧 関数ではなくここに置く
        Dim List As New List(Of String)
        ' Letters present in Fm, used below to give each bare letter an explicit coefficient.
        ' Restore("x-y+2") gives "+1x-1y+2", and running it again on that output changes nothing,
        ' since no sign, "(" or "=" is directly followed by a letter any more.
        For Each Str As String In Fm
            If Regex.IsMatch(Str, "[A-Za-z]") Then
                List.Add(Str)
            End If
        Next
        List = List.Distinct.ToList

        ' Fm must be non-empty because its first character is read directly.
        If Regex.IsMatch(Fm.Substring(0, 1), "[0-9]") Then Fm = "+" + Fm '冒頭によくみる数字ならここでつけておく
        If Regex.IsMatch(Fm.Substring(0, 1), "[(A-Za-z]") Then Fm = "+1" + Fm '冒頭が負数以外の形で始めている場合「+1」をつけておく 負数は次の処理で書き換える
        Fm = Fm.Replace("-(", "-1(") '(x-y)²-4(x-y)+4のような多項式などの復元
        Fm = Fm.Replace("+(", "+1(")
        For Each A In List
            Fm = Fm.Replace("-" + A, "-1" + A)
        Next
        For Each A In List
            Fm = Fm.Replace("+" + A, "+1" + A)
        Next
        For Each A In List
            Fm = Fm.Replace("(" + A, "(+1" + A)
        Next
        For i = 0 To 9
            Fm = Fm.Replace("(" + i.ToString, "(+" + i.ToString) '2(x+y)をまとめた((x²+2xy+y²)などを2(x+y)にもどす
        Next
        For Each A In List
            Fm = Fm.Replace("=" + A, "=+1" + A) 'x²-3x-4=0などの復元 =+1x とある場合に+1を消す処理がある．
        Next
        For i = 0 To 9
            Fm = Fm.Replace("=" + i.ToString, "=+" + i.ToString)
        Next
        Fm = Fm.Replace("=(", "=+1(") 'x=(a±b)²の解を導くとき。
    End Sub

    ''' <summary>
    ''' Merges terms with the same variable part pairwise: the sum replaces the earlier term and the
    ''' later one is marked "@", and a zero sum marks both. "+1xx+2x+3x+6" becomes "+1xx+5x+6",
    ''' still in restored form, and callers pass it through Make for display.
    ''' </summary>
    Private Sub CombineLikeTerms(ByRef Fm As String)
        '同類項をまとめる。
        Restore(Fm)
        TakeApart(Fm)
        Dim Ans() As String = Element '値をとる Ansはじかれた項を表す＠が入っている．
        For i = 0 To Ans.Length - 1
            Dim j As Integer = i + 1
            For k = j To Ans.Length - 1
                If Ans(i) <> "@" And Ans(k) <> "@" Then
                    If VarTrim(Ans(i)) = VarTrim(Ans(k)) Then
                        If Add(Ans(i), Ans(k)) = "+0" Then
                            Ans(i) = "@"
                        Else
                            Ans(i) = Add(Ans(i), Ans(k))
                        End If
                        Ans(k) = "@"
                    End If
                End If
            Next
        Next

        Fm = ""
        For i = 0 To Ans.Length - 1
            If Ans(i) <> "@" Then
                Fm &= Ans(i)
            End If
        Next
    End Sub

    Private Sub Bracket(ByRef Fm As String) '括弧をはずす前に連続するカケ記号を１つにまとめる処理をする

        ' Powers are split into repeated letters so Mlt can multiply by joining variable parts,
        ' and Restore puts an explicit sign and coefficient in front of every group.
        Fm = BreakPwr(Fm)
        Restore(Fm)

        Do While Fm.Contains(")(") '「f(x)(x+1)」など関数や「9(x+y)(a+b)」などの積をまとめる．
            ' In2 is the "(" opening the left group and In3 the ")" closing the right one; both
            ' groups become one group of all pairwise products, so "+1(+1x+2)(+1x+3)" becomes
            ' "+1(+1xx+3x+2x+6)". Longer chains are folded left to right by repeating.
            Dim In1 = Fm.IndexOf(")(")
            Dim In2 = Fm.LastIndexOf("(", In1 - 1)
            Dim In3 = Fm.IndexOf(")", In1 + 1)

            Dim Fm1 = Fm.Substring(0, In2)
            Dim Fm2 = Fm.Substring(In3 + 1)
            Dim Fm1n = Fm.Substring(In2 + 1, In1 - In2 - 1)
            Dim Fm2n = Fm.Substring(In1 + 2, In3 - In1 - 2)
            TakeApart(Fm1n)
            Dim Ele1 = Element
            TakeApart(Fm2n)
            Dim Ele2 = Element
            Dim CombiEle As New List(Of String)
            For Each Ta In Ele1
                For Each Tb In Ele2
                    CombiEle.Add(Mlt(Ta, Tb))
                Next
            Next
            Dim EleAns = "" '括弧内の積の式
            For Each Ti In CombiEle
                EleAns &= Ti
            Next
            Fm = Fm1 + "(" + EleAns + ")" + Fm2
        Loop

        ' Each remaining group is multiplied by the signed factor between the nearest preceding
        ' "+" or "-" and its "(": in "-2x(+1a-3)" the factor is "-2x" and the result "-2ax+6x".
        Do While Fm.Contains("(")
            Dim i = Fm.IndexOf("(")
            Dim i2 = Fm.LastIndexOfAny({"-"c, "+"c}, i - 1)
            Dim i3 = Fm.IndexOf(")", i + 1)

            Dim Fm1 = Fm.Substring(0, i2)
            Dim Fm2 = Fm.Substring(i3 + 1)
            Dim Str = Fm.Substring(i + 1, i3 - i - 1)
            Dim SignOfHead = Fm.Substring(i2, i - i2)
            TakeApart(Str)
            Dim List = Element
            Dim EleAns = "" '括弧内の項の積の式
            For Each Ta In List
                EleAns &= Mlt(SignOfHead, Ta)
            Next
            Fm = Fm1 + EleAns + Fm2
        Loop
    End Sub

    ''' <summary>
    ''' Shows a whole expression multiplied by -1. Text already in braces gets "-" in front, and
    ''' text without brackets becomes "-(...)". With brackets, a sign outside every bracket means a
    ''' sum, wrapped as "-{...}"; otherwise it is a product of groups and a bare "-" suffices. So
    ''' "(x+1)(x-2)" becomes "-(x+1)(x-2)" and "x²+(a+b)x+ab" becomes "-{x²+(a+b)x+ab}".
    ''' </summary>
    Private Function FmAddMinus(ByVal Fm As String) As String
        Dim Br As String
        Dim MainFm = Fm

        If Fm.Contains("{") Then
            Br = "-" + Fm
        Else
            If Not Fm.Contains("(") Then
                Br = "-(" + Fm + ")"
            Else
                Br = ""
                '式が括弧で始まっているとき
                If Fm.Contains("(") Then
                    Dim Flg As Boolean = False
                    For i = 0 To Fm.Length
                        ' The loop variable is set to each found sign's position, so Next resumes
                        ' the search one character after it, and -1 means no sign is left.
                        i = Fm.IndexOfAny({"-"c, "+"c}, i)
                        If i = -1 Then Exit For
                        'もしここが「-)(」「-)」「-(」などであれば「-」の前の「)」「(」を取って「-」をとって「(」をとると式全体に渡って「-」がとれる
                        '式全体に渡ってどの項にも( )がないとき前の項に「-」がとられない 例(a-1+b) 前置できない．このような場合-{式-1+b}とする
                        Dim B = Fm.LastIndexOfAny({"("c, ")"c}, i)
                        Dim E = Fm.IndexOfAny({"("c, ")"c}, i)
                        If B = -1 And Fm.Substring(E, 1) = "(" OrElse
                            Fm.Substring(B, 1) = ")" And Fm.Substring(E, 1) = "(" OrElse
                            Fm.Substring(B, 1) = ")" And E = -1 Then
                            Flg = True
                            Exit For
                        End If
                    Next
                    If Flg Then '式全体に渡ってどの項にも( )がないとき前の項に「-」がとられない 例(a-1+b) 前置できない．
                        Br = "-{" + MainFm + "}" 'この表記で式の区切りを表す．
                    Else
                        Br = "-" + MainFm
                    End If
                End If
            End If
        End If
        Return Br
    End Function

    ''' <summary>
    ''' Picks the capital letter for a grouped part: "A" when x, y or z occur in Fm, otherwise "X".
    ''' </summary>
    Private Function LargeVar(ByVal Fm As String) As String
        '置き換える前の値と置き換える変数を返す．例「C=a²+b² と置く」など
        Dim Ce As String
        If Fm.Contains("x") Or Fm.Contains("y") Or Fm.Contains("z") Then
            Ce = "A"
        Else
            Ce = "X"
        End If
        Return Ce
    End Function

    ''' <summary>
    ''' Both arguments are ByRef and come back as the unmatched terms joined in restored form, which
    ''' is why callers pass copies (FmA, Ver1, Kb1). With Opt True the result holds terms found
    ''' identically in both, sorted when there are several; with Opt False it holds unsigned terms
    ''' that appear with opposite signs. For "x+2" and "x+3" it returns "+1x" and leaves "+2" and
    ''' "+3".
    ''' </summary>
    Private Function GetMatchTerms(ByRef Fm1 As String, ByRef Fm2 As String, Optional Opt As Boolean = True) As String()
        '前置的処理：係数が１または-1でアルファベットだけのかたまりのとき，１を補完する (Restore)
        'Optの値によって共通な同類項，共通でない同類項を取得する．
        '「-1, +1, m², 3x, -2y, xyz」などが格納されている文字列を戻り値でわたす．
        Restore(Fm1)
        TakeApart(Fm1)
        Dim Terms1 = Element
        Restore(Fm2)
        TakeApart(Fm2)
        Dim Terms2 = Element
        Dim UsedElement As New List(Of String) '使われる項

        If Opt = True Then
            '位置に関わり無く，どの位置にあっても共通ならその項が合致したもの，互いに相手の位置に移れば同項扱いならば，共通な項(Ptn1)を返す．
            '抜き出した項を書き換える処理（""を代入）をする．
            '抜き出した要素は，UsedElementに格納する．
            For i = 0 To Terms1.Length - 1
                For j = 0 To Terms2.Length - 1
                    If Terms1(i) = Terms2(j) Then '１つ以上合致する項があったものが，この条件にくる．
                        UsedElement.Add(Terms1(i)) '同項となるものを，新しい配列に格納
                        Terms1(i) = "" '抜き出した項は書き換える処理をする（""で代入する）
                        Terms2(j) = ""
                    End If
                Next
            Next

            Fm1 = ""
            For Each T In Terms1
                Fm1 &= T
            Next

            Fm2 = ""
            For Each T In Terms2
                Fm2 &= T
            Next
        Else
            '各項の係数に着目したとき符号が一致せず，互いに相手の位置に移れば同項扱いならば，共通な項(Ptn2)を返す．
            '抜き出した項を書き換える処理（""を代入）をする．
            '抜き出した要素は，UsedElementに格納する．
            For i = 0 To Terms1.Length - 1
                For j = 0 To Terms2.Length - 1
                    Dim Co1 As Integer = 0 '項の係数を数値化したもの
                    If Terms1(i) <> "" Then Co1 = CInt(CoTrim(Terms1(i)))
                    Dim Co2 As Integer = 0 '項の係数を数値化したもの
                    If Terms2(j) <> "" Then Co2 = CInt(CoTrim(Terms2(j)))
                    If Terms1(i) <> "" AndAlso
                       Terms2(j) <> "" AndAlso
                       AbV(Terms1(i)) = AbV(Terms2(j)) AndAlso
                       Co1 * Co2 < 0 Then '項からプラマイ記号で始まる記号を除去したものが同じもので，掛算したら負になる項はこれらの条件にくる．
                        UsedElement.Add(AbV(Terms1(i))) '同項となるものを，新しい配列に格納
                        Terms1(i) = "" '抜き出した項は書き換える処理をする（""で代入する）
                        Terms2(j) = ""
                    End If
                Next
            Next
            Fm1 = ""
            For Each T In Terms1
                Fm1 &= T
            Next
            Fm2 = ""
            For Each T In Terms2
                Fm2 &= T
            Next
        End If

        '項の順序を入れ替える必要がある時の処理
        If Opt And TermCount(Fm1) = 2 Then
            ' Two-term leftovers are put in alphabetical variable order with the number last, e.g.
            ' "+3+1y" becomes "+1y+3".
            Fm1 = InOrderPoly(Fm1)
        End If
        If Opt And TermCount(Fm2) = 2 Then
            Fm2 = InOrderPoly(Fm2)
        End If
        If Opt And UsedElement.Count > 1 Then    '項が2つ以上なら一旦まとめてから順序ソート
            Dim Str = ""
            For Each Us In UsedElement
                Str &= Us
            Next
            Str = InOrderPoly(Str)
            TakeApart(Str)
            Dim Array = Element
            UsedElement.Clear()
            For Each A In Array
                UsedElement.Add(A)
            Next
        End If
        Return UsedElement.ToArray '戻り値
    End Function

    ''' <summary>
    ''' True when any two terms share a variable part, numbers included, since two numbers both have
    ''' an empty variable part.
    ''' </summary>
    Private Function MustCombine(Fm As String) As Boolean
        '多項式の中に同類項があるとき，これをまとめる必要のあることをTrue, ない場合Falseを返す.
        Dim Flag = False
        Restore(Fm)
        TakeApart(Fm)
        Dim Ele = Element
        Dim ElementWithoutCoefficient(Ele.Length - 1) As String
        For i = 0 To Ele.Length - 1
            ElementWithoutCoefficient(i) = VarTrim(Ele(i))
        Next
        For i = 0 To ElementWithoutCoefficient.Length - 1
            Dim j = i + 1
            For k = j To ElementWithoutCoefficient.Length - 1
                If ElementWithoutCoefficient(i) = ElementWithoutCoefficient(k) Then
                    Flag = True
                End If
            Next
        Next
        Return Flag
    End Function

    ''' <summary>
    ''' Counts terms of Fm1 that have a term in Fm2 with the same variable part, at most once per
    ''' Fm1 term. Binomial pairs and binomial-trinomial pairs need 2, and trinomial pairs need 3.
    ''' Numbers match each other, so "x+1" and "x-3" count 2.
    ''' </summary>
    Private Function IsComrade(Fm1 As String, Fm2 As String) As Boolean
        'Fm1, Fm2が共通項を持ったものどうしであればTrue,共通項なしの場合Falseを返す.
        '例  x+1  x-1  等を共通項を持ったものどうしとみなす．
        Restore(Fm1)
        TakeApart(Fm1)
        Dim Elem1 = Element
        Restore(Fm2)
        TakeApart(Fm2)
        Dim Elem2 = Element
        Dim Cnt As Integer = 0 '前条件に適合する項が見つかり次第でカウントアップ
        '項が共通なら1増やす
        For Each Ta In Elem1
            For Each Tb In Elem2
                If VarTrim(Ta) = VarTrim(Tb) Then
                    Cnt += 1
                    Exit For
                End If
            Next
        Next

        If Elem1.Length = 2 And Elem2.Length = 2 Then
            If Cnt = 2 Then Return True
        ElseIf Elem1.Length = 2 And Elem2.Length = 3 Or Elem1.Length = 3 And Elem2.Length = 2 Then
            If Cnt = 2 Then Return True
        ElseIf Elem1.Length = 3 And Elem2.Length = 3 Then
            If Cnt = 3 Then Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Keeps letters and the superscripts ² to ⁹, so "-3x²" gives "x²" and "+5" gives "".
    ''' </summary>
    Private Function VarTrim(ByVal T As String) As String
        '項から係数を取り除く
        Dim Tr As New Regex("[^A-Za-z²³⁴⁵⁶⁷⁸⁹]") 'アルファベットと累乗記号のみを取り出す．
        Return Tr.Replace(T, "")
    End Function

    ''' <summary>
    ''' Returns the signed coefficient as text: "x" gives "+1", "-x" gives "-1", "-3x²" gives "-3"
    ''' and "5" gives "+5"; T must be non-empty.
    ''' </summary>
    Private Function CoTrim(ByVal T As String) As String
        '項からアルファベットや累乗を取り除く
        If Regex.IsMatch(T.Substring(0, 1), "[A-Za-z]") Then T = "1" + T
        If T.StartsWith("-") AndAlso Regex.IsMatch(T.Substring(1, 1), "[A-Za-z]") Then T = T.Replace("-", "-1")
        Dim Tr As New Regex("[A-Za-z²³⁴⁵⁶⁷⁸⁹]") 'アルファベットを取り除く
        T = Tr.Replace(T, "")
        Return SignAdd(T)
    End Function

    ''' <summary>
    ''' Coefficients are summed and T1's variable part kept, so the two terms are expected to be
    ''' like terms: Add("+2x","-5x") gives "-3x" and Add("+2","-2") gives "+0".
    ''' </summary>
    Private Function Add(ByVal T1 As String, ByVal T2 As String) As String
        '同項 +1x+3x などの加算(減算)をする．係数が0になってしまった場合は「+0」を返す．
        Dim Ad1 = CoTrim(T1)
        Dim Ad2 = CoTrim(T2)
        Dim N = CStr(CInt(Ad1) + CInt(Ad2))
        Dim V = VarTrim(T1)
        If N = "0" Then
            Return "+0"
        End If
        Return SignAdd(N) + V
    End Function

    ''' <summary>
    ''' Multiplies coefficients and joins variable parts, then InOrder sorts the letters:
    ''' Mlt("-2y","+3x") gives "-6xy" and Mlt("+1x","+1x") gives "+1xx", which Make shows as x². A
    ''' zero product gives "+0".
    ''' </summary>
    Private Function Mlt(ByVal T1 As String, ByVal T2 As String) As String
        '項の乗法をする．
        Dim S1 = CoTrim(T1) '項の係数を数値化したもの
        Dim N1 = VarTrim(T1) '項の係数を除いた部分（変数だけ）
        Dim S2 = CoTrim(T2) '項の係数を数値化したもの
        Dim N2 = VarTrim(T2) '項の係数を除いた部分（変数だけ）
        Dim S3 = CStr(CInt(S1) * CInt(S2)) '項の係数をかけたもの
        Dim N3 = N1 + N2
        If S3 = "0" Then Return "+0"
        Mlt = SignAdd(S3) + N3
        Mlt = InOrder(Mlt)
        Return Mlt
    End Function

    ''' <summary>
    ''' N must be non-empty; "5" becomes "+5" and "-5" stays.
    ''' </summary>
    Private Function SignAdd(ByVal N As String) As String
        '先頭に符号がなければ「+」をつける．
        If Regex.IsMatch(N.Substring(0, 1), "[^-+]") Then
            N = "+" + N
        End If
        Return N
    End Function

    ''' <summary>
    ''' Rebuilds a term as coefficient, then sorted lowercase letters, then sorted uppercase
    ''' letters: "+2yx" becomes "+2xy" and "+1cX" stays. Superscripts kept by VarTrim match neither
    ''' pattern and are not copied, so terms are expected in repeated-letter form.
    ''' </summary>
    Private Function InOrder(ByVal T As String) As String
        '項にアルファベットが2つのとき，そのアルファベットの順序を入れ替える．ALPHABETも小文字、大文字の両方を考慮
        Dim N As String = CoTrim(T)
        Dim V = VarTrim(T)
        Dim V1 As New List(Of String) '小文字
        Dim V2 As New List(Of String) '大文字

        For Each V0 In V
            If Regex.IsMatch(V0, "[a-z]") Then V1.Add(V0)
        Next
        For Each V0 In V
            If Regex.IsMatch(V0, "[A-Z]") Then V2.Add(V0)
        Next
        V1.Sort()
        V2.Sort()
        InOrder = N
        'アルファベット小文字を引き合わせてから，大文字を引き合わせて多項式をつくる．
        For Each V0 In V1
            InOrder &= V0
        Next
        For Each V0 In V2
            InOrder &= V0
        Next
        Return InOrder
    End Function

    ''' <summary>
    ''' Orders a polynomial's terms by variable part alphabetically with the number term last, so
    ''' "+3+1y+1x" gives "+1x+1y+3".
    ''' </summary>
    Private Function InOrderPoly(ByVal Fm As String) As String
        Restore(Fm)
        TakeApart(Fm)
        Dim Ele = Element

        Dim List As New List(Of String) 'Variable
        Dim Num As String = "" '数字
        For Each Ta In Ele
            If VarTrim(Ta) <> "" Then
                List.Add(VarTrim(Ta))
            Else
                Num = Ta
            End If
        Next
        List.Sort()

        Fm = ""
        For Each Var In List
            For Each Ta In Ele
                If Ta.Contains(Var) Then Fm &= Ta
            Next
        Next
        Fm &= Num
        Return Fm
    End Function

    ''' <summary>
    ''' Strips a leading "+" or "-", so "-3" gives "3"; T must be non-empty.
    ''' </summary>
    Private Function AbV(ByVal T As String) As String
        If Regex.IsMatch(T.Substring(0, 1), "[-+]") Then
            Return T.Substring(1) '符号を除去する
        End If
        Return T
    End Function

    Private Function Make(Fm As String) As String
        'Fm(パラメータ)を分析して、読みやすい形に復元する。
        'Fm(パラメータ)は多項式でも式全体でもいい。つまりパラメータに式があればその式を意味のある表示にもどす。式全体でない場合は多項式を復元する(この場合は表示の改善改良)
        Dim Varray = UsingVarChar(Fm)

        ' Drops unit coefficients, so "+1x" becomes "+x" and "-1x" becomes "-x"; the letter must
        ' directly follow the 1, so "+12x" is untouched.
        For Each V In Varray
            Fm = Fm.Replace("-1" + V, "-" + V) 'RestoreでVの係数が-1になるので、ここで-1を省いて-Vにする。
            Fm = Fm.Replace("+1" + V, "+" + V) '+1V を+Vにする。
        Next
        Fm = Fm.Replace("-1(", "-(") 'Restoreなどで-1が入ってくるので、-(になってるはずのものを整える。
        Fm = Fm.Replace("+1(", "+(")
        Fm = Fm.Replace("-1{", "-{")
        Fm = Fm.Replace("+1{", "+{")
        If Fm.StartsWith("+") Then Fm = Fm.Substring(1) '式の先頭に＋がある場合消す。
        ' With no "=", i is -1 and the test reads the first character instead, where a leading "+"
        ' has already been removed.
        Dim i = Fm.IndexOf("=")
        If Fm.Substring(i + 1, 1) = "+" Then Fm = Fm.Substring(0, i + 1) + Fm.Substring(i + 2) 'x=+5を x=5にする。
        Fm = Fm.Replace("(+", "(") '(+5を(5とする。
        '指数の乗算
        Dim Cnt = 0
        Dim Ep = ""
        i = 0
        Do
            If i = Fm.Length Then Exit Do
            If Regex.IsMatch(Fm.Substring(i, 1), "[A-Za-z]") Then
                Ep = Fm.Substring(i, 1)
                Cnt += 1
                For k = i + 1 To Fm.Length
                    If k = Fm.Length Then Exit For
                    If Fm.Substring(k, 1) <> Ep Then Exit For
                    Cnt += 1
                Next
                If Cnt > 1 Then
                    Fm = Fm.Substring(0, i + 1) + Exp(Cnt) + Fm.Substring(i + Cnt)
                End If
            End If
            Cnt = 0
            Ep = ""
            i += 1
        Loop
        Return Fm
    End Function

    ''' <summary>
    ''' Counts "+" and "-" characters after Restore, one per term, so "x-3" gives 2 and "" gives 0;
    ''' signs inside brackets are counted too.
    ''' </summary>
    Private Function TermCount(Fm As String) As Integer
        Dim Cnt = 0
        If Fm = "" Then
        Else
            Restore(Fm)
            For Each I In Fm
                If Regex.IsMatch(I, "[-+]") Then
                    Cnt += 1
                End If
            Next
        End If
        Return Cnt
    End Function

    ''' <summary>
    ''' Compares display forms, so a step is recorded only when the visible order actually changes.
    ''' </summary>
    Private Function MustSortInDescendingOrder(Fm As String) As Boolean
        '降べき順のルールに従って項を並べ替える必要がある場合 True を返す．
        If Make(Fm) <> Make(DescendingOrder(Fm)) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Renames the first two letters to X and Y and files each term into one of six slots (XX, XY,
    ''' YY, X, Y, number). The slots are joined in that order before renaming back, so "x+xy+x²"
    ''' becomes "+1xx+1xy+1x", shown as "x²+xy+x". Each slot holds one term, so a later term with
    ''' the same variable part replaces an earlier one, and a term fitting no slot is left out.
    ''' </summary>
    Private Function DescendingOrder(Fm As String) As String
        Fm = BreakPwr(Fm)
        Dim UVC = UsingVarChar(Fm)
        Fm = Fm.Replace(UVC(0), "X")
        If UVC.Count = 2 Then Fm = Fm.Replace(UVC(1), "Y")

        'メソッド１ TakeApartを使ったタイプ
        Restore(Fm)
        TakeApart(Fm)
        Dim Ele = Element
        Dim DES(5) As String 'Multinomial in descending order of X(2次)=XX, XY, YY, X1次=X, Y1次=Y, X0次=X
        For Each El In Ele
            Dim Elsp = VarTrim(El)
            Select Case Elsp
                Case "XX"
                    DES(0) = El
                Case "XY"
                    DES(1) = El
                Case "YY"
                    DES(2) = El
                Case "X"
                    DES(3) = El
                Case "Y"
                    DES(4) = El
                Case ""
                    DES(5) = El
            End Select
        Next
        Fm = ""
        For Each De In DES
            Fm += De
        Next
        Fm = Fm.Replace("X", UVC(0))
        If UVC.Count = 2 Then Fm = Fm.Replace("Y", UVC(1))
        Return Fm
    End Function

    Private Function MustSortInRingOrder(Fm As String) As Boolean
        '輪環の順で項を並べ替える必要がある場合True, 必要のない場合Falseを返す．
        Dim Flag As Boolean
        If Make(Fm) <> Make(RingOrder(Fm)) Then
            Flag = True
        Else
            Flag = False
        End If
        Return Flag
    End Function

    ''' <summary>
    ''' Renames the three letters, in sorted order, to A, B and C and files terms into ten slots
    ''' (AA, BB, CC, AB, BC, CA, A, B, C, number). A term in A and C is rewritten as "CA", so
    ''' a²+b²+c²+2ab+2ac+2bc comes out as a²+b²+c²+2ab+2bc+2ca. It reads Ux(2), so at least three
    ''' letters are needed, which MustRing ensures before Main calls it.
    ''' </summary>
    Private Function RingOrder(Fm As String) As String
        '勝手に輪環の順に変換する関数．この処理だけでは判定にならないことに要注意

        Fm = BreakPwr(Fm)
        Dim Ux = UsingVarChar(Fm)
        Fm = Fm.Replace(Ux(0), "A")
        Fm = Fm.Replace(Ux(1), "B")
        Fm = Fm.Replace(Ux(2), "C")

        'メソッド１ TakeApartを使ったタイプ
        Restore(Fm)
        TakeApart(Fm)
        Dim Ele = Element
        Dim Array(9) As String 'AA, BB, CC, AB, BC, CA, A, B, C, 定数項の順
        For Each El In Ele
            Dim Elsp = VarTrim(El)
            Select Case Elsp
                Case "AA"
                    Array(0) = El
                Case "BB"
                    Array(1) = El
                Case "CC"
                    Array(2) = El
                Case "AB"
                    Array(3) = El
                Case "BC"
                    Array(4) = El
                Case "CA", "AC"
                    Array(5) = CoTrim(El) + "CA"
                Case "A"
                    Array(6) = El
                Case "B"
                    Array(7) = El
                Case "C"
                    Array(8) = El
                Case ""
                    Array(9) = El
            End Select
        Next

        Fm = ""
        For Each Ar In Array
            Fm += Ar
        Next
        Fm = Fm.Replace("A", Ux(0))
        Fm = Fm.Replace("B", Ux(1))
        Fm = Fm.Replace("C", Ux(2))
        Return Fm
    End Function

    Private Function UsingVarCount(Fm As String) As Integer
        '多項式の中で使われている変数を数える
        Dim UVC = UsingVarChar(Fm)
        Return UVC.Length
    End Function

    ''' <summary>
    ''' Only lowercase letters followed by "²" are expanded, so "x²y" becomes "xxy"; higher powers
    ''' and capitals are left as they are.
    ''' </summary>
    Private Function BreakPwr(Fm As String) As String
        '文字列のなかに累乗記号「²」があった場合に分解する。この処理は置き換え処理などの前処理である。
        Dim List As New List(Of String) '変数小文字
        For Each Ch In Fm
            If Regex.IsMatch(Ch, "[a-z]") Then
                List.Add(Ch)
            End If
        Next
        For Each L In List
            Fm = Fm.Replace(L + "²", L + L)
        Next
        Return Fm
    End Function

    ''' <summary>
    ''' Distinct letters of Fm in sorted order, e.g. "y+x+xy" gives x and y.
    ''' </summary>
    Private Function UsingVarChar(Fm As String) As String()
        '式で使われている変数を求める
        Dim List As New List(Of String)
        For Each Ch In Fm
            If Regex.IsMatch(Ch, "[A-Za-z]") Then
                List.Add(Ch)
            End If
        Next
        List = List.Distinct.ToList
        List.Sort()
        Return List.ToArray
    End Function

    ''' <summary>
    ''' True for exactly two letters with consecutive character codes, such as x and y, or for one
    ''' letter when "²" appears; anything else leaves the default False.
    ''' </summary>
    Private Function MustDescend(Fm As String) As Boolean
        'その式は降べきか輪環かがはっきりしていないため明確化するための判定処理をするが，アルファベットが連続しているならば，輪環の変形へ移行してよい．
        Dim UVC = UsingVarChar(Fm)
        Dim Flg As Boolean
        If UVC.Length = 2 Then
            Dim Ch = Asc(UVC(0))
            Dim CP = Asc(UVC(1))
            If CP = Ch + 1 Then Flg = True
        ElseIf UVC.Length = 1 Then
            If Fm.Contains(Exp2) Then Flg = True
        End If
        Return Flg
    End Function

    ''' <summary>
    ''' True only for exactly three letters with consecutive codes, such as a, b and c.
    ''' </summary>
    Private Function MustRing(Fm As String) As Boolean
        '文字の並びが連続しているなら輪環へ
        Dim UVC = UsingVarChar(Fm)
        Dim Flg As Boolean
        If UVC.Length = 3 Then
            Dim Ch = Asc(UVC(0))
            Dim CP = Asc(UVC(1))
            Dim CN = Asc(UVC(2))
            If CP = Ch + 1 And CN = CP + 1 Then Flg = True
        End If
        Return Flg
    End Function

End Class
