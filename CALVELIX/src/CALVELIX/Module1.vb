' Holds the converter's shared global state and helper routines for the registry, processes, INI
' files, error logging and a CAD automation object, and prepares a drawing for conversion. Proces
' is the main path. It copies a DWG, opens the copy through ObjIntellicad, and scans fixed-size
' windows over the sheet layout. It tags each entity found with a sheet number and window origin
' as extended data, using setATT_TAVIntoRect for attribute blocks. It then leaves only the
' CARTIGLIO layer visible and saves. Many routines read or write module-level fields such as
' ObjIntellicad, Percorso_text1 and Percorsofile, so those fields must be set before the routines
' that use them. Option Compare Text makes every string =, <> and Like comparison here
' case-insensitive.
Option Compare Text

Imports CALVELIX.modGestoneFoglio
Imports System.Runtime.InteropServices
Imports System.IO
Imports Microsoft.Win32
Imports System.Threading
Imports System.Environment
Imports System.Reflection
Imports Microsoft.VisualBasic

Imports clUT = soltaRa.clUtility


Imports System.Text

Namespace CALVELIX
Module Module1
    'CONSTANTS
    Public Const ICAD_VERSION As String = "10,0,21,26"

    Public hKey As Integer
    Public key1, Keyx As String
    Public xxfile As StreamReader
    Public phkResult As Integer
    Public NomefileSALVA As String
    Public DIRECTORYfileSALVA As String
    Public ANNULL As Boolean
    Public nomepdf As String
    Public x As Double
    Public y As Double
    Public X1 As Double
    Public y1 As Double
    Public x0 As Double
    Public y0 As Double
    Public fogglidastampare As Integer
    Public x5 As Double
    Public x6 As Double
    Public y5 As Double
    Public y6 As Double
    Public Righe As Integer
    Public RIG As Integer
    Public COLx As Integer
    Public TensTrasf As String
    Public Nonmettoilmontante As Integer
    Public TipoTrasf As String
    Public Ibgpresente As Integer
    Public Ibginserito As Integer
    Public Ibgidasolo As Integer
    Public Layer As String
    Public VERSIONE As Integer
    Public Progressivo As Integer
    Public Nuovo_foglio_forzato As Integer
    Public Colonna1 As Integer
    Public INTELLICAD_ATTIVO As Boolean
    Public Montante As Integer
    Public POT_ATTIVA As String
    Public POT_ATTIVA_INIZIO As String
    Public POT_REATTIVA As Integer
    Public Non_elaborare As Integer
    Public Interrompi As Integer
    Public col_CELLA As Integer
    Public Indice As Integer
    Public Indice1 As Integer
    Public Indice2 As Integer
    Public Indice3 As Integer
    Public Indice4 As Integer
    Public indice5 As Integer
    Public Elaborazione_FALLITA As Integer
    Public Inizio As String
    Public Nomes As String
    Public Blocco As String
    Public Blocco_piu_uno As String
    Public Blocco_meno_uno As String
    Public Percorsofile1 As String
    Public Percorsofile As String
    Public Direct As String

    'Registration constants
    'Handle to a registry key
    Private Const PROCESS_TERMINATE = &H1
    Private Const PROCESS_ALL_ACCESS = &H1F0FFF
    Private Const MAX_PATH = 260
    ''' <summary>
    ''' The predefined root handles are written as signed 32-bit values: &amp;H80000000 is
    ''' -2147483648, and each following root is one higher.
    ''' </summary>
    Private Const HKEY_CLASSES_ROOT As Integer = &H80000000
    Private Const HKEY_CURRENT_USER = -2147483647
    Private Const HKEY_LOCAL_MACHINE = -2147483646
    Private Const HKEY_USERS = -2147483645
    Private Const HKEY_PERFORMANCE_DATA = -2147483644
    Private Const HKEY_CURRENT_CONFIG = -2147483643
    Private Const HKEY_DYN_DATA = -2147483642

    Private Const REG_OPTION_NON_VOLATILE As Integer = 0

    Private Const KEY_QUERY_VALUE = &H1
    Private Const KEY_SET_VALUE = &H2
    Private Const KEY_CREATE_SUB_KEY = &H4
    Private Const KEY_ENUMERATE_SUB_KEYS = &H8
    Private Const KEY_NOTIFY = &H10
    Private Const KEY_CREATE_LINK = &H20
    ''' <summary>
    ''' The OR of the six rights is &amp;H3F.
    ''' </summary>
    Private Const KEY_ALL_ACCESS = KEY_QUERY_VALUE Or KEY_SET_VALUE Or
              KEY_CREATE_SUB_KEY Or KEY_ENUMERATE_SUB_KEYS Or
              KEY_NOTIFY Or KEY_CREATE_LINK

    ''' <summary>
    ''' Win32 return codes; the registry wrappers below treat anything other than ERROR_SUCCESS as
    ''' failure.
    ''' </summary>
    Private Const ERROR_SUCCESS = 0
    Private Const ERROR_MORE_DATA = 234
    Private Const ERROR_NO_MORE_ITEMS = 259

    '  Registry Value Types
    Private Const REG_SZ = 1
    ''' <summary>
    ''' LeggiChiaveStringa accepts only REG_SZ, so a value stored as REG_EXPAND_SZ makes it fall
    ''' back to the default.
    ''' </summary>
    Private Const REG_EXPAND_SZ = 2
    Private Const REG_BINARY = 3
    Private Const REG_DWORD = 4
    Const SE_BACKUP_NAME As String = "SeBackupPrivilege"

    ''' <summary>
    ''' The array fields of a structure are Nothing until ReDim'd, so each instance needs its arrays
    ''' sized before they are indexed.
    ''' </summary>
    Structure Apparecchio
        Dim NomeAttributo() As String
        Dim ValoreAttributo() As String
        Dim Blocco As String
        Dim Descrizione As String
        Dim Progressivo As Integer
        Dim Montante As Integer
    End Structure

    Structure Apparecchio1
        Dim NomeAttributo() As String
        Dim ValoreAttributo() As String
        Dim Blocco As String
        Dim Descrizione As String
        Dim Progressivo As Integer
        Dim Montante As Integer
    End Structure

    Public execute_par As New Collection
    Public valx As String = ""
    Public eticx As String = ""
    Public LineaInput As String = ""

    Declare Sub Sleep Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Long)
    ''' <summary>
    ''' The ANSI entry point copies at most nSize characters into the StringBuilder and returns the
    ''' count copied, without the terminating null.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32.dll" _
     Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String,
                                       ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder,
                                       ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    'THE DECLARATIONS
    'Aquire process handle
    Private Declare Function CreateToolHelpSnapshot Lib "kernel32" Alias "CreateToolhelp32Snapshot" (ByVal lFlags As Integer, ByVal lProcessID As Integer) As Integer
    ''' <summary>
    ''' Under the Toolhelp API, the entry's dwSize must be set to the structure size before the
    ''' first call, or the call fails.
    ''' </summary>
    Private Declare Function ProcessFirst Lib "kernel32" Alias "Process32First" (ByVal hSnapShot As Integer, ByRef uProcess As PROCESSENTRY32) As Integer
    Private Declare Function ProcessNext Lib "kernel32" Alias "Process32Next" (ByVal hSnapShot As Integer, ByRef uProcess As PROCESSENTRY32) As Integer
    Private Declare Function TerminateProcess Lib "kernel32" (ByVal ApphProcess As Integer, ByVal uExitCode As Integer) As Integer
    'kill process
    Private Declare Function OpenProcess Lib "kernel32" (ByVal dwDesiredAccess As Integer, ByVal bInheritHandle As Integer, ByVal dwProcessId As Integer) As Integer
    Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Integer
    Private Declare Function GetWindowsDirectory Lib "kernel32" Alias "GetWindowsDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
    Private Declare Function RegCreateKeyEx Lib "advapi32.dll" Alias "RegCreateKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal Reserved As Integer, ByVal lpClass As String, ByVal dwOptions As Integer, ByVal samDesired As Integer, ByRef lpSecurityAttributes As Integer, ByRef phkResult As Integer, ByRef lpdwDisposition As Integer) As Integer
    'Removes a Registry Key
    Private Declare Function RegDeleteKey Lib "advapi32.dll" Alias "RegDeleteKeyA" (ByVal hKey As Integer, ByVal lpSubKey As String) As Integer
    'Opens a registry Key
    Private Declare Function RegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer
    'Closes a registry key
    Private Declare Function RegCloseKey Lib "advapi32.dll" (ByVal hKey As Integer) As Integer
    'Queries a registry key
    Private Declare Function RegQueryValueEx Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByRef lpData As Object, ByRef lpcbData As Integer) As Integer
    Private Declare Function RegSetValueEx Lib "advapi32.dll" Alias "RegSetValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal Reserved As Integer, ByVal dwType As Integer, ByRef lpData As Object, ByVal cbData As Integer) As Integer
    Private Declare Function RegEnumKeyEx Lib "advapi32.dll" Alias "RegEnumKeyExA" (ByVal hKey As Integer, ByVal dwIndex As Integer, ByVal lpName As String, ByRef lpcbName As Integer, ByVal lpReserved As Integer, ByVal lpClass As String, ByRef lpcbClass As Integer, ByRef lpftLastWriteTime As FILETIME) As Integer
    'Deletes a value from the registry
    Private Declare Function RegDeleteValue Lib "advapi32.dll" Alias "RegDeleteValueA" (ByVal hKey As Integer, ByVal lpValueName As String) As Integer
    'Enumerates child keys
    Private Declare Function RegEnumValue Lib "advapi32.dll" Alias "RegEnumValueA" (ByVal hKey As Integer, ByVal dwIndex As Integer, ByVal lpValueName As String, ByRef lpcbValueName As Integer, ByVal lpReserved As Integer, ByRef lpType As Integer, ByRef lpData As Byte, ByRef lpcbData As Integer) As Integer
    'FILE TIME
    Private Structure FILETIME
        ''' <summary>
        ''' The two halves together form one 64-bit count of 100-nanosecond intervals.
        ''' </summary>
        Dim dwLowDateTime As Integer
        Dim dwHighDateTime As Integer
    End Structure
    'PROCESS ENTRY
    Private Structure PROCESSENTRY32
        ''' <summary>
        ''' Must equal the marshalled size of this structure before it is passed to Process32First.
        ''' </summary>
        Dim dwSize As Integer
        Dim cntUsage As Integer
        Dim th32ProcessID As Integer
        Dim th32DefaultHeapID As Integer
        Dim th32moduleID As Integer
        Dim cntThreads As Integer
        Dim th32ParentProcessID As Integer
        Dim pcPriClassBase As Integer
        Dim dwFlags As Integer
        ''' <summary>
        ''' Marshalled inline as a fixed 260-character buffer, so the executable name is
        ''' null-padded, not sized to its length.
        ''' </summary>
        <VBFixedStringAttribute(MAX_PATH), _
                       MarshalAs(UnmanagedType.ByValArray, SizeConst:=MAX_PATH)> _
        Public szExeFile() As Char

    End Structure

    ''' <summary>
    ''' CAD application object used late and early bound by Codici_intellicad, SpegniLayer,
    ''' SetCrossPointerLayers and Proces; it must be assigned before any of them runs.
    ''' </summary>
    Public ObjIntellicad As SeldeVia.Application
    Public lineObj As Object
    Public myStartPt As Object
    Public myEndPt As Object

    ''' <summary>
    ''' VB bounds are inclusive, so each of these arrays has 61 slots, indexed 0 to 60.
    ''' </summary>
    Public valore(60) As String
    Public Etichetta(60) As String

    Public valore1(60) As String
    Public Etichetta1(60) As String
    Public Documento As Object
    Public blockRefObj As SeldeVia.BlockInsert
    Public insPt As Object
    Public BlkName As String
    Public Bloccoins As Object
    Public Prog_layer As Integer
    Public FogliUsati As Integer
    Public Colonna As Integer
    Public Montante2 As Integer
    Public MontanteR As Integer
    Public Risalitacorta As Integer
    Public Blocco1 As String
    Public Contettopresente As Integer
    Public Montante1 As Integer
    Public Progressivo1 As Integer
    Public Risalita As Integer
    Public Nuovo_foglio As Integer
    Public Progressivo2 As Integer
    Public Inizio_disegno As Integer
    Public Montante_inizio_fine As Integer
    Public N_CAV_F As String
    Public N_CAV_P As String
    Public N_CAV_N As String
    Public S_CAV_F As String
    Public S_CAV_P As String
    Public S_CAV_N As String
    Public INVERTER_AT As String
    ''' <summary>
    ''' 10001 slots each, indexed 0 to 10000.
    ''' </summary>
    Public Etichettaroom(10000) As String
    Public valoreroom(10000) As String
    Public INVERTER_NAME As String
    Public BLOCCOINVERTER As String
    Public NumTrafo As String
    Public UNP_UTENZA As Integer
    Public UNS_UTENZA As Integer
    Public MARCAT As String
    Public UTE_POT As Integer
    Public INT_CONTAT As String
    Public TENS As String
    Public CORR As String
    Public SIG As String
    Public SIG2 As String
    Public SIG3 As String
    Public SIG4 As String
    Public SIG5 As String
    Public SIG6 As String
    ''' <summary>
    ''' 601 slots each, indexed 0 to 600.
    ''' </summary>
    Public SIG40(600) As String
    Public SIG50(600) As String
    Public SIG60(600) As String
    Public SIGDistribuzione(600) As String
    Public ProgressivoMarcatura As Integer
    Public erroririscontrati As Integer

    Public INT_ELAB As String
    Public New_blocco As Integer
    Public Pos_blocco As Integer
    Public ValoreAtt As String
    Public EtichettaAtt As String
    Public Tipoinserimento As Integer
    Public nomef As String
    Public nomef1 As String
    Public Taglias As Integer
    Public Fine_elaborazione As Integer
    Public Inizio_elaborazione As Integer
    Public COLONNAGen As Integer
    Public COLONNAGen1 As Integer
    Public COLONNAGen2 As Integer
    Public COLONNAGen21 As Integer
    Public COLONNAGen31 As Integer
    Public COLONNAGen32 As Integer
    Public COLONNAGen33 As Integer
    Public COLONNAGen34 As Integer
    Public COLONNAInizio As Integer
    Public Colonna01 As Integer
    Public Nopunto As Integer
    Public Contettopres_no_int As Integer
    Public BloccoCONG As Integer
    Public subString As String
    Public BloccoGen As String
    Public Blocco_con_asterischi As Integer
    Public Blocco_IS_che_si_ferma As Integer
    Public Montantepiu2 As Integer
    Public Camb_pagina_gen As Integer
    ''' <summary>
    ''' Set to the application's own folder by Inizzializzazione.
    ''' </summary>
    Public PercorsoPath As String
    Public Distribution, Distribution1  As String
    ''' <summary>
    ''' Overwritten by LeggiChiaveStringa whenever it reads a non-empty string value.
    ''' </summary>
    Public Percorsolibrerie As String
    Public BloccoAccessorio, BloccoAccessorio1, BloccoAccessorio2  As String
    Public finelinea As Integer
    Public Numero_di_colonne_da_elaborare As Integer
    Public execute As String
    Public Primopassaggio As String
    ''' <summary>
    ''' Folder that holds ErrorLog.txt; it must be set before Inizzializzazione or
    ''' scrivologerrrorielab run, or the log path becomes "\ErrorLog.txt" at the drive root.
    ''' </summary>
    Public Percorso_text1 As String
    Public PaginaTipicototali As Integer
    Public PaginaTipicototalimt As Integer
    Public AltezzaBloccomt As Integer
    Public enable_error_for_level_4 As Boolean

#Region "STRUTTURA DOCUMENTO"

    Public g_dwgLanguage As Integer
    Public g_dwgCrossPointer As Boolean
    Public g_dwgLastSheetNumber As Integer


#End Region

    ''' <summary>
    ''' Indica se il documento è formato da sottoprogetti
    ''' </summary>
    Public g_currentDwgIsSubProject As Boolean = False

    ''' <summary>
    ''' Questa struttura è un'immagine del foglio di lavoro. In sintesi 
    ''' indica quali sono le colonne attive, il progetto a cui appartengono
    ''' le colonne e inoltre contiene le informazioni delle aree disegnate 
    ''' su tutti i fogli
    ''' </summary>
    Public g_currentDataFileList As New soltaRa.clDataFileList


    ''' <summary>
    ''' No documentation has been written for this routine.
    ''' </summary>
    Public Sub AnalyzeList1(ByVal lst As ListBox)
        ' Copies the text of each list box item, in display order, into a local list of strings.
        Dim i As Integer
        Dim str As New List(Of String)
        For i = 0 To lst.Items.Count - 1
            str.Add(CStr(lst.Items(i)))
        Next
    End Sub

    ''' <summary>
    ''' No documentation has been written for this routine.
    ''' </summary>
    Public Function LeggiChiaveStringa(ByVal sChiave As String, ByVal sNome As String,
                                       ByRef sValore As String, Optional ByVal sDefault As String = "") As Boolean
        ' Opens the key under HKEY_LOCAL_MACHINE (the root fixed in ApriChiave) with query-only
        ' access.
        Dim lRc As Boolean = False
        Dim hChiave As Integer, lSize As Integer, lType As Integer
        If ApriChiave(sChiave, hChiave, KEY_QUERY_VALUE) Then
            ' The first query passes no buffer, only to learn the value's type and byte size; any
            ' type other than REG_SZ ends the read and leads to the default.
            If RegQueryValueEx(hChiave, sNome, 0, lType, 0, lSize) = ERROR_SUCCESS And lType = REG_SZ Then
                ' The buffer is sized from the reported byte count, which for REG_SZ includes the
                ' terminating null.
                sValore = Space(lSize)
                If RegQueryValueEx(hChiave, sNome, 0, 0, sValore, lSize) = ERROR_SUCCESS Then
                    If lSize > 0 Then
                        ' Drops the trailing null: a stored "C:\Lib" reports lSize 7, and trimming
                        ' one character leaves the six-character path.
                        sValore = Mid$(sValore, 1, Len(sValore) - 1)
                        ' Side effect: every successful non-empty read also replaces the global
                        ' library path.
                        Percorsolibrerie = sValore
                    End If
                    lRc = True
                End If
            End If
            ' The handle is closed whenever ApriChiave succeeded, whether or not the value could
            ' be read.
            ChiudiChiave(hChiave)
        End If
        ' Any failure, including a missing key, a wrong type or a failed second query, returns the
        ' caller's default in sValore.
        If lRc = False Then sValore = sDefault

        Return lRc
    End Function

    ''' <summary>
    ''' No documentation has been written for this routine.
    ''' </summary>
    Private Function ApriChiave(ByVal sNome As String, ByRef hChiave As Integer, ByVal lAccesso As Integer) As Boolean
        ' Always opens under HKEY_LOCAL_MACHINE; the handle goes back through hChiave and must be
        ' released with ChiudiChiave.
        Dim lRoot As Integer = HKEY_LOCAL_MACHINE

        Return (RegOpenKeyEx(lRoot, sNome, 0, lAccesso, hChiave) = ERROR_SUCCESS)
    End Function

    ''' <summary>
    ''' No documentation has been written for this routine.
    ''' </summary>
    Private Function ChiudiChiave(ByVal hChiave As Integer) As Boolean
        ' Reports True only when RegCloseKey returns ERROR_SUCCESS.
        Return (RegCloseKey(hChiave) = ERROR_SUCCESS)
    End Function

    ''' <summary>
    ''' No documentation has been written for this routine.
    ''' </summary>
    Public Function CercaKeyMadre(ByRef scelta As Integer, ByRef sKey As String,
                                  Optional ByVal hroot As Integer = HKEY_CLASSES_ROOT) As Integer
        ' Opens sKey for query under hroot (HKEY_CLASSES_ROOT by default) and returns the open
        ' handle, which the caller must close; when the open fails, the function returns 0, the
        ' Integer default.
        Dim lRc As Integer, hKeyApp As Integer

        lRc = RegOpenKeyEx(hroot, sKey, 0, KEY_QUERY_VALUE, hKeyApp)
        If lRc = ERROR_SUCCESS Then
            CercaKeyMadre = hKeyApp
            Exit Function
        End If
    End Function

    ''' <summary>
    ''' No documentation has been written for this routine.
    ''' </summary>
    Public Sub Inizzializzazione()
        Dim App As New clUT

        ' Stored globally and also shown on the start form's label.
        PercorsoPath = My.Application.Info.DirectoryPath
        FrmInizio.Label3.Text = PercorsoPath
        erroririscontrati = 0
        ' A log left by a previous run is deleted, so scrivologerrrorielab starts a fresh file.
        If Dir(Percorso_text1 & "\ErrorLog.txt") <> "" Then
            Kill(Percorso_text1 & "\ErrorLog.txt")
        End If


        ' From here on, any runtime error jumps to L0, which ends the application.
        On Error GoTo L0
        Dim source As String = ""
        ' If the CurrentVersion subkey cannot be opened, OpenSubKey returns Nothing, and the
        ' GetValue call then raises an error that lands in L0.
        Dim reg As RegistryKey = Registry.LocalMachine
        ' use 'Registry.CurrentUser' for HKEY_CURRENT_USER
        reg = reg.OpenSubKey("SOFTWARE\\Microsoft\\Windows\\CurrentVersion")
        source = reg.GetValue("CommonFilesDir")

        ' Logging is turned off before the first AddLogLine call.
        clUT.activatedLogging = False
        clUT.AddLogLine("Inizializzazione modulo conversione...", True)
        Disabilita_IntelliCAD111()
        ' Pauses the calling thread for one second before returning.
        System.Threading.Thread.Sleep(1000)
        Exit Sub
