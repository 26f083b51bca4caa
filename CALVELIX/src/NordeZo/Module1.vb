' Shared state and helper routines for a drawing-conversion step that works through a CAD
' automation object. Startup loads an EMF-to-DWG name table from a semicolon-separated file and
' lists candidate export files. Proces copies a drawing and tags its contents with numbered
' extended data by scanning fixed grids of windows. Most data passes through the public module
' fields, so call order matters: Percorso_text1 is read by both Inizzializzazione and
' scrivologerrrorielab to build the error log path, and ObjIntellicad must hold a live application
' object before any layer or drawing routine runs. Errors are mostly swallowed by On Error
' handlers, except in Proces, which closes its copy unsaved and rethrows.
Option Strict Off
Option Explicit On
Imports Microsoft.Win32
Imports SeldeVia
Imports System.Text
Imports System.IO

Namespace NordeZo
Module Module1

    Public Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Long)

    Public Const Emf = 70000
    Public Const Dise As Short = 2
    Public Const ICAD_VERSION = "10,0,21,26"
    Public hKey As Integer
    Public key1 As String
    Public Keyx As String
    Public phkResult As Integer
    Public NomefileSALVA As String
    Public DIRECTORYfileSALVA As String
    Public ANNULL As Boolean
    Public nomepdf As String
    ''' <summary>
    ''' Rows 0 to Emf and columns 0 to 2; Inizzializzazione fills columns 0 and 1 starting at row 1,
    ''' so row 0 stays empty.
    ''' </summary>
    Public FILE_emf_dwg(Emf, 2) As String
    Public xxfile As StreamReader = Nothing
    Public ColX As Double
    Public RigY As Double
    Public X00 As Double
    Public Y00 As Double
    Public X0mt As Double
    Public Y0mt As Double
    Public X0bt As Double
    Public Y0bt As Double
    Public X0bt1 As Double
    Public X1bt As Double
    Public Y1bt As Double
    Public X As Double
    Public Y As Double
    Public X2bt As Double
    Public Y2bt As Double
    Public X3bt As Double
    Public Y3bt As Double
    Public VERSIONE As Short
    Public BLOCCOMOD As Short
    Public BLOCSPECIAL As Short
    Public CARPENTERIA As Short
    Public LARG_CARP As Short
    Public Blocco_Generico As Integer
    Public ALT_BLOCCO As Short
    Public Noh As Short
    Public INSERIMENTO_MODULARE As Short
    Public Interrompi As Short
    Public Cambia_pag As Short
    Public Disnew As Object
    Public Pag_corrente As Short
    Public Layer As String
    Public Config_centr(100, 1) As String
    Public Stringa_file As String
    Public Righe_file As Short
    Public Righe As Short
    Public Progressione_barra As Short
    Public Ignora_passi As Short
    Public Non_elaborare As Short
    Public Valore_toolbar As Short
    Public Stringa_emf As String
    Public Stringa_emftot As String
    Public Stringa_DWG As String
    Public Stringa_DWGtot As String
    Public Stringa_Atr As String
    Public Stringa_Atrtot As String
    Public Bloccoaltezza As Short
    Public tipoBloccoaltezza As Short
    Public PosizioneY As Double
    Public ProgressivoY As Double
    Public valoreY As Double
    Public valoreYsot As Double
    Public Const poscent As Short = 100
    Public Const Valcent As Short = 1
    Public IncrementaY As Short
    Public execute As String
    Public execute_par As New Collection
    Public valx As String
    Public eticx As String
    Public valore(20) As String
    Public Etichetta(20) As String
    Public ValoreAtt As String
    Public EtichettaAtt As String
    Public Progressivo As Short
    Public Nuovo_foglio_forzato As Short
    Public Colonna1 As Short
    Public INTELLICAD_ATTIVO As Boolean
    Public Percorsofile As String
    Public Montante As Short
    Public Tipoinserimento As Short
    Public nomef As String
    Public nomef1 As String
    Public Tagliai As Short
    Public Taglias As Short
    Public Indice As Short
    Public Indice1 As Short
    Public Indice2 As Short
    Public Indice3 As Short
    Public Indice4 As Short
    Public Indice5 As Short
    Public Fine_elaborazione As Short
    Public Inizio_elaborazione As Short
    Public Elaborazione_FALLITA As Short
    Public COLONNAGen As Short
    Public COLONNAGen1 As Short
    Public COLONNAGen2 As Short
    Public COLONNAGen21 As Short
    Public COLONNAGen31 As Short
    Public COLONNAGen32 As Short
    Public COLONNAGen33 As Short
    Public COLONNAGen34 As Short
    Public COLONNAInizio As Short
    Public Colonna01 As Short
    Public Contettopres_no_int As Short
    Public BloccoCONG As Short
    Public Stampantedef As String = ""
    Public BloccoGen As String
    Public Blocco_con_asterischi As Short
    Public Blocco_IS_che_si_ferma As Short
    Public Montantepiu2 As Short
    Public Camb_pagina_gen As Short
    Public PercorsoPath As String
    Public Percorsolibrerie As String
    Public fogglidastampare As Integer


    Public Inizio As String
    Public Nomes As String
    Public Blocco As String
    Public Blocco_piu_uno As String
    Public Blocco_meno_uno As String
    Public Direct As String
    Public x5 As Double
    Public x6 As Double
    Public Primopassaggio As String
    Public Percorso_text1 As String
    Public ObjIntellicad As SeldeVia.Application


    ''' <summary>
    ''' ANSI profile reader with a StringBuilder buffer, used only by INIRead; Read_Writeini
    ''' declares its own variant.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Public lineObj As Object
    Public myStartPt As Object
    Public myEndPt As Object
    Public Documento As Object
    Public blockRefObj As Object
    Public insPt As Object
    Public BlkName As String
    Public Bloccoins As Object
    Public Montante2 As Short
    Public MontanteR As Short
    Public Risalitacorta As Short
    Public Prog_layer As Short
    Public Blocco1 As String
    Public Contettopresente As Short
    Public Montante1 As Short
    Public Colonna As Short
    Public Progressivo1 As Short
    Public Risalita As Short
    Public Nuovo_foglio As Short
    Public Progressivo2 As Short
    Public Inizio_disegno As Short
    Public Montante_inizio_fine As Short
    Public Prev_Y0bt As Double = -1


    Public N_CAV_F As String
    Public N_CAV_P As String
    Public N_CAV_N As String
    Public S_CAV_F As String
    Public S_CAV_P As String
    Public S_CAV_N As String
    Public POT_ATTIVA As Short
    Public POT_REATTIVA As Short
    Public MARCAT As String
    Public UTE_POT As Short
    Public INT_CONTAT As String
    Public TENS As String
    Public CORR As String
    Public SIG As String
    Public INT_ELAB As String

    Public New_blocco As Short
    Public Pos_blocco As Short

    Public g_dwgCrossPointer As Boolean
    Public g_dwgLastSheetNumber As Integer
    Public g_dwgLanguage As Integer
    Public g_AttDimBox_H As String
    Public g_AttDimBox_W As String
    Public g_AttDimBox_D As String
    Public g_currentDwgIsSubProject As Boolean = False

    ''' <summary>
    ''' Checks that the key exists under HKEY_LOCAL_MACHINE before reading, so GetValue is never
    ''' asked for a missing key. On success the value read (or sDefault if the name is absent) is
    ''' stored in Percorsolibrerie and True is returned; sValore is assigned only when the key
    ''' cannot be opened or reading throws, and then it receives sDefault.
    ''' </summary>
    Function LeggiChiaveStringa(ByVal sChiave As String, ByVal sNome As String, ByRef sValore As String, Optional ByVal sDefault As String = "") As Boolean
        Dim bRet As Boolean = False
        Try
            If My.Computer.Registry.LocalMachine.OpenSubKey(sChiave) IsNot Nothing Then
                Dim tmpValore As String = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\" & sChiave, sNome, sDefault), String)
                Percorsolibrerie = tmpValore
                bRet = True
            End If
        Catch ex As Exception

        Finally
            My.Computer.Registry.CurrentUser.Close()
        End Try
        If bRet = False Then sValore = sDefault
        Return bRet
    End Function

    ''' <summary>
    ''' Startup sequence: it removes the previous error log, loads the EMF-DWG table into
    ''' FILE_emf_dwg and counts its rows in Righe_file, then pauses for one second. A missing table
    ''' file or any error after the handler is armed shows a message and ends the whole application.
    ''' </summary>
    Sub Inizzializzazione()
        Dim libro1 As New soltaRa.clUtility
        soltaRa.clUtility.activatedLogging = False
        soltaRa.clUtility.AddLogLine("Inizializzazione modulo conversione...", True)
        PercorsoPath = My.Application.Info.DirectoryPath
        FrmInizio.Label3.Text = PercorsoPath
        Dim strSoftware As String
        erroririscontrati = 0
        'carica file EMF - DWG
        If Dir(Percorso_text1 & "\ErrorLog.txt", FileAttribute.Normal) <> "" Then
            Kill(Percorso_text1 & "\ErrorLog.txt")
        End If
        ' Armed only after the log deletion, so a failure of Kill is not routed to the
        ' missing-libraries message.
        On Error GoTo L3
        Dim MyKey As RegistryKey = Registry.LocalMachine
        MyKey = MyKey.OpenSubKey("SOFTWARE\\Microsoft\\Windows\\CurrentVersion")
        strSoftware = CStr(MyKey.GetValue("CommonFilesDir"))  ' prende il directory si common_file

        ' With FileAttribute.Directory, Dir matches normal files as well as folders, so an
        ' ordinary CSV file passes this test.
        If Dir(PercorsoPath & "\EMF-DWG.csv", FileAttribute.Directory) <> "" Then
            xxfile = New StreamReader(PercorsoPath & "\EMF-DWG.csv")
        Else
            MsgBox(libro1.GetResourceString("MissingBlockAndExit", {PercorsoPath & "\EMF-DWG.csv"}))
            End
        End If
        ' Righe_file is increased before storing, so the first line goes to row 1. A line without
        ' ';' still uses up a row, which stays empty. Righe_file is a Short, so a file longer than
        ' 32767 lines overflows and is sent to L3.
        Do
            Stringa_file = xxfile.ReadLine
            If Not (Stringa_file) Is Nothing Then
                Righe_file = Righe_file + 1
                If InStr(Stringa_file, ";") Then
                    ' Splits at the first ';' only: "a;b;c" stores "a" in column 0 and "b;c" in
                    ' column 1.
                    FILE_emf_dwg(Righe_file, 0) = Mid(Stringa_file, 1, InStr(Stringa_file, ";") - 1)
                    FILE_emf_dwg(Righe_file, 1) = Mid(Stringa_file, InStr(Stringa_file, ";") + 1)
                End If
            Else
                Exit Do
            End If
        Loop

        xxfile.Close()
        Disabilita_IntelliCAD111()
        System.Threading.Thread.Sleep(1000)
        Exit Sub
