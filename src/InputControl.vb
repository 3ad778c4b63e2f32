''' <summary>
''' Validates a formula string once, when the object is built: the constructor runs Main, which
''' checks the string against several rules in turn. For each rule it breaks, Main clears Permit and
''' appends a Japanese message, so one input can collect several messages. Callers read ResultPermit
''' and ResultMessage afterwards. GetTermCount serves the term-count rule by splitting a factor at
''' its signs.
''' </summary>
Public Class InputControl
    Private Permit As Boolean
    Private Message As List(Of String)

    Sub New(ByVal Fm As String)
        Message = New List(Of String)

        Main(Fm)
    End Sub

    Function ResultPermit() As Boolean
        Return Permit
    End Function

    Function ResultMessage() As List(Of String)
        Return Message
    End Function

    Private Sub Main(ByVal Fm As String)
#Region "初期設定"
        Permit = True
#End Region
        '(   )(   )または(   )²という形になないのは不許可
        Dim Reg As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("^\([^()]+\)\([^()]+\)$|^\([^()]+\)²$")
        Dim IsBracketForm As Boolean = Reg.IsMatch(Fm)
        If IsBracketForm = False Then
            Permit = False
            Message.Add("(   )(   )または(   )²という形になっていません。")
        End If

        Dim OriginFormula As String = Fm

        '「( )」の中に何かあるのか取得して、さらに「²」があるならやり直し。
        If Fm.Contains(")²") Then
            ' Drops the leading "(" and the trailing ")²", so "(x+1)²" gives "x+1"; any ² left in
            ' the result lies inside the group.
            Dim InTheParentheses As String = Fm.Substring(1, Fm.Length - 3)
            If InTheParentheses.Contains("²") Then
                Permit = False
                Message.Add("項の中に「²」があります。")
            End If
        Else
            '「²」があるならやり直し(「( )²以外はノーチャンス」)
            If Fm.Contains("²") = True Then
                Permit = False
                Message.Add("項の中に「²」があります。")
            End If
        End If
        Fm = OriginFormula

        ''式から数字符号と括弧と２乗記号を除去して残った単項式は違う文字が入り混じっていたらやり直し。
        Reg = New System.Text.RegularExpressions.Regex("[-+0-9()²]")
        ' Everything except letters becomes @, then runs of @ are collapsed and the ends trimmed.
        ' For example, "(2xy+1)(x-1)" becomes "xy@x", and its segment "xy" has two letters, so it
        ' is refused.
        Fm = Reg.Replace(Fm, "@")
        Do While Fm.Contains("@@")
            Fm = Fm.Replace("@@", "@")
        Loop
        If Fm.StartsWith("@") Then Fm = Fm.Substring(1)
        If Fm.EndsWith("@") Then Fm = Fm.Substring(0, Fm.Length - 1)

        Dim Elements() As String = Fm.Split("@"c)
        For Each Item As String In Elements
            If Item.Length >= 2 Then
                Permit = False
                Message.Add("項の中に変数が２文字含まれています。")
            End If
        Next
        Fm = OriginFormula

        If Fm.Contains(")²") Then
            Dim InTheParentheses As String = Fm.Substring(1, Fm.Length - 3)
            Dim TermCount As Integer = GetTermCount(InTheParentheses)
            If TermCount > 3 Then
                Permit = False
                Message.Add("括弧の中の項が３を超えています。")
            End If
        ElseIf IsBracketForm Then
            ' Only the "(   )(   )" form has two factors to count; other forms were refused above.
            Dim Operation As New List(Of String)
            'まず以下の処理で{単項式}{単項式}の形にする
            Reg = New System.Text.RegularExpressions.Regex("[()]")
            ' For "(x+1)(x-2)", the parentheses become @, giving "@x+1@@x-2@". The ends are then
            ' cut and the middle @@ merged, giving "x+1@x-2", which splits into the two factors;
            ' IsBracketForm guarantees there are exactly two.
            Fm = Reg.Replace(Fm, "@")
            Fm = Fm.Substring(1)
            Fm = Fm.Substring(0, Fm.Length - 1)
            Fm = Fm.Replace("@@", "@")
            '@記号で２分割
            Elements = Fm.Split("@"c)
            Dim Factor1 As String = Elements(0)
            Dim Factor2 As String = Elements(1)
            '２つの単項式をそれぞれ項に分解する
            Dim Factor1Count As Integer = GetTermCount(Factor1)
            Dim Factor2Count As Integer = GetTermCount(Factor2)
            If Factor1Count > 3 OrElse Factor2Count > 3 Then
                Permit = False
                Message.Add("括弧の中の項が３を超えています。")
            End If
        End If
        Fm = OriginFormula

        'ピリオドを含むのは非許可。
        If Fm.Contains(".") Then
            Permit = False
            Message.Add("小数が含まれています。")
        End If
        'スラッシュを含むのは非許可。
        If Fm.Contains("/") Then
            Permit = False
            Message.Add("分数が含まれています。")
        End If
    End Sub

    ''' <summary>
    ''' Counts terms by turning each + or - into @ and splitting on @. A leading sign is removed
    ''' first so it does not add an empty term; for example, "-x+3y-1" becomes "x@3y@1", which is
    ''' three terms.
    ''' </summary>
    Private Function GetTermCount(ByVal Fm As String) As Integer
        '余計な＠字を除去
        Dim Symbol As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("[-+]")
        Fm = Symbol.Replace(Fm, "@")
        If Fm.StartsWith("@") Then Fm = Fm.Substring(1)
        Dim Elements() As String = Fm.Split("@"c)
        Return Elements.Length
    End Function
End Class
