''' <summary>
''' Runs the window messages on the test's thread, as a program's message loop would, for the tests that drive the forms.
''' </summary>
Public Module TestWindows
    ''' <summary>Pumps the window messages until done holds or the seconds pass; gives back done().</summary>
    Public Function PumpUntil(done As Func(Of Boolean), Optional seconds As Integer = 10) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do Until done() OrElse sw.Elapsed.TotalSeconds > seconds
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return done()
    End Function

    ''' <summary>Answers the next modal window of type T (a dialog or a message box) from within its modal loop.</summary>
    Public Sub Answer(Of T As Form)(answer As Action(Of T))
        Dim tm As New Timer With {.Interval = 50}
        AddHandler tm.Tick, Sub()
                                Dim dlg As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Modal)
                                If dlg Is Nothing Then Return
                                tm.Dispose()
                                answer(dlg)
                            End Sub
        tm.Start()
    End Sub
End Module
