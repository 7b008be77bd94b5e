Module App
    Public Const Version_H As String = "1"
    Public Const Version_L As String = "02"
    ''' <summary>
    ''' Joins the two parts with a dot, giving "1.02".
    ''' </summary>
    Public Const Version As String = Version_H + "." + Version_L
    Public Const Name As String = "mibeNix"

    Public lineType As Integer = 0

    <STAThread()> _
    Public Sub Main()
        ' Must run before any form is created for visual styles to apply.
        Application.EnableVisualStyles()
        ' Blocks until MainForm closes, then Main returns and the program ends.
        Application.Run(New MainForm)
    End Sub
End Module
