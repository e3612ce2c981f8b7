Imports SQLServerPrint2005

''' <summary>
''' Drives the program's modal dialogs from the tests: an answer waits for a form of a type to be
''' shown and then acts on it, as a user would. Error reports (frmError) are closed and kept in
''' Errors, so that a test fails on them instead of waiting.
''' </summary>
Friend Module UI
    Friend ReadOnly Errors As New List(Of String)
    Private WithEvents ErrorWatch As Timer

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
        If ErrorWatch Is Nothing Then ErrorWatch = New Timer With {.Interval = 100, .Enabled = True}
    End Sub

    Private Sub ErrorWatch_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles ErrorWatch.Tick
        For Each f As frmError In Application.OpenForms.OfType(Of frmError).Where(Function(x) x.Visible).ToList
            Errors.Add(f.txtBody.Text)
            f.Close()
        Next
    End Sub

    ''' <summary>
    ''' Pumps the message loop until the condition holds or ten seconds pass.
    ''' </summary>
    Friend Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim stopAt As Date = Now.AddSeconds(10)
        If ErrorWatch Is Nothing Then ErrorWatch = New Timer With {.Interval = 100, .Enabled = True}
        Do Until condition() OrElse Now > stopAt
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>A Mono WinForms field that has no public way in (message box text, file dialog parts).</summary>
    Friend Function Hidden(ByVal owner As Object, ByVal name As String) As Object
        Dim type As Type = owner.GetType
        Do Until type.GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) IsNot Nothing
            type = type.BaseType
        Loop
        Return type.GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(owner)
    End Function
End Module
