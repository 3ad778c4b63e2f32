''' <summary>
''' Shows each string in Formulas as a clickable label in a tool window placed just right of
''' FormMain, and a click copies that string into FormMain.TxtEq. Formulas must be set before the
''' window is shown, because the Shown handler builds the labels from it. Labels display ASCII
''' hyphens as full-width minus signs, and the click handler converts them back.
''' </summary>
Public Class PolyMulSheet
    Public Formulas As List(Of String)

    Private Sub PolyMulSheet_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Left = FormMain.Left + FormMain.Width
        Me.Top = FormMain.Top
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        Text = "問題シート"
    End Sub

    ''' <summary>
    ''' Does nothing while TxtEq is disabled; otherwise it replaces the text instead of appending,
    ''' and puts the caret at the end.
    ''' </summary>
    Private Sub lbl_Click(sender As Object, e As EventArgs)
        With FormMain
            .Select()
            If FormMain.TxtEq.Enabled Then
                Dim l As Label = sender
                Dim txt As String = l.Text
                txt = txt.Replace("－", "-")
                .TxtEq.Text = Trim(txt)
                .Select()
                .TxtEq.SelectionStart = .TxtEq.Text.Length
            End If
        End With
    End Sub

    Private Sub PolyMulSheet_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim lbls(Formulas.Count - 1) As Label
        For i = 0 To lbls.Length - 1
            lbls(i) = New Label()
            Controls.Add(lbls(i))
            lbls(i).Font = New Font("メイリオ", Font.Size)
            lbls(i).AutoSize = True
        Next
        Dim LeftMargin, TopMargin, rightPos, bottomPos, xpos, ypos, maxW As Integer
        LeftMargin = 15
        TopMargin = 15
        rightPos = 0
        bottomPos = 0
        xpos = LeftMargin
        ypos = TopMargin
        maxW = 0

        For Each eq As String In Formulas
            Dim idx As Integer = Formulas.IndexOf(eq)
            lbls(idx).Text = eq.Replace("-", "－")
            lbls(idx).Location = New Point(xpos, ypos)
            If lbls(idx).Width > maxW Then maxW = lbls(idx).Width
            If lbls(idx).Location.X + lbls(idx).Width > rightPos Then
                rightPos = lbls(idx).Location.X + lbls(idx).Width
            End If
            If lbls(idx).Location.Y + lbls(idx).Height > bottomPos Then
                bottomPos = lbls(idx).Location.Y + lbls(idx).Height
            End If
            ' Labels stack 30 pixels apart; after index 9 the next label starts a new column at
            ' the top, 70 pixels past the widest label so far (widest 200 gives x = 270).
            If idx = 9 Then
                ypos = TopMargin
                xpos = maxW + 70
            Else
                ypos += 30
            End If
        Next

        ' rightPos and bottomPos already include the left and top margins, so adding twice the
        ' margin leaves 30 pixels past the farthest label.
        Me.ClientSize = New Size(LeftMargin * 2 + rightPos, TopMargin * 2 + bottomPos)
        For Each l As Label In lbls
            AddHandler l.Click, AddressOf Me.lbl_Click
        Next
    End Sub

End Class
