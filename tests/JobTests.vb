<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test works in a new temporary folder, which is also the current folder.
''' </summary>
Public MustInherit Class TempFolderTest
    Implements IDisposable

    ''' <summary>
    ''' A GUID in "N" format gives each test its own folder name under the system temp path.
    ''' </summary>
    Protected ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "UpdateTests_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' This field initializer runs before the constructor body changes the current folder, so it
    ''' keeps the folder that was current before the test.
    ''' </summary>
    Private ReadOnly OldDir As String = Environment.CurrentDirectory

    ''' <summary>
    ''' The constructor changes the process-wide current folder, and the jobs read shared module
    ''' variables, which is why the assembly turns off parallel test runs.
    ''' </summary>
    Protected Sub New()
        Directory.CreateDirectory(Dir)
        Environment.CurrentDirectory = Dir
    End Sub

    ''' <summary>Runs a job the way the program does: Origen and Destino, then Form1 shown.</summary>
    Protected Function ShowForm1(ByVal Origen As String, ByVal Destino As String) As Form1
        ' These are the same module variables that Startup fills from the command line.
        Opc_Parametro = Origen
        Opc_Parametro1 = Destino
        ' This is the default form instance; Dispose sets it to Nothing so the next test gets a
        ' new form.
        Dim Frm As Form1 = Global.Update.My.MyProject.Forms.Form1
        Frm.Show()
        ' Pumping the message queue lets the Shown handler, and with it the job, run before the
        ' caller reads files or logs.
        Application.DoEvents()
        Return Frm
    End Function

    Protected Shared Sub WriteGZip(ByVal FilePath As String, ByVal Bytes As Byte())
        ' The GZipStream owns the file stream, so disposing it flushes the compressed data and
        ' closes the file.
        Using Gz As New GZipStream(File.Create(FilePath), CompressionMode.Compress)
            Gz.Write(Bytes, 0, Bytes.Length)
        End Using
    End Sub

    Protected Shared Function ReadGZip(ByVal FilePath As String) As String
        Using Reader As New StreamReader(New GZipStream(File.OpenRead(FilePath), CompressionMode.Decompress))
            Return Reader.ReadToEnd()
        End Using
    End Function

    ''' <summary>
    ''' Each entry's content is "nuevo " followed by its name, which lets tests tell replaced files
    ''' from old ones.
    ''' </summary>
    Protected Shared Sub WriteZip(ByVal FilePath As String, ParamArray Entries As String())
        Using Zip As ZipArchive = ZipFile.Open(FilePath, ZipArchiveMode.Create)
            For Each Entry As String In Entries
                Using Writer As New StreamWriter(Zip.CreateEntry(Entry).Open())
                    Writer.Write("nuevo " & Entry)
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Clearing the form and the arguments keeps them from leaking into the next test, and the old
    ''' current folder is restored before Dir and everything under it is deleted.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Global.Update.My.MyProject.Forms.Form1 = Nothing
        Opc_Parametro = Nothing
        Opc_Parametro1 = Nothing
        Environment.CurrentDirectory = OldDir
        Directory.Delete(Dir, True)
    End Sub
End Class

