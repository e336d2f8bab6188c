''' <summary>
''' The program's shared settings and its start. DataAccess1.access fills servername from data.dat
''' and sapass from pass.dat.
''' </summary>
Public Module settings
    Public servername As String
    Public sapass As String

    Sub Main()
        Application.Run(New date_up)
    End Sub
End Module
