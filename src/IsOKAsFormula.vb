' Decides whether a formula string is well formed by running a series of checks once, inside the
' constructor. Each failing check sets IsCorrect to False and appends its own message, so one
' formula can collect several messages; callers read the verdict and the list afterwards through
' ResultIsCorrect and ResultErrorMessage. The checks cover allowed characters, the shape of each
' number, the count of "=", bracket balance and nesting per side of "=", the first and last
' characters, forbidden neighbouring pairs, and the contents of each bracket. Only an empty
' formula stops the run early. The Side field carries the unbalanced side from IsOKBracketCount
' back to Main.
Imports System.Text.RegularExpressions
Public Class IsOKAsFormula

    ''' <summary>
    ''' The list is filled only by Main during construction and is never cleared, so each instance
    ''' describes exactly one formula.
    ''' </summary>
    Dim ErrorMessage As New List(Of String)
    Dim IsCorrect As Boolean
    ''' <summary>
    ''' Set by IsOKBracketCount and read by Main right after that call; Main resets it to "" before
    ''' calling.
    ''' </summary>
    Dim Side As String

    Public Sub New(ByVal Fm As String)
        Main(Fm)
    End Sub

    Public Function ResultIsCorrect() As Boolean
        Return IsCorrect
    End Function

    Public Function ResultErrorMessage() As List(Of String)
        Return ErrorMessage
    End Function

    Private Sub Main(ByVal Fm As String)

        Dim MM As Match
        ' Starts True and is only ever switched to False, so any single failed check decides the
        ' result.
        IsCorrect = True

        Dim R_Rejection As New Regex("[^-+*÷=a-z0-9²³⁴⁵⁶⁷⁸⁹./()]")
        If R_Rejection.IsMatch(Fm) Then
            ' Only the first disallowed character is named; for example, "2x&3" reports "&".
            MM = R_Rejection.Match(Fm)
            IsCorrect = False
            ErrorMessage.Add("数式に使われない文字が含まれています。例「" & MM.ToString & "」")
        End If

        ' MatchTextは数式そのものを格納するので以降はFmを処理につかう
        Dim MatchText As String = Fm

        ' 数式を処理するときはその本質が数であれ記号であれ区別しない
        ' よって演算記号を除きどんな文字でもコンマに置き換える

        ' コンマ置き換えルール
        Dim R_CommaReplace As New Regex("[-+*÷=a-z()²³⁴⁵⁶⁷⁸⁹]")
        ' コンマ置換
        Fm = R_CommaReplace.Replace(Fm, ",")
        ' コンマ削除
        Do While Fm.Contains(",,")
            ' The lines around here reduce the formula to its numbers. For example, "(2x+13)(x-4)"
            ' becomes ",2,,13,,,,4,", then ",2,13,4," after collapsing, and "2,13,4" after
            ' trimming, which splits into "2", "13" and "4".
            Fm = Fm.Replace(",,", ",")
        Loop
        ' 先頭コンマ削除
        If Fm.StartsWith(",") Then
            Fm = Fm.Substring(1)
        End If
        ' 最終コンマ削除
        If Fm.EndsWith(",") Then
            Fm = Fm.Substring(0, Fm.Length - 1)
        End If

        ' コンマごとに区切って配列に格納する
        ' 区切られた塊は全て数値であってほしい
        ' 数とは限らず明らかに記号が混ざっている場合がここで対応できる
        Dim CommaC As String() = Fm.Split(","c)

        ' 塊が一つもない場合は検証しない
        Dim Num As String = ""
        Dim s As String
        For Each s In CommaC
            Num = Num & s
        Next
        ' Num is empty when no digits, dots or slashes remain, as in "a+b", and the number check
        ' is then skipped.
        If Not (Num = "") Then

            ' 塊があるときは全て数値かを検証する

            ' 数値表現として認められる正規表現は以下のいずれかのパターンだろう
            ' 負の分数不可　分母に0は不可
            ' 0
            ' 0以外の整数
            ' 0で終わらない小数
            ' 0以外の整数/0以外の整数

            Dim R_AsNum As New Regex("^0$|^[^0]\d*$|^0\.\d*[^0]$|^[^0]\d*\.\d*[^0]$|^[^0]\d*/[^0]\d*$")

            ' Examples against R_AsNum: "0.5" and "1/5" pass, while "05", "1.50" and "3/0" each
            ' fail. Each bad chunk gets its own message.
            For Each s In CommaC

                If Not R_AsNum.IsMatch(s) Then
                    IsCorrect = False
                    ErrorMessage.Add("「" & s & "」 が数として不適切です。")
                End If

            Next

        End If

        ' 式に使われる文字をコンマに変換したがこのままだと制御しにくいので文字列に戻し、以降はFm（引数名）を処理するときに使う

        Fm = MatchText

        ' 「=」は一つだけ
        Dim EqualSignCount As Integer = CountChar(Fm, "="c)
        If EqualSignCount > 1 Then
            IsCorrect = False
            ErrorMessage.Add("「=」が" & EqualSignCount & "個あります。")
        End If

        Side = ""

        ' 左辺、右辺の括弧の数が一致している
        If Not IsOKBracketCount(Fm) Then

            IsCorrect = False

            If Side = "" Then
                ErrorMessage.Add("「(」と「)」の数が一致していません。")
            Else
                ErrorMessage.Add(Side & "で「(」と「)」の数が一致していません。")
            End If

        End If

        ' An empty formula has no first or last character to check below, and is refused here.
        If Fm = "" Then
            IsCorrect = False
            ErrorMessage.Add("式がありません。")
            Exit Sub
        End If
        Dim Rejection As Regex

        ' 式の先頭が「演算記号」「=」「)」
        Rejection = New Regex("[=)+*÷./²³⁴⁵⁶⁷⁸⁹]")
        ' 先頭字を得る
        Dim T As String = Fm.Substring(0, 1)
        If Rejection.IsMatch(T) Then
            ' マッチした内容を得る
            Dim MS As Match = Rejection.Match(T)
            IsCorrect = False
            ErrorMessage.Add("「" & MS.Value & "」が式の始めにあります。")
        End If
        ' 式の終わりが「演算記号」「=」「(」
        Rejection = New Regex("[-+*÷=(./]")
        ' 終字を得る
        T = Fm.Substring(Fm.Length - 1, 1)
        If Rejection.IsMatch(T) Then
            ' マッチした内容を得る
            Dim MS As Match = Rejection.Match(T)
            IsCorrect = False
            ErrorMessage.Add("「" & MS.Value & "」が式の終わりにあります。")
        End If

        ' 「文字」に数字や小数点
        Dim R_Rejection_Alphabet_Number As New Regex("[a-z][0-9.]")
        ' 「演算記号」に「演算記号」「=」「)」「./²³⁴⁵⁶⁷⁸⁹」
        Dim R_Rejection_Operator_Mark As New Regex("[-+*÷][-+*÷)=./²³⁴⁵⁶⁷⁸⁹]")
        ' 「(」に「)」「=」「./²³⁴⁵⁶⁷⁸⁹」
        Dim R_Rejection_OpenBracket_Mark As New Regex("[(][)=./²³⁴⁵⁶⁷⁸⁹]")
        ' 「)」に「数字」「.」
        Dim R_Rejection_CloseBracket_Number As New Regex("[)][0-9.]")
        ' 「=」に「=」「)」「./²³⁴⁵⁶⁷⁸⁹」
        Dim R_Rejection_EqualSign_Mark As New Regex("[=][=)./²³⁴⁵⁶⁷⁸⁹]")
        ' 「./」に「演算記号」「文字」「(」「)」「=」「.」
        Dim R_Rejection_Decimal_Mark As New Regex("[./][-+*÷a-z()=./]")
        ' 「累乗」に「数字」「(」「.」「累乗」
        Dim R_Rejection_Power_Unit As New Regex("[²³⁴⁵⁶⁷⁸⁹][0-9(.²³⁴⁵⁶⁷⁸⁹]")

        Dim RRej(6) As Regex
        RRej(0) = R_Rejection_Alphabet_Number
        RRej(1) = R_Rejection_Operator_Mark
        RRej(2) = R_Rejection_OpenBracket_Mark
        RRej(3) = R_Rejection_CloseBracket_Number
        RRej(4) = R_Rejection_EqualSign_Mark
        RRej(5) = R_Rejection_Decimal_Mark
        RRej(6) = R_Rejection_Power_Unit

        ' All seven patterns run even after one has matched. Each matching pattern gives one
        ' message naming all its matches; for example, "2+*3-/4" yields 「+*」「-/」 from the operator
        ' pattern.
        For Each R As Regex In RRej

            If R.IsMatch(Fm) Then
                Dim Ms As MatchCollection = R.Matches(Fm)
                IsCorrect = False
                Dim Err As String = ""
                ' 匹敵文字列を全て保持してメッセージに明示する
                For Each M As Match In Ms
                    Err = Err & "「" & M.Value & "」"
                Next
                ErrorMessage.Add(Err & "が不適切です。")
            End If

        Next

        ' 閉じている括弧の使い方は適切である
        If Not IsOKBracketUsage(Fm) Then
            IsCorrect = False
            ErrorMessage.Add("「(」、「)」の使い方が不適切です。")
        End If

        ' The per-bracket loop pairs each "(" with the next ")" after it. It therefore runs only
        ' when both bracket checks pass, so that every "(" has a ")" to find.
        If (Fm.Contains("(") OrElse Fm.Contains(")")) AndAlso IsOKBracketCount(Fm) AndAlso IsOKBracketUsage(Fm) Then

            ' 「(」ごとに括弧の中身を検証する
            Dim OpenBracketNum As Integer = 0
            Do Until Fm.IndexOf("(", OpenBracketNum) = -1

                OpenBracketNum = Fm.IndexOf("(", OpenBracketNum)
                Dim CloseBracketNum As Integer = Fm.IndexOf(")", OpenBracketNum)
                T = Fm.Substring(OpenBracketNum, CloseBracketNum - OpenBracketNum + 1)
                ' The surrounding brackets are dropped, so "(-2)" gives "-2"; a bracket such as
                ' "(x+1)" is not a monomial and is skipped.
                Dim BracketInText As String = T.Substring(1, T.Length - 2)

                If IsMonomial(BracketInText) Then

                    Dim SqNum As String = ""
                    Dim SqFlg As Boolean = False

                    ' 最後の括弧なら括弧直後ではなく式の終わり
                    If CloseBracketNum < Fm.Length - 1 Then
                        SqNum = Fm.Substring(CloseBracketNum + 1, 1)
                        If Regex.IsMatch(SqNum, "[²³⁴⁵⁶⁷⁸⁹]") Then
                            SqFlg = True
                        End If
                    End If

                    ' 括弧直後自乗でない場合の検証は以下
                    If Not SqFlg Then

                        ' 単項式だが+-から始まっていないものは不適切
                        ' 6-2(3)=3
                        If IsMonomial(BracketInText) AndAlso Not BracketInText.StartsWith("+") AndAlso Not BracketInText.StartsWith("-") Then
                            IsCorrect = False
                            ErrorMessage.Add("「" & T & "」が不適切です。")
                        End If

                    Else

                        ' 直後自乗の場合
                        Dim SqFlg2 As Boolean = False
                        If (Regex.IsMatch(BracketInText, "[²³⁴⁵⁶⁷⁸⁹]")) Then
                            SqFlg2 = True
                        End If

                        ' A single letter squared, such as "(a)²", is rejected, while "(ab)²"
                        ' passes both branches.
                        If (IsThereVars(BracketInText) AndAlso (BracketInText.Length = 1)) Then

                            ' (a)² は不可
                            IsCorrect = False
                            ErrorMessage.Add("「" & T & "」が不適切です。")

                        ElseIf Not IsThereVars(BracketInText) AndAlso IsMonomial(BracketInText) AndAlso (Not SqFlg2) AndAlso
                                Not BracketInText.StartsWith("-") AndAlso Not BracketInText.StartsWith("+") AndAlso
                                Not BracketInText.Contains("/") Then

                            ' a(3)² は不可
                            ' a(-1/5)² ok
                            ' a(-2)² ok
                            ' a(-1²)² ok
                            IsCorrect = False
                            ErrorMessage.Add("「" & T & "」が不適切です。")

                        End If

                    End If

                End If

                ' The next search starts just past the current "(", so each opening bracket is
                ' visited once.
                OpenBracketNum += 1
            Loop

        End If

    End Sub

    Private Function CountChar(ByVal s As String, ByVal c As Char) As Integer
        ' Removing c and comparing lengths counts its occurrences; for example, "a=b=c" goes from
        ' 5 to 3 characters, giving 2.
        Return s.Length - s.Replace(c.ToString(), "").Length
    End Function

    Private Function IsOKBracketCount(ByVal Fm As String) As Boolean

        ' =の左辺右辺共に括弧の数は一致していなければならない
        ' 「(」の数と「)」の数が一致していればよい訳だが、どちら側で不一致をきたしているかを特定出来る必要がある。

        If Fm.Contains("=") Then

            ' The formula is split at the first "=", so text after any later "=" counts toward the
            ' right side.
            Dim EqNum As Integer = Fm.IndexOf("=")

            Dim LeftSide As String = Fm.Substring(0, EqNum)
            Dim RightSide As String = Fm.Substring(EqNum + 1)

            Dim OpenLC As Integer = CountChar(LeftSide, "("c)
            Dim CloseLC As Integer = CountChar(LeftSide, ")"c)

            Dim OpenRC As Integer = CountChar(RightSide, "("c)
            Dim CloseRC As Integer = CountChar(RightSide, ")"c)

            If (OpenLC = CloseLC) AndAlso (OpenRC = CloseRC) Then
                Return True
            Else
                ' When unbalanced, the function sets Side and falls through to the default False.
                ' For example, "(x+1=2)" has one "(" on the left and one ")" on the right, so both
                ' sides are named.
                If (OpenLC <> CloseLC) AndAlso (OpenRC <> CloseRC) Then
                    Side = "左辺、右辺のそれぞれ"
                ElseIf (OpenLC = CloseLC) AndAlso (OpenRC <> CloseRC) Then
                    Side = "右辺"
                ElseIf (OpenLC <> CloseLC) AndAlso (OpenRC = CloseRC) Then
                    Side = "左辺"
                End If
            End If

        Else

            Dim OpenC As Integer = CountChar(Fm, "("c)
            Dim CloseC As Integer = CountChar(Fm, ")"c)

            If OpenC = CloseC Then
                Return True
            End If

        End If

    End Function

    ''' <summary>
    ''' Equal counts are not enough: ")x+1(" keeps ")(" after stripping and fails. "((a)(b))" strips
    ''' to "(()())", then to "()", then to "", and passes.
    ''' </summary>
    Private Function IsOKBracketUsage(ByVal Fm As String) As Boolean
        '開かれていない括弧)の前に来てよい文字は無い
        '閉じられていない括弧(の後に来てよい文字は無い
        '故に括弧以外の文字を除去し、
        '括弧()が連続する場合にこれを除去していって何も残らなければよい
        Dim R_Cancel_Not_BracketC As New Regex("[^()]")
        ' Each side is reduced on its own, so a bracket opened on the left and closed on the right
        ' fails.
        If Fm.Contains("=") Then
            Dim EqNum As Integer = Fm.IndexOf("=")
            Dim LeftSide As String = Fm.Substring(0, EqNum)
            Dim RightSide As String = Fm.Substring(EqNum + 1)
            LeftSide = R_Cancel_Not_BracketC.Replace(LeftSide, "")
            Do While LeftSide.Contains("()")
                LeftSide = LeftSide.Replace("()", "")
            Loop
            RightSide = R_Cancel_Not_BracketC.Replace(RightSide, "")
            Do While RightSide.Contains("()")
                RightSide = RightSide.Replace("()", "")
            Loop
            If LeftSide = "" AndAlso RightSide = "" Then
                Return True
            End If
        Else
            Fm = R_Cancel_Not_BracketC.Replace(Fm, "")
            Do While Fm.Contains("()")
                Fm = Fm.Replace("()", "")
            Loop
            If Fm = "" Then
                Return True
            End If
        End If
    End Function

    Private Function IsThereVars(ByVal Fm As String) As Boolean
        ' 文字変数が含まれているか
        Dim Vars As String = "abcdefghijklmnopqrstuvwxyz"
        Dim VarsCol As New List(Of Char)
        For Each V As Char In Vars
            VarsCol.Add(V)
        Next
        ' Only lowercase a to z count as variables, which matches the letters allowed by the first
        ' character check.
        Dim p As Integer = Fm.IndexOfAny(VarsCol.ToArray)
        If p = -1 Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Function IsMonomial(ByVal Fm As String) As Boolean

        ' 先頭が+かーなら除去する
        If Fm.StartsWith("-") OrElse Fm.StartsWith("+") Then
            ' Stripping one leading sign lets "-3x" count as a monomial, while "2-3x" keeps its
            ' "-" and does not.
            Fm = Fm.Substring(1)
        End If

        ' 単項式は文字の掛け算の式であり一つの積の形をしていて、積と積は「+」か「-」でしか結ばれない
        ' 故に+-を含まない時は必ず単項式である
        ' 文字、数字、小数点、分数、累乗を消して何も残らなければ単項式
        ' もしそこに「+」「-」あるいはそれ以外の記号が残れば単項式ではないということ

        Dim R As New Regex("[a-z0-9./²³⁴⁵⁶⁷⁸⁹]")
        ' For example, "2x²" reduces to "" and is a monomial, while "x*y" leaves "*" and is not;
        ' an empty string also counts as a monomial.
        Fm = R.Replace(Fm, "")
        If Fm = "" Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
