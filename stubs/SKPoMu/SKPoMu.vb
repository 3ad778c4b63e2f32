''' <summary>
''' Stand-in for the software keyboard Parts\SKPoMu.exe, outside code that is not in this
''' repository: only a window titled SoftwareKeyboard, placed at the "x,y" it is given.
''' </summary>
Module SKPoMu
    Sub Main(ByVal Args As String())
        Dim Xy() As String = Args(0).Split(","c)
        Dim Keyboard As New Form With {
            .Text = "SoftwareKeyboard",
            .StartPosition = FormStartPosition.Manual,
            .Location = New Point(CInt(Xy(0)), CInt(Xy(1)))}
        Application.Run(Keyboard)
    End Sub
End Module
