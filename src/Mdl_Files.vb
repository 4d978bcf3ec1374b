Imports System.IO
Imports System.IO.Compression

''' <summary>
''' Helpers that GZip single files and extract ZIP packages into a folder. Progress goes through
''' Fcn_Mensajes in the language chosen by Opc_Cab.Idioma. Every exit sets the form cursor back
''' to Default.
''' </summary>
Module Mdl_Files
    ''' <summary>
    ''' Comprimir o descomprimir archivo
    ''' </summary>
    ''' <param name="Modo"></param>
    ''' <param name="Origen"></param>
    ''' <param name="Destino"></param>
    ''' <param name="StatusLabel">Referencias a controles (Cadena vacia si no se usa el control)</param>
    ''' <param name="RichTextBox">Referencias a controles (Cadena vacia si no se usa el control)</param>
    ''' <param name="RichTextBoxEx">Referencias a controles (Cadena vacia si no se usa el control)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Fcn_ComDecompressFileStream(ByVal Modo As Integer, ByVal Origen As String, ByVal Destino As String, _
                                   Optional ByVal StatusLabel As Label = Nothing, _
                                   Optional ByVal RichTextBox As RichTextBox = Nothing, _
                                   Optional ByVal RichTextBoxEx As RichTextBox = Nothing) As Boolean

        ' Modo 1 compresses and Modo 2 decompresses. Any other value does nothing and returns
        ' the Boolean default, False.
        If Modo = 1 Then
            Return Fcn_CompressFileStream(Origen, Destino, StatusLabel, RichTextBox, RichTextBoxEx)
        End If

        If Modo = 2 Then
            ' This always passes file mode 1, so the ZIP folder mode of
            ' Fcn_DecompressFileStream cannot be reached through this dispatcher.
            Return Fcn_DecompressFileStream(Origen, Destino, 1, StatusLabel, RichTextBox, RichTextBoxEx)
        End If

    End Function

    ''' <summary>
    ''' Comprimir archivo usando la clase FileInfo
    ''' </summary>
    ''' <param name="sourceFile">Archivo Origen</param>
    ''' <param name="destFile">Archivo Destino</param>
    ''' <param name="StatusLabel">Referencias a controles (Cadena vacia si no se usa el control)</param>
    ''' <param name="RichTextBox">Referencias a controles (Cadena vacia si no se usa el control)</param>
    ''' <param name="RichTextBoxEx">Referencias a controles (Cadena vacia si no se usa el control)</param>
    ''' <returns></returns>
    ''' <remarks>Comprimir archivo usando la clase FileInfo y GZipStream (.net 3.5)</remarks>
    Function Fcn_CompressFileStream(ByVal sourceFile As String, ByVal destFile As String, _
                                   Optional ByVal StatusLabel As Label = Nothing, _
                                   Optional ByVal RichTextBox As RichTextBox = Nothing, _
                                   Optional ByVal RichTextBoxEx As RichTextBox = Nothing) As Boolean

        Dim Mensaje As String
        Dim Mensaje2 As String = ""
        Dim MensajeOrg As String         'Cadena que almacena el texto principal


        Dim cfi As FileInfo = Nothing


        ' A missing source is logged to both rich boxes (mode 6) and returns False before the
        ' destination is touched.
        If Not My.Computer.FileSystem.FileExists(sourceFile) Then
            If Opc_Cab.Idioma = Module1.PRG_ID_ESP Then Mensaje = "El archivo de origen no existe: "
            If Opc_Cab.Idioma = Module1.PRG_ID_ENG Then Mensaje = "The source file does not exist: "
            MensajeOrg = Mensaje & sourceFile
            Mdl_General.Fcn_Mensajes(MensajeOrg, "", 6, StatusLabel, RichTextBox, RichTextBoxEx)
            Form1.Cursor = Cursors.Default
            Return False
        End If

        ' The old destination is deleted before compressing. If compression then fails or is
        ' skipped, no destination file is left.
        If My.Computer.FileSystem.FileExists(destFile) Then
            My.Computer.FileSystem.DeleteFile(destFile)
        End If

        If Opc_Cab.Idioma = Module1.PRG_ID_ESP Then Mensaje = "Comprimiendo archivo de clonado en: "
        If Opc_Cab.Idioma = Module1.PRG_ID_ENG Then Mensaje = "Compressing cloned file in: "
        MensajeOrg = Mensaje & destFile
        ' Mode 3 writes only to the status label.
        Mdl_General.Fcn_Mensajes(MensajeOrg, "", 3, StatusLabel, RichTextBox, RichTextBoxEx)


        If Opc_Cab.Idioma = Module1.PRG_ID_ESP Then Mensaje2 = "Completado."
        If Opc_Cab.Idioma = Module1.PRG_ID_ENG Then Mensaje2 = "Completed."


        Try
            cfi = New FileInfo(sourceFile)
            ' The source is opened before the attribute check, so a locked source fails here
            ' even when it would have been skipped.
            Using sFileStream = cfi.OpenRead
                ' Hidden files and names ending in ".gz" (case-sensitive, so ".GZ" still
                ' passes) are not compressed. The function still reports success and returns
                ' True for them.
                If Not (File.GetAttributes(cfi.FullName) And FileAttributes.Hidden) = FileAttributes.Hidden And cfi.Extension <> PRG_COMPRESSFILESTREAM_EXT Then
                    Using dFileStream = File.Create(destFile)
                        ' The nested Using blocks dispose the GZipStream before the
                        ' FileStream. That writes the gzip trailer to the file before the file
                        ' is closed.
                        Using compressStream = New GZipStream(dFileStream, CompressionMode.Compress)
                            sFileStream.CopyTo(compressStream)
                        End Using
                    End Using
                End If
            End Using

        Catch ex As Exception
            ' Spanish is the default text here and only English replaces it, so any other
            ' language setting still gets a message.
            Dim Mns1 As String = "Error comprimiendo: " & sourceFile & " en: " & destFile
            If Opc_Cab.Idioma = Module1.PRG_ID_ENG Then Mns1 = "Error compressing: " & sourceFile & " in: " & destFile

            ' The short text goes to the main box. The extended box also gets the HResult and
            ' exception message.
            Mdl_General.Fcn_Mensajes(Mns1, Mns1 & " - Error: (" & ex.HResult & ") " & ex.Message, 6, StatusLabel, RichTextBox, RichTextBoxEx)
            ' "Completed" is written to the status label even on failure, so the label shows
            ' that the step ended, not that it succeeded.
            Mdl_General.Fcn_Mensajes(Mensaje2, "", 3, StatusLabel, RichTextBox, RichTextBoxEx)
            Form1.Cursor = Cursors.Default
            Return False
        End Try


        If Opc_Cab.Idioma = Module1.PRG_ID_ESP Then Mensaje = "Creado archivo de clonado comprimido en: "
        If Opc_Cab.Idioma = Module1.PRG_ID_ENG Then Mensaje = "Compressed clone file created in: "
        MensajeOrg = Mensaje & destFile
        Mdl_General.Fcn_Mensajes(MensajeOrg, "", 6, StatusLabel, RichTextBox, RichTextBoxEx)
        Mdl_General.Fcn_Mensajes(Mensaje2, "", 3, StatusLabel, RichTextBox, RichTextBoxEx)

        Form1.Cursor = Cursors.Default
        Return True

    End Function


    ''' <summary>
    '''  Descomprimir archivo usando la clase FileInfo
    ''' </summary>
    ''' <param name="sourceFile">Archivo Origen</param>
    ''' <param name="destFile">Archivo Destino</param>
    ''' <param name="Modo">Modo de uso 1=Archivo 2= Carpeta</param>
    ''' <param name="StatusLabel">Referencias a controles (Cadena vacia si no se usa el control)</param>
    ''' <param name="RichTextBox">Referencias a controles (Cadena vacia si no se usa el control)</param>
    ''' <param name="RichTextBoxEx">Referencias a controles (Cadena vacia si no se usa el control)</param>
    ''' <returns></returns>
    ''' <remarks>Descomprimir archivo usando la clase FileInfo y GZipStream (.net 3.5)</remarks>
    Function Fcn_DecompressFileStream(ByVal sourceFile As String, ByVal destFile As String, ByVal Modo As Integer, _
                                   Optional ByVal StatusLabel As Label = Nothing, _
                                   Optional ByVal RichTextBox As RichTextBox = Nothing, _
                                   Optional ByVal RichTextBoxEx As RichTextBox = Nothing) As Boolean

        Dim Mensaje As String
        Dim Mensaje2 As String = ""
        Dim MensajeOrg As String         'Cadena que almacena el texto principal
        Dim DestinoZipEx As String = "" 'Puntero al archivo comprimido en modo =2
        Dim ErrorZipEx As Boolean = False 'Alguna entrada del modo 2 no se pudo extraer


        If Not My.Computer.FileSystem.FileExists(sourceFile) Then
            If Opc_Cab.Idioma = Module1.PRG_ID_ESP Then Mensaje = "El archivo de origen no existe: "
            If Opc_Cab.Idioma = Module1.PRG_ID_ENG Then Mensaje = "The source file does not exist: "
            MensajeOrg = Mensaje & sourceFile
            Mdl_General.Fcn_Mensajes(MensajeOrg, "", 6, StatusLabel, RichTextBox, RichTextBoxEx)
            Form1.Cursor = Cursors.Default
            Return False
        End If

        ' Only in file mode is the destination a file to replace. In folder mode destFile is
        ' the target folder, which is kept and its files are overwritten entry by entry.
        If Modo = 1 And My.Computer.FileSystem.FileExists(destFile) Then
            My.Computer.FileSystem.DeleteFile(destFile)
        End If


        If Opc_Cab.Idioma = Module1.PRG_ID_ESP Then Mensaje = "Descomprimiendo archivo de clonado en: "
        If Opc_Cab.Idioma = Module1.PRG_ID_ENG Then Mensaje = "Decompressing cloned file in: "
        MensajeOrg = Mensaje & destFile
        Mdl_General.Fcn_Mensajes(MensajeOrg, "", 3, StatusLabel, RichTextBox, RichTextBoxEx)

        If Opc_Cab.Idioma = Module1.PRG_ID_ESP Then Mensaje2 = "Completado."
        If Opc_Cab.Idioma = Module1.PRG_ID_ENG Then Mensaje2 = "Completed."


        Try
            If Modo = 1 Then
                Dim fi As New System.IO.FileInfo(sourceFile)
                Using sfs As System.IO.FileStream = fi.OpenRead()
                    ' Leer el archivo origen y descomprimirlo en stream
                    Using DFileStream As System.IO.FileStream = File.Create(destFile)
                        ' The decompression stream is disposed before DFileStream, so all
                        ' inflated bytes are written before the file closes.
                        Using decompressionStream As System.IO.Compression.GZipStream = New System.IO.Compression.GZipStream(sfs, System.IO.Compression.CompressionMode.Decompress)
                            decompressionStream.CopyTo(DFileStream)
                        End Using
                    End Using
                End Using
            End If

            'Modo descomprimir carpeta datear
            If Modo = 2 Then
                Dim BaseZipEx As String = IO.Path.GetFullPath(If(String.IsNullOrEmpty(destFile), ".", destFile))
                If Not BaseZipEx.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) Then
                    BaseZipEx = BaseZipEx & IO.Path.DirectorySeparatorChar
                End If
                Using archive As System.IO.Compression.ZipArchive = ZipFile.OpenRead(sourceFile)
                    For Each entry As System.IO.Compression.ZipArchiveEntry In archive.Entries
                        Try
                            ' ZIP entry names use "/"; they are turned into "\" so that folder
                            ' entries end in "\" and can be recognised below. The entry is
                            ' placed under BaseZipEx, the full path of the target folder.
                            DestinoZipEx = IO.Path.Combine(BaseZipEx, entry.FullName).Replace("/", "\").Trim
                            ' Entries whose full path falls outside the base folder, such as
                            ' "..\x" or a rooted name, are skipped without any message.
                            If Not IO.Path.GetFullPath(DestinoZipEx).StartsWith(BaseZipEx, StringComparison.OrdinalIgnoreCase) Then
                                Continue For
                            End If
                            ' The entry's folder (a folder entry ends in "\" after the replacement
                            ' above) is created when missing, since ExtractToFile makes none.
                            Dim CarpetaZipEx As String = DestinoZipEx.Substring(0, DestinoZipEx.LastIndexOf("\") + 1)
                            If Not Directory.Exists(CarpetaZipEx) Then Directory.CreateDirectory(CarpetaZipEx)
                            ' Overwrite is True, so files already in the target folder are
                            ' replaced by the packaged ones. A folder entry has nothing more to extract.
                            If Not DestinoZipEx.EndsWith("\") Then entry.ExtractToFile(DestinoZipEx, True)
                        Catch ex As Exception
                            ' A failing entry does not stop the loop. The remaining entries
                            ' are still extracted, and the function returns False at the end.
                            Dim Mns1 As String
                            If Opc_Cab.Idioma = Module1.PRG_ID_ESP Then Mns1 = "Error descomprimiendo: " & entry.FullName & " en: " & destFile
                            If Opc_Cab.Idioma = Module1.PRG_ID_ENG Then Mns1 = "Error decompressing: " & entry.FullName & " in: " & destFile
                            Mdl_General.Fcn_Mensajes(Mns1, Mns1 & " - Error: (" & ex.HResult & ") " & ex.Message, 6, StatusLabel, RichTextBox, RichTextBoxEx)
                            ErrorZipEx = True
                        End Try
                    Next
                End Using

            End If

        Catch ex As Exception
            ' This catches errors from file mode and from opening the ZIP archive itself.
            ' Per-entry errors are handled inside the loop.
            Dim Mns1 As String
            If Opc_Cab.Idioma = Module1.PRG_ID_ESP Then Mns1 = "Error descomprimiendo: " & sourceFile & " en: " & destFile
            If Opc_Cab.Idioma = Module1.PRG_ID_ENG Then Mns1 = "Error decompressing: " & sourceFile & " in: " & destFile

            Mdl_General.Fcn_Mensajes(Mns1, Mns1 & " - Error: (" & ex.HResult & ") " & ex.Message, 6, StatusLabel, RichTextBox, RichTextBoxEx)
            Form1.Cursor = Cursors.Default
            Return False
        End Try

        ' Entries that failed were each shown in the loop, so there is no success message.
        If ErrorZipEx Then
            Form1.Cursor = Cursors.Default
            Return False
        End If

        ' This success message and True are also reached when Modo is neither 1 nor 2 and
        ' nothing was done.
        If Opc_Cab.Idioma = Module1.PRG_ID_ESP Then Mensaje = "Descomprimido archivo de clonado en: "
        If Opc_Cab.Idioma = Module1.PRG_ID_ENG Then Mensaje = "Decompressed clone file in: "
        MensajeOrg = Mensaje & destFile
        Mdl_General.Fcn_Mensajes(MensajeOrg, "", 6, StatusLabel, RichTextBox, RichTextBoxEx)

        Form1.Cursor = Cursors.Default
        Return True

    End Function

    ''' <summary>
    ''' Comprimir o descomprimir archivo
    ''' </summary>
    ''' <param name="Modo"></param>
    ''' <param name="Origen"></param>
    ''' <param name="Destino"></param>
    ''' <param name="StatusLabel">Referencias a controles (Cadena vacia si no se usa el control)</param>
    ''' <param name="RichTextBox">Referencias a controles (Cadena vacia si no se usa el control)</param>
    ''' <param name="RichTextBoxEx">Referencias a controles (Cadena vacia si no se usa el control)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Fcn_ComDecompressFile(ByVal Modo As Integer, ByVal Origen As String, ByVal Destino As String, _
                                   Optional ByVal StatusLabel As Label = Nothing, _
                                   Optional ByVal RichTextBox As RichTextBox = Nothing, _
                                   Optional ByVal RichTextBoxEx As RichTextBox = Nothing) As Boolean

        ' Dispatcher for the buffered variants. Modo 1 compresses, Modo 2 decompresses, and
        ' any other value returns False.
        If Modo = 1 Then
            Return Fcn_CompressFile(Origen, Destino, StatusLabel, RichTextBox, RichTextBoxEx)
        End If

        If Modo = 2 Then
            Return Fcn_DecompressFile(Origen, Destino, StatusLabel, RichTextBox, RichTextBoxEx)
        End If

    End Function

    ''' <summary>
    ''' Comprimir archivo usando el objeto GZipStream
    ''' </summary>
    ''' <param name="sourceFile">Archivo Origen</param>
    ''' <param name="destFile">Archivo Destino</param>
    ''' <param name="StatusLabel">Referencias a controles (Cadena vacia si no se usa el control)</param>
    ''' <param name="RichTextBox">Referencias a controles (Cadena vacia si no se usa el control)</param>
    ''' <param name="RichTextBoxEx">Referencias a controles (Cadena vacia si no se usa el control)</param>
    ''' <returns></returns>
    Function Fcn_CompressFile(ByVal sourceFile As String, ByVal destFile As String, _
                                   Optional ByVal StatusLabel As Label = Nothing, _
                                   Optional ByVal RichTextBox As RichTextBox = Nothing, _
                                   Optional ByVal RichTextBoxEx As RichTextBox = Nothing) As Boolean

        Dim Mensaje As String
        Dim Mensaje2 As String = ""

        ' Crear los stream de origen y destino y GZipStream, tomando los bytes de origen (FileStream) en el
        ' decorator (Compressionstream)
        Form1.Cursor = Cursors.AppStarting

        ' A missing source restores the cursor and returns False before the destination is
        ' touched.
        If Not My.Computer.FileSystem.FileExists(sourceFile) Then
            If Opc_Cab.Idioma = Module1.PRG_ID_ESP Then Mensaje = "El archivo de origen no existe: "
            If Opc_Cab.Idioma = Module1.PRG_ID_ENG Then Mensaje = "The source file does not exist: "
            Form1.Cursor = Cursors.Default
            Return False
        End If

        ' The old destination is deleted first, so a later failure leaves no earlier copy
        ' behind.
        If My.Computer.FileSystem.FileExists(destFile) Then
            My.Computer.FileSystem.DeleteFile(destFile)
        End If

        If Opc_Cab.Idioma = Module1.PRG_ID_ESP Then Mensaje = "Comprimiendo archivo de clonado en: "
        If Opc_Cab.Idioma = Module1.PRG_ID_ENG Then Mensaje = "Compressing cloned file in: "
        Dim MensajeOrg As String = Mensaje & destFile
        Mdl_General.Fcn_Mensajes(MensajeOrg, "", 6, StatusLabel, RichTextBox, RichTextBoxEx)

        If Opc_Cab.Idioma = Module1.PRG_ID_ESP Then Mensaje = "Espere un Momento ..."
        If Opc_Cab.Idioma = Module1.PRG_ID_ENG Then Mensaje = "Wait a Moment  ..."
        MensajeOrg = Mensaje & destFile
        Mdl_General.Fcn_Mensajes(MensajeOrg, "", 3, StatusLabel, RichTextBox, RichTextBoxEx)

        If Opc_Cab.Idioma = Module1.PRG_ID_ESP Then Mensaje2 = "Completado."
        If Opc_Cab.Idioma = Module1.PRG_ID_ENG Then Mensaje2 = "Completed."

        ' The three streams are opened outside the Try, so an error opening either file
        ' reaches the caller directly; the source is closed and the cursor restored first.
        ' FileShare.Read lets other readers use the source while it is compressed.
        Dim SourceStream As FileStream = New FileStream(sourceFile, FileMode.Open, FileAccess.Read, FileShare.Read)
        Dim DestinationStream As FileStream
        Try
            DestinationStream = New FileStream(destFile, FileMode.Create, FileAccess.Write, FileShare.Read)
        Catch
            SourceStream.Close()
            Form1.Cursor = Cursors.Default
            Throw
        End Try
        Dim CompressionStream As GZipStream = New GZipStream(DestinationStream, CompressionMode.Compress)

        Try
            ' The buffer bounds are 0 To 10000, which makes 10001 bytes; each Read asks for
            ' buffer.Length.
            Dim buffer(0 To 10000) As Byte
            Dim bytesLeido As Integer
            bytesLeido = SourceStream.Read(buffer, 0, buffer.Length)

            ' Read can return fewer bytes than asked, so only bytesLeido bytes are written.
            ' Zero marks the end of the source.
            While Not (bytesLeido = 0)
                CompressionStream.Write(buffer, 0, bytesLeido)
                bytesLeido = SourceStream.Read(buffer, 0, buffer.Length)
            End While

        Catch ex As Exception
            Dim Mns1 As String = "Error comprimiendo: " & sourceFile & " en: " & destFile
            If Opc_Cab.Idioma = Module1.PRG_ID_ENG Then Mns1 = "Error compress: " & sourceFile & " in: " & destFile

            Mdl_General.Fcn_Mensajes(Mns1, Mns1 & " - Error: (" & ex.HResult & ") " & ex.Message, 6, StatusLabel, RichTextBox, RichTextBoxEx)
            ' The GZipStream is closed first so its trailer reaches DestinationStream. Closing
            ' it also closes DestinationStream, so the next Close has no further effect.
            CompressionStream.Close()
            DestinationStream.Close()
            SourceStream.Close()
            Mdl_General.Fcn_Mensajes(Mensaje2, "", 3, StatusLabel, RichTextBox, RichTextBoxEx)
            Form1.Cursor = Cursors.Default
            Return False
        End Try

        ' This is the same close order as the error path. Reversing it would close the file
        ' before the gzip trailer is written.
        CompressionStream.Close()
        DestinationStream.Close()
        SourceStream.Close()
        Mdl_General.Fcn_Mensajes(Mensaje2, "", 3, StatusLabel, RichTextBox, RichTextBoxEx)


        Form1.Cursor = Cursors.Default
        Return True

    End Function

    ''' <summary>
    ''' Descomprimir archivo usando el objeto GZipStream
    ''' </summary>
    ''' <param name="sourceFile">Archivo Origen</param>
    ''' <param name="destFile">Archivo Destino</param>
    ''' <param name="StatusLabel">Referencias a controles (Cadena vacia si no se usa el control)</param>
    ''' <param name="RichTextBox">Referencias a controles (Cadena vacia si no se usa el control)</param>
    ''' <param name="RichTextBoxEx">Referencias a controles (Cadena vacia si no se usa el control)</param>
    ''' <returns></returns>
    Function Fcn_DecompressFile(ByVal sourceFile As String, ByVal destFile As String, _
                                   Optional ByVal StatusLabel As Label = Nothing, _
                                   Optional ByVal RichTextBox As RichTextBox = Nothing, _
                                   Optional ByVal RichTextBoxEx As RichTextBox = Nothing) As Boolean

        Dim Mensaje As String
        Dim Mensaje2 As String = ""

        Form1.Cursor = Cursors.AppStarting

        ' A missing source returns False before the destination is deleted.
        If Not My.Computer.FileSystem.FileExists(sourceFile) Then
            If Opc_Cab.Idioma = Module1.PRG_ID_ESP Then Mensaje = "El archivo de origen no existe: "
            If Opc_Cab.Idioma = Module1.PRG_ID_ENG Then Mensaje = "The source file does not exist: "

            Form1.Cursor = Cursors.Default
            Return False
        End If

        ' The old destination is deleted before inflating, so a corrupt source leaves at most
        ' a partial new file.
        If My.Computer.FileSystem.FileExists(destFile) Then
            My.Computer.FileSystem.DeleteFile(destFile)
        End If

        If Opc_Cab.Idioma = Module1.PRG_ID_ESP Then Mensaje = "Descomprimiendo archivo de clonado en: "
        If Opc_Cab.Idioma = Module1.PRG_ID_ENG Then Mensaje = "Decompressing cloned file in: "
        Dim MensajeOrg As String = Mensaje & destFile
        Mdl_General.Fcn_Mensajes(MensajeOrg, "", 6, StatusLabel, RichTextBox, RichTextBoxEx)

        If Opc_Cab.Idioma = Module1.PRG_ID_ESP Then Mensaje = "Espere un Momento ..."
        If Opc_Cab.Idioma = Module1.PRG_ID_ENG Then Mensaje = "Wait a Moment  ..."
        MensajeOrg = Mensaje & destFile
        Mdl_General.Fcn_Mensajes(MensajeOrg, "", 3, StatusLabel, RichTextBox, RichTextBoxEx)

        If Opc_Cab.Idioma = Module1.PRG_ID_ESP Then Mensaje2 = "Completado."
        If Opc_Cab.Idioma = Module1.PRG_ID_ENG Then Mensaje2 = "Completed."

        ' Crear los stream de destino y origen y GZipStream, tomando los bytes de origen (GZipStream) en el
        Dim DestinationStream As FileStream = New FileStream(destFile, FileMode.Create, FileAccess.Write, FileShare.Read)
        ' The destination is created before the source is opened. Both opens are outside the
        ' Try, so their errors reach the caller; a source that cannot be opened first closes
        ' and removes the new, empty destination and restores the cursor.
        Dim SourceStream As FileStream
        Try
            SourceStream = New FileStream(sourceFile, FileMode.Open, FileAccess.Read, FileShare.Read)
        Catch
            DestinationStream.Close()
            File.Delete(destFile)
            Form1.Cursor = Cursors.Default
            Throw
        End Try
        Dim DecompressionStream As GZipStream = New GZipStream(SourceStream, CompressionMode.Decompress)

        Dim buffer(0 To 10000) As Byte
        Dim bytesLeido As Integer

        Try

            ' Read returns decompressed bytes and may return fewer than requested. The loop
            ' stops only when 0 marks the end of the gzip data.
            bytesLeido = DecompressionStream.Read(buffer, 0, buffer.Length)
            While (bytesLeido <> 0)
                DestinationStream.Write(buffer, 0, bytesLeido)
                bytesLeido = DecompressionStream.Read(buffer, 0, buffer.Length)
            End While
        Catch ex As Exception
            Dim Mns1 As String = "Error descomprimiendo: " & sourceFile & " en: " & destFile
            If Opc_Cab.Idioma = Module1.PRG_ID_ENG Then Mns1 = "Error decompressing: " & sourceFile & " in: " & destFile

            Mdl_General.Fcn_Mensajes(Mns1, Mns1 & " - Error: (" & ex.HResult & ") " & ex.Message, 6, StatusLabel, RichTextBox, RichTextBoxEx)
            ' The decompression stream is closed first; this also closes SourceStream
            ' underneath it.
            DecompressionStream.Close()
            DestinationStream.Close()
            SourceStream.Close()
            Mdl_General.Fcn_Mensajes(Mensaje2, "", 3, StatusLabel, RichTextBox, RichTextBoxEx)
            Form1.Cursor = Cursors.Default
            Return False
        End Try

        DecompressionStream.Close()
        DestinationStream.Close()
        SourceStream.Close()

        ' Only after a successful decompression, the source is copied to a backup with ".seg"
        ' appended, for example "upd.gz" becomes "upd.gz.seg". Any earlier backup is
        ' overwritten, then the source is removed. On failure the source is kept and no backup
        ' is made.
        System.IO.File.Copy(sourceFile, sourceFile + PRG_SEGURIDAD_EXT, True)

        If My.Computer.FileSystem.FileExists(sourceFile) Then
            My.Computer.FileSystem.DeleteFile(sourceFile)
        End If
        Mdl_General.Fcn_Mensajes(Mensaje2, "", 3, StatusLabel, RichTextBox, RichTextBoxEx)

        Form1.Cursor = Cursors.Default
        Return True

    End Function

End Module
