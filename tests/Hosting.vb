Imports System.Reflection

' The tests show forms, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Does a host's part in the tests: shows a control on a form and pumps messages while it works.
''' </summary>
Friend Module Hosting

    Friend Function ShowOnForm(ByVal ParamArray controls() As Control) As Form
        Dim form As New Form With {.ClientSize = New Size(800, 600)}
        form.Controls.AddRange(controls)
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>
    ''' Pumps messages until condition holds or the time is up, and returns the condition.
    ''' </summary>
    Friend Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 60) As Boolean
        Dim deadline As Date = Date.Now.AddSeconds(seconds)
        While Not condition() AndAlso Date.Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return condition()
    End Function

    ''' <summary>
    ''' Runs action and answers each message box it shows with answer; returns the message boxes seen.
    ''' </summary>
    Friend Function AnsweringMessageBoxes(ByVal answer As DialogResult, ByVal action As Action) As Integer
        Dim seen As Integer = 0
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                       If f.Modal Then
                                           seen += 1
                                           f.DialogResult = answer
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return seen
    End Function

    ''' <summary>
    ''' Calls a control's protected On... method, as the user's mouse or keyboard would.
    ''' </summary>
    Friend Sub Raise(ByVal target As Control, ByVal method As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Type() {e.GetType()}, Nothing).Invoke(target, New Object() {e})
    End Sub

End Module
