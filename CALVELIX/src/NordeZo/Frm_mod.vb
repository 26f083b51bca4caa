' Reads a line-based input file, turns its lines into coded entries in list boxes, and then draws
' those entries as frames, plates and modular blocks into a CAD drawing, which is saved and can be
' plotted to PDF. Premoelabora drives a run: it sends each line before the first "..endpln" to
' PRJD1 (title data into list) and the rest to PLNT2 (layout entries into List1), then calls
' ELABORA_Dati2, which opens a base drawing and walks List1 in order. Placement depends on shared
' cursor globals (X0bt, X0bt1, X1bt, Y1bt, X2bt, Y2bt), so the order of List1 entries decides
' where each block lands. Most steps report failure by setting Interrompi, which the caller must
' test right after each call.
Option Strict Off
Option Explicit On

Imports System.IO
Imports seldeVia
Imports soltaRa

Namespace NordeZo
Friend Class Frm_mod
	Inherits System.Windows.Forms.Form
	Dim LivelloUsato(6) As Boolean
	Private Righelista1 As Integer = 1000
	Private Colonnelista1 As Integer = 20
	''' <summary>
	''' Filled by Elabora_lista4: each row holds a BLOC name in column 1, the nesting level in
	''' column 2, the progressive number in column 3, and NAME=VALUE pairs from column 4 on. VB
	''' upper bounds give indices 0 to 1000 by 0 to 20.
	''' </summary>
	Dim ListacolMod(Righelista1, Colonnelista1) As String
	''' <summary>
	''' Elabora_lista4 increments this before writing and uses the value minus one as the row. After
	''' Premoelabora sets it to 1, the first row written is row 1.
	''' </summary>
	Dim numerorigaMod As Integer = 0
	Dim rigaCorrenteMod As Integer = 0
	Dim colonnaCorrenteMod As Integer = 0
	''' <summary>
	''' Used by PLNT2 as a found flag in the EMF lookup. It stays 0 until a matching table row has
	''' produced its entries.
	''' </summary>
	Dim Nomeblocco As Integer = 0

	''' <summary>
	''' Set to 1 after the first posx= inside a .ufu block, so later posx= lines are ignored until
	''' the next CARP_N= line resets it.
	''' </summary>
	Private memorizzareX As Integer = 0
	Private CX As Integer = 0
	Private CY As Integer = 0

	''' <summary>
	''' Plate width and height for each frame, indexed by the number from the most recent CARP_N=
	''' line and scaled down by 10. Valid frame numbers are 0 to 100.
	''' </summary>
	Dim CarpX(100) As Double
	Dim CarpY(100) As Double

	''' <summary>
	''' Frame width and height, kept as the text of the scaled value and turned back into numbers
	''' with CDbl in Aggiungi_bloccocarp. Carp_EMF holds the frame block file name without its
	''' ".dwg" extension.
	''' </summary>
	Dim Carp_L(100) As String
	Dim Carp_H(100) As String
	Dim Carp_EMF(100) As String
	Dim IndiceCarpenteria As Integer = 0
	''' <summary>
	''' GenericoX1/GenericoY1 hold the size of each generic rectangle and GenericoX/GenericoY hold
	''' its offset from the current frame. They are indexed from 1 because IndiceGenerico is
	''' incremented before first use.
	''' </summary>
	Private GenericoX1(100) As Double
	Private GenericoY1(100) As Double
	Private GenericoX(100) As Double
	Private GenericoY(100) As Double
	Private IndiceGenerico As Integer = 0
	Private IndiceBloccogenerico As Integer
	Dim versione_ufu As Integer = 0

	''' <summary>
	''' Handles header lines. Each test is an independent substring match, so one line can feed
	''' several targets. The value is everything after the first "=". The "value|TAG" entries added
	''' to list are later split at "|" to fill title-block attributes.
	''' </summary>
	Public Sub PRJD1(ByRef LineaInput As String)
		If InStr(LineaInput, "ref=") <> 0 Then 'Nome quadro eventuale
			Me.list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|NOME-QUADRO1")
		End If
		If InStr(LineaInput, "desc=") <> 0 Then 'Nome quadro eventuale
			Me.list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|NOME-QUADRO2")
		End If

		' Box dimensions are kept as raw text and passed to insertAttDimBox by
		' INSERISCI_BLOCCOPROG.
		If InStr(LineaInput, "QUADRO_H=") <> 0 Then
			g_AttDimBox_H = Mid(LineaInput, InStr(LineaInput, "=") + 1)
		End If
		If InStr(LineaInput, "QUADRO_L=") <> 0 Then
			g_AttDimBox_W = Mid(LineaInput, InStr(LineaInput, "=") + 1)
		End If
		If InStr(LineaInput, "QUADRO_P=") <> 0 Then
			g_AttDimBox_D = Mid(LineaInput, InStr(LineaInput, "=") + 1)
		End If
	End Sub

	''' <summary>
	''' Turns one body line into List1 entries with these forms: a raw "CARP_N=n", "GENERICOn",
	''' "c%m$dwg=name", "l=value", "h=value", "c%m$dwX=name" and "c%m$passi=n". Here c is
	''' CARPENTERIA and m is the current module number BLOCCOMOD. Flags such as Blocco_Generico and
	''' ALT_BLOCCO carry context from earlier lines, so the lines must be fed in file order.
	''' </summary>
	Public Sub PLNT2(ByRef LineaInput As String)
		Dim xxClStamp = New clUtility
		If InStr(LineaInput, "PIASTRA_L=") <> 0 Then
			' The string is converted implicitly because Option Strict is Off. For example,
			' "PIASTRA_L=1200" stores 120, and non-numeric text raises a conversion error. These
			' values go under the current frame index, so they belong to the frame whose CARP_N=
			' line came before them.
			CarpX(IndiceCarpenteria) = Mid(LineaInput, InStr(LineaInput, "=") + 1) / 10
		End If
		If InStr(LineaInput, "PIASTRA_H=") <> 0 Then
			CarpY(IndiceCarpenteria) = Mid(LineaInput, InStr(LineaInput, "=") + 1) / 10
		End If
		' The raw line is copied into List1 so that ELABORA_Dati2 draws this frame at the same
		' point in the sequence.
		If InStr(LineaInput, "CARP_N=") <> 0 Then
			IndiceCarpenteria = Mid(LineaInput, InStr(LineaInput, "=") + 1)
			memorizzareX = 0
			List1.Items.Add(LineaInput)
		End If
		If InStr(LineaInput, "CARP_L=") <> 0 Then
			Carp_L(IndiceCarpenteria) = Mid(LineaInput, InStr(LineaInput, "=") + 1) / 10
		End If
		If InStr(LineaInput, "CARP_H=") <> 0 Then
			Carp_H(IndiceCarpenteria) = Mid(LineaInput, InStr(LineaInput, "=") + 1) / 10
		End If
		If InStr(LineaInput, "CARP_EMF=") <> 0 Then
			Carp_EMF(IndiceCarpenteria) = Mid(LineaInput, InStr(LineaInput, "=") + 1)
		End If

		' Sizes are only taken while a generic block is open, and they go into the slot that the
		' latest GENERICO dwg= line created.
		If InStr(LineaInput, "dimx=") <> 0 And Blocco_Generico = 1 Then
			GenericoX1(IndiceGenerico) = Mid(LineaInput, InStr(LineaInput, "=") + 1) / 10
		End If
		If InStr(LineaInput, "dimy=") <> 0 And Blocco_Generico = 1 Then
			GenericoY1(IndiceGenerico) = Mid(LineaInput, InStr(LineaInput, "=") + 1) / 10
		End If
		If InStr(LineaInput, "..endcom") <> 0 Then
			Blocco_Generico = 0
		End If
		If InStr(LineaInput, ".for") <> 0 Then
			Noh = 1
		End If
		If InStr(LineaInput, "..endfor") <> 0 Then
			Noh = 0
		End If
		' Each .ufu increments the module number that is embedded as "%m$" in later entries.
		If InStr(LineaInput, ".ufu") <> 0 Then
			BLOCCOMOD = BLOCCOMOD + 1
			ALT_BLOCCO = 1
		End If
		If InStr(LineaInput, "..endufu") <> 0 Then
			ALT_BLOCCO = 0
		End If
		' There are three cases. A name list containing "$" is split by ScomponiDWG, a GENERICO
		' name opens a new generic rectangle, and any other name becomes a single dwg= entry.
		' Progressione_barra counts entries to size the progress bar.
		If InStr(LineaInput, "dwg=") <> 0 And LineaInput <> "dwg=" Then
			If InStr(LineaInput, "$") = 0 Then
				If InStr(LineaInput, "GENERICO") <> 0 Then
					IndiceGenerico = IndiceGenerico + 1
					Blocco_Generico = 1
					List1.Items.Add("GENERICO" & IndiceGenerico)
				Else
					List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$" & "dwg=" & Mid(LineaInput, InStr(LineaInput, "=") + 1))
					Progressione_barra = Progressione_barra + 1
				End If
			Else
				Ignora_passi = 1
				Me.ScomponiDWG(LineaInput)
			End If
		End If
		' In a generic block the value becomes the rectangle's X offset. Otherwise it becomes an
		' "l=" entry, which ELABORA_Dati2 uses as the plate's X offset from the frame's left edge.
		If InStr(LineaInput, "posx=") <> 0 And memorizzareX = 0 Then
			If Blocco_Generico = 1 Then
				GenericoX(IndiceGenerico) = Mid(LineaInput, InStr(LineaInput, "=") + 1) / 10
			Else
				List1.Items.Add("l=" & (Mid(LineaInput, InStr(LineaInput, "=") + 1) / 10))
				If ALT_BLOCCO = 1 Then
					memorizzareX = 1
				End If
			End If
		End If
		' Outside a generic block, an "h=" entry makes ELABORA_Dati2 insert a plate, using the
		' block name from the last dwg= entry before it.
		If InStr(LineaInput, "posy=") <> 0 Then
			If Blocco_Generico = 1 Then
				GenericoY(IndiceGenerico) = Mid(LineaInput, InStr(LineaInput, "=") + 1) / 10
			Else
				List1.Items.Add("h=" & (Mid(LineaInput, InStr(LineaInput, "=") + 1) / 10))
			End If
		End If
		If InStr(LineaInput, "emf=") <> 0 Then
			' Drops the first four characters, so the line is expected to start with "emf=".
			' LineaInput is ByRef, so the caller's string changes as well.
			LineaInput = Mid(LineaInput, 5)
			If InStr(LineaInput, "$") = 0 Then
				Dim EMFA As String = ""
				' After the prefix is removed the text usually has no "=". InStr then returns 0
				' and Mid starts at 1, keeping the whole text. For example, "emf=Pan.emf" becomes
				' "PAN.EMF" and then "PAN".
				EMFA = UCase(Mid(LineaInput, InStr(LineaInput, "=") + 1))
				If InStr(EMFA, ".") <> 0 Then
					EMFA = Mid(EMFA, 1, InStr(EMFA, ".") - 1)
				End If
				Nomeblocco = 0
				' Looks up rows 1 to Righe_file of the EMF-to-DWG table, ignoring case, and uses
				' the first match. Column 1 is either a block name or "name$steps", which produces
				' a dwX= entry plus a passi= entry.
				For Indice = 1 To Righe_file
					If UCase(FILE_emf_dwg(Indice, 0)) = EMFA Then
						If Nomeblocco = 0 Then
							If InStr(Trim(FILE_emf_dwg(Indice, 1)), "$") <> 0 Then
								List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$" & "dwX=" & Mid(Trim(FILE_emf_dwg(Indice, 1)), 1, InStr(Trim(FILE_emf_dwg(Indice, 1)), "$") - 1))
								List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$passi=" & Mid(Trim(FILE_emf_dwg(Indice, 1)), InStr(Trim(FILE_emf_dwg(Indice, 1)), "$") + 1))
							Else
								List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$" & "dwX=" & Trim(FILE_emf_dwg(Indice, 1)))
							End If
							Progressione_barra = Progressione_barra + 1
							Nomeblocco = 1
							Exit For
						End If
					End If
				Next
				' An empty name produces no message.
				If Nomeblocco = 0 And EMFA <> "" Then
					MsgBox(xxClStamp.GetResourceString("ErrorCsv", "EMF-DWG.csv", EMFA))
				End If
			Else
				Ignora_passi = 1
				Me.ScomponiEmf(LineaInput)
			End If

		End If
	End Sub

	''' <summary>
	''' Splits at the first "$", looks up the part before it, and recurses on the rest. The last
	''' segment has no "$" and is looked up in the else branch, so "A$B" yields the entries for A
	''' and then B. Names not found in the table add nothing. Matched rows have column 1 split at
	''' "$" into a block name and a step count.
	''' </summary>
	Public Sub ScomponiEmf(ByRef EMFline As String)
		If InStr(EMFline, "$") <> 0 Then
			Stringa_emf = Mid(EMFline, 1, InStr(EMFline, "$") - 1)
			Stringa_emftot = Mid(EMFline, InStr(EMFline, "$") + 1)
			For Indice = 1 To Righe_file
				If UCase(FILE_emf_dwg(Indice, 0)) = UCase(Stringa_emf) Then
					List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$" & "dwX=" & Mid(Trim(FILE_emf_dwg(Indice, 1)), 1, InStr(Trim(FILE_emf_dwg(Indice, 1)), "$") - 1))
					List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$passi=" & Mid(Trim(FILE_emf_dwg(Indice, 1)), InStr(Trim(FILE_emf_dwg(Indice, 1)), "$") + 1))
					Progressione_barra = Progressione_barra + 1
					Exit For
				End If
			Next
			Me.ScomponiEmf(Stringa_emftot)
		Else
			Stringa_emf = EMFline
			For Indice = 1 To Righe_file
				If UCase(FILE_emf_dwg(Indice, 0)) = UCase(Stringa_emf) Then
					List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$" & "dwX=" & Mid(Trim(FILE_emf_dwg(Indice, 1)), 1, InStr(Trim(FILE_emf_dwg(Indice, 1)), "$") - 1))
					List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$passi=" & Mid(Trim(FILE_emf_dwg(Indice, 1)), InStr(Trim(FILE_emf_dwg(Indice, 1)), "$") + 1))
					Progressione_barra = Progressione_barra + 1
					Exit For
				End If
			Next
		End If
		Ignora_passi = 1
	End Sub

	''' <summary>
	''' Each part that is followed by "$" becomes one entry and recursion continues on the
	''' remainder. With the whole line passed in, "dwg=A$B$" gives "c%m$dwg=A" and then "c%m$B".
	''' Text after the last "$" is not added.
	''' </summary>
	Public Sub ScomponiDWG(ByRef DWGline As String)
		If InStr(DWGline, "$") <> 0 Then
			Stringa_DWG = Mid(DWGline, 1, InStr(DWGline, "$") - 1)
			Stringa_DWGtot = Mid(DWGline, InStr(DWGline, "$") + 1)
			List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$" & Stringa_DWG)
			Progressione_barra = Progressione_barra + 1
			If Stringa_DWGtot <> "" Then
				Me.ScomponiDWG(Stringa_DWGtot)
			End If
		End If
		Ignora_passi = 1
	End Sub

	'****************************************************************************************************
	'INSERISCO NEL CAMPO VALORI E LABEL VARI AFFINCHE' POSSA E VENGANO INSERITI DEI DATI NEL BLOCCO
	Public Sub ImpostaAttributi1(ByRef valore As String, ByRef Etichetta As String, ByRef Blocco As Object, ByRef Quanti_att As Short)
		Dim objAttributes As Attributes
		Dim PuntoZero As Point
		Dim Indice1 As Short
		PuntoZero = ObjIntellicad.Library.CreatePoint(0, 0)
		PuntoZero.x = 0
		PuntoZero.y = 0
		PuntoZero.z = 0

		If Blocco.HasAttributes Then
			If Blocco.GetAttributes.Count > 0 Then
				For Indice1 = 1 To Blocco.GetAttributes.Count
					If (Blocco.GetAttributes(Indice1).TagString = Etichetta) And Etichetta <> "" Then
						Blocco.GetAttributes(Indice1).TextString = valore
						Blocco.GetAttributes(Indice1).Update()
						Blocco.GetAttributes(Indice1).Move(PuntoZero, PuntoZero)
						Exit For
					End If
				Next Indice1
			End If
			objAttributes = Nothing
		End If
	End Sub
	'****************************************************************************************************
	'****************************************************************************************************
	Public Sub Bloccoesistente(ByRef BlkName As String)
		Dim xxClStamp = New clUtility
		Dim Esiste_blocco As String
		Esiste_blocco = Dir(BlkName)
		Interrompi = 0
		If Esiste_blocco = "" Then
			MsgBox(xxClStamp.GetResourceString("MissingBlockExit", BlkName))
			Interrompi = 1
			erroririscontrati = 1
			scrivologerrrorielab("Manca blocco " & BlkName & " rielaborare file:" & nomef)
		End If
	End Sub
	Public Sub AnalyzeList1(ByVal lst As ListBox)
		Dim i As Integer
		Dim AllLines As New List(Of String)

		For i = 0 To lst.Items.Count - 1
			AllLines.Add(lst.Items(i))
		Next
	End Sub

	''' <summary>
	''' Fancy all in one !
	''' </summary>
	Sub ELABORA_Dati2(ByRef objPdf As clPdf)
		Dim xxClStamp = New clUtility

		' INIZIALIZZO LE VARIABILI DEL PROGRAMMA ....
		X = 0
		Y = 0
		If FrmInizio.CheckCarpAlt.Checked Then
			BlkName = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\EmptyModel.dwg")
		Else
			BlkName = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\Frqbt.dwg")
		End If

		Bloccoesistente(BlkName)
		If Interrompi = 1 Then
			Exit Sub
		End If

		ObjIntellicad.Documents.Open(BlkName)
		Pag_corrente = 1
		'Cerco colonna se esiste.....	
		ColX = Pag_corrente - 1
		' Each page column is 450 units wide, so page 1 starts at X 0, page 2 at 450, and so on.
		X00 = 450 * Val(ColX)

		Dim BLOCCO_SAVE As String
		Dim IND_BL As Short
		Dim LARG_CARP As Short
		Dim Tipo_Blocco As String = ""
		Dim RIGA_VALORE As Short
		Dim xy As Integer
		Dim SCOMP_LINEA As String = ""
		BLOCCO_SAVE = ""
		IndiceGenerico = 0
		'Generico=0 NON CONSIDERO IL BLOCCO NON LO TRATTO
		'GENERICO=1 VENGON CONSIDERATI ALTRI PARAMETRI 
		CARPENTERIA = 0
		BLOCCOMOD = 0
		RIGA_VALORE = 0
		xy = 0
		Cambia_pag = 0
		AnalyzeList1(List1)

		For IND_BL = 0 To List1.Items.Count - 1
			If InStr(List1.Items(IND_BL), "CARP_N=") <> 0 Then
				' Selects the frame's arrays by number, then draws the frame. This also moves
				' X0bt/X0bt1, which later plate and generic entries measure from.
				IndiceCarpenteria = Mid(List1.Items(IND_BL), InStr(List1.Items(IND_BL), "=") + 1)
				Aggiungi_bloccocarp()
				If Interrompi = 1 Then
					Exit Sub
				End If
			End If

			If InStr(List1.Items(IND_BL), "dwg=") <> 0 Then	'CARICO IL NOME DEL BLOCCO
				Tipo_Blocco = Mid(List1.Items(IND_BL), InStr(List1.Items(IND_BL), "=") + 1)
			End If
			If InStr(List1.Items(IND_BL), "GENERICO") <> 0 Then
				' Characters from position 9 onward are the generic number, so "GENERICO12" gives
				' 12.
				IndiceBloccogenerico = Mid(List1.Items(IND_BL), 9)
				Aggiungi_bloccogenerico()
			End If
			' Example: with X0bt1 at 100, "l=25" puts the plate at X 125. The exact text "6,2" is
			' mapped to an offset of 10 instead of its own value.
			If InStr(List1.Items(IND_BL), "l=") <> 0 Then
				SCOMP_LINEA = Mid(List1.Items(IND_BL), InStr(List1.Items(IND_BL), "=") + 1)
				If SCOMP_LINEA = "6,2" Then
					X1bt = X0bt1 + 10
				Else
					X1bt = X0bt1 + CDbl(SCOMP_LINEA)
				End If
			End If
			If InStr(List1.Items(IND_BL), "h=") <> 0 Then
				SCOMP_LINEA = Mid(List1.Items(IND_BL), InStr(List1.Items(IND_BL), "=") + 1)
				' The Y value is measured downward from the frame top. For example, Y0bt 280 and
				' "h=30" give 250.
				Y1bt = Y0bt - CDbl(SCOMP_LINEA)
				Blocco = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\BLOCCHI\" & Tipo_Blocco & ".DWG")
				Bloccoesistente(Blocco)
				If Interrompi = 1 Then
					Exit Sub
				End If
				Aggiungi_bloccoPiastra()
			End If

			If InStr(List1.Items(IND_BL), "dwX=") <> 0 Then
				' For an entry such as "0%2$dwX=ABC", this gives 0 before "%", module 2 between
				' "%" and "$", and the block file ABC.DWG from the text after "=".
				LARG_CARP = Mid(List1.Items(IND_BL), 1, InStr(List1.Items(IND_BL), "%") - 1)
				SCOMP_LINEA = Mid(List1.Items(IND_BL), InStr(List1.Items(IND_BL), "%") + 1)
				Tipo_Blocco = CShort(Mid(SCOMP_LINEA, 1, InStr(SCOMP_LINEA, "$") - 1))
				SCOMP_LINEA = Mid(List1.Items(IND_BL), InStr(List1.Items(IND_BL), "$") + 1)
				Blocco = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\BLOCCHI\" & Mid(SCOMP_LINEA, InStr(SCOMP_LINEA, "=") + 1) & ".DWG")
				Bloccoesistente(Blocco)
				If Interrompi = 1 Then
					Exit Sub
				End If
				Aggiungi_bloccoMODULARE()
			End If

			If InStr(List1.Items(IND_BL), "passi=") <> 0 Then
				' Moves the anchor for the next modular block to the right by 0.9 per step. For
				' example, "passi=4" adds 3.6.
				X2bt = X2bt + CDbl(Mid(List1.Items(IND_BL), InStr(List1.Items(IND_BL), "=") + 1)) * 0.9
			End If
		Next IND_BL

		'****************************************************************************************
		' AGGIUNGO IL NOME DEL FILE TECNICO AL BLOCCO COMPONENTE FALDA ART	
		'****************************************************************************************
		list.Items.Add(Pag_corrente & "|DI")
		' InStrRev finds the last backslash, so only the file name is kept. A name without a
		' backslash is kept whole.
		list.Items.Add(Mid(NomefileSALVA, InStrRev(NomefileSALVA, "\") + 1) & "|FILE")
		BLOCCO_SAVE = "0"

		IND_BL = -1
		ColX = 0
		X00 = 450 * Val(ColX)
		Y00 = 330
		' The project title block goes in column 0 at Y 330, and INSERISCI_BLOCCOPROG reads
		' X00/Y00 from these shared values.
		INSERISCI_BLOCCOPROG()
		If Interrompi = 1 Then
			Exit Sub
		End If

		ColX = 0
		X00 = 450 * Val(ColX)
		If Not FrmInizio.CheckCarpAlt.Checked Then
			INSERISCI_BLOCCOtav_bt()
		End If
		If Interrompi = 1 Then
			Exit Sub
		End If

		ObjIntellicad.ActiveDocument.PurgeAll()
		ObjIntellicad.ActiveDocument.SetVariable("ATTDIA", 1)
		Dim BlockEditorFlag As Boolean
		Dim newS As SheetManagerType

		If Fine_elaborazione = 1 Then
			BlockEditorFlag = True
		Else
			BlockEditorFlag = False

		End If
		If FrmInizio.CheckCarpAlt.Checked Then
			newS = SheetManagerType.ModAlt
		Else
			newS = SheetManagerType.Mod
		End If

		Dim objSheetsMan As New clSheetsManager(ObjIntellicad, FrmInizio.CreaGruppoSelezioneBlocchi(), newS, g_currentDwgIsSubProject, BlockEditorFlag, 0)
		' Sheet cleanup and numbering only run when getAlriTixMajorVersion reports 5. Numbering
		' continues from g_dwgLastSheetNumber, and the last number is stored so the next drawing
		' can follow on.
		If xxClStamp.getAlriTixMajorVersion(PercorsoPath) = 5 Then
			objSheetsMan.eraseEmptySheets()
			objSheetsMan.compactSheets()

			If Not objSheetsMan.numberingSheets(g_dwgLastSheetNumber + 1) Then
				MsgBox("ATTFOG is missing!")
			Else
				g_dwgLastSheetNumber = objSheetsMan.lastSheetNumber
			End If
		End If

		' The drawing is saved before plotting. With no interruption, Salvafile1 also deletes the
		' input file.
		Salvafile1()

		If FrmInizio.RadioPdf.Checked Or FrmInizio.RadioPdf1.Checked Or FrmInizio.RadioPdf2.Checked Or FrmInizio.RadioPdf3.Checked Then
			If xxClStamp.getAlriTixMajorVersion(PercorsoPath) = 5 Then
				Stampa_pdfreale_MOD_V2(objPdf, objSheetsMan)
			End If
		End If

	End Sub

	''' <summary>
	''' RadioPdf2/RadioPdf3 turn on box display. The cross-pointer layers are set only for the
	''' length of the plot and are reset to False afterwards.
	''' </summary>
	Public Sub Stampa_pdfreale_MOD_V2(ByRef objPdf As clPdf, ByRef objSheetsMan As clSheetsManager)
		Dim showBoxes As Boolean = False

		If FrmInizio.RadioPdf3.Checked Or FrmInizio.RadioPdf2.Checked Then
			showBoxes = True
		End If

		SetCrossPointerLayers(g_dwgCrossPointer)

		objSheetsMan.plotSheets_Callback(objPdf, showBoxes, AddressOf PCAD_SetWindowToPlot)

		SetCrossPointerLayers(False)
		System.Windows.Forms.Application.DoEvents()
		System.Windows.Forms.Application.DoEvents()

	End Sub

	''' <summary>
	''' In normal mode, inserts ATT_PROG_BT at (X00, Y00) and fills its attributes from every list
	''' entry. In alternate mode no title block is inserted and the dimension box is placed at (90,
	''' 15). In normal mode the dimension box gets Nothing as its point.
	''' </summary>
	Public Sub INSERISCI_BLOCCOPROG()
		'RIPRISTINATO PER INSERIMENTO DI DATA E RIF..			
		Dim dimBox = New cleXteemDimBox(ObjIntellicad, PercorsoPath)
		Dim PInsert As Point = Nothing

		If FrmInizio.CheckCarpAlt.Checked = False Then
			X = X00
			Y = Y00
			insPt = ObjIntellicad.Library.CreatePoint(X, Y)
			BlkName = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\blocchi\ATT_PROG_BT.dwg")
			Bloccoesistente(BlkName)
			If Interrompi = 1 Then
				Exit Sub
			End If
			Documento = ObjIntellicad.ActiveDocument
			blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)

			' Each "value|TAG" entry is split at the first "|" into slot Indice of
			' valore/Etichetta. An entry without "|" reuses whatever that slot already holds.
			For Indice = 0 To list.Items.Count - 1
				If InStr(list.Items(Indice), "|") <> 0 Then
					valore(Indice) = Mid(list.Items(Indice), 1, InStr(list.Items(Indice), "|") - 1)
					Etichetta(Indice) = Mid(list.Items(Indice), InStr(list.Items(Indice), "|") + 1)
				End If
				valx = valore(Indice)
				eticx = Etichetta(Indice)
				Me.ImpostaAttributi1(valx, eticx, blockRefObj, Indice)
			Next Indice

		Else
			'Aggiungi con imageDefinition quadro elettrico!
			PInsert = New Point()
			PInsert.x = 90
			PInsert.y = 15
		End If

		dimBox.insertAttDimBox(PInsert, g_AttDimBox_H, g_AttDimBox_W, g_AttDimBox_D)

	End Sub
	''' <summary>
	''' Inserts ATT_tav_bt at (X00, 0), fills its attributes the same way as INSERISCI_BLOCCOPROG,
	''' and copies it into five columns 450 units apart, matching the page column width. The logo
	''' file's existence is checked even when ChkLogo is off, and the logo is only inserted and
	''' arrayed when ChkLogo is on.
	''' </summary>
	Public Sub INSERISCI_BLOCCOtav_bt()
		X = X00
		Y = 0
		insPt = ObjIntellicad.Library.CreatePoint(X, Y)
		BlkName = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\blocchi\ATT_tav_bt.dwg")
		Bloccoesistente(BlkName)
		If Interrompi = 1 Then
			Exit Sub
		End If
		Documento = ObjIntellicad.ActiveDocument
		blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)

		For Indice = 0 To list.Items.Count - 1
			If InStr(list.Items(Indice), "|") <> 0 Then
				valore(Indice) = Mid(list.Items(Indice), 1, InStr(list.Items(Indice), "|") - 1)
				Etichetta(Indice) = Mid(list.Items(Indice), InStr(list.Items(Indice), "|") + 1)
			End If
			valx = valore(Indice)
			eticx = Etichetta(Indice)
			Me.ImpostaAttributi1(valx, eticx, blockRefObj, Indice)
		Next Indice

		blockRefObj.ArrayRectangular(1, 5, 1, 0, 450, 2)
		X = X00 + 11
		Y = 13
		insPt = ObjIntellicad.Library.CreatePoint(X, Y)
		BlkName = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\blocchi\__LOGO_PERS__.dwg")
		Bloccoesistente(BlkName)
		If Interrompi = 1 Then
			Exit Sub
		End If
		Documento = ObjIntellicad.ActiveDocument
		If FrmInizio.ChkLogo.Checked Then
			blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
			' The logo gets the same five columns, plus a copy 330 units along Y.
			blockRefObj.ArrayRectangular(1, 5, 1, 0, 450, 2)
			blockRefObj.ArrayRectangular(2, 1, 1, 330, 0, 2)
			SpegniLayer("CARTIGLIO_LOGO", False)
		End If

		clUtility.setLanguage(Documento, g_dwgLanguage)
	End Sub
	''' <summary>
	''' Closes the active drawing without saving and quits the CAD application.
	''' </summary>
	Public Sub Disabilita_IntelliCAD3()
		ObjIntellicad.ActiveDocument.Close(False)
		ObjIntellicad.Quit()
	End Sub
	''' <summary>
	''' Builds a selection set with DXF filter codes 0 (entity type INSERT), 8 (layer TESTATA) and
	''' 66 (attributes follow). Exactly one match is returned. Zero or several matches return
	''' Nothing and set the stop flags.
	''' </summary>
	Public Function CreaSelezione1()
		Dim xxClStamp = New clUtility
		Dim objSelectionSet As SelectionSet = ObjIntellicad.ActiveDocument.SelectionSets.Add("test")
		Dim CodeArray(2) As Integer
		Dim VariantArray(2) As Object
		CodeArray(0) = 0
		VariantArray(0) = "INSERT"
		CodeArray(1) = 8
		VariantArray(1) = "TESTATA"
		CodeArray(2) = 66
		VariantArray(2) = 1		'ATTRIBUTI
		objSelectionSet.Select(CType(0, SelectionSetType), Nothing, Nothing, CodeArray, VariantArray)
		If objSelectionSet.Count = 1 Then
			CreaSelezione1 = objSelectionSet.Item(1)
		ElseIf objSelectionSet.Count = 0 Then
			MsgBox(xxClStamp.GetResourceString("MissingBlock"))
			CreaSelezione1 = Nothing
			Interrompi = 1
			erroririscontrati = 1
			scrivologerrrorielab("Errore generico rielaborare file:" & nomef)
		Else
			MsgBox(xxClStamp.GetResourceString("WarningLayerTes"))
			CreaSelezione1 = Nothing
			Interrompi = 1
			erroririscontrati = 1
			scrivologerrrorielab("Errore generico rielaborare file:" & nomef)
		End If
	End Function


	''' <summary>
	''' After a named save of a run that was not interrupted, the input file nomef is deleted.
	''' Execution reaches ErrorConv only after an error, and INTELLICAD_ATTIVO then ends False.
	''' Premoelabora reads that flag after an interrupted run.
	''' </summary>
	Public Sub Salvafile1()

		If NomefileSALVA <> "" Then
			ObjIntellicad.ActiveDocument.Regen()
			ObjIntellicad.ActiveDocument.SaveAs(NomefileSALVA, VERSIONE)
			Dim Condizione1 As Boolean
			Condizione1 = My.Computer.FileSystem.FileExists(nomef)
			' The input file is kept when the run was interrupted. On Error Resume Next stays
			' active until the next On Error statement, so a failed Kill is ignored.
			If Condizione1 And Interrompi = 0 Then
				On Error Resume Next
				Kill(nomef)
			End If
		End If
		On Error GoTo ErrorConv
		If NomefileSALVA = "" Then
			ObjIntellicad.ActiveDocument.SaveAs(NomefileSALVA, VERSIONE)
		End If
		Exit Sub
ErrorConv:
		INTELLICAD_ATTIVO = False
	End Sub

	''' <summary>
	''' Draws a rectangle outline with four lines, starting at the current frame's left edge X0bt1
	''' plus the offset. For example, X0bt1 100, offset (5, 10), Y0bt 280 and size 20 by 30 give
	''' corners (105, 270), (125, 270), (125, 240) and (105, 240). Any error ends the method
	''' silently.
	''' </summary>
	Public Sub Aggiungi_bloccogenerico()
		On Error GoTo malfunzionamento1
		Dim XX1 As Double
		Dim YY1 As Double
		XX1 = X0bt1 + GenericoX(IndiceBloccogenerico)
		YY1 = Y0bt - GenericoY(IndiceBloccogenerico)

		myStartPt = ObjIntellicad.Library.CreatePoint(XX1, YY1)
		myEndPt = ObjIntellicad.Library.CreatePoint(XX1 + GenericoX1(IndiceBloccogenerico), YY1)
		lineObj = ObjIntellicad.ActiveDocument.ModelSpace.AddLine(myStartPt, myEndPt)

		myStartPt = myEndPt
		myEndPt = ObjIntellicad.Library.CreatePoint(XX1 + GenericoX1(IndiceBloccogenerico), YY1 - GenericoY1(IndiceBloccogenerico))
		lineObj = ObjIntellicad.ActiveDocument.ModelSpace.AddLine(myStartPt, myEndPt)


		myStartPt = myEndPt
		myEndPt = ObjIntellicad.Library.CreatePoint(XX1, YY1 - GenericoY1(IndiceBloccogenerico))
		lineObj = ObjIntellicad.ActiveDocument.ModelSpace.AddLine(myStartPt, myEndPt)

		myStartPt = myEndPt
		myEndPt = ObjIntellicad.Library.CreatePoint(XX1, YY1)
		lineObj = ObjIntellicad.ActiveDocument.ModelSpace.AddLine(myStartPt, myEndPt)

		Exit Sub
malfunzionamento1:
	End Sub
	''' <summary>
	''' Centres the plate inside its frame. For example, frame width 60 and plate width 50 give
	''' mezzovuoto 5, so X0bt 100 becomes 105. The frame block goes at 100, the plate outline spans
	''' 105 to 155, X0bt1 becomes 105, and X0bt moves to 160 for the next frame. Y0bt is not
	''' changed, so all frames share one top line.
	''' </summary>
	Public Sub Aggiungi_bloccocarp()
		Dim c As clUtility
		c = New clUtility
		On Error GoTo malfunzionamento1
		Dim mezzovuoto As Double
		Dim mezzovuotoY As Double

		mezzovuoto = (CDbl(Carp_L(IndiceCarpenteria)) - CarpX(IndiceCarpenteria)) / 2
		mezzovuotoY = (CDbl(Carp_H(IndiceCarpenteria)) - CarpY(IndiceCarpenteria)) / 2
		X0bt = X0bt + mezzovuoto	'traslo in x		'messo qua perche' prima da influenza				
		'		Dimensione X della piastra di contenimento....
		Dim Larghezza_piastra_CarpX As Double
		Larghezza_piastra_CarpX = CarpX(IndiceCarpenteria) + mezzovuoto
		' Frames flow left to right. When the plate would pass 420 units into its column, the layout
		' moves to the next 450-unit column, 90 units in. Example: on page 1 with X0bt 400 and
		' width 30, 430 > 420, so page 2 starts at X 540.
		If X0bt + Larghezza_piastra_CarpX > (450 * (Pag_corrente - 1) + 420) Then
			Pag_corrente = Pag_corrente + 1
			'***************************************************************************		
			ColX = Pag_corrente - 1
			X00 = 450 * Val(ColX)
			X = X00 + 90							'Posizione di partenza dell'elemento da cui dedurre lo scostamento
			Y = Y0bt
			X1bt = X00 + 90
			Y1bt = Y0bt
			X0bt = X00 + 90
		Else
			X = X0bt
			Y = Y0bt
			X1bt = X0bt
			Y1bt = Y0bt
		End If
		Dim XB As Double
		Dim YB As Double
		XB = X
		YB = Y
		Dim PuntoBlocco As Point
		' The frame block's insertion point is the frame's left edge, mezzovuoto to the left of
		' the plate.
		PuntoBlocco = ObjIntellicad.Library.CreatePoint(X - mezzovuoto, Y)
		Dim NOMEBLOC As String
		NOMEBLOC = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\blocchi\" & Carp_EMF(IndiceCarpenteria) & ".dwg")
		ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(PuntoBlocco, NOMEBLOC, 1, 1, 1, 0)

		myStartPt = ObjIntellicad.Library.CreatePoint(X, Y)
		myEndPt = ObjIntellicad.Library.CreatePoint(X + CarpX(IndiceCarpenteria), Y)
		lineObj = ObjIntellicad.ActiveDocument.ModelSpace.AddLine(myStartPt, myEndPt)

		myStartPt = myEndPt
		myEndPt = ObjIntellicad.Library.CreatePoint(X + CarpX(IndiceCarpenteria), Y - CarpY(IndiceCarpenteria))
		lineObj = ObjIntellicad.ActiveDocument.ModelSpace.AddLine(myStartPt, myEndPt)

		myStartPt = myEndPt
		myEndPt = ObjIntellicad.Library.CreatePoint(X, Y - CarpY(IndiceCarpenteria))
		lineObj = ObjIntellicad.ActiveDocument.ModelSpace.AddLine(myStartPt, myEndPt)

		myStartPt = myEndPt
		' Closes the outline back at (X0bt, Y0bt). On a page change X0bt was set equal to X, so
		' this is the plate's first corner in both branches.
		myEndPt = ObjIntellicad.Library.CreatePoint(X0bt, Y0bt)
		lineObj = ObjIntellicad.ActiveDocument.ModelSpace.AddLine(myStartPt, myEndPt)

		X0bt1 = X0bt
		X0bt = X0bt + CarpX(IndiceCarpenteria) + mezzovuoto
		Y0bt = Y0bt
		Exit Sub
' The insertion error is reported and the stop flags are set. ELABORA_Dati2 checks Interrompi
' straight after this call.
malfunzionamento1:
		MsgBox(c.GetResourceString("ErrorInsertIn", NOMEBLOC) & vbCrLf & Err.Description)
		Interrompi = 1
		erroririscontrati = 1
		scrivologerrrorielab("Errore generico rielaborare file:" & nomef)
	End Sub

	''' <summary>
	''' Reads the PUNTO0 attribute as "dx:dy" and sets the modular anchor relative to the plate's
	''' insertion point. For example, "12:-4" with X1bt 125 and Y1bt 250 gives X2bt 137 and Y2bt
	''' 246. Without PUNTO0 the anchor is left as the caller set it.
	''' </summary>
	Public Sub CercaAttributi(ByRef Blocco As Object)
		Dim objAttributes As Attributes
		Dim Indice1 As Short
		If Blocco.HasAttributes Then
			If Blocco.GetAttributes.Count > 0 Then
				For Indice1 = 1 To Blocco.GetAttributes.Count
					If (Blocco.GetAttributes(Indice1).TagString = "PUNTO0") Then
						Dim X2B As Double
						Dim Xstr As Integer
						Dim Y2B As Double
						X2B = X1bt
						Xstr = 1
						X2bt = X2B + CDbl(Mid(Blocco.GetAttributes(Indice1).TextString, Xstr, InStr(Blocco.GetAttributes(Indice1).TextString, ":") - 1))
						Y2B = Y1bt
						Y2bt = Y2B + CDbl(Mid(Blocco.GetAttributes(Indice1).TextString, InStr(Blocco.GetAttributes(Indice1).TextString, ":") + 1))
						Exit For
					End If
				Next Indice1
			End If
			ObjIntellicad.ActiveDocument.Regen()
			objAttributes = Nothing
		End If
	End Sub

	''' <summary>
	''' Inserts the plate block at (X1bt, Y1bt). It first sets the modular anchor to that same
	''' point, so a block without a PUNTO0 attribute anchors its modules there. An error only shows
	''' a message and leaves Interrompi unchanged, so the loop goes on.
	''' </summary>
	Public Sub Aggiungi_bloccoPiastra()
		'Come prima piazzo il blocco in corrispondenza del punto X0bt,Y0bt
		Dim c As clUtility
		c = New clUtility
		On Error GoTo malfunzionamento1
		X = X1bt
		Y = Y1bt
		'***************************************************************************************************
		X2bt = X1bt
		Y2bt = Y1bt
		insPt = ObjIntellicad.Library.CreatePoint(X, Y)
		BlkName = Blocco
		Documento = ObjIntellicad.ActiveDocument
		blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
		CercaAttributi(blockRefObj)
		' The progress bar's click handler is called directly to advance it one step per inserted
		' block.
		ProgressBarbt_Click(ProgressBarMod, New System.EventArgs())
		Exit Sub
malfunzionamento1:
		MsgBox(c.GetResourceString("ErrorInsertIn", BlkName))

	End Sub
	''' <summary>
	''' Inserts one modular block at the current anchor (X2bt, Y2bt). A following passi= entry then
	''' moves X2bt to the right for the next one.
	''' </summary>
	Public Sub Aggiungi_bloccoMODULARE()
		Dim c As clUtility
		c = New clUtility
		On Error GoTo malfunzionamento1
		X = X2bt
		Y = Y2bt
		insPt = ObjIntellicad.Library.CreatePoint(X, Y)
		BlkName = Blocco
		Documento = ObjIntellicad.ActiveDocument
		blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
		ProgressBarbt_Click(ProgressBarMod, New System.EventArgs())
		Exit Sub
malfunzionamento1:
		MsgBox(c.GetResourceString("ErrorInsertIn", BlkName) & vbCrLf & Err.Description)

	End Sub
	''' <summary>
	''' Marks the run as cancelled, closes the CAD application if it is active, and opens the output
	''' folder when Chk_opne is checked. If Non_elaborare is 0, it reports logged errors and exits
	''' the application. Otherwise it only clears Non_elaborare and returns.
	''' </summary>
	Private Sub Premoannulla()
		Dim xxClStamp = New clUtility
		ANNULL = True
		Dim oo As Object
		If INTELLICAD_ATTIVO = True Then
			Disabilita_IntelliCAD3()
		End If
		If FrmInizio.Chk_opne.CheckState = 1 Then
			Dim Com1 As String
			Com1 = "explorer.exe " & FrmInizio.Text1.Text
			oo = Shell(Com1, AppWinStyle.MinimizedFocus, False)
		End If
		If Non_elaborare = 0 Then
			If erroririscontrati = 1 Then
				MsgBox(xxClStamp.GetResourceString("ErrorLog", Percorso_text1))
			End If
			Me.Close()
			System.Windows.Forms.Application.Exit()
		Else
			Non_elaborare = 0
		End If

	End Sub

	''' <summary>
	''' Groups List1 entries into records. Each ".PLNT" line starts a record with a running
	''' progressive number and the current nesting level, which goes up on ".PLNT" and down on ".END
	''' PLNT". Each "name|value" line adds a pair to the current record, starting at index 1.
	''' Records with a nonzero level become ListacolMod rows. For example, two nested .PLNT lines
	''' give BLOC1 and BLOC2.
	''' </summary>
	Public Sub Elabora_lista4()
		Progressivo = 0
		Montante = 0
		Righe = 2
		Dim AppRighe1 As Short
		Dim AppRighe2 As Short
		Dim sa As String
		Dim appNumRig As Short
		AppRighe1 = 0
		sa = ""
		Dim AppaList() As Apparecchio1
		Dim appR As Short
		Dim appA As Short
		Dim appNRepl As Short
		For Indice = 0 To List1.Items.Count - 1
			If InStr(List1.Items(Indice), ".PLNT") <> 0 Then
				Progressivo = Progressivo + 1 '	INIZIALIZZAZIONE
				Montante = Montante + 1
				AppRighe1 = AppRighe1 + 1
				ReDim Preserve AppaList(AppRighe1)
				AppaList(AppRighe1).Progressivo = Progressivo
				AppaList(AppRighe1).Montante = Montante
				AppRighe2 = 0
			End If
			If InStr(List1.Items(Indice), "|") <> 0 Then
				AppRighe2 = AppRighe2 + 1
				ReDim Preserve AppaList(AppRighe1).NomeAttributo(AppRighe2)
				ReDim Preserve AppaList(AppRighe1).ValoreAttributo(AppRighe2)
				AppaList(AppRighe1).NomeAttributo(AppRighe2) = Mid(List1.Items(Indice), 1, InStr(List1.Items(Indice), "|") - 1)
				AppaList(AppRighe1).ValoreAttributo(AppRighe2) = Mid(List1.Items(Indice), InStr(List1.Items(Indice), "|") + 1)
			End If
			If InStr(List1.Items(Indice), ".END PLNT") <> 0 Then Montante = Montante - 1
		Next Indice
		sa = ""
		appNumRig = UBound(AppaList)
		For appR = 1 To appNumRig

			Blocco = ""
			' Blocco is the same shared variable that ELABORA_Dati2 uses for block paths, so this
			' overwrites it.
			If AppaList(appR).Montante <> 0 Then Blocco = "BLOC" & AppaList(appR).Montante
			If Blocco <> "" Then
				numerorigaMod = numerorigaMod + 1
				rigaCorrenteMod = numerorigaMod - 1
				ListacolMod(rigaCorrenteMod, 1) = Blocco
				ListacolMod(rigaCorrenteMod, 2) = AppaList(appR).Montante
				colonnaCorrenteMod = 3
				ListacolMod(rigaCorrenteMod, 3) = AppaList(appR).Progressivo
				appNRepl = UBound(AppaList(appR).NomeAttributo)
				For appA = 1 To appNRepl
					colonnaCorrenteMod = colonnaCorrenteMod + 1
					ListacolMod(rigaCorrenteMod, colonnaCorrenteMod) = AppaList(appR).NomeAttributo(appA) & "=" & AppaList(appR).ValoreAttributo(appA)
				Next
			End If

		Next
	End Sub
	''' <summary>
	''' Clears all lists and reads nomef as UTF-8. Lines go to PRJD1 until the exact line
	''' "..endpln", and that line and all later ones go to PLNT2. It then sets the drawing cursor,
	''' sizes the progress bar and draws. After drawing it closes or quits the CAD application
	''' depending on Fine_elaborazione, and removes a .vbi file next to the input.
	''' </summary>
	Public Sub Premoelabora(ByRef objPdf As clPdf)
		Dim xxClStamp = New clUtility
		Dim sa As String
		Dim Indice_pln As Short

		Progressione_barra = 0
		list.Items.Clear()
		List1.Items.Clear()
		lIST2.Items.Clear()
		List3.Items.Clear()
		List4.Items.Clear()
		numerorigaMod = 1

		If InStr(Label1.Text, ObjIntellicad.Version) = 0 Then
			Label1.Text = Label1.Text & " Stai usando le librerie " & ObjIntellicad.Version
		End If
		' With no input file name, the CAD application is closed and nothing is processed.
		If nomef = "" Then
			Disabilita_IntelliCAD3()
			Exit Sub
		End If
		Indice_pln = 0
		CARPENTERIA = 0
		BLOCCOMOD = 0
		LARG_CARP = 0 ': carpenteria aperta variabilE
		ALT_BLOCCO = 0
		PosizioneY = 0
		'Variabile che indica la posizione in y nella disposizione dei blocchi

		'Noh=1 = indicho dove è nidificante
		Noh = 0
		versione_ufu = 0
		xxfile = New System.IO.StreamReader(nomef, System.Text.Encoding.UTF8)
		Try
lblLeggiRiga:
			sa = xxfile.ReadLine
			If sa Is Nothing Then GoTo Ufo_fine
			' The marker must match the whole line. After the first one, every line is routed to
			' PLNT2.
			If sa = "..endpln" Then
				Indice_pln = Indice_pln + 1
			End If
			If Indice_pln = 0 Then
				PRJD1(sa)
			Else
				PLNT2(sa)
			End If
			GoTo lblLeggiRiga
Ufo_fine:
		Finally
			xxfile.Close()
		End Try
		' The first frame starts at X 90, Y 280 on page 1. Aggiungi_bloccocarp uses the same
		' 90-unit margin on later pages.
		X0bt = 90
		Y0bt = 280
		Text = Text & " file: " & nomef1
		ProgressBarMod.Visible = True	'ACCENDO PROGRESS BARR
		' The guard avoids dividing by zero and setting a zero maximum when no entries were
		' counted.
		If Progressione_barra <> 0 Then
			Valore_toolbar = Math.Abs(625 / Progressione_barra)
			ProgressBarMod.Maximum = Progressione_barra
		End If
		If Non_elaborare = 0 Then
			ELABORA_Dati2(objPdf)				'AGGIUNGO BLOCCI PRINCIPALE DISEGNO----> ELENCO IN COL B PER LARGHEZZA MODULARE....
		End If
		' Saves what was drawn before the interruption. Because Interrompi is still 1, Salvafile1
		' keeps the input file. A failed save clears INTELLICAD_ATTIVO and sends control to
		' Premoannulla.
		If Interrompi = 1 Then
			Salvafile1()
			Interrompi = 0
			If INTELLICAD_ATTIVO = False Then GoTo Fine_elabora
		End If
		If Fine_elaborazione = 1 Then
			If FrmInizio.CheckEleCAE.Checked = True Then
				For Each sa In execute_par
					'CHIAMO IL FILE DI CONVERSIONE
					Proces(sa)
				Next
			End If
			'********************************************************************************************************************						
			Disabilita_IntelliCAD3()							'CLOSE DRAW					
			INTELLICAD_ATTIVO = False
			' The .vbi name is the input name minus its last four characters, so "a.txt" gives
			' "a.vbi".
			If Dir(Mid(nomef, 1, Len(nomef) - 4) & ".vbi") <> "" Then 'SE è STATO CREATO IL VBI STRANIERO LO CANCELLO....
				Kill(Mid(nomef, 1, Len(nomef) - 4) & ".vbi")
			End If
		Else
			' When the run has not finished, only the drawing is closed and the CAD application
			' stays open for the next file.
			ObjIntellicad.ActiveDocument.Close(False)
			If Dir(Mid(nomef, 1, Len(nomef) - 4) & ".vbi") <> "" Then		'SE è STATO CREATO IL VBI STRANIERO LO CANCELLO....
				Kill(Mid(nomef, 1, Len(nomef) - 4) & ".vbi")
			End If
		End If
		If Fine_elaborazione = 1 Then
			Premoannulla()
		End If
		Me.Hide()
		' Elaborazione_FALLITA is cleared only on this path. The Fine_elabora path leaves it as it
		' was.
		Elaborazione_FALLITA = 0
		Exit Sub
Fine_elabora:
		Premoannulla()
		Me.Hide()
	End Sub

	Private Sub Frm_bt_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim xxClStamp As clUtility
		xxClStamp = New clUtility
		Me.Show()
		Me.Text = xxClStamp.GetResourceString("MakeMod")
		Me.Label1.Text = xxClStamp.GetResourceString("SearchFile") & " " & xxClStamp.GetResourceString("UsedLibreries") & " " & ObjIntellicad.Version
		Me.Annulla1.Text = xxClStamp.GetResourceString("CancelButton")
	End Sub

	''' <summary>
	''' Adds one step up to the maximum and hides the bar once the maximum is reached. DoEvents lets
	''' the form repaint during the long drawing loop.
	''' </summary>
	Private Sub ProgressBarbt_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ProgressBarMod.Click
		If ProgressBarMod.Value < ProgressBarMod.Maximum Then
			ProgressBarMod.Value = ProgressBarMod.Value + 1
		End If
		System.Windows.Forms.Application.DoEvents()
		If ProgressBarMod.Value = ProgressBarMod.Maximum Then
			ProgressBarMod.Visible = False
		End If
	End Sub
	Private Sub Annulla1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Annulla1.Click
		Premoannulla()
	End Sub

	Private Sub CmdPCP1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdPCP1.Click
	End Sub

	Private Sub Txt1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Txt1.TextChanged
	End Sub
End Class
End Namespace
