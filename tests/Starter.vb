<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Starter

    ''' <summary>
    ''' Text of each message box shown during the last start.
    ''' </summary>
    Public Messages As New List(Of String)

    ''' <summary>
    ''' Starts the program as a user does, on a new database unless fresh is False. A timer
    ''' answers its message boxes, runs onMain on Form1 once it is shown, then closes it.
    ''' </summary>
    Public Sub StartProgram(Optional fresh As Boolean = True, Optional onMain As Action(Of Form1) = Nothing)

        If fresh Then IO.File.Delete(IO.Path.Combine(Application.StartupPath, "ThinBookShelf.db"))
        Messages.Clear()
        Dim tm As New Timer With {.Interval = 50}
        AddHandler tm.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    If f.GetType().Name = "MessageBoxForm" Then
                        Messages.Add(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                        f.Close()
                    ElseIf TypeOf f Is Form1 AndAlso f.Visible Then
                        tm.Stop()
                        If onMain IsNot Nothing Then onMain(f)
                        f.Close()
                    End If
                Next
            End Sub
        tm.Start()
        main()
        tm.Stop()

    End Sub

End Module
