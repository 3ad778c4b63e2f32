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
End Module
