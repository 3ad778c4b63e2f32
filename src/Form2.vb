''' <summary>
''' Checks every formula in a CSV file kept in the application folder, and shows the working for one
''' chosen formula. Button1_Click drops the header line and passes each formula through three stages
''' in order: IsOKAsFormula, then InputControl, then PolyMul. It stops at the first stage that fails
''' and fills one grid row per formula with ○ or ✕ for each stage, plus the computed and expected
''' answers. Button2_Click rereads the same file, picks the formula whose 1-based number is typed in
''' TxtFmN, and lists PolyMul's ResultAdv and ResultRightAns arrays line by line. Pressing Enter in
''' TxtFmN runs Button2_Click.
''' </summary>
Public Class Form2
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        ' The file is reread on each click, so edits to the CSV show up without restarting, and
        ' every line is buffered before any parsing starts.
        Dim sr As New System.IO.StreamReader(
            Application.StartupPath & "\多項式の乗法指南一括検証.csv",
            System.Text.Encoding.UTF8)

        ' ファイル一行ごとに読み込んでいく
        Dim TotalList As New List(Of String)
        Do Until sr.EndOfStream
            TotalList.Add(sr.ReadLine())
        Loop
        sr.Close()

        Dim CollFm As New List(Of String)
        Dim CollAns As New List(Of String)

        For Each Row As String In TotalList
            ' A line without a comma has an empty answer, and a comma inside a formula shifts text
            ' into the answer column.
            Dim cols As String() = Row.Split(","c)
            ' Split returns at least one element, so cols(0) exists even for an empty line.
            CollFm.Add(cols(0))
            CollAns.Add(If(cols.Length > 1, cols(1), ""))
        Next

        ' The first line is a header and is dropped from both lists together, which keeps
        ' CollAns(i) paired with CollFm(i). The file must hold at least that line, since
        ' RemoveAt(0) on an empty list throws.
        CollFm.RemoveAt(0)
        CollAns.RemoveAt(0)

        'datatableを作成
        Dim dt As New System.Data.DataTable

        'datatableに列を追加する
        dt.Columns.Add("多項式の積")
        ' Column 0 holds the formula, columns 1 to 3 the outcome of each check stage, 4 the
        ' computed answer, 5 the expected answer from the file and 6 whether the two match.
        dt.Columns.Add("数式判定")
        dt.Columns.Add("入力規制")
        dt.Columns.Add("エラー無し")
        dt.Columns.Add("計算結果")
        dt.Columns.Add("正答")
        dt.Columns.Add("正誤")

        ' i moves in step with the loop and is raised after every branch, so it always indexes the
        ' expected answer for the current formula.
        Dim i As Integer = 0

        For Each Fm As String In CollFm
            Dim newRow As System.Data.DataRow = dt.NewRow()

            newRow(0) = Fm
            Dim FmR As New IsOKAsFormula(Fm)
            Dim FmHantei As Boolean = FmR.ResultIsCorrect()

            ' A failed stage marks ✕ and blanks every later column, so a stage runs only after all
            ' earlier stages gave ○.
            If FmHantei Then

                newRow(1) = "○"


                Dim InputR As New InputControl(Fm)
                Dim InputHantei As Boolean = InputR.ResultPermit()

                If InputHantei Then

                    newRow(2) = "○"

                    ' Any exception from PolyMul's constructor or from ResultRightAns lands in the
                    ' Catch and overwrites column 3 with ✕. This includes taking an element from
                    ' an array shorter than two. Columns 5 and 6 then stay unset.
                    Try

                        Dim PolyMulResult As New PolyMul(Fm)

                        newRow(3) = "○"

                        Dim PolyResult As String() = PolyMulResult.ResultRightAns()
                        ' The element before the last one is taken as the final answer; for
                        ' example, with five elements, index 3 is used.
                        Dim PolyResultRightAns As String = PolyResult(PolyResult.Length - 2)

                        newRow(4) = PolyResultRightAns
                        newRow(5) = CollAns(i)

                        ' This is an exact string comparison, so a result differing from the CSV
                        ' answer by any character counts as ✕.
                        If PolyResultRightAns = CollAns(i) Then

                            newRow(6) = "○"


                        Else

                            newRow(6) = "✕"

                        End If

                    Catch ex As Exception

                        newRow(3) = "✕"
                        newRow(4) = ""

                    End Try



                Else

                    newRow(2) = "✕"
                    newRow(3) = ""
                    newRow(4) = ""
                    newRow(5) = ""
                    newRow(6) = ""

                End If

            Else

                newRow(1) = "✕"
                newRow(2) = ""
                newRow(3) = ""
                newRow(4) = ""
                newRow(5) = ""
                newRow(6) = ""

            End If

            dt.Rows.Add(newRow)
            i += 1
        Next

        ' Row headers are numbered from 1 after binding, matching the numbers that TxtFmN accepts
        ' in Button2_Click.
        DataGridView1.DataSource = dt

        ' 行番号表示
        For j As Integer = 0 To (DataGridView1.Rows.Count - 1)

            DataGridView1.Rows(j).HeaderCell.Value = (j + 1).ToString()

        Next
        ' ヘッダーのオートサイズ
        DataGridView1.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Output below is inserted through SelectedText, so both boxes are emptied first.
        TxtAdv.Text = ""
        TxtRightAns.Text = ""
        Dim sr As New System.IO.StreamReader(
            Application.StartupPath & "\多項式の乗法指南一括検証.csv",
            System.Text.Encoding.UTF8)

        ' ファイル一行ごとに読み込んでいく
        Dim TotalList As New List(Of String)
        Do Until sr.EndOfStream
            TotalList.Add(sr.ReadLine())
        Loop
        sr.Close()

        Dim CollFm As New List(Of String)
        Dim CollAns As New List(Of String)

        For Each Row As String In TotalList
            Dim cols As String() = Row.Split(","c)
            CollFm.Add(cols(0))
            CollAns.Add(If(cols.Length > 1, cols(1), ""))
        Next

        CollFm.RemoveAt(0)
        CollAns.RemoveAt(0)

        ' Row headers count from 1, and a number outside the rows is refused.
        Dim No As Integer
        ' For example, with 10 formulas, "abc", "0" or "11" shows the message and stops, while "3"
        ' selects CollFm(2).
        If Not Integer.TryParse(TxtFmN.Text, No) OrElse No < 1 OrElse No > CollFm.Count Then
            MessageBox.Show(Me, "式番号には1から" & CollFm.Count & "までの数を入れてください。", "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim Fm As String = CollFm(No - 1)

        ' No syntax or input-rule check runs here before PolyMul, so a formula it cannot take is
        ' caught as in Button1_Click.
        Dim Adv As String()
        Dim RightAns As String()
        Try
            Dim PolyMulResult As New PolyMul(Fm)
            Adv = PolyMulResult.ResultAdv()
            RightAns = PolyMulResult.ResultRightAns()
        Catch ex As Exception
            MessageBox.Show(Me, Fm & "　は計算できません。", "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try


        Dim i As Integer = 0
        ' Each assignment to SelectedText inserts at the caret and moves the caret past the
        ' insert, so lines append in order, each prefixed with its 0-based index.
        For Each Tx As String In Adv
            TxtAdv.SelectedText = "[" & i.ToString & "]"
            TxtAdv.SelectedText = Tx & vbNewLine
            i += 1
        Next

        TxtRightAns.SelectedText = Fm & vbNewLine & vbNewLine

        i = 0
        For Each Tx As String In RightAns
            TxtRightAns.SelectedText = "[" & i.ToString & "]"
            TxtRightAns.SelectedText = Tx & vbNewLine
            i += 1
        Next

    End Sub

    Private Sub TxtFmN_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles TxtFmN.PreviewKeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter in TxtFmN acts as a click on Button2.
            Button2.PerformClick()
        End If
    End Sub

    Private Sub TxtFmN_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtFmN.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            ' Marking the Enter key press handled keeps the text box from processing that
            ' character after PreviewKeyDown has already run the click.
            e.Handled = True
        End If
    End Sub
End Class