L3:
        MsgBox(libro1.GetResourceString("MissingLibraries"))
        End
    End Sub
    Public lstAttributes As New List(Of clAttribute)
    Public Class clAttribute
        Public IdDwg As Integer = -1
        Public AttName As String
        Public AttValue As String
    End Class
    Public lstAttributesX As New List(Of clAttribute)
    Public erroririscontrati As Integer = 0

    Public Structure Apparecchio
        Dim NomeAttributo() As String
        Dim ValoreAttributo() As String
        Dim Blocco As String
        Dim Descrizione As String
        Dim Progressivo As Short
        Dim Montante As Short
    End Structure

    Public Structure Apparecchio1
        Dim NomeAttributo() As String
        Dim ValoreAttributo() As String
        Dim Blocco As String
        Dim Descrizione As String
        Dim Progressivo As Short
        Dim Montante As Short
    End Structure

    ''' <summary>
    ''' Freezes the named layer in the active document. The visibile argument is not read. A missing
    ''' layer or any other error is only logged, and the caller sees no failure.
    ''' </summary>
    Sub SpegniLayer(ByVal NomeLayer As String, ByVal visibile As Boolean)
        On Error GoTo L0
        soltaRa.clUtility.AddLogLine("SpegniLayer- layers...")
        Dim tmp As Object = ObjIntellicad.ActiveDocument.Layers.Item(NomeLayer)
        soltaRa.clUtility.AddLogLine("SpegniLayer- freeze...")
        tmp.Freeze = True
        soltaRa.clUtility.AddLogLine("SpegniLayer- end...")
        Exit Sub
