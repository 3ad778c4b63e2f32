Imports System.IO

Public Class ToolTests
    Inherits FormMainTest

    ''' <summary>
    ''' The sheet the menu reads, one problem per non-empty line.
    ''' </summary>
    Private ReadOnly Sheet As String = Path.Combine(Application.StartupPath, "Parts", "PolyMulSheet.txt")

    <Fact>
    Sub ProblemSheet_OpensBesideInTwoColumnsAndAClickSetsTheProduct()
        F.問題シートToolStripMenuItem.PerformClick()
        Dim S = Forms.PolyMulSheet
        Try
            Dim Labels = S.Controls.OfType(Of Label).ToList
            ' One label per non-empty line, with the sheet placed against the main window's right
            ' edge.
            Assert.Equal(File.ReadAllLines(Sheet).Count(Function(L) L <> ""), Labels.Count)
            Assert.Equal(F.Left + F.Width, S.Left)
            ' Label 10 opens the second column: same top as label 0, to the right of it.
            Assert.Equal(Labels(0).Top, Labels(10).Top)
            Assert.True(Labels(10).Left > Labels(0).Right)
            ' The sheet shows a full-width minus, and a click puts the ASCII "-" into the product
            ' box, which Start then accepts.
            Assert.Equal("(x－5)(x+1)", Labels(1).Text)
            ' OnClick is called by reflection to raise Click as a mouse click would.
            Run(Labels(1), "OnClick", EventArgs.Empty)
            Assert.Equal("(x-5)(x+1)", F.TxtEq.Text)
            F.BtnStart.PerformClick()
            Assert.Equal({"(x-5)(x+1)　を展開します。"}, Lines("ProcessData"))
        Finally
            S.Close()
        End Try
    End Sub

    <Fact>
    Sub ProblemSheet_MissingOrOverTwentyIsRefused()
        ' The sheet is kept and written back in Finally so that later tests read it unchanged.
        Dim Kept = File.ReadAllText(Sheet)
        Try
            File.Delete(Sheet)
            Assert.Equal("問題シートが見つかりません。", Message(CloseDialog(Sub() F.問題シートToolStripMenuItem.PerformClick())))
            ' Twenty-one lines pass the limit of 20.
            File.WriteAllLines(Sheet, Enumerable.Range(1, 21).Select(Function(N) "(x+" & N & ")²"))
            Assert.Equal("問題数が20問を超えています。", Message(CloseDialog(Sub() F.問題シートToolStripMenuItem.PerformClick())))
        Finally
            File.WriteAllText(Sheet, Kept)
        End Try
    End Sub

    <Fact>
    Sub SoftwareKeyboard_StartsAtTheBottomLeftOfTheMainWindow()
        F.ソフトウェアキーボードKToolStripMenuItem.PerformClick()
        ' The keyboard process is found through /proc, whose cmdline separates arguments with NUL
        ' characters.
        Dim Keyboard = Process.GetProcesses().First(Function(P) File.Exists("/proc/" & P.Id & "/cmdline") AndAlso File.ReadAllText("/proc/" & P.Id & "/cmdline").Contains("SKPoMu.exe"))
        Try
            Dim Args = File.ReadAllText("/proc/" & Keyboard.Id & "/cmdline").Split(ChrW(0))
            ' The position argument is "x,y" of the main window's bottom-left corner.
            Assert.Contains(F.Left & "," & (F.Top + F.Height), Args)
            ' False means the keyboard is still running after a second; Finally kills it.
            Assert.False(Keyboard.WaitForExit(1000))
        Finally
            Keyboard.Kill()
        End Try
    End Sub

    <Fact>
    Sub Manual_StandsBesideTheProgramAsAPdf()
        Dim Manual = Application.StartupPath + "\Parts\多項式の乗法指南操作説明書.pdf"
        ' The first four bytes must be the PDF signature.
        Assert.Equal("%PDF", Text.Encoding.ASCII.GetString(File.ReadAllBytes(Manual), 0, 4))
    End Sub

    <Fact>
    Sub About_ShowsTitleAndVersionAndClosesOnOK()
        ' CloseDialog presses the about box's OK and returns it, so it must be hidden afterward.
        Dim Box = CType(CloseDialog(Sub() F.バージョン情報AToolStripMenuItem.PerformClick()), AboutBox1)
        Dim Part = GetType(AboutBox1).Assembly
        Assert.Equal("多項式の乗法指南", Box.LabelProductName.Text)
        Assert.Equal("バージョン " & Part.GetName.Version.ToString, Box.LabelVersion.Text)
        Assert.False(Box.Visible)
    End Sub
End Class

Public Class Form2Tests
    Implements IDisposable
    ''' <summary>
    ''' The default Form2 instance, shown for each test and closed by Dispose.
    ''' </summary>
    Private F As Form2 = Forms.Form2

    Sub New()
        F.Show()
    End Sub

    <Fact>
    Sub Button1_ChecksEveryRowOfTheCsv()
        F.Button1.PerformClick()
        Dim Rows = F.DataGridView1.Rows.Cast(Of DataGridViewRow).Where(Function(R) Not R.IsNewRow).ToList
        ' One grid row per CSV line after the header, numbered from 1.
        Assert.Equal(File.ReadAllLines(Path.Combine(Application.StartupPath, "多項式の乗法指南一括検証.csv")).Length - 1, Rows.Count)
        Assert.Equal("1", Rows(0).HeaderCell.Value)
        Dim Cells = Function(R As DataGridViewRow) String.Join(",", R.Cells.Cast(Of DataGridViewCell).Select(Function(C) C.Value.ToString))
        Assert.Equal("(x+2)(x+3),○,○,○,x²+5x+6,x²+5x+6,○", Cells(Rows(0)))
        ' Every row but the last two gets ○ in column 6.
        Assert.All(Rows.Take(Rows.Count - 2), Sub(R) Assert.Equal("○", R.Cells(6).Value))
        ' The unclosed product is marked ✕ in the first check column and leaves the later cells
        ' empty; the two-letter term passes that column and is marked ✕ in the next.
        Assert.Equal("(x+2)(x+,✕,,,,,", Cells(Rows(Rows.Count - 2)))
        Assert.Equal("(xy+1)(x+2),○,✕,,,,", Cells(Rows.Last))
    End Sub

    <Fact>
    Sub EnterInTheNumberBox_ListsTheHintsAndAnswersOfThatRow()
        ' Row 19 is (2x+3)(x+1): hints and answers are listed from [0], with the "end" entry and
        ' its empty hint last.
        F.TxtFmN.Text = "19"
        Run(F, "TxtFmN_PreviewKeyDown", F.TxtFmN, New PreviewKeyDownEventArgs(Keys.Enter))
        Assert.Equal("[0]順番にかけていきます。" & vbCrLf & "[1]同類項をまとめます。" & vbCrLf & "[2]" & vbCrLf, F.TxtAdv.Text)
        Assert.Equal("(2x+3)(x+1)" & vbCrLf & vbCrLf & "[0]2x²+2x+3x+3" & vbCrLf & "[1]2x²+5x+3" & vbCrLf & "[2]end" & vbCrLf, F.TxtRightAns.Text)
    End Sub

    <Fact>
    Sub EnterInTheNumberBox_RefusesANumberOutsideTheRowsAndARowThatCannotBeSolved()
        Dim Count = File.ReadAllLines(Path.Combine(Application.StartupPath, "多項式の乗法指南一括検証.csv")).Length - 1
        Dim Enter = Sub() Run(F, "TxtFmN_PreviewKeyDown", F.TxtFmN, New PreviewKeyDownEventArgs(Keys.Enter))
        ' An empty box and one past the last row both get the range message.
        For Each No In {"", (Count + 1).ToString}
            F.TxtFmN.Text = No
            Assert.Equal("式番号には1から" & Count & "までの数を入れてください。", Message(CloseDialog(Enter)))
        Next
        ' The next-to-last row is the unclosed product, which cannot be solved and leaves the hint
        ' box empty.
        F.TxtFmN.Text = (Count - 1).ToString
        Assert.Equal("(x+2)(x+　は計算できません。", Message(CloseDialog(Enter)))
        Assert.Equal("", F.TxtAdv.Text)
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        F.Close()
    End Sub
End Class
