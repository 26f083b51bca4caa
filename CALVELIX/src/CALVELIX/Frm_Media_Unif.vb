' Turns an exported text file of project keys and .CELL sections into a CAD drawing assembled from
' block files. Premoelabora reads the file in two passes. Lines before the first .CELL go to PRJD,
' which collects "value|TAG" strings in list and typical-scheme entries in ListTipico; later lines
' go to ECOL, which fills one row of ListacolUNIMT and the sensor arrays per cell.
' ELABORA_Dati_unif_mt then opens a sheet template and places the cells, project block, typical
' schemes and title blocks, writing attributes through ImpostaAttributi, before numbering sheets,
' saving and optionally plotting a PDF. Shared placement globals (x0, y0, RIG, COLx, BlkName) and
' the Interrompi abort flag carry state between these steps.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO

Namespace CALVELIX
''' <summary>
''' Option Compare Text makes the plain = string tests in this form case-insensitive, such as the
''' line-start key checks. This matches the CompareMethod.Text passed to every InStr, so input keys
''' may be in any letter case.
''' </summary>
Friend Class Frm_Media_Unif
    Inherits System.Windows.Forms.Form
    ' Definizione di riga di lista3
    Dim LivelloUsato(3) As Boolean
    Dim Stringatrafo As String
    ''' <summary>
    ''' Set to 1 by ECOL when a cell's TIPO_UTENZA value contains TRAFO. The next ..END CELL line
    ''' consumes it by appending a TRAFO_U row, then resets it to 0.
    ''' </summary>
    Dim Trafook As Short
    ''' <summary>
    ''' POT_NOM_UTENZA value tagged |POT_TR, captured only while Trafook is 1. It is never cleared
    ''' between cells, so a transformer cell that lacks the key reuses the previous value.
    ''' </summary>
    Dim AttTrafo As String
    ''' <summary>
    ''' Highest row index of the cell arrays. Rows start at 1 because ECOL increments the counter
    ''' before writing, so a 1001st cell is out of range.
    ''' </summary>
    Dim Righelista3 As Integer = 1000
    ''' <summary>
    ''' Highest column index. Column 1 holds block names, column 2 the cell width, and columns 3 to
    ''' 53 "value|TAG" strings; Inserisci_blocchi_unif_mt scans from 3 up to this bound.
    ''' </summary>
    Dim Colonnelista3 As Integer = 60
    ''' <summary>
    ''' One row per cell and per synthetic TRAFO_U row. Each tag names a block attribute to fill.
    ''' Field initializers run in declaration order, so both bounds above are already set when this
    ''' array is sized.
    ''' </summary>
    Dim ListacolUNIMT(Righelista3, Colonnelista3) As String
    ''' <summary>
    ''' Only column 1 of the two sensor arrays is used. It holds a comma list of extra block names,
    ''' inserted at the same point as the cell of the same row.
    ''' </summary>
    Dim ListacolEMF_SENSORE_ARCO(Righelista3, Colonnelista3) As String
    Dim ListacolEMF_SENSORE_TH110(Righelista3, Colonnelista3) As String

    ''' <summary>
    ''' Row that ECOL is currently filling; after parsing, it equals the number of rows.
    ''' Premoelabora resets it for each run.
    ''' </summary>
    Dim numerorigaUNIMT As Integer = 0
    Dim Pagineusate As Integer = 0
    ''' <summary>
    ''' Set by INSERISCI_tipicimt from the accumulated typical-scheme heights.
    ''' </summary>
    Dim FogliUsati1 As Integer = 0

    ''' <summary>
    ''' Splits lIST2 into two lists. List9 gets the lines before the start line. List3 gets the
    ''' lines from the start line up to, but excluding, the last line that is exactly .END ECAB 1.
    ''' The start line is the nearest .ECAB line at or above the first NUMERO line not followed by a
    ''' PROVA line.
    ''' </summary>
    Public Sub Elabora_lista_unif_mt()
        Dim OKGOOD As Integer
        Dim PrimaVoce1 As Integer
        Dim Righe3 As String
        Dim UltimaVoce As Integer
        On Error GoTo Errore
        OKGOOD = 0
        Progressivo = 0
        Montante = 0
        Righe = 2
        ' OKGOOD stops the outer scan at the first NUMERO line that yields an .ECAB line. A NUMERO
        ' line followed by PROVA, or with no .ECAB above it, lets the scan continue. A NUMERO on
        ' the last item reads past the list and lands in the error handler.
        For Indice = 0 To lIST2.Items.Count - 1
            If InStr(lIST2.Items(Indice), "NUMERO", CompareMethod.Text) Then
                If InStr(lIST2.Items(Indice + 1), "PROVA", CompareMethod.Text) = 0 Then
                    ' The upward walk starts at the NUMERO line itself, so that line is taken if
                    ' it also contains .ECAB.
                    For Indice1 = Indice To 0 Step -1
                        If InStr(lIST2.Items(Indice1), ".ECAB", CompareMethod.Text) Then
                            PrimaVoce1 = Indice1
                            OKGOOD = 1
                            Exit For
                        End If
                    Next Indice1
                End If
                If OKGOOD = 1 Then
                    Exit For
                End If
            End If
        Next Indice

        For Indice = 0 To lIST2.Items.Count - 1
            If InStr(lIST2.Items(Indice), ".END ECAB 1", CompareMethod.Text) Then
                ' Length 11 is the length of .END ECAB 1, so only a line holding exactly that text
                ' (in any case) qualifies. Later matches overwrite earlier ones, keeping the last.
                If Len(lIST2.Items(Indice)) = 11 Then
                    UltimaVoce = Indice
                End If
            End If
        Next Indice

        ' When no start or end is found, both indices stay 0 and neither loop adds anything. An
        ' end at or before the start also leaves List3 empty.
        For Indice = PrimaVoce1 To UltimaVoce - 1
            List3.Items.Add(lIST2.Items(Indice))
        Next Indice

        For Indice = 0 To PrimaVoce1 - 1
            List9.Items.Add(lIST2.Items(Indice))
        Next Indice

        Righe3 = ""
        Exit Sub
' Any runtime error above lands here. The run is flagged through interrompi and erroririscontrati,
' and the input file name is logged.
Errore:
        MsgBox("Errore di elaborazione schema unifilare MT")
        interrompi = 1
        erroririscontrati = 1
        scrivologerrrorielab("Errore generico rielaborare file:" & nomef)
    End Sub


    ''' <summary>
    ''' Parses one header line and appends "value|TAG" to list, where value is everything after the
    ''' first = and TAG is the attribute to fill. Keys match anywhere in the line, and one key can
    ''' feed several tags: ICC=12.5 adds 12.5|Q_ICC, 12.5|Q_B_DUR, 12.5|ICC_IMP and
    ''' 12.5|ICC_IQUADRO. The attribute writers apply list entries in order, so the last entry for a
    ''' tag wins. COMMITTENTE1, for example, is fed by both CLIENTE= and COMMITTENTE=.
    ''' </summary>
    Public Sub PRJD(ByRef LineaInput As String)
        Dim UBL As Integer
        Dim Pino As New soltaRa.clUtility

        If InStr(LineaInput, "RIF_PROGETTO=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|PROGETTO")
        End If

        If InStr(LineaInput, "DATA_CREAZIONE=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|DATA")
        End If


        If InStr(LineaInput, "TENSIONE=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|KV_IMP")
        End If

        If InStr(LineaInput, "TENSIONE=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|Q_TENS")
        End If


        ' TensTrasf is not added to list. ECOL copies it into column 4 of the TRAFO_U row; for
        ' example, TENSIONE=20 gives 20/0.4kV|RAPP_TRASF_TR.
        If InStr(LineaInput, "TENSIONE=", CompareMethod.Text) Then
            TensTrasf = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "/0.4kV|RAPP_TRASF_TR"
        End If


        If InStr(LineaInput, "FREQUENZA=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|FREQ")
        End If

        If InStr(LineaInput, "NEUTRO=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|NEUTRO")
        End If

        If InStr(LineaInput, "CLIENTE=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|COMMITTENTE1")
        End If

        If InStr(LineaInput, "NEUTRO=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|Q_S-NEUTRO")
        End If

        If InStr(LineaInput, "FREQUENZA=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|Q_FRE")
        End If

        If InStr(LineaInput, "ICC=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|Q_ICC")
        End If

        If InStr(LineaInput, "ICC=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|Q_B_DUR")
        End If

        If InStr(LineaInput, "ICC=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|ICC_IMP")
        End If

        If InStr(LineaInput, "ICC=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|ICC_IQUADRO")
        End If

        If InStr(LineaInput, "ISD_INT=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|ICC_QUADRO")
        End If


        ' NOME_PROGETTO= also feeds IMPIANTO below, and COMMESSA1 is also fed by COMMESSA=.
        ' Whichever of these lines comes later in the file sets COMMESSA1.
        If InStr(LineaInput, "NOME_PROGETTO=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|COMMESSA1")
        End If

        If InStr(LineaInput, "NOME_CABINA=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|QUADRO1")
        End If


        If InStr(LineaInput, "CLIENTE=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|CLIENTE1")
        End If

        If InStr(LineaInput, "CLIENTE2=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|CLIENTE2")
        End If

        If InStr(LineaInput, "NOME_PROGETTO=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|IMPIANTO")
        End If

        If InStr(LineaInput, "NOME_PROGETTO2=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|IMPIANTO2")
        End If


        If InStr(LineaInput, "COMMITTENTE=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|COMMITTENTE1")
        End If

        If InStr(LineaInput, "COMMITTENTE2=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|COMMITTENTE2")
        End If

        If InStr(LineaInput, "COMMITTENTE3=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|COMMITTENTE3")
        End If

        If InStr(LineaInput, "COMMESSA=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|COMMESSA1")
        End If

        If InStr(LineaInput, "COMMESSA2=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|COMMESSA2")
        End If

        If InStr(LineaInput, "COMMESSA3=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|COMMESSA3")
        End If

        If InStr(LineaInput, "IMPIANTO_MONTE=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|Q_IMP_MONTE1")
        End If

        If InStr(LineaInput, "IMPIANTO_MONTE2=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|Q_IMP_MONTE2")
        End If

        If InStr(LineaInput, "CLASS_ARCO_INTERNO=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|ARCO")
        End If

        ' This is matched at the line start, so NOME_PROGETTO= and RIF_PROGETTO= lines do not
        ' match here.
        If Mid(LineaInput, 1, 9) = "PROGETTO=" Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|PROGETTO")
        End If

        If InStr(LineaInput, "ARCHIVIO=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|ARCHIVIO")
        End If

        If InStr(LineaInput, "DISEGNATORE=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|DISEGNATORE")
        End If

        If InStr(LineaInput, "REVISIONE=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|REV")
        End If

        If InStr(LineaInput, "TAVOLA=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|TAVOLA")
        End If

        If InStr(LineaInput, "INTESTAZIONE1=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|INTESTAZIONE1")
        End If

        If InStr(LineaInput, "INTESTAZIONE2=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|INTESTAZIONE2")
        End If

        If InStr(LineaInput, "INTESTAZIONE3=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|INTESTAZIONE3")
        End If
        If InStr(LineaInput, "INTESTAZIONE4=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|INTESTAZIONE4")
        End If

        ' The value is a ;-separated list of entries that INSERISCI_tipicimt reads as
        ' NAME:...:height. LineaInput is ByRef, so the caller's line variable is overwritten with
        ' the shrinking remainder.
        If InStr(LineaInput, "SCHEMI_TIPICI=", CompareMethod.Text) Then
            LineaInput = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
            ' UBL counts the ; separators, so only entries terminated by ; are added: A;B; adds A
            ' and B, but A;B adds only A.
            UBL = UBound(Split(LineaInput, ";", , CompareMethod.Text))
            For Indice = 1 To UBL
                If InStr(LineaInput, ";", CompareMethod.Text) And LineaInput <> "" Then
                    ListTipico.Items.Add(Mid(LineaInput, 1, InStr(LineaInput, ";", CompareMethod.Text) - 1))
                    LineaInput = Mid(LineaInput, InStr(LineaInput, ";", CompareMethod.Text) + 1)
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Parses one line of the cell section into the current row of ListacolUNIMT, writing each
    ''' recognised key's value, tagged with its attribute name, into a fixed column. Keys are found
    ''' anywhere in the line, except the few tested at line start. Several steps overwrite the ByRef
    ''' LineaInput with the bare value, so later checks in the same call see only the value, and the
    ''' caller's variable changes too.
    ''' </summary>
    Public Sub ECOL(ByRef LineaInput As String)
        Dim Pino As New soltaRa.clUtility
        ''' lista UNIFILARE

        If InStr(LineaInput, ".CELL", CompareMethod.Text) Then
            ' .CELL opens a new row. The text ..END CELL does not contain .CELL, so it never
            ' advances the row here.
            numerorigaUNIMT = numerorigaUNIMT + 1
        End If
        ' The ratio of UNP_UTENZA and UNS_UTENZA, parsed earlier in the cell, goes to column 5 of
        ' the cell's own row before any TRAFO_U row is appended. For example, 20000 and 400 give
        ' 20000/400|RAPP_TRASF_TR. Both values are then zeroed; a cell missing either one writes
        ' nothing.
        If InStr(LineaInput, "..END CELL", CompareMethod.Text) And UNP_UTENZA <> 0 And UNS_UTENZA <> 0 Then
            ListacolUNIMT(numerorigaUNIMT, 5) = UNP_UTENZA & "/" & UNS_UTENZA & "|RAPP_TRASF_TR"
            UNP_UTENZA = 0
            UNS_UTENZA = 0
        End If
        ' For a transformer cell, an extra row follows it. That row holds block TRAFO_U, width 1,
        ' the captured power, the header voltage string from PRJD and the insulation type. The
        ' next .CELL starts a row after it.
        If InStr(LineaInput, "..END CELL", CompareMethod.Text) And Trafook = 1 Then
            numerorigaUNIMT = numerorigaUNIMT + 1
            ListacolUNIMT(numerorigaUNIMT, 1) = "TRAFO_U"
            ListacolUNIMT(numerorigaUNIMT, 2) = 1
            ListacolUNIMT(numerorigaUNIMT, 3) = AttTrafo
            ListacolUNIMT(numerorigaUNIMT, 4) = TensTrasf
            ListacolUNIMT(numerorigaUNIMT, 5) = TipoTrasf
            Trafook = 0
        End If
        If InStr(LineaInput, "MARCATURA=", CompareMethod.Text) Then
            ' A tag with no matching attribute in the placed blocks is skipped silently by
            ' ImpostaAttributi.
            ListacolUNIMT(numerorigaUNIMT, 3) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|NUMERO"
        End If
        If InStr(LineaInput, "LUN_CELLA=", CompareMethod.Text) Then
            ' Width in drawing columns, which Inserisci_blocchi_unif_mt uses to space the next
            ' cell. CDbl throws on an empty or non-numeric value; the exception leaves
            ' Premoelabora after its Finally closes the reader.
            ListacolUNIMT(numerorigaUNIMT, 2) = CDbl(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1))
        End If
        If InStr(LineaInput, "EMF_CELLA=", CompareMethod.Text) Then
            ' Column 1 gets the raw block list, e.g. RTU.EMF,BP.EMF. LineaInput now holds only
            ' that list, so the remaining key tests in this call look inside the value.
            LineaInput = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
            ListacolUNIMT(numerorigaUNIMT, 1) = LineaInput
        End If

        If InStr(LineaInput, "EMF_SENSORE_ARCO=", CompareMethod.Text) Then
            LineaInput = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
            ' Empty sensor values are not stored, so the row keeps the empty string set by
            ' Premoelabora.
            If LineaInput.Length > 0 Then
                ListacolEMF_SENSORE_ARCO(numerorigaUNIMT, 1) = LineaInput
            End If
        End If

        If InStr(LineaInput, "EMF_SENSORE_TH110=", CompareMethod.Text) Then
            LineaInput = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
            If LineaInput.Length > 0 Then
                ListacolEMF_SENSORE_TH110(numerorigaUNIMT, 1) = LineaInput
            End If
        End If

        If InStr(LineaInput, "SIGLATURA=", CompareMethod.Text) Then
            ListacolUNIMT(numerorigaUNIMT, 4) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|DESCRIZIONE1"
        End If
        If InStr(LineaInput, "SIGLATURA2=", CompareMethod.Text) Then
            ListacolUNIMT(numerorigaUNIMT, 50) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|DESCRIZIONE2"
        End If

        If InStr(LineaInput, "POT_NOM_UTENZA=", CompareMethod.Text) Then

            ListacolUNIMT(numerorigaUNIMT, 6) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|POT_UG"
            ' AttTrafo is captured only if TIPO_UTENZA appeared earlier in the same cell. In the
            ' opposite order, the TRAFO_U row gets whatever AttTrafo held before.
            If Trafook = 1 Then
                AttTrafo = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|POT_TR"
            End If
        End If
        If InStr(LineaInput, "TIPO_UTENZA=", CompareMethod.Text) Then

            ' TIPO_UTENZA= is 12 characters, so the length test needs a non-blank value, and TRAFO
            ' is then searched in the whole line. The insulation type is the text after the first
            ' space: TIPO_UTENZA=TRAFO RESINA gives RESINA|ISOL_TR. With no space, InStr returns 0
            ' and the whole value is kept.
            If Len(Trim(LineaInput)) > 12 Then
                If InStr(LineaInput, "TRAFO", CompareMethod.Text) Then
                    Trafook = 1
                    TipoTrasf = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
                    TipoTrasf = Mid(TipoTrasf, InStr(TipoTrasf, " ", CompareMethod.Text) + 1) & "|ISOL_TR"
                End If
            End If
            ListacolUNIMT(numerorigaUNIMT, 7) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|TIPO_TR"
        End If
        If InStr(LineaInput, "UNP_UTENZA=", CompareMethod.Text) Then
            ' These numbers wait in shared fields until ..END CELL. A non-numeric value makes CDbl
            ' throw.
            UNP_UTENZA = CDbl(Mid(LineaInput, (InStr(LineaInput, "=", CompareMethod.Text) + 1)))
        End If
        If InStr(LineaInput, "UNS_UTENZA=", CompareMethod.Text) Then
            UNS_UTENZA = CDbl(Mid(LineaInput, (InStr(LineaInput, "=", CompareMethod.Text) + 1)))
        End If

        If InStr(LineaInput, "POT_MON_UTENZA=", CompareMethod.Text) Then
            ' The round trip through CDbl turns the number back into text in the current culture's
            ' format before tagging, unlike the columns copied as raw text.
            ListacolUNIMT(numerorigaUNIMT, 8) = CDbl(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)) & "|POT_TR"
        End If
        If InStr(LineaInput, "IN_SEZ=", CompareMethod.Text) Then
            ListacolUNIMT(numerorigaUNIMT, 9) = CDbl((Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1))) & "|IN_SEZ"
        End If
        If InStr(LineaInput, "ISD_SEZ=", CompareMethod.Text) Then
            ListacolUNIMT(numerorigaUNIMT, 10) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|IK_SEZ"
        End If
        If InStr(LineaInput, "TIPO_INT=", CompareMethod.Text) Then
            ListacolUNIMT(numerorigaUNIMT, 11) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|TIPO_INT"
        End If
        If InStr(LineaInput, "IN_INT=", CompareMethod.Text) Then
            ' The IN_INT value is padded with four leading spaces before tagging.
            ListacolUNIMT(numerorigaUNIMT, 12) = "    " & Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|IN_INT"
        End If
        If InStr(LineaInput, "ISD_INT=", CompareMethod.Text) Then
            ListacolUNIMT(numerorigaUNIMT, 13) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|ICC_INT"
        End If

        If InStr(LineaInput, "TIPO_CAVO=", CompareMethod.Text) Then
            ListacolUNIMT(numerorigaUNIMT, 14) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|SIGLA_C"
        End If

        If InStr(LineaInput, "POSA_CAVO=", CompareMethod.Text) Then
            ListacolUNIMT(numerorigaUNIMT, 15) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|POSA_C"
        End If
        If InStr(LineaInput, "IN_CAVO=", CompareMethod.Text) Then
            ListacolUNIMT(numerorigaUNIMT, 16) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|IB_C"
        End If
        If InStr(LineaInput, "IZ_CAVO=", CompareMethod.Text) Then
            ListacolUNIMT(numerorigaUNIMT, 17) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|IZ_C"
        End If
        If InStr(LineaInput, "SEZ_CAVO=", CompareMethod.Text) Then
            ListacolUNIMT(numerorigaUNIMT, 18) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|SEZ_C"
        End If
        If InStr(LineaInput, "LEN_CAVO=", CompareMethod.Text) Then
            ' Cable length goes to column 40, apart from the other cable columns 14 to 18.
            ListacolUNIMT(numerorigaUNIMT, 40) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|L_C"
        End If
        If InStr(LineaInput, "TIPO_RELE=", CompareMethod.Text) Then
            ListacolUNIMT(numerorigaUNIMT, 19) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|TIPO_RELE"
        End If
        If InStr(LineaInput, "TIPO_SEZ=", CompareMethod.Text) Then
            ListacolUNIMT(numerorigaUNIMT, 51) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|TIPO_SEZ"
        End If
        If InStr(LineaInput, "TA_TOROIDALE=", CompareMethod.Text) Then
            ListacolUNIMT(numerorigaUNIMT, 52) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|TIPO_TO"
        End If
        ' Tested at line start, while most keys here are tested anywhere in the line.
        If Mid(LineaInput, 1, 7) = "NUM_TV=" Then
            ListacolUNIMT(numerorigaUNIMT, 53) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|TV"
        End If
        '''''T51
        If InStr(LineaInput, "P51.0=", CompareMethod.Text) Then
            ' The guard compares the whole line with the key length (6 for P51.0=). It skips an
            ' empty value only when the key starts the line.
            If Len(LineaInput) > 6 Then
                ListacolUNIMT(numerorigaUNIMT, 20) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|IR1"
            End If
        End If
        If InStr(LineaInput, "P51.1=", CompareMethod.Text) Then
            If Len(LineaInput) > 6 Then
                ListacolUNIMT(numerorigaUNIMT, 21) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|IR2"
            End If
        End If
        If InStr(LineaInput, "P51.2=", CompareMethod.Text) Then
            If Len(LineaInput) > 6 Then
                ListacolUNIMT(numerorigaUNIMT, 22) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|IR3"
            End If
        End If
        If InStr(LineaInput, "T51.0=", CompareMethod.Text) Then
            If Len(LineaInput) > 6 Then
                ListacolUNIMT(numerorigaUNIMT, 23) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|T1"
            End If
        End If
        If InStr(LineaInput, "T51.1=", CompareMethod.Text) Then
            If Len(LineaInput) > 6 Then
                ListacolUNIMT(numerorigaUNIMT, 24) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|T2"
            End If
        End If
        If InStr(LineaInput, "T51.2=", CompareMethod.Text) Then
            If Len(LineaInput) > 6 Then
                ListacolUNIMT(numerorigaUNIMT, 25) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|T3"
            End If
        End If
        ' P51.N= and P51.N1= both write column 26, and T51.N= and T51.N1= both write column 28, so
        ' the later line in the cell wins.
        If InStr(LineaInput, "P51.N=", CompareMethod.Text) Then
            If Len(LineaInput) > 6 Then
                ListacolUNIMT(numerorigaUNIMT, 26) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|IR4"
            End If
        End If
        If InStr(LineaInput, "P51.N1=", CompareMethod.Text) Then
            If Len(LineaInput) > 7 Then
                ListacolUNIMT(numerorigaUNIMT, 26) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|IR4"
            End If
        End If
        If InStr(LineaInput, "P51.N2=", CompareMethod.Text) Then
            If Len(LineaInput) > 7 Then
                ' The N2 values and the 67 and 27 settings go through CDbl, so they must parse as
                ' numbers, while the N and N1 values are copied as text.
                ListacolUNIMT(numerorigaUNIMT, 27) = CDbl(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)) & "|IR5"
            End If
        End If
        If InStr(LineaInput, "T51.N=", CompareMethod.Text) Then
            If Len(LineaInput) > 6 Then
                ListacolUNIMT(numerorigaUNIMT, 28) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|T4"
            End If
        End If
        If InStr(LineaInput, "T51.N1=", CompareMethod.Text) Then
            If Len(LineaInput) > 7 Then
                ListacolUNIMT(numerorigaUNIMT, 28) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|T4"
            End If
        End If
        If InStr(LineaInput, "T51.N2=", CompareMethod.Text) Then
            If Len(LineaInput) > 7 Then
                ListacolUNIMT(numerorigaUNIMT, 29) = CDbl(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)) & "|T5"
            End If
        End If
        '''''T67
        If InStr(LineaInput, "P67.N1=", CompareMethod.Text) Then
            If Len(LineaInput) > 7 Then
                ListacolUNIMT(numerorigaUNIMT, 30) = CDbl(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)) & "|IR6"
            End If
        End If
        If InStr(LineaInput, "T67.N1=", CompareMethod.Text) Then
            If Len(LineaInput) > 7 Then
                ListacolUNIMT(numerorigaUNIMT, 31) = CDbl(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)) & "|T6"
            End If
        End If
        If InStr(LineaInput, "P67.N2=", CompareMethod.Text) Then
            If Len(LineaInput) > 7 Then
                ListacolUNIMT(numerorigaUNIMT, 32) = CDbl(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)) & "|IR10"
            End If
        End If
        If InStr(LineaInput, "T67.N2=", CompareMethod.Text) Then
            If Len(LineaInput) > 7 Then
                ListacolUNIMT(numerorigaUNIMT, 33) = CDbl(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)) & "|T7"
            End If
        End If
        If InStr(LineaInput, "V67.N1=", CompareMethod.Text) Then
            If Len(LineaInput) > 7 Then
                ListacolUNIMT(numerorigaUNIMT, 34) = CDbl(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)) & "|IR7"
            End If
        End If
        If InStr(LineaInput, "V67.N2=", CompareMethod.Text) Then
            If Len(LineaInput) > 7 Then
                ListacolUNIMT(numerorigaUNIMT, 35) = CDbl(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)) & "|IR11"
            End If
        End If

        If InStr(LineaInput, "P27=", CompareMethod.Text) Then
            ' 4 is the length of P27= and T27=, so the guard needs at least one character of
            ' value.
            If Len(LineaInput) > 4 Then
                ListacolUNIMT(numerorigaUNIMT, 36) = CDbl(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)) & "|IR14"
            End If
        End If
        If InStr(LineaInput, "T27=", CompareMethod.Text) Then
            If Len(LineaInput) > 4 Then
                ListacolUNIMT(numerorigaUNIMT, 37) = CDbl(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)) & "|T8"
            End If
        End If
        If InStr(LineaInput, "TIPO_TA=", CompareMethod.Text) Then
            ListacolUNIMT(numerorigaUNIMT, 38) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|TIPO_TA"
        End If
        If InStr(LineaInput, "NUM_TA=", CompareMethod.Text) Then
            If Len(LineaInput) > 6 Then
                ListacolUNIMT(numerorigaUNIMT, 39) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|TA"
            End If
        End If
        ' IN_FUSIBILE= is 12 characters. The value is written twice, once as INFUSE and once with
        ' an A suffix as FU2: 25 gives 25|INFUSE and 25A|FU2.
        If InStr(LineaInput, "IN_FUSIBILE=", CompareMethod.Text) Then
            If Len(LineaInput) > 12 Then
                ListacolUNIMT(numerorigaUNIMT, 41) = CDbl(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)) & "|INFUSE"
                ListacolUNIMT(numerorigaUNIMT, 45) = CDbl(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)) & "A" & "|FU2"
            End If
        End If

        If InStr(LineaInput, "UN_FUSIBILE=", CompareMethod.Text) Then
            If Len(LineaInput) > 12 Then
                ListacolUNIMT(numerorigaUNIMT, 42) = CDbl(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)) & "|UNFUSE"
            End If
        End If

        ' Tested at line start, so NUM_TV= lines do not also fill TIPO_TV.
        If Mid(LineaInput, 1, 3) = "TV=" Then
            If Len(LineaInput) > 3 Then
                ListacolUNIMT(numerorigaUNIMT, 43) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|TIPO_TV"
            End If
        End If

        ' Same key as column 52 above. This second copy is made only for a non-empty value and
        ' uses tag TIPO_TORO.
        If InStr(LineaInput, "TA_TOROIDALE=", CompareMethod.Text) Then
            If Len(LineaInput) > 13 Then
                ListacolUNIMT(numerorigaUNIMT, 44) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|TIPO_TORO"
            End If
        End If

        If InStr(LineaInput, "A67.N1=", CompareMethod.Text) Then
            If Len(LineaInput) > 7 Then
                ListacolUNIMT(numerorigaUNIMT, 46) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|IR8"
            End If
        End If
        If InStr(LineaInput, "A67.N2=", CompareMethod.Text) Then
            If Len(LineaInput) > 7 Then
                ListacolUNIMT(numerorigaUNIMT, 47) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|IR9"
            End If
        End If
        If InStr(LineaInput, "B76.N1=", CompareMethod.Text) Then
            If Len(LineaInput) > 7 Then
                ListacolUNIMT(numerorigaUNIMT, 48) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|IR12"
            End If
        End If
        If InStr(LineaInput, "B76.N2=", CompareMethod.Text) Then
            If Len(LineaInput) > 7 Then
                ListacolUNIMT(numerorigaUNIMT, 49) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|IR13"
            End If
        End If

    End Sub
    ''' <summary>
    ''' Writes valore1 into the first attribute of the late-bound block reference whose tag equals
    ''' Etichetta1, then stops. An empty tag, a block without attributes, or a tag with no match
    ''' leaves the block unchanged. Attributes are indexed from 1 here. After the text is set,
    ''' Update is called and a Move from the origin to the origin is applied.
    ''' </summary>
    Public Sub ImpostaAttributi(ByRef valore1 As String, ByRef Etichetta1 As String, ByRef Blocco As Object, ByRef Quanti_att As Short)
        Dim Point As New SeldeVia.Point
        Dim MyAtt As SeldeVia.Attributes
        Dim IsAtt As Short
        Const conteggio1 = 0
        Point.x = 0
        Point.y = 0
        Point.z = 0

        If Blocco.HasAttributes Then
            If Blocco.GetAttributes.Count > conteggio1 Then
                For IsAtt = 1 To Blocco.GetAttributes.Count
                    If Blocco.GetAttributes(IsAtt).TagString = Etichetta1 And Etichetta1 <> "" Then
                        Blocco.GetAttributes(IsAtt).TextString = valore1
                        Blocco.GetAttributes(IsAtt).Update
                        Blocco.GetAttributes(IsAtt).Move(Point, Point)
                        Exit For
                    End If
                Next
            End If

            MyAtt = Nothing

        End If

    End Sub
    ''' <summary>
    ''' Builds the drawing in a fixed order. It opens the template, places the cells, the project
    ''' block, the typical schemes and the title blocks, then purges, numbers sheets, saves and
    ''' plots. Inserisci_blocchi_unif_mt must run first because it appends the DI entry to list,
    ''' which the later attribute writers read. Bloccoesistentemt resets Interrompi on each call, so
    ''' each check after a phase reflects only that phase's last block check.
    ''' </summary>
    Public Sub ELABORA_Dati_unif_mt(ByRef objPdf As soltaRa.clPdf)
        Dim Pino As New soltaRa.clUtility

        x = 0
        y = 0


        ' The template file is checked before opening. A missing file stops the build here with
        ' Interrompi set.
        BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\Cartiglio_MT.dwg")
        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        Bloccoesistentemt(BlkName)
        If Interrompi = 1 Then
            Exit Sub
        End If
        ObjIntellicad.Documents.Open(BlkName)

        ' Sheet grid: each sheet is 450 wide and 330 tall, COLx picks the column and RIG the row,
        ' and y0 = 330*RIG. The cells therefore start on the sheet row at y 330.
        RIG = 1
        COLx = 0
        y0 = 330 * Val(RIG)
        Inizio = 0
        Inserisci_blocchi_unif_mt()
        If Interrompi = 1 Then
            Exit Sub
        End If

        RIG = 2
        COLx = 0
        ' The project block goes one sheet row above the cells, at (0, 660).
        x0 = 450 * Val(COLx)
        y0 = 330 * Val(RIG)
        INSERISCI_BLOCCOPROGmt()
        If Interrompi = 1 Then
            Exit Sub
        End If
        ' -1 makes INSERISCI_tipicimt start at y 301.5 (-28.5 + 330). It also makes FogliUsati1
        ' end equal to the sum of the typical heights.
        AltezzaBloccomt = -1
        INSERISCI_tipicimt()
        If Interrompi = 1 Then
            Exit Sub
        End If

        RIG = 1
        COLx = 0
        x0 = 450 * Val(COLx)
        y0 = 330 * Val(RIG)
        INSERISCI_BLOCCOtav_mt()
        If Interrompi = 1 Then
            Exit Sub
        End If
        Dim pace17 As SeldeVia.Layer = ObjIntellicad.ActiveDocument.Layers.Item("INTERRUTTORI")

        ObjIntellicad.ActiveDocument.PurgeAll()
        Dim DoTitleAtt As Boolean
        ObjIntellicad.ActiveDocument.SetVariable("ATTDIA", 1)

        DoTitleAtt = True
        ' Sheets are gathered through FrmInizio's block selection group. Empty-sheet removal,
        ' compaction and numbering run only when the library major version is 5. Numbering
        ' continues from g_dwgLastSheetNumber + 1, and the new last number is stored back there.
        Dim myShMana As New soltaRa.clSheetsManager(ObjIntellicad, FrmInizio.CreaGruppoSelezioneBlocchi, soltaRa.SheetManagerType.Mtu, g_currentDwgIsSubProject, DoTitleAtt, 0)
        If Pino.getAlriTixMajorVersion(PercorsoPath) = 5 Then
            myShMana.eraseEmptySheets()
            myShMana.compactSheets()
            If Not myShMana.numberingSheets(g_dwgLastSheetNumber + 1) Then
                MsgBox("ATTFOG is missing!")
            Else
                g_dwgLastSheetNumber = myShMana.lastSheetNumber
            End If
        End If
        Salvafile()

        If FrmInizio.CheckBoxPDF.Checked Then
            Stampa_pdfreale_unifilare_mt_V2(objPdf, myShMana)
        End If
    End Sub
    ''' <summary>
    ''' Inserts the project attribute block at (x0, y0) and fills it from list. List entries are
    ''' value|TAG strings from PRJD, plus Premoelabora's FILE entry and the DI entry. valore and
    ''' Etichetta are indexed like list, so an entry without | reuses whatever those arrays already
    ''' hold at that index.
    ''' </summary>
    Public Sub INSERISCI_BLOCCOPROGmt()

        x = x0
        y = y0
        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\ATT_PROG_mt.dwg")
        Bloccoesistentemt(BlkName)
        If Interrompi = 1 Then
            Exit Sub
        End If
        Documento = ObjIntellicad.ActiveDocument
        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)

        For Indice = 0 To list.Items.Count - 1
            If InStr(list.Items(Indice), "|", CompareMethod.Text) Then
                valore(Indice) = Mid(list.Items(Indice), 1, InStr(list.Items(Indice), "|", CompareMethod.Text) - 1)
                Etichetta(Indice) = Mid(list.Items(Indice), InStr(list.Items(Indice), "|", CompareMethod.Text) + 1)
            End If
            valx = valore(Indice)
            eticx = Etichetta(Indice)
            ImpostaAttributi(valx, eticx, blockRefObj, Indice)
        Next Indice

    End Sub
    ''' <summary>
    ''' Places one block per ListTipico entry, five per row at x 5, 455, 905, 1355 and 1805, then
    ''' moves down a row by 330. Each entry reads NAME:...:height. The block file is NAME.dwg, and
    ''' the number after the second colon is added to AltezzaBloccomt, so TIP1:A:2 adds 2.
    ''' </summary>
    Public Sub INSERISCI_tipicimt()
        Dim NOMIA As String
        Dim appa1 As String
        Dim IndiceA As Integer = 1
        Dim Pino As New soltaRa.clUtility

        On Error GoTo Errore
        If ListTipico.Items.Count <> 0 Then
            PaginaTipicototalimt = 1
        Else
            Exit Sub
        End If
        x0 = 5

        ' The start row depends on the height passed in: with -1 from ELABORA_Dati_unif_mt, y0 =
        ' -28.5 + 330 = 301.5.
        y0 = -28.5 - ((AltezzaBloccomt) * 330)
        For Indice = 0 To ListTipico.Items.Count - 1
            ' An entry without a colon gives Mid a length of -1, which raises an error and jumps
            ' to the handler. Without a second colon, the whole remainder is parsed as the height.
            NOMIA = Mid(ListTipico.Items(Indice), 1, InStr(ListTipico.Items(Indice), ":") - 1)
            appa1 = Mid(ListTipico.Items(Indice), InStr(ListTipico.Items(Indice), ":") + 1)
            AltezzaBloccomt = AltezzaBloccomt + CDbl(Mid(appa1, InStr(appa1, ":") + 1))
            ' The heights do not affect placement; only the count of five per row moves y0 down.
            If IndiceA > 5 Then
                x0 = 5
                y0 = y0 - 330
                IndiceA = 1
            End If
            BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\" & NOMIA & ".dwg")
            Bloccoesistentemt(BlkName)
            If Interrompi = 1 Then
                Exit Sub
            End If
            insPt = ObjIntellicad.Library.CreatePoint(x0, y0)
            x0 = x0 + 450
            IndiceA = IndiceA + 1
            Documento = ObjIntellicad.ActiveDocument
            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        Next
        ' With the -1 start, this equals the sum of all heights.
        FogliUsati1 = AltezzaBloccomt + 1

        Exit Sub
