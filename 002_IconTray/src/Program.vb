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
            Application.Run(f)
        Loop While f.bRestart
    End Sub
End Module
