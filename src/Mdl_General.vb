''' <summary>
''' Writes one message to a status label and two log boxes. Which outputs get it depends on
''' ModoVs.
''' </summary>
Module Mdl_General
    ''' <summary>
    ''' When set to 1, every call except mode 0 writes to all three outputs, and mode 1 is
    ''' shown.
    ''' </summary>
    Private PRG_DEBUG As Integer = 0
    ''' <summary>
    ''' Status and main box text is cut to this many characters.
    ''' </summary>
    Private PRG_STATUS_MAXLENGTH As Integer = 135
    ''' <summary>
    ''' Subrutina de mensajes
    ''' </summary>
    ''' <param name="MensajeOrg">Cadena de Entrada Origen. La cadena debe ser EN ESPAÑOL.</param>
    ''' <param name="MensajeEx">Cadena de Entrada Extendido. La cadena debe ser EN ESPAÑOL.</param>
    ''' <param name="ModoVs">Mensaje de Salida(0-1.-No hay salida, 2.-Hay Salida status, 3.-Hay Salida en status y archivos de salida, 4.-Hay Salida en archivos de salido)</param>
    ''' <param name="StatusLabel">Referencias a controles (Cadena vacia si no se usa el control)</param>
    ''' <param name="RichTextBox">Referencias a controles (Cadena vacia si no se usa el control)</param>
    ''' <param name="RichTextBoxEx">Referencias a controles (Cadena vacia si no se usa el control)</param>
    ''' <remarks></remarks>
    Public Sub Fcn_Mensajes(ByVal MensajeOrg As String, ByVal MensajeEx As String, ByVal ModoVs As Integer, _
                   Optional ByVal StatusLabel As Label = Nothing, _
                   Optional ByVal RichTextBox As RichTextBox = Nothing, _
                   Optional ByVal RichTextBoxEx As RichTextBox = Nothing)

        ' A single timestamp is taken, so both boxes show the same time for one call.
        Dim TiempoaAct As DateTime = DateTime.Now() 'Hora Actual
        Dim Mensaje1 As String = MensajeOrg

        Try
            ' Mode 2, 3 or 7 goes to the status label. Mode 4, 6 or 7 goes to the main box.
            ' Mode 5, 6 or 7 goes to the extended box. Mode 0 shows nothing, and mode 1 only
            ' shows in debug.
            If ModoVs = 0 Then Exit Sub
            If ModoVs = 1 And Not PRG_DEBUG = 1 Then Exit Sub

            ' For example, a 200-character path shows only its first 135 characters. A Nothing
            ' message throws here and is swallowed by the Catch, so nothing is shown.
            If Mensaje1.Length > PRG_STATUS_MAXLENGTH Then 'REDUCIR EL TAMAÑO DE LA CADENA (NO MUESTRA TODA)
                Mensaje1 = Mensaje1.Substring(0, PRG_STATUS_MAXLENGTH)
            End If

            'STATUS 
            If ModoVs = 2 Or ModoVs = 3 Or ModoVs = 7 Or PRG_DEBUG = 1 Then
                ' A control passed as Nothing is skipped without error.
                If Not StatusLabel Is Nothing Then
                    StatusLabel.Text = Mensaje1
                    ' Update repaints at once, so the text shows while the calling thread is
                    ' still busy with file work.
                    StatusLabel.Update()
                End If
            End If

            'RICHTEXTBOX 
            If ModoVs = 4 Or ModoVs = 6 Or ModoVs = 7 Or PRG_DEBUG = 1 Then
                If Not RichTextBox Is Nothing Then
                    ' Each line is appended by rebuilding the whole Text, so the cost grows
                    ' with the length of the log.
                    RichTextBox.Text = RichTextBox.Text & TiempoaAct.ToString("HH:mm:ss") & " " & Mensaje1 & vbNewLine
                    ' Moving the caret to the end lets ScrollToCaret bring the newest line
                    ' into view.
                    RichTextBox.SelectionStart = RichTextBox.TextLength
                    RichTextBox.ScrollToCaret()
                    Fcn_MensajesNum = Fcn_MensajesNum + 1
                End If
            End If

            'RICHTEXTBOX EXTENDIDO
            If ModoVs = 5 Or ModoVs = 6 Or ModoVs = 7 Or PRG_DEBUG = 1 Then
                If Not RichTextBoxEx Is Nothing Then
                    Dim MensajeEx1 As String = MensajeEx
                    ' When no extended text is given, the extended box gets the same truncated
                    ' line as the main box. Extended text itself is never truncated.
                    If MensajeEx1 = "" Then MensajeEx1 = Mensaje1
                    RichTextBoxEx.Text = RichTextBoxEx.Text & TiempoaAct.ToString("HH:mm:ss") & " " & MensajeEx1 & vbNewLine
                    RichTextBoxEx.SelectionStart = RichTextBoxEx.TextLength
                    RichTextBoxEx.ScrollToCaret()
                    Fcn_MensajesExNum = Fcn_MensajesExNum + 1
                End If
            End If

        Catch ex As Exception
            ' Any error while writing messages is swallowed, so logging never throws into the
            ' calling operation.
            Exit Sub
        End Try

    End Sub

End Module
