Namespace My
    ''' <summary>
    ''' Starts FormMain, or the batch check screen Form2 when the single argument is 一括検証.
    ''' </summary>
    Partial Friend Class MyApplication
        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
        Protected Overrides Sub OnCreateMainForm()
            If Me.CommandLineArgs.Count = 1 AndAlso Me.CommandLineArgs(0) = "一括検証" Then
                Me.MainForm = Global.多項式の乗法指南.Form2
            Else
                Me.MainForm = Global.多項式の乗法指南.FormMain
            End If
        End Sub
    End Class
End Namespace