' Fetches the "MissingLibraries" resource string, and End then terminates the whole process at
' once.
L0:     App.GetResourceString("MissingLibraries")
        End
    End Sub

    ''' <summary>
    ''' No documentation has been written for this routine.
    ''' </summary>
    Public Sub Codici_intellicad()
        ' Sets the developer name and code on the CAD application object; any error, including
        ' ObjIntellicad not yet being assigned, is swallowed silently.
        On Error GoTo L0
        ObjIntellicad.DeveloperName = "ZALLANEX ELETTRIC SPA"
        ObjIntellicad.DeveloperCode = "YOUR-DEVELOPER-CODE"
        Exit Sub
L0:
    End Sub


    ''' <summary>
    ''' No documentation has been written for this routine.
    ''' </summary>
    Public Sub Carico_file()
        Dim thisFile As String
        Dim Arrayfiles() As String
        Dim App As New clUT

        ' Path.GetTempPath ends with a separator, so this gives a folder named Export inside the
        ' temp directory.
        Percorsofile = Path.GetTempPath & "Export"
        ' The list is rebuilt from scratch on each call, so files removed from the folder
        ' disappear from it.
        Frminizio.File1.Items.Clear()
        If Not Directory.Exists(Percorsofile) Then Directory.CreateDirectory(Percorsofile)

        ' Mid drops the folder and its separator: with Percorsofile "C:\T\Export" (11 characters),
        ' "C:\T\Export\a.elb" is read from character 13 and gives "a.elb".
        Arrayfiles = Directory.GetFiles(Percorsofile, "*.elb")
        For Each thisFile In Arrayfiles
            Frminizio.File1.Items.Add(Mid(thisFile, Len(Percorsofile) + 2))
        Next

        Arrayfiles = Directory.GetFiles(Percorsofile, "*.elu")
        For Each thisFile In Arrayfiles
            ' A three-letter pattern in Directory.GetFiles also matches longer extensions
            ' beginning with those letters, so this check keeps only files whose extension is
            ' exactly .elu.
            If Path.GetExtension(thisFile).ToUpper = ".ELU" Then Frminizio.File1.Items.Add(Mid(thisFile, Len(Percorsofile) + 2))
        Next

        Arrayfiles = Directory.GetFiles(Percorsofile, "*.ups")
        For Each thisFile In Arrayfiles
            Frminizio.File1.Items.Add(Mid(thisFile, Len(Percorsofile) + 2))
        Next

        Arrayfiles = Directory.GetFiles(Percorsofile, "*.mtb")
        For Each thisFile In Arrayfiles
            Frminizio.File1.Items.Add(Mid(thisFile, Len(Percorsofile) + 2))
        Next

        Arrayfiles = Directory.GetFiles(Percorsofile, "*.mtu")
        For Each thisFile In Arrayfiles
            Frminizio.File1.Items.Add(Mid(thisFile, Len(Percorsofile) + 2))
        Next

        Arrayfiles = Directory.GetFiles(Percorsofile, "*.soc")
        For Each thisFile In Arrayfiles
            Frminizio.File1.Items.Add(Mid(thisFile, Len(Percorsofile) + 2))
        Next

        Arrayfiles = Directory.GetFiles(Percorsofile, "*.roo")
        For Each thisFile In Arrayfiles
            Frminizio.File1.Items.Add(Mid(thisFile, Len(Percorsofile) + 2))
        Next

        ' The extra extensions are listed only when the utility reports major version 5 for the
        ' application folder.
        If App.getAlriTixMajorVersion(My.Application.Info.DirectoryPath) = 5 Then

            Arrayfiles = Directory.GetFiles(Percorsofile, "*.icab")
            For Each thisFile In Arrayfiles
                Frminizio.File1.Items.Add(Mid(thisFile, Len(Percorsofile) + 2))
            Next

            Arrayfiles = Directory.GetFiles(Percorsofile, "*.knx")
            For Each thisFile In Arrayfiles
                Frminizio.File1.Items.Add(Mid(thisFile, Len(Percorsofile) + 2))
            Next

            Arrayfiles = Directory.GetFiles(Percorsofile, "*.hvac")
            For Each thisFile In Arrayfiles
                Frminizio.File1.Items.Add(Mid(thisFile, Len(Percorsofile) + 2))
            Next

            Arrayfiles = Directory.GetFiles(Percorsofile, "*.hvacb")
            For Each thisFile In Arrayfiles
                Frminizio.File1.Items.Add(Mid(thisFile, Len(Percorsofile) + 2))
            Next

            Arrayfiles = Directory.GetFiles(Percorsofile, "*.hvacs")
            For Each thisFile In Arrayfiles
                Frminizio.File1.Items.Add(Mid(thisFile, Len(Percorsofile) + 2))
            Next

            Arrayfiles = Directory.GetFiles(Percorsofile, "*.hvacu")
            For Each thisFile In Arrayfiles
                Frminizio.File1.Items.Add(Mid(thisFile, Len(Percorsofile) + 2))
            Next

            Arrayfiles = Directory.GetFiles(Percorsofile, "*.suta")
            For Each thisFile In Arrayfiles
                Frminizio.File1.Items.Add(Mid(thisFile, Len(Percorsofile) + 2))
            Next

            Arrayfiles = Directory.GetFiles(Percorsofile, "*.hvacc")
            For Each thisFile In Arrayfiles
                Frminizio.File1.Items.Add(Mid(thisFile, Len(Percorsofile) + 2))
            Next

            Arrayfiles = Directory.GetFiles(Percorsofile, "*.sct")
            For Each thisFile In Arrayfiles
                Frminizio.File1.Items.Add(Mid(thisFile, Len(Percorsofile) + 2))
            Next

        End If


    End Sub
    ''' <summary>
    ''' No documentation has been written for this routine.
    ''' </summary>
    Public Sub Disabilita_IntelliCAD111()
    End Sub

    Public Sub SpegniLayer(ByVal NomeLayer As String, ByVal visibile As Boolean)
        ' Freezes the named layer; if the layer does not exist or no document is open, the error
        ' is ignored and nothing changes.
        On Error GoTo L0
        Dim layerObj As Object
        layerObj = ObjIntellicad.ActiveDocument.Layers.Item(NomeLayer)
        layerObj.Freeze = True
        Exit Sub
L0:
    End Sub
    ''' <summary>
    ''' No documentation has been written for this routine.
    ''' </summary>
    Public Sub SetCrossPointerLayers(ByVal pointDisabled As Boolean)
        ' Errors are swallowed, so a drawing without the CARTIGLIO_MIRINO layer is left unchanged.
        On Error GoTo L0
        Dim cartiglioMirino As SeldeVia.Layer = _
            ObjIntellicad.ActiveDocument.Layers.Item("CARTIGLIO_MIRINO")

        ' Disabling only freezes the layer; enabling both thaws it and turns it on, because a
        ' thawed layer that is off would stay hidden.
        If (pointDisabled) Then
            cartiglioMirino.Freeze = True
        Else
            cartiglioMirino.Freeze = False
            cartiglioMirino.LayerOn = True
        End If
        Exit Sub
