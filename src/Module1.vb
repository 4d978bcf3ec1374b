' Holds the application's constants, its shared mutable state and the record layouts used for
' configuration, licence, index and clone data. As a VB module, every Public member is reachable
' from anywhere in the project without qualification, so all of it is one global store. The
' non-constant initializers run in declaration order when the module is first used, and that order
' matters for the settings-derived strings. The structures carry no behaviour. Most are marked
' Serializable, and Opc_Cab, Opc_ConfGen, Opc_CabLic and Clnd_RegRec hold one shared instance
' each.
Imports System.IO

Module Module1
#Disable Warning BC42304 ' XML comment tag 'param' does not have a corresponding parameter on the method.

#Region "Constantes"
    ''' <summary>
    ''' Read from application settings when the module initializes. It must stay above every field
    ''' that concatenates PRG_NOMBRE, because those initializers run in order and would otherwise
    ''' see Nothing.
    ''' </summary>
    Public PRG_NOMBRE As String = My.Settings.Nombre
    Public PRG_VERSION As String = My.Settings.Version
    Public PRG_ID_ESP As Integer = 0
    Public PRG_ID_ENG As Integer = 1
    ''' <summary>
    ''' Matches the two language ids above (0 and 1). A new language needs a new id and a higher
    ''' count.
    ''' </summary>
    Public Const PRG_IDIOMAS_NUM As Integer = 2
    Public PRG_NET_ACTIVO As Integer = 0
    ''' <summary>
    ''' Built once at module initialization. A later change to PRG_NOMBRE does not rebuild this
    ''' path, or PRG_NET_RUTA2 or PRG_CLONE_FILE.
    ''' </summary>
    Public PRG_NET_RUTA As String = "http://127.0.0.1/downloads/" & PRG_NOMBRE & "/"
    Public Const PRG_NET_DOWNLOAD As String = "download.txt"
    Public PRG_NET_DOWNLOADCMP As String = "download.zip"
    Public Const PRG_NET_NOMBRE As String = "localhost"
    Public Const PRG_NET_NOMBRE2 As String = "MelriVo.example"
    Public PRG_NET_RUTA2 As String = "http://www.MelriVo.example/downloads/" & PRG_NOMBRE & "/"
    Public Const PRG_NET_EMAIL As String = ""
    Public Const PRG_NET_EMAIL2 As String = "Info@MelriVo.example"
    ''' <summary>
    ''' With a settings name of "App", this gives "App.cln", and the two fields below give
    ''' "App.cln.zip" and "App.cln.gz".
    ''' </summary>
    Public PRG_CLONE_FILE As String = PRG_NOMBRE & ".cln"
    ''' <summary>
    ''' PRG_COMPRESS_EXT is declared further down, but it is a Const and so is already available
    ''' here.
    ''' </summary>
    Public PRG_COMPRESS_FILE As String = PRG_CLONE_FILE & PRG_COMPRESS_EXT
    Public PRG_COMPRESS_FILESTREAM As String = PRG_CLONE_FILE & PRG_COMPRESSFILESTREAM_EXT
    Public Const PRG_COMPRESS_EXT As String = ".zip"
    Public Const PRG_COMPRESSFILESTREAM_EXT As String = ".gz"
    Public Const PRG_FILE_COM As Boolean = False
    Public Const PRG_FILECREAR_COM As Boolean = True
    Public Const PRG_SEGURIDAD_EXT As String = ".seg"
    Public Const PRG_CONFIG_FILE As String = "Config.bin"
    Public Const PRG_AVATAR_FILE As String = "Avatar"
    Public Const PRG_LICENCIA_FILE As String = "License.lic"
    ''' <summary>
    ''' Kept as a String, so any numeric use has to convert it.
    ''' </summary>
    Public Const PRG_NET_PUERTO As String = "4820"
    Public PRG_NET_AUTOUPDATES As Char = "S"c
    Public PRG_NET_MENSAJES As Char = "S"c
    Public PRG_NET_IP As String = "192.168.1.1"
    ''' <summary>
    ''' A blank mask of four three-character groups separated by dots, used as the starting value
    ''' for IPEx.
    ''' </summary>
    Public PRG_NET_IPEX As String = "   .   .   .   "
    ''' <summary>
    ''' Eight four-character groups separated by colons, the blank starting value for IPv6.
    ''' </summary>
    Public PRG_NET_IPv6 As String = "    :    :    :    :    :    :    :    "
    ''' <summary>
    ''' Width and height are equal, so the avatar is square.
    ''' </summary>
    Public Const PRG_AVATAR_SIZEW As Integer = 113
    Public Const PRG_AVATAR_SIZEH As Integer = 113
    Public Const PRG_TITULO As String = "CloneDir from Fabrikam Software Ltd."
    Public Const PRG_NUMEVENTOS As Integer = 300
    Public Const PRG_INFHARDWARE As Boolean = True
    Public Const PRG_STATUS_LIMITARINF As Boolean = True
    Public PRG_STATUS_FUERZAMENSAJE As Boolean = False
    ''' <summary>
    ''' Starts at 0, which is none of the PRG_LIC_* codes 1 to 10, so nothing here marks a licence
    ''' state until the value is assigned.
    ''' </summary>
    Public PRG_LICENCIA As Integer = 0
    Public PRG_LICENCIA_LEIDA As Boolean = False

    '---------------------------------------------------------------------------------------------------
    'Licencia
    Public Const PRG_IDIOMAS As Integer = 2
    ''' <summary>
    ''' The licence status codes run from 1 to 10 without gaps, and PRG_LICMENS_NUM below equals
    ''' that count.
    ''' </summary>
    Public Const PRG_LIC_ADMIN As Integer = 1
    Public Const PRG_LIC_VALIDA As Integer = 2
    Public Const PRG_LIC_LIMIT As Integer = 3
    Public Const PRG_LIC_PROMO As Integer = 4
    Public Const PRG_LIC_PROMOTOT As Integer = 5
    Public Const PRG_LIC_NOCMP As Integer = 6
    Public Const PRG_LIC_CADUCADA As Integer = 7
    Public Const PRG_LIC_BLOQUEADA = 8
    Public Const PRG_LIC_NOVALIDA As Integer = 9
    Public Const PRG_LIC_NOVALIDAREIN As Integer = 10
    Public Const PRG_LICMENS_NUM As Integer = 10

    ''' <summary>
    ''' These message tables start as zero-length arrays, so indexing them before they are resized
    ''' throws IndexOutOfRangeException.
    ''' </summary>
    Public PRG_LICMEN(,) As String = New String(,) {}
    Public PRG_LICMEN_VALIDEZ(,) As String = New String(,) {}
    Public PRG_LICMEN_TIPO() As Integer = New Integer() {}
    Public PRG_LICMEN_COLOR() As String = New String() {}
    '---------------------------------------------------------------------------------------------------
    Public Const Defin_R010 As Integer = 10
    Public Const Defin_R031 As Integer = 31
    Public Const Defin_R032 As Integer = 32
    Public Const Defin_R052 As Integer = 52
    Public Const Defin_R053 As Integer = 53
    Public Const Defin_R054 As Integer = 54
    Public Const Defin_R201 As Integer = 201

    ''' <summary>
    ''' Width, fill character and separator shared by code that builds fixed-format index strings.
    ''' </summary>
    Public Const DefinIND_LEN As Integer = 255
    Public Const DefinIND_CHR As Char = " "c
    Public Const DefinIND_SEP As Char = "|"c

    'ICONOS
    Public Const PRG_ICONO_DEFAULT As Integer = 0
    ''' <summary>
    ''' The icon indices in this block are all distinct, so none can be mistaken for another when
    ''' used as an image key.
    ''' </summary>
    Public Const PRG_ICONO_SISTEMA As Integer = 56
    Public Const PRG_ICONO_UNIDAD As Integer = 20
    Public Const PRG_ICONO_DIRECTORIO As Integer = 21
    Public Const PRG_ICONO_ARCHIVO As Integer = 22
    Public Const PRG_ICONO_DRIVECDROM As Integer = 10
    Public Const PRG_ICONO_DRIVEFLOPPY As Integer = 11
    Public Const PRG_ICONO_DRIVEHARDDISC As Integer = 12
    Public Const PRG_ICONO_DRIVENETWORK As Integer = 13
    Public Const PRG_ICONO_DRIVEUSB As Integer = 14
    Public Const PRG_ICONO_DRIVEVIRTUAL As Integer = 15
    Public Const PRG_ICONO_DRIVEUNKNOWN As Integer = 16
    Public Const PRG_ICONO_EvEventViewer As Integer = 40
    Public Const PRG_ICONO_EvAuditSuccess As Integer = 41
    Public Const PRG_ICONO_EvAuditFailure As Integer = 42
    Public Const PRG_ICONO_EvWarning As Integer = 43
    Public Const PRG_ICONO_EvError As Integer = 44
    Public Const PRG_ICONO_EvInformation As Integer = 45
    Public Const PRG_ICON_SEGURIDAD As Integer = 30
    Public Const PRG_ICON_SEGURIDAD_ALLOW As Integer = 31
    Public Const PRG_ICON_SEGURIDAD_ALLOWNO As Integer = 32

    ''' <summary>
    ''' Carriage return plus line feed. PRG_LINEA2 repeats it to leave one blank line.
    ''' </summary>
    Public Const PRG_LINEA As String = Chr(13) & Chr(10)
    Public Const PRG_LINEA2 As String = Chr(13) & Chr(10) & Chr(13) & Chr(10)

    Public Const HKCU As String = "Registry Current User"
    Public Const WHKCU As String = "Registry: x86 Current User"
    Public Const HKLM As String = "Registry All Users"
    Public Const WHKLM As String = "Registry: x86 All Users"
    ''' <summary>
    ''' The 64-bit registry view of the per-machine or per-user Run key. The Wow6432Node path below
    ''' is where 32-bit applications' entries appear.
    ''' </summary>
    Public Const _RunKey As String = "Software\Microsoft\Windows\CurrentVersion\Run"
    Public Const _WowRunKey As String = "Software\Wow6432Node\Microsoft\Windows\CurrentVersion\Run"
    Public Const StartupUser As String = "Startup Curreny User"
    Public Const StartupAllUsers As String = "Startup All Users"

