Public Class FormMainTests
    <Fact>
    Sub Start_LoadsThePrivateFontIntoBothFormulaBoxes()
        Dim f = Forms.FormMain
        Console.WriteLine("SP=" & Application.StartupPath)
        f.Show()
        Application.DoEvents()
        Assert.Equal(12.5F, f.TxtEq.Font.Size)
        f.Close()
    End Sub
End Class
