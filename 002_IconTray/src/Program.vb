''' <summary>
''' The start: runs Form1, and runs it again while it closes asking for a restart (bRestart), as a
''' change of the colour theme or the PC type does.
''' </summary>
Module Program
    <STAThread()> Sub Main()
        Application.EnableVisualStyles()
        Dim f As Form1
        Do
            f = New Form1
            Try
                Application.Run(f)
            Catch ex As NullReferenceException When f.IsDisposed
                ' Mono fails to show a form that closed in its own Load, as at the end of the trial.
            End Try
        Loop While f.bRestart
    End Sub
End Module