L0:
    End Sub
    ''' <summary>
    ''' No documentation has been written for this routine.
    ''' </summary>
    Public Sub scrivologerrrorielab(ByVal stringadascrivere)

        Dim ioOutPutFile As IO.TextWriter
        ' File.AppendText creates ErrorLog.txt if it is missing, and each call opens and closes
        ' the file once for its single line.
        ioOutPutFile = IO.File.AppendText(Percorso_text1 & "\ErrorLog.txt")

        ioOutPutFile.WriteLine(stringadascrivere)
        ioOutPutFile.Close()


    End Sub
    ''' <summary>
    ''' No documentation has been written for this routine.
    ''' </summary>
    Public Function KillApp(ByVal Applicazione As String) As Boolean
        Dim vu As System.Diagnostics.Process()
        ' GetProcessesByName takes the process name without ".exe"; only the first match is
        ' killed, even if several are running.
        vu = System.Diagnostics.Process.GetProcessesByName(Applicazione)
        If vu.Length > 0 Then vu(0).Kill()
    End Function
    ''' <summary>
    ''' No documentation has been written for this routine.
    ''' </summary>
    Public Function KillApp1(ByVal Applicazione As String) As Boolean

        Dim vu As System.Diagnostics.Process()
        ' Unlike KillApp, this kills every process with that name; an exception from any Kill
        ' stops the loop and propagates.
        vu = System.Diagnostics.Process.GetProcessesByName(Applicazione)


        Dim p As Process() = vu
        For Each aProcess As Process In p
            aProcess.Kill()
        Next
    End Function

    ''' <summary>
    ''' No documentation has been written for this routine.
    ''' </summary>
    Public Sub PCAD_SetWindowToPlot(ByVal icadApp As Object, ByVal p1 As SeldeVia.Point, ByVal p2 As SeldeVia.Point)
        ' Late-bound call: icadApp must expose ActiveDocument with a "Model" layout, or a runtime
        ' error follows.
        icadApp.ActiveDocument.Layouts("Model").SetWindowToPlot(p1, p2)
    End Sub

    ''' <summary>
    ''' No documentation has been written for this routine.
    ''' </summary>
    Private Function INIRead(ByVal INIFile As String, ByVal Section As String, ByVal Key As String, ByVal sDefault As String) As String
        ' Capacity 256 caps the value read, so a longer INI value comes back truncated.
        Dim lpRetStr As System.Text.StringBuilder = New System.Text.StringBuilder(256)
        Dim nRetLength As Integer

        ' The API returns sDefault when the section or key is missing, so the default already
        ' counts as a normal result here.
        nRetLength = GetPrivateProfileString(Section, Key, sDefault, lpRetStr, lpRetStr.Capacity, INIFile)
        ' A length of 0, from an empty value or an empty default, yields String.Empty.
        If nRetLength > 0 Then
            Return lpRetStr.ToString().Substring(0, nRetLength)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' No documentation has been written for this routine.
    ''' </summary>
    Public Sub setATT_TAVIntoRect(ByVal sel As SeldeVia.SelectionSet, ByVal p1 As SeldeVia.Point,
                                  ByVal p2 As SeldeVia.Point, ByVal DataType() As Integer,
                                  ByVal Data() As Object)
        Dim i As Integer
        Dim bi As SeldeVia.BlockInsert
        Dim iPt As SeldeVia.Point

        ' Selection set items are 1-based.
        For i = 1 To sel.Count
            bi = New SeldeVia.BlockInsert(sel.Item(i))
            ' Only block references whose name starts with ATT_ are tagged.
            If Mid(UCase(bi.Name), 1, 4) = "ATT_" Then
                iPt = bi.InsertionPoint
                ' The bounds are inclusive, and either corner order is accepted: with p1 (-5,1645)
                ' and p2 (445,1975), a block inserted at (100,1700) passes the first test, and the
                ' same pair given in reverse order passes the second.
                If ((iPt.x >= p1.x And iPt.x <= p2.x) And (iPt.y >= p1.y And iPt.y <= p2.y)) Or
                    ((iPt.x >= p2.x And iPt.x <= p1.x) And (iPt.y >= p2.y And iPt.y <= p1.y)) Then
                    ' The xdata is stored under the application name EleCAE_ZALLANEX, which
                    ' matches xd(0) in Proces.
                    bi.SetXData(DataType, Data, "EleCAE_ZALLANEX")
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' No documentation has been written for this routine.
    ''' </summary>
    Public Sub Proces(ByVal File As String)

        Dim vecchionome As String
        Dim doc1 As SeldeVia.Document
        Dim selAtt As SeldeVia.SelectionSet
        Dim sel As SeldeVia.SelectionSet
        Dim bi As SeldeVia.BlockInsert
        Dim obj As SeldeVia.Entity
        Dim layer1 As SeldeVia.Layer
        Dim fu As SeldeVia.Point
        Dim lu As SeldeVia.Point
        Dim origin As SeldeVia.Point
        Dim Cmin As SeldeVia.Point
        Dim Cmax As SeldeVia.Point
        Dim i As Integer
        Dim k As Integer
        Dim a As Integer
        Dim b As Integer
        Dim xdt(2) As Integer
        Dim xd(2) As Object
        Dim x1 As Double
        Dim y1 As Double
        Dim Step_x1 As Double
        Dim Step_y1 As Double
        Dim x2 As Double
        Dim y2 As Double
        Dim Step_x2 As Double
        Dim Step_y2 As Double
        Dim x3 As Double
        Dim y3 As Double
        Dim Step_x3 As Double
        Dim Step_y3 As Double
        Dim iniFile As String
        Dim INIPath As String
        Dim fType As Object
        Dim fData As Object
        Dim filtr(1) As Integer
        Dim filtv(1) As Object


        '' legge le misure per il posizionamento dei riquadri I, II e III                
        '' standard (scalata nella versione a colori)
        INIPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        ' The INI file sits next to the running assembly; every setting below falls back to its
        ' hard-coded default when the file or key is missing.
        iniFile = INIPath & "\Zallanex_Converter.ini"
        ' Each of the three layouts has a start corner and a window size (steps), in drawing
        ' units.
        x1 = -5
        y1 = 1645
        Step_x1 = 450
        Step_y1 = 330

        '' block diagram
        x2 = -10
        y2 = -30
        Step_x2 = 450
        Step_y2 = 330

        '' quadro frontale
        x3 = -5
        y3 = 655
        Step_x3 = 450
        Step_y3 = 330

        ' Str gives defaults with a leading space for positive numbers, such as " 1645", which Val
        ' still parses as 1645; a non-numeric INI value parses as 0.
        x1 = CType(Val(INIRead(iniFile, "Standard", "xStart", Str(x1))), Double)
        y1 = CType(Val(INIRead(iniFile, "Standard", "yStart", Str(y1))), Double)
        Step_x1 = CType(Val(INIRead(iniFile, "Standard", "xStep", Str(Step_x1))), Double)
        Step_y1 = CType(Val(INIRead(iniFile, "Standard", "yStep", Str(Step_y1))), Double)

        '' block diagram
        x2 = CType(Val(INIRead(iniFile, "Block_Diagram", "xStart", Str(x2))), Double)
        y2 = CType(Val(INIRead(iniFile, "Block_Diagram", "yStart", Str(y2))), Double)
        Step_x2 = CType(Val(INIRead(iniFile, "Block_Diagram", "xStep", Str(Step_x2))), Double)
        Step_y2 = CType(Val(INIRead(iniFile, "Block_Diagram", "yStep", Str(Step_y2))), Double)

        '' quadro frontale
        x3 = CType(Val(INIRead(iniFile, "Quad_Front", "xStart", Str(x3))), Double)
        y3 = CType(Val(INIRead(iniFile, "Quad_Front", "yStart", Str(y3))), Double)
        Step_x3 = CType(Val(INIRead(iniFile, "Quad_Front", "xStep", Str(Step_x3))), Double)
        Step_y3 = CType(Val(INIRead(iniFile, "Quad_Front", "yStep", Str(Step_y3))), Double)

        '' preparo il filtro per la selezione degli attributi dei blocchi con prefisso ATT_
        filtr(0) = 0
        ' DXF filter: group code 0 matches the entity type INSERT, and group 66 = 1 requires
        ' attributes to follow, so only block references that carry attributes are selected.
        filtv(0) = "INSERT"
        filtr(1) = 66
        filtv(1) = 1
        fType = filtr
        fData = filtv

        '' variabili necessarie per popolazione xdata
        xdt(0) = 1001
        ' Extended data is written as three items: the application name (group 1001), then the
        ' sheet number k.
        xd(0) = "EleCAE_ZALLANEX"
        ' Group 1071 holds a 32-bit integer, used for the sheet counter k.
        xdt(1) = 1071
        ' Group 1010 holds a 3D point, used for the lower-left corner fu of the window being
        ' tagged.
        xdt(2) = 1010

        ' The extension test ignores case, so "plan.dwg" and "plan.DWG" both give the base name
        ' "plan".
        If UCase(Microsoft.VisualBasic.Right(File, 4)) = ".DWG" Then
            vecchionome = Microsoft.VisualBasic.Left(File, Microsoft.VisualBasic.Len(File) - 4)
        Else
            vecchionome = File
        End If

        ' Nothing happens if the source drawing does not exist.
        If Dir(vecchionome & ".DWG") = "" Then Exit Sub

        '' duplica il file dwg
        FileCopy(vecchionome & ".DWG", vecchionome & "-ElettraCAD.DWG")

        '' apre il nuovo DWG
        doc1 = ObjIntellicad.Documents.Open(vecchionome & "-ElettraCAD.DWG")
        ' Any failure closes the copy without saving and rethrows, leaving the source DWG
        ' untouched.
        Try

            '' prepara la selezione degli attributi dei blocchi
            selAtt = doc1.SelectionSets.Add("ATT_TAV")
            ' The attribute blocks are collected before the template is inserted, so blocks from
            ' the exploded template are not in this set.
            selAtt.Select(SeldeVia.SelectionSetType.vicSelectionSetAll, Nothing, Nothing, fType, fData)

            '' selezione generica
            sel = doc1.SelectionSets.Add("selection")

            '' diagramma a blocchi
            Cmin = ObjIntellicad.Library.CreatePoint
            Cmax = ObjIntellicad.Library.CreatePoint
            origin = ObjIntellicad.Library.CreatePoint()
            fu = ObjIntellicad.Library.CreatePoint()
            lu = ObjIntellicad.Library.CreatePoint()
            origin.x = 0
            origin.y = 0
            origin.z = 0
            fu.z = 0
            lu.z = 0
            ' The template drawing is inserted at the origin of the active document's model space.
            bi = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(origin, clUT.Conver_BlocchiToCAD(INIPath & "\Blocchi\SchBetaCAD.DWG"))
            bi.GetBoundingBox(Cmin, Cmax)
            ' Moving the bounding box's lower-left corner onto the origin places the template's
            ' lower-left corner at (0,0), whatever its own base point is.
            bi.Move(Cmin, origin)
            bi.GetBoundingBox(Cmin, Cmax)
            ' Exploding turns the template's contents into separate entities that the window
            ' selections below can pick up.
            bi.Explode()
            ObjIntellicad.ActiveDocument.ActiveViewport.ZoomExtents()

            '' poi si considerano i coordinati in cui è posizionato il riquadro I,II,III
            '' standard (solo scalata)
            fu.y = y1
            '' analisi delle righe 
            k = 1
            ' a counts rows; it ends at 0 only when the very first window of this layout found
            ' nothing.
            a = -1
            ' Row loop: rows go downward, and scanning stops at the first row with no populated
            ' window.
            Do
                a = a + 1
                b = 0
                ' Each row restarts at the layout's left edge.
                fu.x = x1
                '' analisi delle colonne
                lu.y = fu.y + Step_y1
                ' Column loop: windows go rightward and stop at the first empty one, so a gap ends
                ' the row.
                Do
                    lu.x = fu.x + Step_x1
                    sel.Clear()
                    ' A crossing window picks entities that lie inside or cross the box; with the
                    ' defaults, the first box is (-5,1645) to (445,1975).
                    sel.Select(SeldeVia.SelectionSetType.vicSelectionSetCrossingWindow, fu, lu)
                    If sel.Count > 0 Then
                        ' k numbers the populated windows in reading order and is stored as the
                        ' sheet number on everything inside.
                        xd(1) = k
                        xd(2) = fu
                        For i = 1 To sel.Count
                            obj = sel.Item(i)
                            ' SetXData is called right away, before fu moves on, so each entity
                            ' gets the corner of its own window.
                            obj.SetXData(xdt, xd, "EleCAE_ZALLANEX")
                        Next
                        '' grabbing degli attributi dei simboli posizionati nella zona in analisi
                        setATT_TAVIntoRect(selAtt, fu, lu, xdt, xd)
                        ' k grows only for populated windows, so sheet numbers stay consecutive
                        ' even across rows.
                        k = k + 1
                        b = b + 1
                    End If
                    ' The next window starts where this one ended: with the defaults, (445,1645)
                    ' to (895,1975).
                    fu.x = fu.x + Step_x1
                Loop While (sel.Count > 0)
                ' With the defaults, the second row spans y 1315 to 1645.
                fu.y = fu.y - Step_y1
            Loop While (b > 0)

            ' The front-panel layout is scanned only if the standard layout's first window was
            ' empty; k restarts at 1.
            If (a = 0) Then
                '' quadro frontale
                fu.y = y3
                '' analisi delle righe 
                k = 1
                ' As before, a stays 0 only when this layout's first window is also empty.
                a = -1
                Do
                    a = a + 1
                    b = 0
                    fu.x = x3
                    '' analisi delle colonne
                    lu.y = fu.y + Step_y3
                    Do
                        lu.x = fu.x + Step_x3
                        sel.Clear()
                        sel.Select(SeldeVia.SelectionSetType.vicSelectionSetCrossingWindow, fu, lu)
                        If sel.Count > 0 Then
                            xd(1) = k
                            xd(2) = fu
                            For i = 1 To sel.Count
                                obj = sel.Item(i)
                                obj.SetXData(xdt, xd, "EleCAE_ZALLANEX")
                            Next
                            '' grabbing degli attributi dei simboli posizionati nella zona in analisi                                
                            setATT_TAVIntoRect(selAtt, fu, lu, xdt, xd)
                            k = k + 1
                            b = b + 1
                        End If
                        fu.x = fu.x + Step_x3
                    Loop While (sel.Count > 0)
                    fu.y = fu.y - Step_y3
                Loop While (b > 0)
            End If

            ' The block-diagram layout is the last fallback and is scanned as a single row.
            If (a = 0) Then
                fu.y = y2
                fu.x = x2
                ' Only one row is scanned here, so fu.y never changes and lu.y is computed once.
                lu.y = fu.y + Step_y2
                '' block diagram
                k = 1
                ' Stops at the first empty window, as in the other layouts.
                Do
                    lu.x = fu.x + Step_x2
                    sel.Clear()
                    sel.Select(SeldeVia.SelectionSetType.vicSelectionSetCrossingWindow, fu, lu)
                    If sel.Count > 0 Then
                        xd(1) = k
                        xd(2) = fu
                        For i = 1 To sel.Count
                            obj = sel.Item(i)
                            obj.SetXData(xdt, xd, "EleCAE_ZALLANEX")
                        Next
                        '' grabbing degli attributi dei simboli posizionati nella zona in analisi
                        setATT_TAVIntoRect(selAtt, fu, lu, xdt, xd)
                        k = k + 1
                    End If
                    fu.x = fu.x + Step_x2
                Loop While (sel.Count > 0)
            End If

            ' The drawing must contain a layer named CARTIGLIO. It becomes the active layer first,
            ' because the current layer cannot be frozen.
            layer1 = doc1.Layers.Item("CARTIGLIO")
            doc1.ActiveLayer = layer1
            '' impostazione della visibilita dei layers
            For k = 1 To doc1.Layers.Count
                ' Layers are 1-based here too.
                layer1 = doc1.Layers.Item(k)
                If UCase(layer1.Name) <> "CARTIGLIO" Then
                    ' A layer that was already frozen is also turned off before the freeze below
                    ' is applied again.
                    If layer1.Freeze Then
                        layer1.LayerOn = False
                    End If
                    ' Every layer except CARTIGLIO ends up frozen, so only the title block layer
                    ' stays visible in the saved copy.
                    layer1.Freeze = True
                End If
            Next k
            sel = Nothing
            ' INSUNITS 0 marks the drawing's insertion units as unspecified.
            doc1.SetVariable("INSUNITS", 0)
        Catch
            ' The copy is discarded unsaved, and the exception still reaches the caller.
            doc1.Close(False)
            Throw
        End Try
        ' Saving on close makes the CAD application write a .BAK of the copy.
        doc1.Close(True)
        doc1 = Nothing
        ' The backup made by that save is deleted, so only the converted DWG remains beside the
        ' source.
        If IO.File.Exists(vecchionome & "-ElettraCAD.BAK") Then
            Kill(vecchionome & "-ElettraCAD.BAK")
        End If

    End Sub

End Module

End Namespace
