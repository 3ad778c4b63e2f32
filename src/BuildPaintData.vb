''' <summary>
''' Turns the entries of a pane into FormMain's paint lines: one paint line an entry, its
''' segments "text@font@color@x@y" joined by "#", one character a segment. x is the measured
''' width of what stands before it on the line, y grows by LFU on each line.
''' </summary>
Public Class BuildPaintData
    Private Data As New List(Of String)
    '数式の文字は MathAppli で、ほかは メイリオ で描く
    Private FormulaChars As New System.Text.RegularExpressions.Regex("[0-9A-Za-z+\-(){}=²□ ]")
    Private Const Margin = 10 '描画開始位置 x

    Sub New(ByVal Lines As List(Of String), ByVal Pic As PictureBox)
        Main(Lines, Pic)
    End Sub

    Function Result() As List(Of String)
        Return Data
    End Function

    Private Sub Main(ByVal Lines As List(Of String), ByVal Pic As PictureBox)
        Dim pfc As New Drawing.Text.PrivateFontCollection
        pfc.AddFontFile(Application.StartupPath & "\Parts\" & FormMain.BaseFontName)
        Dim MyFont As New Drawing.Font(pfc.Families(0), 12.5F)
        Dim MeFont As New Drawing.Font("メイリオ", 10)
        Dim Sf As StringFormat = CType(StringFormat.GenericTypographic.Clone, StringFormat)
        Sf.FormatFlags = Sf.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces
        'スクロールバーを除いた幅を超えたら折り返す
        Dim Limit As Single = Pic.Width - SystemInformation.VerticalScrollBarWidth - Margin
        Dim y As Single = 0
        Using g As Graphics = Pic.CreateGraphics
            For Each Line As String In Lines
                Dim Segs As New List(Of String)
                Dim x As Single = 0
                For Each c As String In Line
                    If c = vbCr Then
                        x = 0
                        y += FormMain.LFU
                        Continue For
                    End If
                    Dim ff As String = If(FormulaChars.IsMatch(c), FormMain.MyF, FormMain.MeF)
                    Dim w As Single = g.MeasureString(c, If(ff = FormMain.MyF, MyFont, MeFont), PointF.Empty, Sf).Width
                    If x > 0 AndAlso x + w > Limit Then
                        x = 0
                        y += FormMain.LFU
                    End If
                    Segs.Add(c & "@" & ff & "@" & FormMain.Blk & "@" & CStr(x) & "@" & CStr(y))
                    x += w
                Next
                If Segs.Count = 0 Then Segs.Add("@" & FormMain.MeF & "@" & FormMain.Blk & "@0@" & CStr(y))
                Data.Add(String.Join("#", Segs))
                y += FormMain.LFU
            Next
        End Using
        MyFont.Dispose()
        MeFont.Dispose()
        pfc.Dispose()
    End Sub
End Class