''' <summary>
''' Runs whole jobs through Form1, the real executable, or the module functions, and checks the
''' files and log lines they produce.
''' </summary>
Public Class JobTests
    Inherits TempFolderTest

    <Fact>
    Public Sub NoArgumentsOpensWindowOnly()
        ' With no Origen the Shown handler exits at once, so the window is shown with an empty log
        ' and the folder stays empty.
        Dim Frm As Form1 = ShowForm1(Nothing, Nothing)
        Assert.True(Frm.Visible)
        Assert.Equal("", Frm.Rtb_Log.Text)
        Assert.Empty(Directory.GetFileSystemEntries(Dir))
    End Sub

    <Fact>
    Public Sub CommandLineReachesTheJob()
        File.WriteAllText("datos.txt", "hola mundo")
        Dim Exe As String = GetType(Form1).Assembly.Location
        ' The built program is started with two arguments, which tests the path from the command
        ' line through Startup to the job.
        Using Programa As Process = Process.Start("mono", """" & Exe & """ datos.txt datos.txt.gz")
            Try
                ' The output is polled every 200 ms for up to 30 seconds.
                Dim Limite As DateTime = DateTime.Now.AddSeconds(30)
                While Not File.Exists("datos.txt.gz") And DateTime.Now < Limite
                    Threading.Thread.Sleep(200)
                End While
                ' The file exists as soon as writing starts, so a short extra wait lets the
                ' compressed data be completed before it is read.
                Threading.Thread.Sleep(500)
                Assert.Equal("hola mundo", ReadGZip("datos.txt.gz"))
            Finally
                ' The window stays open after the job, so the process has to be killed.
                Programa.Kill()
                Programa.WaitForExit()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ZipPackageLandsInRelativeFolder()
        ' The package covers three cases: replacing an existing file (a.txt holds "viejo"), an
        ' empty folder entry, and a nested path.
        WriteZip("paquete.zip", "a.txt", "vacia/", "sub/b.txt")
        Directory.CreateDirectory("carpeta")
        File.WriteAllText(Path.Combine("carpeta", "a.txt"), "viejo")

        Dim Frm As Form1 = ShowForm1("paquete.zip", "carpeta")

        Assert.Equal("nuevo a.txt", File.ReadAllText(Path.Combine(Dir, "carpeta", "a.txt")))
        Assert.Equal("nuevo sub/b.txt", File.ReadAllText(Path.Combine(Dir, "carpeta", "sub", "b.txt")))
        Assert.True(Directory.Exists(Path.Combine(Dir, "carpeta", "vacia")))
        Assert.Contains("Descomprimido archivo de clonado en: carpeta", Frm.Rtb_Log.Text)

        ' A file in use is not replaced: its error is logged and the result is False.
        Using EnUso As New FileStream(Path.Combine("carpeta", "a.txt"), FileMode.Open, FileAccess.Read, FileShare.None)
            ' The file is held with FileShare.None, so overwriting it fails.
            Assert.False(Mdl_Files.Fcn_DecompressFileStream("paquete.zip", "carpeta", 2, Frm.Lbl_Status, Frm.Rtb_Log, Frm.Rtb_LogEx))
        End Using
        ' The error line names the entry that failed, not the package.
        Assert.Contains("Error descomprimiendo: a.txt en: carpeta", Frm.Rtb_Log.Text)
    End Sub

    <Fact>
    Public Sub GZipIsInflated()
        WriteGZip("datos.gz", Text.Encoding.UTF8.GetBytes("hola mundo"))
        ShowForm1("datos.gz", "datos.txt")
        Assert.Equal("hola mundo", File.ReadAllText("datos.txt"))
    End Sub

    <Fact>
    Public Sub FileIsCompressed()
        File.WriteAllText("datos.txt", "hola mundo")
        Dim Frm As Form1 = ShowForm1("datos.txt", "datos.txt.gz")
        Assert.Equal("hola mundo", ReadGZip("datos.txt.gz"))
        Assert.Contains("Creado archivo de clonado comprimido en: datos.txt.gz", Frm.Rtb_Log.Text)
    End Sub

    <Fact>
    Public Sub BufferedPairRoundTripsAndKeepsSegCopy()
        ' 25000 repeated characters plus a distinct tail check that the whole content survives the
        ' round trip.
        Dim Texto As String = New String("x"c, 25000) & "fin"
        File.WriteAllText("a.txt", Texto)

        ' Mode 1 compresses a.txt into a.gz, and mode 2 inflates it into b.txt.
        Assert.True(Mdl_Files.Fcn_ComDecompressFile(1, "a.txt", "a.gz"))
        Dim Comprimido As Byte() = File.ReadAllBytes("a.gz")
        Assert.True(Mdl_Files.Fcn_ComDecompressFile(2, "a.gz", "b.txt"))

        Assert.Equal(Texto, File.ReadAllText("b.txt"))
        ' After inflating, the source is moved to a.gz plus PRG_SEGURIDAD_EXT with identical
        ' bytes, so a.gz is gone.
        Assert.Equal(Comprimido, File.ReadAllBytes("a.gz" & PRG_SEGURIDAD_EXT))
        Assert.False(File.Exists("a.gz"))
        ' Mode 3 is not accepted and returns False.
        Assert.False(Mdl_Files.Fcn_ComDecompressFile(3, "a.txt", "c.txt"))
    End Sub

    <Fact>
    Public Sub MessageGoesToAllOutputsWithTimeStamp()
        Dim Lbl As New Label, Log As New RichTextBox, LogEx As New RichTextBox
        ' The module counters are read first so the check needs only their increase, whatever
        ' earlier tests logged.
        Dim Num As Integer = Fcn_MensajesNum, NumEx As Integer = Fcn_MensajesExNum

        ' Mode 7 sends the first text to the label and the main log, and the second text to the
        ' extended log.
        Mdl_General.Fcn_Mensajes("corto", "largo", 7, Lbl, Log, LogEx)

        Assert.Equal("corto", Lbl.Text)
        ' Log lines start with an hh:mm:ss time stamp and a space, and each log keeps only its own
        ' text.
        Assert.Matches("^\d\d:\d\d:\d\d corto\s*$", Log.Text)
        Assert.Matches("^\d\d:\d\d:\d\d largo\s*$", LogEx.Text)
        Assert.Equal(Num + 1, Fcn_MensajesNum)
        Assert.Equal(NumEx + 1, Fcn_MensajesExNum)
    End Sub
End Class
