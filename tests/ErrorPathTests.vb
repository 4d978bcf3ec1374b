''' <summary>
''' Checks how the job functions fail and report their failures. Missing or corrupt sources return
''' False and leave no output, and a zip entry that climbs out of the target folder is skipped.
''' Hidden and already-gzipped sources are not compressed, Fcn_Mensajes sends text to outputs by its
''' mode number, and the English language setting changes the message text. Each test runs in its
''' own temporary current folder set up by TempFolderTest, and uses these stand-alone controls
''' instead of the form's.
''' </summary>
Public Class ErrorPathTests
    Inherits TempFolderTest

    ''' <summary>
    ''' xUnit builds a new instance for each test, so these controls start empty every time and the
    ''' text assertions see only that test's messages.
    ''' </summary>
    Private ReadOnly Lbl As New Label, Log As New RichTextBox, LogEx As New RichTextBox

    <Fact>
    Public Sub MissingOrigenIsReportedInBothLogs()
        ' Through the form, a missing zip source is reported in both the main log and the extended
        ' log.
        Dim Frm As Form1 = ShowForm1("falta.zip", "carpeta")
        Assert.Contains("El archivo de origen no existe: falta.zip", Frm.Rtb_Log.Text)
        Assert.Contains("El archivo de origen no existe: falta.zip", Frm.Rtb_LogEx.Text)

        ' Mode 1 compresses: with a missing source it returns False, and the extended log gives
        ' the reason.
        Assert.False(Mdl_Files.Fcn_ComDecompressFileStream(1, "falta.txt", "falta.gz", Lbl, Log, LogEx))
        Assert.Contains("El archivo de origen no existe: falta.txt", LogEx.Text)
        ' The buffered pair takes no controls; for a missing source it returns False and creates
        ' neither file.
        Assert.False(Mdl_Files.Fcn_ComDecompressFile(2, "falta.gz", "falta.txt"))
        Assert.False(File.Exists("falta.gz") Or File.Exists("falta.txt"))
    End Sub

    <Fact>
    Public Sub CorruptGZipAndNotZipFail()
        File.WriteAllText("malo.gz", "esto no es gzip")
        File.WriteAllText("malo.zip", "esto no es zip")

        ' Both stream functions reject unreadable archives, and the main log names both the source
        ' and the target of the failure.
        Assert.False(Mdl_Files.Fcn_ComDecompressFileStream(2, "malo.gz", "malo.txt", Lbl, Log, LogEx))
        Assert.False(Mdl_Files.Fcn_DecompressFileStream("malo.zip", "carpeta", 2, Lbl, Log, LogEx))
        Assert.Contains("Error descomprimiendo: malo.gz en: malo.txt", Log.Text)
        Assert.Contains("Error descomprimiendo: malo.zip en: carpeta", Log.Text)
        ' The extended log adds the error as "(number) text", where the number may be negative.
        Assert.Matches("Error descomprimiendo: malo.zip en: carpeta - Error: \(-?\d+\) \S", LogEx.Text)

        ' The buffered pair keeps a source that it could not inflate and makes no copy.
        Assert.False(Mdl_Files.Fcn_ComDecompressFile(2, "malo.gz", "malo2.txt"))
        Assert.True(File.Exists("malo.gz"))
        Assert.False(File.Exists("malo.gz" & PRG_SEGURIDAD_EXT))
    End Sub

    <Fact>
    Public Sub ZipEntryOutsideFolderIsSkippedAndEmptyDestinoIsCurrentFolder()
        Directory.CreateDirectory("trabajo")
        WriteZip("paquete.zip", "../fuera.txt", "dentro.txt")
        ' The zip stays in Dir while the current folder becomes Dir/trabajo, so an empty Destino
        ' must extract into trabajo, and "../fuera.txt" would resolve to Dir itself.
        Environment.CurrentDirectory = Path.Combine(Dir, "trabajo")

        Assert.True(Mdl_Files.Fcn_DecompressFileStream(Path.Combine(Dir, "paquete.zip"), "", 2, Lbl, Log, LogEx))

        Assert.True(File.Exists(Path.Combine(Dir, "trabajo", "dentro.txt")))
        ' The escaping entry is dropped without failing the job, as the True result above shows.
        Assert.False(File.Exists(Path.Combine(Dir, "fuera.txt")))
    End Sub

    <Fact>
    Public Sub HiddenOrGZipSourceIsNotCompressed()
        File.WriteAllText(".oculto", "x")
        File.WriteAllText("ya.gz", "x")
        ' Mode 1 returns True for a hidden source (leading dot) and for one already ending in .gz,
        ' yet writes no output for either.
        Assert.True(Mdl_Files.Fcn_ComDecompressFileStream(1, ".oculto", "oculto.gz", Lbl, Log, LogEx))
        Assert.True(Mdl_Files.Fcn_ComDecompressFileStream(1, "ya.gz", "ya.gz.gz", Lbl, Log, LogEx))
        Assert.False(File.Exists("oculto.gz") Or File.Exists("ya.gz.gz"))
    End Sub

    <Fact>
    Public Sub MessagesAreRoutedByModeAndCut()
        ' Modes 0 and 1 reach none of the three outputs, and mode 2 sets only the label.
        Mdl_General.Fcn_Mensajes("nada", "", 0, Lbl, Log, LogEx)
        Mdl_General.Fcn_Mensajes("depuracion", "", 1, Lbl, Log, LogEx)
        Assert.Equal("", Lbl.Text & Log.Text & LogEx.Text)

        Mdl_General.Fcn_Mensajes("estado", "", 2, Lbl, Log, LogEx)
        Assert.Equal("estado", Lbl.Text)
        Assert.Equal("", Log.Text & LogEx.Text)

        ' Mode 4 writes only to the main log, and mode 5 writes only to the extended log.
        Mdl_General.Fcn_Mensajes("registro", "", 4, Lbl, Log, LogEx)
        Mdl_General.Fcn_Mensajes("extendido", "", 5, Lbl, Log, LogEx)
        Assert.Contains("registro", Log.Text)
        Assert.DoesNotContain("extendido", Log.Text)
        Assert.Contains("extendido", LogEx.Text)
        Assert.DoesNotContain("registro", LogEx.Text)

        ' The string is 135 characters plus a marker; after modes 6 and 3 the label holds exactly
        ' the first 135 characters and neither log holds the marker, so text is cut at 135.
        Dim Largo As String = New String("a"c, 135) & "CORTADO"
        Mdl_General.Fcn_Mensajes(Largo, "", 6, Lbl, Log, LogEx)
        Mdl_General.Fcn_Mensajes(Largo, "", 3, Lbl, Log, LogEx)
        Assert.Equal(New String("a"c, 135), Lbl.Text)
        Assert.DoesNotContain("CORTADO", Log.Text & LogEx.Text)

        ' A Nothing message on mode 7 must not throw, which is all this call checks.
        Mdl_General.Fcn_Mensajes(Nothing, "", 7, Lbl, Log, LogEx)
    End Sub

    <Fact>
    Public Sub EnglishTextWhenIdiomaIsEnglish()
        ' Opc_Cab.Idioma is shared state, so the Finally puts Spanish back even if a call fails,
        ' and later tests still see Spanish text.
        Opc_Cab.Idioma = PRG_ID_ENG
        Try
            Assert.False(Mdl_Files.Fcn_DecompressFileStream("missing.zip", "folder", 2, Lbl, Log, LogEx))
            File.WriteAllText("a.txt", "x")
            Assert.True(Mdl_Files.Fcn_ComDecompressFileStream(1, "a.txt", "a.gz", Lbl, Log, LogEx))
        Finally
            Opc_Cab.Idioma = PRG_ID_ESP
        End Try
        Assert.Contains("The source file does not exist: missing.zip", Log.Text)
        Assert.Contains("Compressed clone file created in: a.gz", Log.Text)
    End Sub
End Class