' BlkName in the message is the last name assigned. It may belong to an earlier block if the
' failing entry never reached its own assignment.
Errore: 'CANCELLO LA RIGA
        MsgBox(Pino.GetResourceString("WarningCheckBlock", BlkName))
        Exit Sub
    End Sub
    ''' <summary>
    ''' Returns whether the block file exists, using Dir, which gives an empty string when nothing
    ''' matches. It first clears Interrompi and sets it to 1 only for a missing file, so the flag
    ''' reflects the latest call alone. A missing file also shows a message, sets erroririscontrati
    ''' and logs the name.
    ''' </summary>
    Public Function Bloccoesistentemt(ByRef BlkName As String) As Boolean
        Dim filetmt As String
        Dim Pino As New soltaRa.clUtility
        Bloccoesistentemt = True
        filetmt = Dir(BlkName)
        Interrompi = 0
        If filetmt = "" Then
            MsgBox(Pino.GetResourceString("MissingBlockExit", BlkName))

            Interrompi = 1
            erroririscontrati = 1
            scrivologerrrorielab("Manca blocco " & BlkName & " rielaborare file:" & nomef)
            Bloccoesistentemt = False
            Exit Function
        Else
            Exit Function
        End If

    End Function

    ''' <summary>
    ''' Lays the title-block set over the sheet grid. Each block is inserted at the first sheet,
    ''' filled from list, then repeated with ArrayRectangular (rows, columns, levels, then row,
    ''' column and level spacing) across five sheet columns 450 apart.
    ''' </summary>
    Public Sub INSERISCI_BLOCCOtav_mt()

        x = x0
        y = y0

        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\ATT_tav_mt.dwg")
        Bloccoesistentemt(BlkName)
        If Interrompi = 1 Then
            Exit Sub
        End If
        Documento = ObjIntellicad.ActiveDocument
        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)

        For Indice = 0 To list.Items.Count - 1
            If InStr(list.Items(Indice), "|", CompareMethod.Text) Then
                valore(Indice) = Mid(list.Items(Indice), 1, InStr(list.Items(Indice), "|", CompareMethod.Text) - 1)
                Etichetta(Indice) = Mid(list.Items(Indice), InStr(list.Items(Indice), "|", CompareMethod.Text) + 1)
            End If
            valx = valore(Indice)
            eticx = Etichetta(Indice)
            ImpostaAttributi(valx, eticx, blockRefObj, Indice)
        Next Indice
        ' One row by five columns: only the first sheet row gets this block.
        blockRefObj.ArrayRectangular(1, 5, 1, -330, 450, 2)

        x = x0
        y = y0

        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\ATT_tav_mtDATI.dwg")
        Bloccoesistentemt(BlkName)
        If Interrompi = 1 Then
            Exit Sub
        End If
        Documento = ObjIntellicad.ActiveDocument
        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)

        For Indice = 0 To list.Items.Count - 1
            If InStr(list.Items(Indice), "|", CompareMethod.Text) Then
                valore(Indice) = Mid(list.Items(Indice), 1, InStr(list.Items(Indice), "|", CompareMethod.Text) - 1)
                Etichetta(Indice) = Mid(list.Items(Indice), InStr(list.Items(Indice), "|", CompareMethod.Text) + 1)
            End If
            valx = valore(Indice)
            eticx = Etichetta(Indice)
            ImpostaAttributi(valx, eticx, blockRefObj, Indice)
        Next Indice
        ' The data block also covers only the first row; the row spacing 0 has no effect with a
        ' single row.
        blockRefObj.ArrayRectangular(1, 5, 1, 0, 450, 2)


        x = x0
        ' This block starts one sheet row lower and is repeated in 10 rows of 5, going down by
        ' 330. Together with the first row, the grid covers 11 rows of sheets.
        y = y0 - 330

        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\ATT_tav_mtDATI1.dwg")
        Bloccoesistentemt(BlkName)
        If Interrompi = 1 Then
            Exit Sub
        End If
        Documento = ObjIntellicad.ActiveDocument
        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)

        For Indice = 0 To list.Items.Count - 1
            If InStr(list.Items(Indice), "|", CompareMethod.Text) Then
                valore(Indice) = Mid(list.Items(Indice), 1, InStr(list.Items(Indice), "|", CompareMethod.Text) - 1)
                Etichetta(Indice) = Mid(list.Items(Indice), InStr(list.Items(Indice), "|", CompareMethod.Text) + 1)
            End If
            valx = valore(Indice)
            eticx = Etichetta(Indice)
            ImpostaAttributi(valx, eticx, blockRefObj, Indice)
        Next Indice
        blockRefObj.ArrayRectangular(10, 5, 1, -330, 450, 2)


        x = x0
        ' The logo sits 10.5 below the sheet origin. Its file must exist even when the logo option
        ' is off, because the existence check runs first and a missing file exits here.
        y = y0 - 10.5

        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\__LOGO_PERS__.dwg")
        Bloccoesistentemt(BlkName)
        If Interrompi = 1 Then
            Exit Sub
        End If
        Documento = ObjIntellicad.ActiveDocument
        If FrmInizio.ChkLogo.Checked Then
            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
            ' 11 rows by 5 columns down the grid. The second call arrays the original again in 2
            ' rows 328 apart, adding one copy above it.
            blockRefObj.ArrayRectangular(11, 5, 1, -330, 450, 2)
            blockRefObj.ArrayRectangular(2, 1, 1, 328, 450, 2)
            SpegniLayer("CARTIGLIO_LOGO", False)
        End If

        soltaRa.clUtility.setLanguage(Documento, g_dwgLanguage)
    End Sub

    ''' <summary>
    ''' Plots through the sheet manager's plotSheets_Callback with PCAD_SetWindowToPlot as the
    ''' window callback. stampaInBianco is true when RadioPdf2 or RadioPdf3 is selected.
    ''' SetCrossPointerLayers gets g_dwgCrossPointer before plotting and False afterwards.
    ''' </summary>
    Sub Stampa_pdfreale_unifilare_mt_V2(ByRef objPdf As soltaRa.clPdf, ByRef objSheetsMan As soltaRa.clSheetsManager)

        Dim stampaInBianco As Boolean

        stampaInBianco = False
        If FrmInizio.RadioPdf3.Checked Or FrmInizio.RadioPdf2.Checked Then
            stampaInBianco = True
        End If

        soltaRa.clUtility.setLanguage(ObjIntellicad.ActiveDocument, g_dwgLanguage)

        ' POSIZIONATORE INCROCIO
        SetCrossPointerLayers(g_dwgCrossPointer)

        objSheetsMan.plotSheets_Callback(objPdf, stampaInBianco, AddressOf PCAD_SetWindowToPlot)

        ' POSIZIONATORE INCROCIO
        SetCrossPointerLayers(False)
    End Sub

    ''' <summary>
    ''' Closes the active document, discarding unsaved changes (False), and quits the CAD
    ''' application.
    ''' </summary>
    Public Sub Disabilita_IntelliCAD()
        ObjIntellicad.ActiveDocument.Close(False)
        ObjIntellicad.Quit()
    End Sub

    ''' <summary>
    ''' Same steps as Disabilita_IntelliCAD; ProgressBar1_Click and the cancel and early-exit paths
    ''' call this one.
    ''' </summary>
    Public Sub Disabilita_IntelliCAD1()
        ObjIntellicad.ActiveDocument.Close(False)
        ObjIntellicad.Quit()
    End Sub


    ''' <summary>
    ''' Selects every block reference on layer TESTATA that carries attributes, using DXF group
    ''' codes 0 (entity type INSERT), 8 (layer name) and 66 (attributes-follow flag). Exactly one
    ''' match is returned. None or several return Nothing, show different messages, set Interrompi
    ''' and erroririscontrati and log the input file.
    ''' </summary>
    Function CreaSelezione() As Object
        Dim cSLT As New soltaRa.clUtility
        Dim sSet1 As SeldeVia.SelectionSet
        Dim GroupCodes(2) As Short
        Dim dataValues(2) As Object
        Dim filtroCodici As Object
        Dim filtroValori As Object

        sSet1 = ObjIntellicad.ActiveDocument.SelectionSets.Add("test")

        GroupCodes(0) = 0
        dataValues(0) = "INSERT"
        GroupCodes(1) = 8
        dataValues(1) = "TESTATA"
        GroupCodes(2) = 66
        dataValues(2) = 1

        filtroCodici = New Short(2) {}
        filtroValori = New Object(2) {}
        Array.Copy(GroupCodes, filtroCodici, 3)
        Array.Copy(dataValues, filtroValori, 3)

        sSet1.Select(SeldeVia.SelectionSetType.vicSelectionSetAll, Nothing, Nothing, filtroCodici, filtroValori)
        If sSet1.Count = 1 Then
            CreaSelezione = sSet1.Item(1)
        ElseIf sSet1.Count = 0 Then
            MsgBox(cSLT.GetResourceString("MissingBlock"))
            CreaSelezione = Nothing
            Interrompi = 1
            erroririscontrati = 1
            scrivologerrrorielab("Errore generico rielaborare file:" & nomef)

        Else
            MsgBox(cSLT.GetResourceString("WarningLayerTes"))
            CreaSelezione = Nothing
            Interrompi = 1
            erroririscontrati = 1
            scrivologerrrorielab("Errore generico rielaborare file:" & nomef)
        End If
    End Function

    ''' <summary>
    ''' Purges and saves under NomefileSALVA in format VERSIONE; with no save name, nothing happens.
    ''' </summary>
    Sub Salvafile()
        If NomefileSALVA <> "" Then
            ObjIntellicad.ActiveDocument.PurgeAll()
            ObjIntellicad.ActiveDocument.SaveAs(NomefileSALVA, VERSIONE)
        End If
    End Sub


    ''' <summary>
    ''' Strips a trailing .EMF in any letter case, so RTU.emf gives RTU. A name of four characters
    ''' or fewer, such as .EMF itself, is returned unchanged.
    ''' </summary>
    Public Function removeExtEmf(ByVal name As String) As String
        Dim extEmf As String
        Dim nameUpp As String

        extEmf = ".EMF"

        nameUpp = name.ToUpper
        removeExtEmf = name


        If nameUpp.Length > 4 Then
            If nameUpp.Substring(nameUpp.Length - 4).ToUpper = extEmf Then
                removeExtEmf = name.Substring(0, nameUpp.Length - 4)
            End If
        End If
    End Function

    ''' <summary>
    ''' Places one block group per ListacolUNIMT row, left to right across the sheet grid. The first
    ''' name in column 1 goes at the cell's slot, with a TESTI_ATTRIBUTI_MT block at the same point,
    ''' then the remaining column-1 names and the sensor blocks, all on layer INTERRUTTORI.
    ''' Attributes from columns 3 to 60 go to both the cell block and the text block.
    ''' </summary>
    Public Sub Inserisci_blocchi_unif_mt()

        ProgressBar1.Visible = True
        Dim step1 As Short

        ' Scales the bar to about 625 pixels: 12 rows give 625/12 = 52.08, stored as 52 in a
        ' Short, so Width = 624. Max with 1 avoids dividing by zero when there are no rows.
        step1 = Math.Abs(625 / Math.Max(numerorigaUNIMT, 1))
        ProgressBar1.Width = Math.Abs(numerorigaUNIMT * step1)
        ProgressBar1.Value = 0
        ProgressBar1.Maximum = numerorigaUNIMT


        Dim appp As String
        Dim appp1 As String
        'Progressivo iniziale layer
        Prog_layer = 1

        Colonna = 0

        ' First slot origin, 110 right of and 290 above the sheet corner. y is recomputed only
        ' when the grid wraps to a lower sheet row.
        x = x0 + 110
        y = y0 + 290

        Dim ColPassed As Short

        Dim BlockNameIsInTableRES As String
        Dim ListatmpUNIMT() As String
        Dim arrayContainsMoreThanOneElement As Boolean
        Dim appoggio As String
        colpassed = 0
        For Indice3 = 1 To numerorigaUNIMT
            'Blocco della Colonna U1 = RTU.EMF,BP.EMF
            BlockNameIsInTableRES = ListacolUNIMT(Indice3, 1)

            ' Element 0 is the cell's main block; any other names are inserted later at the same
            ' point.
            ListatmpUNIMT = Split(BlockNameIsInTableRES, ",")

            BlkName = removeExtEmf(ListatmpUNIMT(0))
            BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\" & BlkName & ".dwg")
            Bloccoesistentemt(BlkName)

            appp = ListacolEMF_SENSORE_ARCO(Indice3, 1)
            appp1 = ListacolEMF_SENSORE_TH110(Indice3, 1)

            ' A missing main block skips the rest of this row, including its column advance and
            ' progress step. The following cell then takes its slot, and the bar may never reach
            ' Maximum.
            If Interrompi = 1 Then
                Continue For
            End If

            ' Both branches do the same thing: move past the previous cell's width (or by 1 when
            ' that width was 1 or less), then remember this cell's width. Widths 1, 2, 1 give
            ' slots 1, 2 and 4.
            If Val(ListacolUNIMT(Indice3, 2)) > 1 Then
                If colpassed > 1 Then
                    Colonna = Colonna + colpassed
                    colpassed = Val(ListacolUNIMT(Indice3, 2))
                Else
                    Colonna = Colonna + 1
                    colpassed = Val(ListacolUNIMT(Indice3, 2))
                End If
            Else
                If colpassed > 1 Then
                    Colonna = Colonna + colpassed
                    colpassed = Val(ListacolUNIMT(Indice3, 2))
                Else
                    Colonna = Colonna + 1
                    colpassed = Val(ListacolUNIMT(Indice3, 2))
                End If
            End If

            ' A cell whose slot is above 6 and whose slot plus width exceeds 8 opens a new sheet
            ' at slot 1. Slot 7 with width 1 stays, but slot 7 with width 2 moves. After COLx 4,
            ' the next sheet starts a row lower. Prog_layer counts the sheets used.
            If Colonna > 6 Then
                If Colonna + colpassed > 8 Then
                    FogliUsati = FogliUsati + 1
                    Prog_layer = Prog_layer + 1
                    COLx = COLx + 1
                    If COLx > 4 Then
                        RIG = RIG - 1
                        COLx = 0
                        x0 = 450 * Val(COLx)
                        y0 = 330 * Val(RIG)
                        y = y0 + 290

                    End If
                    Colonna = 1
                    x0 = 450 * Val(COLx)
                    y0 = 330 * Val(RIG)
                    ' Each slot is 40 units, offset 110 from the sheet's left edge. Slot 3 on
                    ' sheet COLx 1 gives 450 + 110 + 120 = 680.
                    x = x0 + 110 + (40 * (Colonna))
                Else
                    x0 = 450 * Val(COLx)
                    y0 = 330 * Val(RIG)
                    x = x0 + 110 + (40 * (Colonna))
                End If
            Else
                x0 = 450 * Val(COLx)
                y0 = 330 * Val(RIG)

                x = x0 + 110 + (40 * (Colonna))
            End If


            insPt = ObjIntellicad.Library.CreatePoint(x, y)
            Documento = ObjIntellicad.ActiveDocument
            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
            blockRefObj.Layer = "INTERRUTTORI"

            '''ATTRIBUTI
            BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\TESTI_ATTRIBUTI_MT.dwg")


            Dim BlockInsertBySupport As SeldeVia.BlockInsert
            ' The text block is inserted without an existence check, unlike the cell blocks.
            BlockInsertBySupport = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
            BlockInsertBySupport.Layer = "INTERRUTTORI"

            ' Scanning starts past the block list and width columns. Blank columns and values
            ' without | are skipped. valore1 and Etichetta1 are shared arrays indexed by column.
            For Indice = 3 To Colonnelista3
                If Trim(ListacolUNIMT(Indice3, Indice)) <> "" Then
                    If InStr(ListacolUNIMT(Indice3, Indice), "|", CompareMethod.Text) Then
                        valore1(Indice) = Mid(ListacolUNIMT(Indice3, Indice), 1, InStr(ListacolUNIMT(Indice3, Indice), "|", CompareMethod.Text) - 1)
                        Etichetta1(Indice) = Mid(ListacolUNIMT(Indice3, Indice), InStr(ListacolUNIMT(Indice3, Indice), "|", CompareMethod.Text) + 1)
                        valx = valore1(Indice)
                        eticx = Etichetta1(Indice)
                        ImpostaAttributi(valx, eticx, blockRefObj, Indice)

                        ' Each value is offered to both blocks; a block keeps it only if it has an
                        ' attribute with that tag.
                        ImpostaAttributi(valx, eticx, BlockInsertBySupport, Indice)
                    End If

                End If
            Next

            ' The flag skips the first element, already inserted as the main block. Blank names
            ' from doubled or trailing commas are ignored, and each extra name is inserted only if
            ' its file exists.
            If ListatmpUNIMT.Length > 1 Then
                arrayContainsMoreThanOneElement = True

                For Each appoggio In ListatmpUNIMT
                    If Not arrayContainsMoreThanOneElement Then
                        If String.IsNullOrWhiteSpace(appoggio) Then
                        Else
                            appoggio = removeExtEmf(appoggio)
                            appoggio = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\" & appoggio & ".dwg")
                            If Bloccoesistentemt(appoggio) Then
                                BlockInsertBySupport = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, appoggio, 1, 1, 1, 0)
                                BlockInsertBySupport.Layer = "INTERRUTTORI"
                            End If
                        End If
                    Else
                        arrayContainsMoreThanOneElement = False
                    End If
                Next

            End If

            ' Sensor lists work the same way, except that every name counts. These loops reuse
            ' appp and appp1 as their loop variables after the row's values were read above.
            If Not appp Is Nothing Then
                If appp <> "" Then
                    ListatmpUNIMT = Split(appp, ",")
                    For Each appp In ListatmpUNIMT
                        If Not String.IsNullOrWhiteSpace(appp) Then
                            appp = removeExtEmf(appp)
                            appp = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\" & appp & ".dwg")

                            If Bloccoesistentemt(appp) Then
                                BlockInsertBySupport = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, appp, 1, 1, 1, 0)
                                BlockInsertBySupport.Layer = "INTERRUTTORI"

                            End If
                        End If
                    Next
                End If
            End If

            If Not appp1 Is Nothing Then
                If appp1 <> "" Then
                    ListatmpUNIMT = Split(appp1, ",")
                    For Each appp1 In ListatmpUNIMT
                        If Not String.IsNullOrWhiteSpace(appp1) Then
                            appp1 = removeExtEmf(appp1)
                            appp1 = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\" & appp1 & ".dwg")

                            If Bloccoesistentemt(appp1) Then
                                BlockInsertBySupport = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, appp1, 1, 1, 1, 0)
                                BlockInsertBySupport.Layer = "INTERRUTTORI"

                            End If
                        End If

                    Next
                End If
            End If

            ' Advances the progress bar through its click handler, which also pumps UI messages
            ' and reacts to a cancel.
            Call ProgressBar1_Click(ProgressBar1, New System.EventArgs())
        Next

        ' Prog_layer, the number of sheets the cells used, becomes the DI value for the project
        ' and title blocks placed afterwards.
        list.Items.Add(Prog_layer & "|DI")

    End Sub

    ''' <summary>
    ''' Shows the form immediately and fills the label with resource strings and the CAD library
    ''' version; the window title is cleared.
    ''' </summary>
    Private Sub Frm_Media_Unif_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim Pino As New soltaRa.clUtility
        Me.Show()

        Me.Label1.Text = Pino.GetResourceString("SearchFile") & " " & Pino.GetResourceString("UsedLibreries") & " " & ObjIntellicad.Version
        Me.Annulla.Text = Pino.GetResourceString("CancelButton")
        Me.Text = ""
    End Sub

    ''' <summary>
    ''' Also called directly as the per-cell progress step. DoEvents lets pending clicks run, so a
    ''' Cancel press handled there sets ANNULL through PremoAnnulla, and the CAD session is then
    ''' closed here. The bar hides once it reaches Maximum.
    ''' </summary>
    Private Sub ProgressBar1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ProgressBar1.Click
        ProgressBar1.Value = ProgressBar1.Value + 1
        Application.DoEvents()
        If ProgressBar1.Value = ProgressBar1.Maximum Then
            ProgressBar1.Visible = False
        End If
        If ANNULL Then
            Disabilita_IntelliCAD1()
        End If
    End Sub

    ''' <summary>
    ''' Runs one conversion. It resets lists, coordinates and the cell arrays, then requires a
    ''' complete export and parses it line by line. It deletes the input file and builds the drawing
    ''' unless Non_elaborare is set, then closes the document and removes the sibling .vbi file.
    ''' </summary>
    Public Sub Premoelabora(ByRef objPdf As soltaRa.clPdf)
        Dim Blocco As Short
        Dim testoFile1 As String
        Dim conta1 As Short
        Dim Pino As New soltaRa.clUtility
        Dim Pino1 As New soltaRa.clUtility
        Dim RigaLista As Integer
        Dim BBB As Integer

        '''''''IL VERO annullo
        list.Items.Clear()
        List1.Items.Clear()
        lIST2.Items.Clear()
        List3.Items.Clear()
        List4.Items.Clear()
        List9.Items.Clear()
        ListTipico.Items.Clear()


        x = 0
        y = 0
        x0 = 0
        X1 = 0
        y0 = 0
        y1 = 0

        numerorigaUNIMT = 0
        ' Every entry of the three arrays, rows and columns from 0, is reset to empty so nothing
        ' carries over from a previous run. Keys absent from a cell therefore read as empty.
        For RigaLista = 0 To Righelista3
            For BBB = 0 To Colonnelista3
                ListacolUNIMT(RigaLista, BBB) = ""
                ListacolEMF_SENSORE_ARCO(RigaLista, BBB) = ""
                ListacolEMF_SENSORE_TH110(RigaLista, BBB) = ""
            Next BBB
        Next RigaLista

        If InStr(Label1.Text, ObjIntellicad.Version, CompareMethod.Text) = 0 Then
            Label1.Text = Label1.Text & " Stai usando le librerie " & ObjIntellicad.Version
        End If

        Codici_intellicad()

        ' An empty input name ends the run by closing CAD.
        If nomef = "" Then
            Disabilita_IntelliCAD1()
            Exit Sub
        End If

        ' The save file's name after the last backslash becomes the FILE attribute. Without a save
        ' name, the run stops with a message and CAD stays open.
        If NomefileSALVA <> "" Then
            list.Items.Add(Mid(NomefileSALVA, InStrRev(NomefileSALVA, "\", , CompareMethod.Text) + 1) & "|FILE")
        Else
            MsgBox(Pino1.GetResourceString("MissingFileName"))
            Exit Sub
        End If

        ' The whole text is read first only to require the .END PRJD marker. A file without it
        ' counts as an incomplete export, and CAD is closed.
        Dim textFile As String = My.Computer.FileSystem.ReadAllText(nomef, System.Text.Encoding.UTF8)

        Txt1.Text = textFile
        FileClose(1)
        Blocco = 0
        New_blocco = 0

        conta1 = 0

        If InStr(Txt1.Text, ".END PRJD", CompareMethod.Text) Then
            conta1 = 1
        End If

        If conta1 = 0 Then
            MsgBox(Pino1.GetResourceString("IncompleteExport"))
            Disabilita_IntelliCAD()
            Txt1.Text = ""
            Exit Sub
        End If

        ' Second pass, line by line. Blocco counts .CELL lines: lines before the first go to PRJD,
        ' while the .CELL line itself and all later ones go to ECOL, because the count rises
        ' before the dispatch. The transformer fields are cleared first so a previous run cannot
        ' leak into the first cell.
        xxfile = New StreamReader(nomef, System.Text.Encoding.UTF8)
        Try
            Trafook = 0
            TensTrasf = ""
            TipoTrasf = ""
            Do
                LineaInput = xxfile.ReadLine
                If LineaInput Is Nothing Then
                    Exit Do
                Else

                    If InStr(LineaInput, ".CELL", CompareMethod.Text) Then
                        Blocco = Blocco + 1
                    End If
                    If Blocco = 0 Then
                        PRJD(LineaInput)
                    End If
                    If Blocco > 0 Then
                        ECOL(LineaInput)
                    End If

                End If
            Loop Until LineaInput Is Nothing
        Finally
            ' The reader is closed even when ECOL throws on a bad number; that exception still
            ' leaves this method.
            xxfile.Close()
        End Try


        Dim fileExists As Boolean

        ' The input is deleted once parsed; a failed delete is ignored.
        fileExists = My.Computer.FileSystem.FileExists(nomef)

        If fileExists = True Then
            Try
                Kill(nomef)
            Catch
            End Try

        End If

        Text = Pino1.GetResourceString("FileGenerationIn", nomef1)
        ' With Non_elaborare nonzero, the file is parsed but no drawing is built.
        If Non_elaborare = 0 Then

            ELABORA_Dati_unif_mt(objPdf)
        End If
        ' After an abort, whatever has been drawn is still saved. When CAD is not marked active,
        ' the form hides and the method ends here.
        If interrompi = 1 Then
            Salvafile()

            interrompi = 0
            If INTELLICAD_ATTIVO Then
            Else
                Me.Hide()
                Exit Sub
            End If

        End If
        ' The document is closed, and when CheckEleCAE is ticked, Proces runs for each execute_par
        ' entry. CAD then quits, and PremoAnnulla below finishes the application.
        If Fine_elaborazione = 1 Then
            ObjIntellicad.ActiveDocument.Close(False)
            If FrmInizio.CheckEleCAE.Checked Then
                For Each par As String In execute_par
                    Proces(par)
                Next
            End If
            Disabilita_IntelliCAD()
            INTELLICAD_ATTIVO = False

            ' The .vbi name is the input path with its last four characters replaced, so plant.txt
            ' gives plant.vbi.
            If Dir(Mid(nomef, 1, Len(nomef) - 4) & ".vbi", FileAttribute.Normal) <> "" Then
                Kill(Mid(nomef, 1, Len(nomef) - 4) & ".vbi")
            End If
            testoFile1 = Dir(Percorsofile & "\*.ELU", FileAttribute.Normal)
        Else
            ObjIntellicad.ActiveDocument.Close(False)

            If Dir(Mid(nomef, 1, Len(nomef) - 4) & ".vbi", FileAttribute.Normal) <> "" Then
                Kill(Mid(nomef, 1, Len(nomef) - 4) & ".vbi")
            End If

        End If

        If Fine_elaborazione = 1 Then
            PremoAnnulla()
        End If


        Me.Hide()
        ' Reached only on this path; the early exits above leave Elaborazione_FALLITA unchanged.
        Elaborazione_FALLITA = 0
    End Sub

    ''' <summary>
    ''' Sets ANNULL, which ProgressBar1_Click checks, and closes CAD if active. It can also open
    ''' Explorer on Percorso_text1. When Non_elaborare is 0, it reports logged errors, closes the
    ''' form and exits the application; otherwise it only clears Non_elaborare.
    ''' </summary>
    Public Sub PremoAnnulla()
        Dim jj1 As String
        Dim v2 As Object
        Dim Pino As New soltaRa.clUtility
        ANNULL = True
        If INTELLICAD_ATTIVO Then
            Disabilita_IntelliCAD1()
        End If

        If FrmInizio.Chk_opne.CheckState = CheckState.Checked Then
            jj1 = "explorer.exe """ & Percorso_text1 & """"
            ' Style 2 is minimized with focus, and False means Shell does not wait for Explorer to
            ' finish.
            v2 = Shell(jj1, 2, False)
        End If

        If Non_elaborare = 0 Then
            If erroririscontrati = 1 Then
                MsgBox(Pino.GetResourceString("ErrorLog", Percorso_text1))
            End If
            Me.Close()

            Application.Exit()

        Else
            Non_elaborare = 0
        End If

    End Sub

    ''' <summary>
    ''' The Cancel button takes the same shutdown path as the end of the final run.
    ''' </summary>
    Private Sub Annulla_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Annulla.Click
        PremoAnnulla()
    End Sub

    Private Sub CmdPCP_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdPCP.Click

    End Sub
End Class
End Namespace
