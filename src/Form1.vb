''' <summary>
''' Main window. Once shown, it runs the job that Origen (Opc_Parametro) names on Destino
''' (Opc_Parametro1) and stays open with the log to read.
''' </summary>
Public Class Form1

    Private Sub Form1_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        If String.IsNullOrEmpty(Opc_Parametro) Then Exit Sub

        If Opc_Parametro.EndsWith(PRG_COMPRESS_EXT) Then
            Mdl_Files.Fcn_DecompressFileStream(Opc_Parametro, Opc_Parametro1, 2, Lbl_Status, Rtb_Log, Rtb_LogEx)
        ElseIf Opc_Parametro.EndsWith(PRG_COMPRESSFILESTREAM_EXT) Then
            Mdl_Files.Fcn_ComDecompressFileStream(2, Opc_Parametro, Opc_Parametro1, Lbl_Status, Rtb_Log, Rtb_LogEx)
        Else
            Mdl_Files.Fcn_ComDecompressFileStream(1, Opc_Parametro, Opc_Parametro1, Lbl_Status, Rtb_Log, Rtb_LogEx)
        End If
    End Sub

End Class
