Imports System.Reflection
Imports System.Runtime.InteropServices

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Helpers that drive the program's forms as the program itself does, on the test's thread.
''' </summary>
Module UI
    <DllImport("__Internal")>
    Private Function mono_runtime_set_main_args(argc As Integer, argv As String()) As Integer
    End Function

    ''' <summary>
    ''' Under Mono, Application.StartupPath is the folder of the process's first argument, which
    ''' for the test host is the SDK's folder. Pointing it at the program beside the tests lets
    ''' the forms find Parts\ and the CSV where the build puts them.
    ''' </summary>
    Sub New()
        mono_runtime_set_main_args(1, {New Uri(GetType(FormMain).Assembly.CodeBase).LocalPath})
    End Sub

    Function Forms() As Global.多項式の乗法指南.My.MyProject.MyForms
        Return Global.多項式の乗法指南.My.MyProject.Forms
    End Function

    ''' <summary>A pane of the given width, for BuildPaintData.</summary>
    Function Pane(Width As Integer) As PictureBox
        Return New PictureBox With {.Width = Width}
    End Function

    Function Field(Owner As Object, Name As String) As Object
        Return Owner.GetType.GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Owner)
    End Function

    Sub Run(Owner As Object, Name As String, ParamArray Args() As Object)
        Owner.GetType.GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Owner, Args)
    End Sub

    ''' <summary>The text of each paint line, its segments' texts joined.</summary>
    Function Texts(Lines As Object) As List(Of String)
        Return CType(Lines, List(Of String)).Select(Function(L) String.Concat(L.Split("#"c).Select(Function(S) S.Split("@"c)(0)))).ToList
    End Function

    ''' <summary>
    ''' Runs Act, which opens a modal dialog, presses the dialog's OK from a timer and returns the
    ''' dialog, so that no test waits on it.
    ''' </summary>
    Function CloseDialog(Act As Action) As Form
        Dim Seen As Form = Nothing
        Dim Tm As New Timer With {.Interval = 100}
        AddHandler Tm.Tick, Sub()
                                Seen = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(F) F.Modal)
                                If Seen Is Nothing Then Exit Sub
                                Tm.Stop()
                                If Seen.AcceptButton IsNot Nothing Then Seen.AcceptButton.PerformClick() Else Seen.DialogResult = DialogResult.OK
                            End Sub
        Tm.Start()
        Act()
        Tm.Dispose()
        Return Seen
    End Function

    Function Message(Box As Form) As String
        Return CStr(Box.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Box))
    End Function
End Module

''' <summary>FormMain as the program shows it, closed after each test.</summary>
Public MustInherit Class FormMainTest
    Implements IDisposable
    Protected F As FormMain = Forms.FormMain

    Sub New()
        F.Show()
        Application.DoEvents()
    End Sub

    Protected Sub Start(Product As String)
        F.TxtEq.Text = Product
        F.BtnStart.PerformClick()
        Application.DoEvents()
    End Sub

    Protected Function Lines(Name As String) As List(Of String)
        Return Texts(Field(F, Name))
    End Function

    Sub Dispose() Implements IDisposable.Dispose
        F.Close()
    End Sub
End Class