#End Region

#Region "Variables"


    ''' <summary>
    ''' Declared with Dim at module level, so it is private to the module, unlike the Public fields
    ''' around it.
    ''' </summary>
    Dim mThread As Threading.Thread

    Public PRG_LAYOUT_CLONARTREEVIEW As Boolean = True

    ''' <summary>
    ''' Extensions are stored without a leading dot, so a dot must be added before comparing them
    ''' with a full extension.
    ''' </summary>
    Public PRG_IMAGEFORMATOS() As String = New String() {"png", "gif", "jpg", "bmp", "ico"}

    Public UltPanelClonarSistema As String
    Public UltPanelRecuperarSistema As String


#End Region
    ''' <summary>
    ''' Not marked Serializable, unlike the other structures, so it cannot go through a formatter
    ''' that requires that attribute.
    ''' </summary>
    Public Structure Opc_ConfGeneral
        Dim Idioma As Integer
        Dim Web As String
        Dim Email As String
        Dim Archivo As String
        Dim ArchivoLicencia As String
        Dim ExeFile As String
        Dim PathRoot As String
        Dim UpdateExeFile As String
        Dim PathBin As String
        Dim PathConf As String
        Dim PathTemp As String
        Dim PathDownloads As String
        Dim PathImage As String
        Dim PathMultim As String
        Dim PathSkin As String
        Dim FiltroGeneral As String
        Dim FiltroSkin As String
        Dim NumEventos As Integer
        Dim InfHardware As Boolean
        Dim AvatarNombre As String
    End Structure
    <Serializable()> _
    Public Structure Opc_Configuracion
        Dim Estado As Char
        Dim Programa As String
        Dim Version As String
        Dim Usuario As String
        Dim Computador As String
        Dim EMail As String
        Dim Url As String
        Dim Idioma As Integer
        Dim Archivo As String
        Dim ContraInc As Char
        Dim Contrasena As String
        Dim NombreDisco As Char
        Dim FechaLimite As String
        Dim Skin As Integer
        Dim NumEventos As Integer
        Dim InfHardware As Boolean
        Dim AutoUpdates As Char
        Dim Mensajes As Char
        Dim IP As String
        Dim IPEx As String
        Dim IPv6 As String
        Dim Puerto As String
        Dim AvatarNombre As String
        ''' <summary>
        ''' Avatar and Comentario are byte arrays. A copy of the structure shares the same array
        ''' instances.
        ''' </summary>
        Dim Avatar As Byte()
        Dim Comentario As Byte()
        Dim CamposExtra As String
    End Structure
    ''' <summary>
    ''' The single shared configuration header. Assigning it copies the structure, but its byte
    ''' arrays stay shared.
    ''' </summary>
    Public Opc_Cab As Opc_Configuracion
    <Serializable()> _
    Public Structure Opc_ConfiguracionLic
        Dim Estado As Char
        Dim Programa As String
        Dim Version As String
        Dim Usuario As String
        Dim Computador As String
        Dim Hardware As String
        Dim Discos As String
        Dim Nombre As String
        Dim Email As String
        Dim Clave As String
        Dim Codigo As String
        Dim Actuacion As String
        Dim Mensaje As String
        Dim IP As String
        Dim IPEx As String
        Dim IPv6 As String
        Dim Puerto As String
        Dim FechaInicio As String
        Dim FechaFin As String
        Dim CamposExtra As String
    End Structure
    <Serializable()> _
    Public Structure Opc_FlDefin
        Dim Defin As Integer
        Dim NRegs As Integer
        Dim PosN As Long
    End Structure
    <Serializable()> _
    Public Structure Opc_FlIndice
        Dim Estado As Char
        Dim Indice As String
    End Structure
    Public Opc_ConfGen As Opc_ConfGeneral
    Public Opc_CabLic As Opc_ConfiguracionLic
    <Serializable()> _
    Public Structure Clnd_FlCabecera
        Dim Estado As Char
        Dim Programa As String
        Dim Version As String
        Dim Registro As Char
        Dim Fecha As String
        Dim Usuario As String
        Dim Computador As String
        Dim EMail As String
        Dim Url As String
        Dim Contrasena As String
        Dim NombreDisco As Char
        Dim FechaLimite As String
        Dim IP As String
        Dim IPEx As String
        Dim IPv6 As String
        Dim Puerto As String
        Dim CamposExtra As String
        Dim Comentario As Byte()
        Dim AvatarNombre As String
        Dim Avatar As Byte()
    End Structure
    <Serializable()> _
    Public Structure Clnd_FlRegistro
        Dim Posicion As Long
        Dim PosicionNext As Long
        Dim Estado As Char
        Dim Registro As Char
        ''' <summary>
        ''' NodoSuperior, RamaSuperior, Level and Index place the entry within the tree relative to
        ''' other records.
        ''' </summary>
        Dim ID As Integer
        Dim NodoSuperior As Integer
        Dim RamaSuperior As Integer
        Dim NodoRaizNombre As String
        Dim NodoRaizType As Integer
        Dim Level As Integer
        Dim Index As Integer
        Dim Tag As String
        Dim Nombre As String
        Dim Size As Long
        Dim Fecha As String
        Dim Seleccionado As Char
        Dim Color As Char
        Dim Url As String
        ''' <summary>
        ''' Holds a live DirectoryInfo, so the record carries a file-system object and not just a
        ''' path string.
        ''' </summary>
        Dim Directorio As DirectoryInfo
        Dim Comentario As Byte()
        Dim CamposExtra As String
    End Structure
    <Serializable()> _
    Public Structure Clnd_FlRegistroA
        Dim Posicion As Long
        Dim PosicionDir As Long
        Dim Estado As Char
        Dim Registro As Char
        Dim ID As Integer
        Dim ID_Dir As Integer
        Dim Tag As Char
        Dim Seleccionado As Char
        Dim Color As Char
        Dim Url As String
        Dim FileInfo As FileInfo
        Dim Comentario As Byte()
        Dim CamposExtra As String
    End Structure
    <Serializable()> _
    Public Structure Clnd_FlRegistroSistema201
        Dim Posicion As Long
        Dim Estado As Char
        Dim Registro As Char
        Dim ID As Integer
        Dim Nombre_Dir As String
        Dim Level As Integer
        Dim Index As Integer
        Dim Tag As Char
        Dim Nombre As String
        Dim Seleccionado As Char
        Dim Color As Char
        Dim NRegs As Integer
        Dim CamposExtra As String
    End Structure
    <Serializable()> _
    Public Structure Clnd_FlRegistroSistema201V
        Dim Posicion As Long
        Dim Estado As Char
        Dim Registro As Char
        Dim ID As Integer
        Dim ID_Dir As Integer
        Dim Tipo As Integer
        Dim Grupo As Integer
        Dim Grupo_Nombre As String
        Dim Contenedor As Integer
        Dim Tratamiento As Integer
        Dim Icono As Integer
        Dim Nombre As String
        Dim Valor As String
        Dim Color As Char
        Dim CamposExtra As String
    End Structure
    ''' <summary>
    ''' The shared record buffer: each assignment copies its value fields, while the DirectoryInfo
    ''' and byte array references stay shared.
    ''' </summary>
    Public Clnd_RegRec As Clnd_FlRegistro
    Public Opc_Directorio As DirectoryInfo
    Public Opc_DirectorioR As DirectoryInfo
    Public Opc_Archivo As FileInfo
    Public Opc_ArchivoR As FileInfo
    ''' <summary>
    ''' Both selectors start at 0 before any choice is made.
    ''' </summary>
    Public Opc_DirArchivo As Integer = 0
    Public Opc_DirArchivoR As Integer = 0
    Public Var_Skin As Integer
    Public Var_Modo As Integer
    Public Var_Inicializando As Integer
    Public Var_ClonarArchivo As String
    Public Var_RecuperarArchivo As String
    Public Var_ArchivoEnUso As String
    Public Var_ClonarArchivoCompress As String
    Public Var_ClonarArchivoCompressGz As String
    Public Var_GrabaRoot As Boolean
    ''' <summary>
    ''' Defaults to True, whereas Var_GrabaRoot defaults to False as an uninitialized Boolean.
    ''' </summary>
    Public Var_GrabaArchivos As Boolean = True
    Public Opc_ClonarArchivo As String
    Public Opc_RecuperarArchivo As String
    Public Clnd_FlNumero As Integer
    Public Clnd_FlNumRegs As Integer
    Public Opc_FrmEnd As Boolean
    Public Opc_Parametro As String
    Public Opc_Parametro1 As String
    ''' <summary>
    ''' These counters and names record the current parent node. They stay meaningful only while
    ''' they are set and read in step.
    ''' </summary>
    Public Var_NodoSuperiorChk As Integer
    Public Var_NodoSuperiorCnt As Integer
    Public Var_RamaSuperiorCnt As Integer
    Public Var_NodoRaizNombreGen As String
    Public Var_NodoRaizNombre As String
    Public Var_NodoRaizType As Integer
    Public Var_NodoSuperiorNombre As String
    Public Var_NodoSuperiorLevel As Integer
    Public Var_NodoSuperiorIndex As Integer
    Public Var_NodoSuperiorPath As String
    Public Var_NodoSuperiorLen As Integer
    Public Var_NodoDirectoriosId As Long
    Public Var_NodoArchivosId As Long
    Public Fcn_MensajesNum As Integer = 0
    Public Fcn_MensajesExNum As Integer = 0
    ''' <summary>
    ''' The fallback node name "root" used when no other name is given.
    ''' </summary>
    Public Var_NombreNodoDefault As String = "root"
    Public Var_NodosValidosId As Long
    ''' <summary>
    ''' These flags start False. Setting one lets event code tell its own changes to the tree's
    ''' checked state apart from the user's.
    ''' </summary>
    Public Evento_Opc_ClonarSistemaTreeView_AfterCheck As Boolean = False
    Public Evento_Opc_RecuperarSistemaTreeView_AfterCheck As Boolean = False
    Public Loc_Tree_C As Integer = 0
    Public Loc_Tree_Drives As Integer = 0
    Public Var_RfNodo As String
    Public Var_RfRegistrosN As Integer
    Public Var_RfRegistrosNT As Integer
    Public Var_RfNombreDir As String
    ''' <summary>
    ''' Declared without As, so it is an Object holding -1. The first increment gives 0.
    ''' </summary>
    Public Var_SisGrupoCnt = -1
    Public Var_SisGrupoIni As Integer
    Public Var_FSPosicionD As Long
    ''' <summary>
    ''' Shared ListView references start as Nothing until assigned.
    ''' </summary>
    Public listViewTemp As ListView
    Public listViewTemp1 As ListView

#Enable Warning BC42304 ' XML comment tag 'param' does not have a corresponding parameter on the method.
End Module
