''' <summary>
''' Drives the program's modal dialogs from the tests: an answer waits for a form of a type to be
''' shown and then acts on it, as a user would.
''' </summary>
Friend Module UI
    Friend Sub WhenShown(Of T As Form)(ByVal answer As Action(Of T))
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If TypeOf f Is T AndAlso f.Visible Then
                                           timer.Stop()
                                           answer(CType(f, T))
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>
    ''' Pumps the message loop until the condition holds or ten seconds pass.
    ''' </summary>
    Friend Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim stopAt As Date = Now.AddSeconds(10)
        Do Until condition() OrElse Now > stopAt
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub
End Module
