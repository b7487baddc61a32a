''' <summary>
''' The part of frmBackup that both programs share; each compiles this file into its own form.
''' </summary>
Partial Class frmBackup

    ''' <summary>
    ''' Shows a message on the window's own thread, also when a worker asks: under Mono, a message
    ''' box on a worker thread can crash the program.
    ''' </summary>
    Private Function MsgBox(ByVal Prompt As Object) As MsgBoxResult
        If Me.InvokeRequired Then Return Me.Invoke(Function() Interaction.MsgBox(Prompt))
        Return Interaction.MsgBox(Prompt)
    End Function

End Class