L0:
        soltaRa.clUtility.AddLogLine("SpegniLayer- error...")
    End Sub

    Sub Codici_intellicad()

        On Error GoTo L0

        ObjIntellicad.DeveloperName = "EXAMPLE DEVELOPER"
        ObjIntellicad.DeveloperCode = "YOUR_DEVELOPER_CODE"

L0:
    End Sub


    ''' <summary>
    ''' Appends the .bt, .mt, .mod and .mi files from the Export folder under the system temp path
    ''' to the list, in that order, after the entries added by the CALVELIX routine.
    ''' </summary>
    Sub Carico_File()

        Dim filestring As String
        Dim filexx() As String
        ' CALVELIX's file types head the list: it clears the list and creates the Export folder.
        CALVELIX.Module1.Carico_file()
        Percorsofile = System.IO.Path.GetTempPath & "Export"

        ' A pattern with a three-letter extension, such as "*.mod", also matches longer extensions
        ' that start with it.
        filexx = Directory.GetFiles(Percorsofile, "*.bt")

        For Each filestring In filexx
            ' Mid starts two characters past the folder path, which drops the folder and its
            ' separator: with folder "C:\T\Export" (11 characters), "C:\T\Export\a.bt" becomes
            ' "a.bt".
            FrmInizio.File1.Items.Add(Mid(filestring, Len(Percorsofile) + 2))
        Next filestring

        filexx = Directory.GetFiles(Percorsofile, "*.mt")
        For Each filestring In filexx
            FrmInizio.File1.Items.Add(Mid(filestring, Len(Percorsofile) + 2))
        Next filestring

        filexx = Directory.GetFiles(Percorsofile, "*.mod")
        For Each filestring In filexx
            FrmInizio.File1.Items.Add(Mid(filestring, Len(Percorsofile) + 2))
        Next filestring

        filexx = Directory.GetFiles(Percorsofile, "*.mi")
        For Each filestring In filexx
            FrmInizio.File1.Items.Add(Mid(filestring, Len(Percorsofile) + 2))
        Next filestring

    End Sub


    Sub Disabilita_IntelliCAD111()

    End Sub

    ''' <summary>
    ''' Appends one line to ErrorLog.txt in Percorso_text1 and creates the file if needed.
    ''' Inizzializzazione deletes this file at startup, so the log holds only the current run. Each
    ''' step is traced in the utility log.
    ''' </summary>
    Sub scrivologerrrorielab(ByVal stringadascrivere As String)

        soltaRa.clUtility.AddLogLine("scrivologerrrorielab - non trovato...")
        Dim log2 As System.IO.TextWriter
        log2 = File.AppendText(Percorso_text1 & "\ErrorLog.txt")
        soltaRa.clUtility.AddLogLine("scrivologerrrorielab - open...")
        log2.WriteLine(stringadascrivere)
        soltaRa.clUtility.AddLogLine("scrivologerrrorielab - write...")
        log2.Close()
        soltaRa.clUtility.AddLogLine("scrivologerrrorielab - closed...")
    End Sub

    ''' <summary>
    ''' Ends only the first process found with this name (a process name has no ".exe"). It returns
    ''' True in that case and the default False when no such process runs.
    ''' </summary>
    Public Function KillApp(ByVal Applicazione As String) As Boolean

        Dim p() As Process = System.Diagnostics.Process.GetProcessesByName(Applicazione)

        If p.Length > 0 Then
            p(0).Kill()
            KillApp = True
        End If

    End Function

    ''' <summary>
    ''' True freezes the layer. False thaws it and also turns it on, because a layer that is thawed
    ''' but off stays hidden. A missing layer is ignored silently.
    ''' </summary>
    Public Sub SetCrossPointerLayers(ByVal pointDisabled As Boolean)
        On Error GoTo L0
        Dim _layer As SeldeVia.Layer = ObjIntellicad.ActiveDocument.Layers.Item("CARTIGLIO_MIRINO")
        If (pointDisabled) Then
            _layer.Freeze = True
        Else
            _layer.Freeze = False
            _layer.LayerOn = True
        End If
        Exit Sub
L0:

    End Sub

    ''' <summary>
    ''' Late-bound call: icadApp is an Object, so member names are resolved only at run time.
    ''' </summary>
    Sub PCAD_SetWindowToPlot(ByVal icadApp As Object, ByVal p1 As Point, ByVal p2 As Point)
        icadApp.ActiveDocument.Layouts("Model").SetWindowToPlot(p1, p2)
    End Sub

    ''' <summary>
    ''' Reads one key from the given .ini file into a 256-character buffer and returns only the
    ''' characters the API reports as copied.
    ''' </summary>
    Private Function INIRead(ByVal INIFile As String, ByVal Section As String, ByVal Key As String, ByVal sDefault As String) As String
        Dim ReturnLength As Integer
        Dim sData As New System.Text.StringBuilder(256)
        ReturnLength = GetPrivateProfileString(Section, Key, sDefault, sData, sData.Capacity, INIFile)
        ' The API copies sDefault when the key is missing, so a zero length occurs only when both
        ' the stored value and the default are empty.
        If ReturnLength > 0 Then
            Return sData.ToString().Substring(0, ReturnLength)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Copies File to a suffixed DWG, opens the copy, inserts and explodes a template block at the
    ''' origin, then tags the contents of three grids of windows with extended data. It then freezes
    ''' every layer except CARTIGLIO and saves the copy. The original drawing is never modified.
    ''' </summary>
    Public Sub Proces(ByVal File As String)

        Dim FileExei As String
        Dim path As String
        Dim defaultConfigPath As String
        Dim CartXStart As Double
        Dim CartYStart As Double
        Dim CartXStep As Double
        Dim CartYStep As Double


        Dim BlkXStart As Double
        Dim BlkYStart As Double
        Dim BlkXStep As Double
        Dim BlkYStep As Double


        Dim QFrontXStart As Double
        Dim QFrontYStart As Double
        Dim QFrontXStep As Double
        Dim QFrontYStep As Double

        Dim xCartXDataVals(0 To 2) As Integer
        Dim xCartDataVals(0 To 2) As Object

        ' The configuration .ini sits next to the executing assembly. The hard-coded values below
        ' are used for any key it does not contain.
        path = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        defaultConfigPath = path & "\Zallanex_Converter.ini"


        CartXStart = -5
        CartYStart = 1645
        CartXStep = 450
        CartYStep = 330

        BlkXStart = -10
        BlkYStart = -30
        BlkXStep = 450
        BlkYStep = 330

        QFrontXStart = -5
        QFrontYStart = 655
        QFrontXStep = 450
        QFrontYStep = 330

        ' Each default goes through Str, which adds a leading space to positive numbers (1645
        ' becomes " 1645"); Val skips that space, so the number comes back unchanged.
        CartXStart = Val(INIRead(defaultConfigPath, "Standard", "xStartEX", Str(CartXStart)))
        CartYStart = Val(INIRead(defaultConfigPath, "Standard", "yStartEX", Str(CartYStart)))
        CartXStep = Val(INIRead(defaultConfigPath, "Standard", "xStep", Str(CartXStep)))
        CartYStep = Val(INIRead(defaultConfigPath, "Standard", "yStep", Str(CartYStep)))
        BlkXStart = Val(INIRead(defaultConfigPath, "Block_Diagram", "xStart", Str(BlkXStart)))
        BlkYStart = Val(INIRead(defaultConfigPath, "Block_Diagram", "yStart", Str(BlkYStart)))
        BlkXStep = Val(INIRead(defaultConfigPath, "Block_Diagram", "xStep", Str(BlkXStep)))
        BlkYStep = Val(INIRead(defaultConfigPath, "Block_Diagram", "yStep", Str(BlkYStep)))
        QFrontXStart = Val(INIRead(defaultConfigPath, "Quad_Front", "xStart", Str(QFrontXStart)))
        QFrontYStart = Val(INIRead(defaultConfigPath, "Quad_Front", "yStart", Str(QFrontYStart)))
        QFrontXStep = Val(INIRead(defaultConfigPath, "Quad_Front", "xStep", Str(QFrontXStep)))
        QFrontYStep = Val(INIRead(defaultConfigPath, "Quad_Front", "yStep", Str(QFrontYStep)))

        ' Type codes and values line up by index. Index 0 carries the application name, index 1
        ' the running cell number and index 2 the lower-left corner of the cell.
        xCartXDataVals(0) = 1001                                           'application name
        xCartDataVals(0) = "EleCAE_ZALLANEX"
        xCartXDataVals(1) = 1071                                           'sequence number
        xCartXDataVals(2) = 1010                                           'x,y

        ' Strips a ".DWG" extension in any letter case: "C:\a\plan.dwg" becomes "C:\a\plan". Any
        ' other name is used as it is, and ".DWG" is appended below.
        If UCase(Right(File, 4)) = ".DWG" Then
            FileExei = Left(File, Len(File) - 4)
        Else
            FileExei = File
        End If

        ' A missing source drawing ends the routine silently, without any message or log entry.
        If Dir(FileExei & ".DWG", FileAttribute.Normal) = "" Then
            Exit Sub
        End If

        '///////// rinomino file cre passa alla configuazione////////////////////////////////////////////////////////////////
        FileCopy(FileExei & ".DWG", FileExei & "-ElettraCAD.DWG")
        '//////// apro file rinominato /////////////////////////////////////////////////
        Dim ObjInt As SeldeVia.Document = ObjIntellicad.Documents.Open(FileExei & "-ElettraCAD.DWG")
        Try
            Dim ssetObjx As SeldeVia.SelectionSet
            ' A single named selection set is reused for every grid cell and cleared before each
            ' window selection.
            ssetObjx = ObjInt.SelectionSets.Add("selection")

            Dim pe1 As Point
            Dim pe2 As Point
            Dim p1 As Point
            Dim p2 As Point
            Dim p3 As Point
            pe1 = ObjIntellicad.Library.CreatePoint
            pe2 = ObjIntellicad.Library.CreatePoint
            p1 = ObjIntellicad.Library.CreatePoint
            p2 = ObjIntellicad.Library.CreatePoint
            p3 = ObjIntellicad.Library.CreatePoint

            p1.x = 0
            p1.y = 0
            p1.z = 0
            p2.z = 0
            p3.z = 0


            Dim InsertXDr As BlockInsert

            ' The template block is inserted at scale 1 and rotation 0. Its bounding box is then
            ' used to move its lower-left corner onto the origin, so the grid coordinates from the
            ' .ini refer to the template's own corner.
            InsertXDr = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(p1, soltaRa.clUtility.Conver_BlocchiToCAD(path & "\Blocchi\" & "SchBetaCAD.DWG"), 1, 1, 1, 0)
            InsertXDr.GetBoundingBox(pe1, pe2)
            InsertXDr.Move(pe1, p1)
            InsertXDr.GetBoundingBox(pe1, pe2)
            ' Exploding turns the block into separate entities, so that window selection can find
            ' and tag them one by one.
            InsertXDr.Explode()
            ObjIntellicad.ActiveDocument.ActiveViewport.ZoomExtents()

            '*******ASSEGNO NUMERO AL CARTOUCH
            Dim ix As Integer

            ' Cartouche grid: rows start at CartYStart and move downward, and each row scans
            ' columns from CartXStart. With the defaults, the first cell runs from (-5,1645) to
            ' (445,1975), the next one from x 445 to 895, and the second row from y 1315 to 1645.
            p2.y = CartYStart
            Dim gt As Integer
            Dim conta As Integer
            Dim add_entobj As Entity
            Dim contobjcolum As Integer

            conta = 1
            gt = -1
            ' gt counts the rows scanned, minus one, so it ends at 0 only when the very first row
            ' held nothing. conta numbers the filled cells continuously across rows.
            Do
                gt = gt + 1
                contobjcolum = 0
                p2.x = CartXStart
                p3.y = p2.y + CartYStep
                Do
                    p3.x = p2.x + CartXStep
                    ssetObjx.Clear()
                    ' Selects only entities that lie fully inside the window from p2 (lower-left)
                    ' to p3 (upper-right). Each selected entity then gets the cell number and
                    ' corner as extended data.
                    ssetObjx.Select(SeldeVia.SelectionSetType.vicSelectionSetInsideWindow, p2, p3)
                    If ssetObjx.Count > 0 Then
                        xCartDataVals(1) = conta
                        xCartDataVals(2) = p2

                        For ix = 1 To ssetObjx.Count
                            add_entobj = ssetObjx.Item(ix)
                            add_entobj.SetXData(xCartXDataVals, xCartDataVals, "EleCAE_ZALLANEX")
                        Next
                        conta = conta + 1
                        contobjcolum = contobjcolum + 1
                    End If

                    p2.x = p2.x + CartXStep

                Loop Until ssetObjx.Count = 0
                ' A row stops at its first empty cell, and the scan stops at the first row with no
                ' filled cell.
                p2.y = p2.y - CartYStep
            Loop Until contobjcolum = 0

            '*******ASSEGNO NUMERO AL QUAD FRONTL
            If gt = 0 Then
                ' The front grid is numbered only when the cartouche scan found nothing in its
                ' first row. Numbering restarts at 1 and uses the Quad_Front layout.
                p2.y = QFrontYStart
                conta = 1
                gt = -1
                Do
                    gt = gt + 1
                    contobjcolum = 0
                    p2.x = QFrontXStart
                    p3.y = p2.y + QFrontYStep
                    Do
                        p3.x = p2.x + QFrontXStep
                        ssetObjx.Clear()
                        ssetObjx.Select(SeldeVia.SelectionSetType.vicSelectionSetInsideWindow, p2, p3)
                        If ssetObjx.Count > 0 Then
                            xCartDataVals(1) = conta
                            xCartDataVals(2) = p2

                            For ix = 1 To ssetObjx.Count
                                add_entobj = ssetObjx.Item(ix)
                                add_entobj.SetXData(xCartXDataVals, xCartDataVals, "EleCAE_ZALLANEX")
                            Next
                            conta = conta + 1
                            contobjcolum = contobjcolum + 1
                        End If

                        p2.x = p2.x + QFrontXStep

                    Loop Until ssetObjx.Count = 0
                    p2.y = p2.y - QFrontYStep
                Loop Until contobjcolum = 0
            End If

            '*******ASSEGNO NUMERO AL BLOCCO DIAGRAMMA
            If gt = 0 Then
                ' The block-diagram grid is scanned as a single row. It runs only when the front
                ' grid's first row was empty too, because gt was reset by that scan.
                p2.y = BlkYStart
                p2.x = BlkXStart
                p3.y = p2.y + BlkYStep
                conta = 1
                Do
                    p3.x = p2.x + BlkXStep
                    ssetObjx.Clear()
                    ssetObjx.Select(SeldeVia.SelectionSetType.vicSelectionSetInsideWindow, p2, p3)
                    If ssetObjx.Count > 0 Then
                        xCartDataVals(1) = conta
                        xCartDataVals(2) = p2

                        For ix = 1 To ssetObjx.Count
                            add_entobj = ssetObjx.Item(ix)
                            add_entobj.SetXData(xCartXDataVals, xCartDataVals, "EleCAE_ZALLANEX")
                        Next
                        conta = conta + 1
                    End If

                    p2.x = p2.x + BlkXStep

                Loop Until ssetObjx.Count = 0
            End If

            Dim cartiglio As SeldeVia.Layer
            ' CARTIGLIO must exist, and it is made current first, because the current layer cannot
            ' be frozen.
            cartiglio = ObjInt.Layers.Item("CARTIGLIO")
            ObjInt.ActiveLayer = cartiglio
            ' Layers are indexed from 1 to Count. Each layer other than CARTIGLIO ends up frozen,
            ' and a layer that was already frozen is also turned off.
            For conta = 1 To ObjInt.Layers.Count
                Dim lyr1 As SeldeVia.Layer
                lyr1 = ObjInt.Layers.Item(conta)
                If UCase(lyr1.Name) <> "CARTIGLIO" Then
                    If lyr1.Freeze = True Then lyr1.LayerOn = False
                    lyr1.Freeze = True
                End If
            Next

            '*********salvo file
            ssetObjx = Nothing
            ' Sets INSUNITS to 0, which marks the drawing as unitless before it is saved.
            ObjInt.SetVariable("INSUNITS", 0)
        Catch
            ' On any failure the copy is closed without saving and the exception is passed on to
            ' the caller.
            ObjInt.Close(False)
            Throw
        End Try
        ' Closes and saves the copy. The saved copy's .BAK backup is then deleted, so only the
        ' tagged drawing remains next to the source file.
        ObjInt.Close(True)
        ObjInt = Nothing

        If System.IO.File.Exists(Left(File, Len(File) - 4) & "-ElettraCAD.BAK") Then
            Kill(Left(File, Len(File) - 4) & "-ElettraCAD.BAK")
        End If

    End Sub
End Module
End Namespace
