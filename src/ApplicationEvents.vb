Namespace My

    ''' <summary>
    ''' Startup keeps the first two command-line arguments, Origen and Destino, in Module1 for
    ''' Form1 to read.
    ''' </summary>
    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            If e.CommandLine.Count > 0 Then Opc_Parametro = e.CommandLine(0)
            If e.CommandLine.Count > 1 Then Opc_Parametro1 = e.CommandLine(1)
        End Sub

    End Class

End Namespace
