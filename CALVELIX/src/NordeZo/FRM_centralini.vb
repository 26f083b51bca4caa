' Turns a two-section text file into a CAD drawing of carpentries, modules and component blocks,
' then saves it and, when asked, numbers and plots its sheets. Premoelabora reads the file.
' PRJD_centralini collects title-block values and box sizes, and PLNT_centralini encodes every
' carpentry, module and drawing reference into List1 as "C%M$key=value" strings.
' ELABORA_Dati_centr then walks List1 in order and inserts blocks through the Aggiungi_* methods,
' which share the insertion points X0bt..X3bt/Y0bt..Y3bt and the Config_centr matrix filled from
' PUNTO0 attributes. Failures travel through the shared Interrompi flag, which callers test after
' each check.
Option Strict Off
Option Explicit On

Imports SeldeVia
Imports soltaRa

Namespace NordeZo
''' <summary>
''' Form whose list boxes serve as work buffers: list holds title-block entries as value|tag and
''' List1 holds the encoded layout. Its progress bar is advanced after each inserted block. The
''' expected order of calls is Premoelabora, then the PRJD/PLNT parsing, then ELABORA_Dati_centr,
''' then Salvafile_centr.
''' </summary>
Friend Class FRM_centralini
    Inherits System.Windows.Forms.Form


    Dim LivelloUsato(6) As Boolean

    ''' <summary>
    ''' Number of the last PUNTO0 piece read by ScomponiAttributocent for the current carpentry.
    ''' CHANGE_FORATURA steps beyond it leave X1bt/Y1bt where they are.
    ''' </summary>
    Dim particentralino As Short
    ''' <summary>
    ''' Width from an l= entry, already divided by 1000. Aggiungi_bloccocentr adds it to X0bt before
    ''' inserting a carpentry.
    ''' </summary>
    Dim larghezzacentralino As Double

    Dim Righelista As Integer = 1000
    Dim Colonnelista As Integer = 60

    ''' <summary>
    ''' Sized from the two fields above, so indices run 0..1000 by 0..60, because VB array bounds
    ''' are upper bounds.
    ''' </summary>
    Dim Listacentralini(Righelista, Colonnelista) As String
    Dim numerorigaentralini As Integer = 0

    ''' <summary>
    ''' Handles the project section, where each key takes the text after the first "=" in the line.
    ''' ref and desc become value|tag entries in list (tags NOME-QUADRO1 and NOME-QUADRO2), which
    ''' the title-block inserts later write into attributes. QUADRO_H/L/P set the height, width and
    ''' depth passed to insertAttDimBox. The tests are separate Ifs that match anywhere in the line,
    ''' so one line can hit more than one key.
    ''' </summary>
    Public Sub PRJD_centralini(ByRef LineaInput As String)
        If InStr(LineaInput, "ref=") <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) + "|NOME-QUADRO1")
        End If
        If InStr(LineaInput, "desc=") <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) + "|NOME-QUADRO2")
        End If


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
    ''' Encodes one plant-section line into List1 as "C%M$key=value", where C is the current
    ''' CARPENTERIA counter and M the current BLOCCOMOD counter, so ELABORA_Dati_centr can tell when
    ''' a carpentry or module changes. Only the first matching branch runs, so the order of the
    ''' tests decides which key a line counts as. Progressione_barra is raised for each carpentry
    ''' start and each stored drawing reference, and later becomes the progress bar maximum.
    ''' </summary>
    Public Sub PLNT_centralini(ByRef LineaInput As String)
        If InStr(LineaInput, ".car") <> 0 Then
            ' .car starts a new carpentry: the block counter goes back to 0 and LARG_CARP to 0, so
            ' the next l= line is taken as its width.
            CARPENTERIA = CARPENTERIA + 1 : BLOCCOMOD = 0 : LARG_CARP = 0 : Progressione_barra += 1
        ElseIf (InStr(LineaInput, ".for")) <> 0 Then
            ' Inside a .for ... ..endfor section, Noh=1 suppresses module h= entries.
            Noh = 1
        ElseIf (InStr(LineaInput, "..endfor")) <> 0 Then
            Noh = 0
            ' Marker that ELABORA_Dati_centr uses to step to the next PUNTO0 position.
            List1.Items.Add("CHANGE_FORATURA")
        ElseIf (InStr(LineaInput, ".ufu")) <> 0 Then
            ' .ufu starts a new module, so later entries carry the next block number.
            BLOCCOMOD = BLOCCOMOD + 1 : ALT_BLOCCO = 0
        ElseIf (InStr(LineaInput, "dwg=")) <> 0 And LineaInput <> "dwg=" Then
            ' A bare "dwg=" line is skipped by the test above. A "$"-separated list goes to
            ' ScomponiDWGcent.
            If InStr(LineaInput, "$") = 0 Then
                List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$" & "dwg=" + Mid(LineaInput, InStr(LineaInput, "=") + 1)) : Progressione_barra += 1
            Else
                ScomponiDWGcent(LineaInput)
            End If

        ElseIf (InStr(LineaInput, "l=")) <> 0 And LARG_CARP = 0 Then
            ' Only the first l= after each .car is stored, because LARG_CARP becomes 1. Later l=
            ' lines fall through to the following tests.
            List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$" & "l=" + Mid(LineaInput, InStr(LineaInput, "=") + 1)) : LARG_CARP = 1
        ElseIf (InStr(LineaInput, "h=") = 1) And LARG_CARP = 1 And BLOCCOMOD <> 0 And Noh = 0 Then
            ' h= must begin the line. It is kept only once the width is known, inside a module
            ' (BLOCCOMOD<>0) and outside a .for section. ELABORA_Dati_centr subtracts it from
            ' Y1bt.
            List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$" & "h=" + Mid(LineaInput, InStr(LineaInput, "=") + 1))

        ElseIf (InStr(LineaInput, "h=") = 1) And LARG_CARP = 1 And PosizioneY = 1 Then
            ' With PosizioneY=1 the height is stored as h1= with block 0, inserted two entries
            ' before the end of List1 instead of appended. ELABORA_Dati_centr matches h1= but does
            ' nothing with it. The flag is cleared so this happens once.
            List1.Items.Insert(List1.Items.Count - 2, CARPENTERIA & "%" + "0" & "$" & "h1=" + Mid(LineaInput, InStr(LineaInput, "=") + 1)) : PosizioneY = 0
        ElseIf (InStr(LineaInput, "emf=")) <> 0 Then
            If InStr(LineaInput, "$") = 0 Then
                Dim Trovato As Short = 0
                ' Looks the name up in column 0 of FILE_emf_dwg (rows 1 to Righe_file,
                ' case-insensitive) and stores column 1 as a dwX= entry. Only the first matching
                ' row is used.
                For Indice = 1 To Righe_file
                    If UCase(FILE_emf_dwg(Indice, 0)) = UCase(Mid(LineaInput, InStr(LineaInput, "=") + 1)) Then
                        List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$" & "dwX=" + Trim(FILE_emf_dwg(Indice, 1))) : Progressione_barra += 1
                        Trovato = 1
                        Exit For
                    End If
                Next
                ' An unknown name only shows a message naming EMF-DWG.csv. Parsing goes on and no
                ' entry is added.
                If Trovato = 0 Then
                    Dim u As New soltaRa.clUtility
                    MsgBox(u.GetResourceString("MissingBlockIn", {"EMF-DWG.csv", UCase(Mid(LineaInput, InStr(LineaInput, "=") + 1))}))
                End If
            Else
                ScomponiEmfcent(LineaInput)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Splits an emf= value made of "$"-joined names, maps each name through FILE_emf_dwg and
    ''' recurses on the text after the first "$". A column-1 value that holds "$" becomes two
    ''' entries: dwX= with the part before it and passi= with the part after, which
    ''' ELABORA_Dati_centr turns into an X shift. Names not found add nothing and show no message.
    ''' Example: "emf=A$B" looks up A, then recurses with "B", which takes the Else branch.
    ''' </summary>
    Public Sub ScomponiEmfcent(ByRef EMFline As String)
        If InStr(EMFline, "$") <> 0 Then
            Stringa_emf = Mid(EMFline, 1, InStr(EMFline, "$") - 1)
            ' Mid(…, 5) drops the 4-character "emf=" prefix. The test looks at the whole line, not
            ' only at the first piece.
            If InStr(EMFline, "=") <> 0 Then Stringa_emf = Mid(Stringa_emf, 5)
            Stringa_emftot = Mid(EMFline, InStr(EMFline, "$") + 1)
            For Indice = 1 To Righe_file
                If UCase(FILE_emf_dwg(Indice, 0)) = UCase(Stringa_emf) Then
                    If InStr(Trim(FILE_emf_dwg(Indice, 1)), "$") <> 0 Then
                        List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$" & "dwX=" + Mid(Trim(FILE_emf_dwg(Indice, 1)), 1, InStr(Trim(FILE_emf_dwg(Indice, 1)), "$") - 1))
                        List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$" & "passi=" + Mid(Trim(FILE_emf_dwg(Indice, 1)), InStr(Trim(FILE_emf_dwg(Indice, 1)), "$") + 1))
                    Else
                        List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$" & "dwX=" + Trim(FILE_emf_dwg(Indice, 1)))

                    End If
                    Progressione_barra += 1
                    Exit For
                End If
            Next


            ' The tail goes through the same method, so each name adds its entries in input order.
            ScomponiEmfcent(Stringa_emftot)
        Else
            Stringa_emf = EMFline
            For Indice = 1 To Righe_file
                If UCase(FILE_emf_dwg(Indice, 0)) = UCase(Stringa_emf) Then
                    If InStr(Trim(FILE_emf_dwg(Indice, 1)), "$") <> 0 Then
                        List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$" & "dwX=" + Mid(Trim(FILE_emf_dwg(Indice, 1)), 1, InStr(Trim(FILE_emf_dwg(Indice, 1)), "$") - 1))
                        List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$" & "passi=" + Mid(Trim(FILE_emf_dwg(Indice, 1)), InStr(Trim(FILE_emf_dwg(Indice, 1)), "$") + 1))
                    Else
                        List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$" & "dwX=" + Trim(FILE_emf_dwg(Indice, 1)))

                    End If
                    Progressione_barra += 1
                    Exit For
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Adds one List1 entry for each piece followed by "$", then recurses on the rest. The first
    ''' piece keeps its "dwg=" prefix and later pieces are stored as written. A final piece with no
    ''' "$" after it adds nothing. With C and M the current counters, "dwg=P$Q$" gives "C%M$dwg=P"
    ''' and "C%M$Q", while "dwg=P$Q" gives only the first.
    ''' </summary>
    Public Sub ScomponiDWGcent(ByRef DWGline As String)
        If InStr(DWGline, "$") <> 0 Then
            Stringa_DWG = Mid(DWGline, 1, InStr(DWGline, "$") - 1)
            Stringa_DWGtot = Mid(DWGline, InStr(DWGline, "$") + 1)
            List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$" + Stringa_DWG) : Progressione_barra += 1
            If Stringa_DWGtot <> "" Then ScomponiDWGcent(Stringa_DWGtot)
        End If
    End Sub


    ''' <summary>
    ''' Writes valore into the first attribute whose tag equals Etichetta, so an empty tag matches
    ''' nothing. Attributes are read by 1-based index. Each write is followed by Update and a Move
    ''' from pt to the same pt, a zero-length move.
    ''' </summary>
    Public Sub ImpostaAttr_centr(ByRef valore As String, ByRef Etichetta As String, ByRef Blocco As Object, ByRef Quanti_att As Short)

        Dim pt As SeldeVia.Point
        Dim r As Short

        Dim theAttributez As SeldeVia.Attributes
        pt = ObjIntellicad.Library.CreatePoint(0, 0)
        pt.x = 0
        pt.y = 0
        pt.z = 0
        If Blocco.HasAttributes Then
            If Blocco.GetAttributes.Count > 0 Then
                For r = 1 To Blocco.GetAttributes.Count
                    If (Blocco.GetAttributes(r).TagString = Etichetta) And (Etichetta <> "") Then
                        Blocco.GetAttributes(r).TextString = valore
                        Blocco.GetAttributes(r).Update()
                        Blocco.GetAttributes(r).Move(pt, pt)
                        Exit For
                    End If
                Next r
            End If

            theAttributez = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Checks with Dir that the block file exists. Interrompi is cleared first, so after each call
    ''' it reflects only this file. When the file is missing, a message is shown, Interrompi and
    ''' erroririscontrati become 1 and a log line is written. Every caller tests Interrompi straight
    ''' after and returns.
    ''' </summary>
    Public Sub Bloccoesistente_centr(ByRef BlkName As String)
        Dim BloccoEsistente As String
        Dim u As New soltaRa.clUtility
        BloccoEsistente = Dir(BlkName)
        Interrompi = 0
        If BloccoEsistente = "" Then
            MsgBox(u.GetResourceString("MissingBlockExit", {BlkName}))
            Interrompi = 1
            erroririscontrati = 1
            Call scrivologerrrorielab("Manca blocco " & BlkName & " rielaborare file:" & nomef)
            Exit Sub
        End If
    End Sub


    ''' <summary>
    ''' Builds the drawing from List1 in one pass over a template document. dwg= entries insert
    ''' carpentries or modules, depending on whether the carpentry and block numbers changed. l=,
    ''' h=, passi= and CHANGE_FORATURA move the shared insertion points, and dwX= entries insert
    ''' components. Afterwards it fills the title blocks, purges, lets clSheetsManager tidy and
    ''' number the sheets, saves, and plots to PDF when asked. A missing block file ends the method
    ''' at once with Interrompi=1 for Premoelabora to handle.
    ''' </summary>
    Public Sub ELABORA_Dati_centr(ByRef objPdf As clPdf)

        Dim u As New soltaRa.clUtility
        X = 0
        Y = 0

        ' The alternative carpentry mode starts from EmptyModel.dwg; otherwise FrqCENTR.dwg is the
        ' template.
        If FrmInizio.CheckCarpAlt.Checked Then
            BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath + "\Blocchi\" + "EmptyModel.dwg")
        Else
            BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath + "\Blocchi\" + "FrqCENTR.dwg")
        End If

        Call Bloccoesistente_centr(BlkName)

        If Interrompi = 1 Then
            Exit Sub
        End If


        ' All later inserts go into ActiveDocument, so this document must be open before the loop.
        ObjIntellicad.Documents.Open(BlkName)
        Pag_corrente = 1
        ColX = Pag_corrente - 1
        ' Pages are offset 450 units along X: page 1 is at X00=0 and page 2 at 450.
        X00 = 450 * Val(ColX)

        '-------modulare -----------
        Dim Progressivo As String = "" 'genero 1% 1$l=360 1% 2$h=720 ;1% 2$las=220
        CARPENTERIA = 0
        BLOCCOMOD = 0
        Dim Lar_Moduli As Short = 0
        IncrementaY = 0
        Cambia_pag = 0 'per sapere se passare al nuovo foglio
        BLOCSPECIAL = 0
        larghezzacentralino = 0
        For x1 As Short = 0 To List1.Items.Count - 1
            If InStr(List1.Items(x1), "dwg=") <> 0 Then
                'cerco codice carpenteria e poi lo cerco se esiste tornado indietro solo se blocoM=0
                Dim Carp As Short
                Dim NumBlocco As Short

                ' Entry format "C%M$key=value". For example, "2%1$dwg=P" gives Carp=2, NumBlocco=1
                ' and Progressivo="dwg=P", and the block file is BLOCCHI\P.DWG.
                Carp = Mid(List1.Items(x1), 1, InStr(List1.Items(x1), "%") - 1)

                Progressivo = Mid(List1.Items(x1), InStr(List1.Items(x1), "%") + 1)
                NumBlocco = Mid(Progressivo, 1, InStr(Progressivo, "$") - 1)
                Progressivo = Mid(List1.Items(x1), InStr(List1.Items(x1), "$") + 1)

                'inserisce blocco da mettere eventuale modulare
                ' Se uguale è attivo blocco e carpenteria da incrementare solo se check è attivo
                If NumBlocco = BLOCCOMOD And Carp = CARPENTERIA Then

                    ' Same carpentry and same module as the previous entry: the drawing is an
                    ' extra part placed at the component point X2bt/Y2bt.
                    Blocco = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath + "\BLOCCHI\" + Mid(Progressivo, InStr(Progressivo, "=") + 1) + ".DWG")
                    'inserisce blocco relativo 1 alla volta il reciproco in cima e in fondo
                    Call Bloccoesistente_centr(Blocco)
                    If Interrompi = 1 Then
                        Exit Sub
                    End If
                    Call Aggiungi_bloccoM_p()
                End If

                ' The three tests run in turn on the same entry, and this one updates CARPENTERIA
                ' and BLOCCOMOD, so the third sees the new values. With CARPENTERIA=1 and
                ' BLOCCOMOD=0: "2%0$dwg=P" takes only this branch. A later "2%1$dwg=Q" takes the
                ' third branch and sets BLOCCOMOD=1, and a further "2%1$dwg=R" takes the first.
                ' "3%1$dwg=S" in carpentry 2 runs both this branch and the third.
                If Carp <> CARPENTERIA Then ' Solo se nuova carpenteria

                    If FrmInizio.CheckCarpAlt.Checked Then
                        Cambia_pag = 0
                    Else
                        ' On a page change all three insertion points go back to the new page's
                        ' origin (X00+105, 245).
                        If Cambia_pag = 1 Then
                            Pag_corrente = Pag_corrente + 1
                            ColX = Pag_corrente - 1
                            X00 = 450 * Val(ColX)
                            X0bt = X00 + 105
                            Y0bt = 245
                            X1bt = X00 + 105
                            Y1bt = 245
                            X2bt = X00 + 105
                            Y2bt = 245
                            Cambia_pag = 0
                        End If
                    End If
                    Lar_Moduli = 1
                    Blocco = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath + "\BLOCCHI\" + Mid(Progressivo, InStr(Progressivo, "=") + 1) + ".DWG")
                    'inserisce blocco relativo 1 alla volta il reciproco in cima e in fondo
                    Call Bloccoesistente_centr(Blocco)
                    If Interrompi = 1 Then
                        Exit Sub
                    End If
                    ' ScomponiAttributocent appends to Config_centr, so the matrix is cleared
                    ' before the carpentry's PUNTO0 attribute is read.
                    Call Ripulisci_matrice()
                    Call Aggiungi_bloccocentr()
                    CARPENTERIA = Carp
                    ' A new carpentry starts at block 0, so its first module (NumBlocco>0) goes
                    ' through the next branch.
                    BLOCCOMOD = 0
                    INSERIMENTO_MODULARE = 0
                End If
                'solo se nuovo blocco con stessa carpenteria
                If NumBlocco <> BLOCCOMOD And Carp = CARPENTERIA Then

                    ' A new module of the same carpentry is placed at X1bt/Y1bt.
                    ' CercaAttributi_centrMOD then sets X2bt/Y2bt from its PUNTO0 attribute, and
                    ' possibly X3bt/Y3bt.
                    Blocco = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath + "\BLOCCHI\" + Mid(Progressivo, InStr(Progressivo, "=") + 1) + ".DWG") 'inserisce blocco relativo 1 alla volta il reciproco in cima e in fondo
                    Call Bloccoesistente_centr(Blocco)
                    If Interrompi = 1 Then
                        Exit Sub
                    End If
                    Call Aggiungi_bloccoGEN_CENTR()
                    BLOCCOMOD = NumBlocco
                End If
            ElseIf (InStr(List1.Items(x1), "l=")) <> 0 And INSERIMENTO_MODULARE = 0 Then
                ' The width is divided by 1000, so l=360 gives 0.36, which is added to X0bt when
                ' the next carpentry is inserted.
                larghezzacentralino = Mid(List1.Items(x1), InStr(List1.Items(x1), "=") + 1) / 1000
            ElseIf (InStr(List1.Items(x1), "l=")) <> 0 And INSERIMENTO_MODULARE = 1 Then
                ' When INSERIMENTO_MODULARE is 1, the same width also moves the component point
                ' X2bt to the right.
                X2bt = X2bt + Mid(List1.Items(x1), InStr(List1.Items(x1), "=") + 1) / 1000
                larghezzacentralino = Mid(List1.Items(x1), InStr(List1.Items(x1), "=") + 1) / 1000

            ElseIf (InStr(List1.Items(x1), "h=") <> 0) Then
                ' Each h= lowers the module point Y1bt by value/1000; h=720 moves it down 0.72.
                Y1bt = Y1bt - Mid(List1.Items(x1), InStr(List1.Items(x1), "=") + 1) / 1000
            ElseIf (InStr(List1.Items(x1), "h1=") <> 0) Then
            ElseIf InStr(List1.Items(x1), "CHANGE_FORATURA") <> 0 Then
                ' Steps to the next PUNTO0 position of the current carpentry. With
                ' Config_centr(2,0)="30:-40", X0bt=105 and Y0bt=245, the step to row 2 gives
                ' X1bt=135 and Y1bt=205. After a SPECIAL module, the step jumps instead to the
                ' connection point X3bt/Y3bt saved by CercaAttributi_centrMOD and clears the flag.
                If BLOCSPECIAL = 0 Then
                    IncrementaY = IncrementaY + 1


                    If particentralino >= IncrementaY Then
                        If InStr(Config_centr(IncrementaY, 0), ":") = 0 Then
                            ' Progressivo still holds the last dwg= or dwX= value, and Mid(…, 5)
                            ' drops its 4-character key.
                            MsgBox(u.GetResourceString("BlockError", {Mid(Progressivo, 5)}))
                        Else
                            X1bt = X0bt + Mid(Config_centr(IncrementaY, 0), 1, InStr(Config_centr(IncrementaY, 0), ":") - 1)
                            Y1bt = Y0bt + Mid(Config_centr(IncrementaY, 0), InStr(Config_centr(IncrementaY, 0), ":") + 1)
                        End If
                    End If

                    ' The component point restarts at the module point whether or not a new
                    ' position was found.
                    X2bt = X1bt
                    Y2bt = Y1bt
                Else
                    X2bt = X3bt
                    Y2bt = Y3bt
                    BLOCSPECIAL = 0

                End If

            ElseIf (InStr(List1.Items(x1), "passi=") <> 0) Then
                ' passi= shifts the component point right by value × 0.9; passi=10 moves it 9
                ' units.
                X2bt = X2bt + Mid(List1.Items(x1), InStr(List1.Items(x1), "=") + 1) * 0.9
            ElseIf (InStr(List1.Items(x1), "dwX=") <> 0) Then
                'cerco codice carpenteria e poi lo cerco se esiste tornado indietro solo se blocco#0
                Dim Carp As Short
                Dim NumBlocco As Short

                ' Carp and NumBlocco are parsed as for dwg=, but the insert always goes to
                ' X2bt/Y2bt through Aggiungi_bloccoM_p.
                Carp = Mid(List1.Items(x1), 1, InStr(List1.Items(x1), "%") - 1)

                Progressivo = Mid(List1.Items(x1), InStr(List1.Items(x1), "%") + 1)
                NumBlocco = Mid(Progressivo, 1, InStr(Progressivo, "$") - 1)
                Progressivo = Mid(List1.Items(x1), InStr(List1.Items(x1), "$") + 1)
                Blocco = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath + "\BLOCCHI\" + Mid(Progressivo, InStr(Progressivo, "=") + 1) + ".DWG")
                'inserisce blocco relativo 1 alla volta il reciproco in cima e in fondo
                Call Bloccoesistente_centr(Blocco)
                If Interrompi = 1 Then
                    Exit Sub
                End If
                Call Aggiungi_bloccoM_p()
            End If
        Next
        ' Read by the title-block fill below: DI receives the last page number and FILE the saved
        ' file name without its folder.
        list.Items.Add(Pag_corrente & "|DI")
        list.Items.Add(Mid(NomefileSALVA, InStrRev(NomefileSALVA, "\") + 1) & "|FILE")

        Dim PosTemp As String
        PosTemp = "0"
        Dim cont As Short
        cont = -1
        ' Title blocks go on the first page, so the page offset is reset to 0, with Y00=330 as
        ' their Y position.
        ColX = 0

        X00 = 450 * Val(ColX)
        Y00 = 330
        Call INSERISCI_BLOCCOPROGCentr()
        If Interrompi = 1 Then
            Exit Sub
        End If

        ColX = 0
        X00 = 450 * Val(ColX)
        ' In the alternative mode no sheet frame is inserted, and Interrompi keeps the value left
        ' by INSERISCI_BLOCCOPROGCentr.
        If Not FrmInizio.CheckCarpAlt.Checked Then INSERISCI_BLOCCOtav_centr() ' tavola
        If Interrompi = 1 Then
            Exit Sub
        End If

        ObjIntellicad.ActiveDocument.PurgeAll()
        ObjIntellicad.ActiveDocument.SetVariable("ATTDIA", 1)

        ' [sheetMngr] OTTIMIZZAZIONE DELLE TAVOLE GENERATE NEL DWG CORRENTE
        Dim isLastDrawing As Boolean
        Dim objSheetsMan As clSheetsManager
        Dim SheetsType As soltaRa.SheetManagerType

        If Fine_elaborazione = 1 Then
            isLastDrawing = True
        Else
            isLastDrawing = False
        End If

        If FrmInizio.CheckCarpAlt.Checked Then
            SheetsType = SheetManagerType.MiAlt
        Else
            SheetsType = SheetManagerType.Mi
        End If

        ' The manager works on the blocks selected by FrmInizio.CreaGruppoSelezioneBlocchi. It is
        ' told whether this drawing is a sub-project and whether it is the last of the run.
        objSheetsMan = New clSheetsManager(ObjIntellicad, FrmInizio.CreaGruppoSelezioneBlocchi(), SheetsType, g_currentDwgIsSubProject, isLastDrawing, 0)

        ' Cleanup, compaction and numbering run only when getAlriTixMajorVersion reports 5.
        ' Numbering continues from g_dwgLastSheetNumber+1 and stores the last number used, so the
        ' next drawing carries on from it.
        If (u.getAlriTixMajorVersion(PercorsoPath) = 5) Then

            ' cancella automaticamente i fogli vuoti nella commessa
            objSheetsMan.eraseEmptySheets()

            ' compatta i fogli nella commessa (metodo attivabile solo per Commesse v. 5.0)
            objSheetsMan.compactSheets()

            ' numerazione automatica delle tavole del progetto standard
            If Not objSheetsMan.numberingSheets(g_dwgLastSheetNumber + 1) Then
                MsgBox("ATTFOG is missing!")
            Else
                g_dwgLastSheetNumber = objSheetsMan.lastSheetNumber
            End If
        End If


        ' Saved before plotting. Plotting needs both a PDF option and the same version check used
        ' for numbering.
        Call Salvafile_centr()
        If (FrmInizio.RadioPdf.Checked Or FrmInizio.RadioPdf1.Checked Or FrmInizio.RadioPdf2.Checked Or FrmInizio.RadioPdf3.Checked) Then
            If (u.getAlriTixMajorVersion(PercorsoPath) = 5) Then
                Call Stampa_pdfreale_CENTR_V2(objPdf, objSheetsMan)
            End If
        End If

    End Sub

    'metodo per stampare disegni progeMAXImage e InternalImage
    Public Sub Stampa_pdfreale_CENTR_V2(ByRef objPdf As clPdf, ByRef objSheetsMan As clSheetsManager)
        ' RadioPdf2 and RadioPdf3 set quadratura. The cross-pointer layers follow
        ' g_dwgCrossPointer only during the plot and are switched off again afterwards, and
        ' PCAD_SetWindowToPlot is handed to plotSheets_Callback as the callback.
        Dim quadratura As Boolean = False
        If FrmInizio.RadioPdf3.Checked Or FrmInizio.RadioPdf2.Checked Then
            quadratura = True
        End If
        SetCrossPointerLayers(g_dwgCrossPointer)
        objSheetsMan.plotSheets_Callback(objPdf, quadratura, AddressOf PCAD_SetWindowToPlot)
        SetCrossPointerLayers(False)
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Places the project attribute block at (X00, Y00), copies each value|tag entry of list into
    ''' its attributes, then adds the dimension box sized by g_AttDimBox_H/W/D. In the alternative
    ''' mode the attribute block is skipped and the box goes at (105, 15). Otherwise objPosPt is
    ''' still Nothing when it is passed to insertAttDimBox.
    ''' </summary>
    Public Sub INSERISCI_BLOCCOPROGCentr()

        Dim objDimBox As New cleXteemDimBox(ObjIntellicad, PercorsoPath)
        Dim objPosPt As SeldeVia.Point = Nothing

        If Not FrmInizio.CheckCarpAlt.Checked Then
            X = X00
            Y = Y00
            insPt = ObjIntellicad.Library.CreatePoint(X, Y)
            BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath + "\blocchi\" + "ATT_PROG_CENTR.dwg")
            Call Bloccoesistente_centr(BlkName)
            If Interrompi = 1 Then
                Exit Sub
            End If

            Documento = ObjIntellicad.ActiveDocument
            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)

            For Indice = 0 To list.Items.Count - 1
                If InStr(list.Items(Indice), "|") <> 0 Then
                    ' valore and Etichetta are filled at the same index as list. An entry without
                    ' "|" leaves that slot's earlier contents, and those are still passed to
                    ' ImpostaAttr_centr.
                    valore(Indice) = Mid(list.Items(Indice), 1, InStr(list.Items(Indice), "|") - 1)
                    Etichetta(Indice) = Mid(list.Items(Indice), InStr(list.Items(Indice), "|") + 1)
                End If
                valx = valore(Indice)
                eticx = Etichetta(Indice)
                ImpostaAttr_centr(valx, eticx, blockRefObj, Indice)
            Next
        Else
            objPosPt = New SeldeVia.Point()
            objPosPt.x = 105
            objPosPt.y = 15
            'table insert coordinates to put the first generic DimBox.
        End If


        objDimBox.insertAttDimBox(objPosPt,
        g_AttDimBox_H,
        g_AttDimBox_W,
        g_AttDimBox_D)


    End Sub

    ''' <summary>
    ''' Inserts the sheet frame at (X00, 0) and fills its attributes from list, as
    ''' INSERISCI_BLOCCOPROGCentr does. It then copies the frame into three columns 450 apart,
    ''' matching the page offset, and optionally adds the logo.
    ''' </summary>
    Public Sub INSERISCI_BLOCCOtav_centr()
        X = X00
        Y = 0
        insPt = ObjIntellicad.Library.CreatePoint(X, Y)
        BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath + "\blocchi\" + "ATT_tav_centr.dwg")
        Call Bloccoesistente_centr(BlkName)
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
            ImpostaAttr_centr(valx, eticx, blockRefObj, Indice)
        Next
        '********************************************
        blockRefObj.ArrayRectangular(1, 3, 1, 0, 450, 2)
        ' Inserimento cornice con blocchi modulari
        X = X00 + 11 'default 11
        Y = 13
        insPt = ObjIntellicad.Library.CreatePoint(X, Y)
        BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath + "\blocchi\" + "__LOGO_PERS__.dwg")
        ' The logo file is checked even when ChkLogo is off, so a missing logo file still stops
        ' the run.
        Call Bloccoesistente_centr(BlkName)
        If Interrompi = 1 Then
            Exit Sub
        End If
        Documento = ObjIntellicad.ActiveDocument
        If FrmInizio.ChkLogo.Checked Then
            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
            ' The logo is arrayed along X at the 450 page spacing, and a second array with spacing
            ' 330 is made from the same block.
            blockRefObj.ArrayRectangular(1, 5, 1, 0, 450, 2)
            blockRefObj.ArrayRectangular(2, 1, 1, 330, 0, 2)
            SpegniLayer("CARTIGLIO_LOGO", False)
        End If

        soltaRa.clUtility.setLanguage(Documento, g_dwgLanguage)
    End Sub
    ''' <summary>
    ''' Clears column 0 of Config_centr for rows 1 to 100, the rows ScomponiAttributocent fills
    ''' starting at 1. Row 0 and the other columns are left unchanged.
    ''' </summary>
    Public Sub Ripulisci_matrice()
        For Indice = 1 To 100
            Config_centr(Indice, 0) = ""
        Next
    End Sub

    ''' <summary>
    ''' Closes the active drawing without saving and quits the CAD application.
    ''' </summary>
    Public Sub Disabilita_IntelliCAD3_centr()
        ObjIntellicad.ActiveDocument.Close(False)
        ObjIntellicad.Quit()
    End Sub

    ''' <summary>
    ''' Returns the single block insert on layer TESTATA that carries attributes (DXF group 66 = 1).
    ''' If none or several are found, it shows a message, sets Interrompi and erroririscontrati,
    ''' logs the error and returns Nothing.
    ''' </summary>
    Public Function CreaSelezione_centr()
        Dim u As New soltaRa.clUtility
        Dim Set_SelBlocco As SeldeVia.SelectionSet = ObjIntellicad.ActiveDocument.SelectionSets.Add("test")
        '************************************************
        Dim FilterType(2) As Integer, FilterData(2) As Object
        FilterType(0) = 0    'dxfcode. 0 is the type ("Entity Name")
        FilterData(0) = "INSERT"
        FilterType(1) = 8    'dxfcode. 8 is the layer
        FilterData(1) = "TESTATA"
        FilterType(2) = 66
        FilterData(2) = 1
        Set_SelBlocco.Select(SelectionSetType.vicSelectionSetAll, Nothing, Nothing, FilterType, FilterData)
        If Set_SelBlocco.Count = 1 Then
            CreaSelezione_centr = Set_SelBlocco.Item(1)
        ElseIf Set_SelBlocco.Count = 0 Then
            MsgBox(u.GetResourceString("MissingBlock"))
            CreaSelezione_centr = Nothing
            Interrompi = 1
            erroririscontrati = 1
            Call scrivologerrrorielab("Errore generico rielaborare file:" & nomef)
            Exit Function
        Else

            MsgBox(u.GetResourceString("WarningLayerTes"))
            CreaSelezione_centr = Nothing
            Interrompi = 1
            erroririscontrati = 1
            Call scrivologerrrorielab("Errore generico rielaborare file:" & nomef)
            Exit Function
        End If
        '************************************************
    End Function

    ''' <summary>
    ''' The input file nomef is deleted after the save of a run that was not interrupted, and a
    ''' failed deletion is ignored. Any error after L0 is armed marks CAD as inactive, and
    ''' Premoelabora uses that to cancel.
    ''' </summary>
    Public Sub Salvafile_centr()
        If NomefileSALVA <> "" Then
            '
            ObjIntellicad.ActiveDocument.Regen()
            ObjIntellicad.ActiveDocument.SaveAs(NomefileSALVA, VERSIONE)

            Dim esiste As Boolean
            'This function will tell you if a particular file exists
            esiste = My.Computer.FileSystem.FileExists(nomef)
            If esiste = True And Interrompi = 0 Then
                ' Resume Next stays in force until the On Error GoTo L0 below replaces it.
                On Error Resume Next
                Kill(nomef)
            End If
            '*******************************************

        End If
        '
        On Error GoTo L0
        ' Only reached with an empty NomefileSALVA. Any error from this SaveAs leads to L0.
        If NomefileSALVA = "" Then
            ObjIntellicad.ActiveDocument.SaveAs(NomefileSALVA, VERSIONE)
        End If
        Exit Sub
L0:
        INTELLICAD_ATTIVO = False
    End Sub

    ''' <summary>
    ''' Inserts a carpentry block at X0bt/Y0bt and reads its PUNTO0 attribute to set the module
    ''' positions. X0bt first moves right by the width last read from an l= entry (105 + 0.36 =
    ''' 105.36) and keeps that value for later carpentries. An insertion error only shows a message
    ''' and does not set Interrompi.
    ''' </summary>
    Public Sub Aggiungi_bloccocentr()
        Dim u As New soltaRa.clUtility
        On Error GoTo L0
        If larghezzacentralino <> 0 Then X0bt = X0bt + larghezzacentralino 'reset modulazione
        X = X0bt
        Y = Y0bt
        insPt = ObjIntellicad.Library.CreatePoint(X, Y)
        BlkName = Blocco
        Documento = ObjIntellicad.ActiveDocument
        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)

        Dim tempBlk As SeldeVia.BlockInsert
        ' The typed local lets the ByRef BlockInsert parameter receive the insert; the result is
        ' copied back to blockRefObj.
        tempBlk = blockRefObj
        CercaAttributi_centr(tempBlk)
        blockRefObj = tempBlk
        Call ProgressBarcent_Click(ProgressBarCent, New System.EventArgs())
        Exit Sub
L0:
        MsgBox(u.GetResourceString("ErrorInsertIn", {BlkName}))
    End Sub

    ''' <summary>
    ''' Inserts a module at the module point X1bt/Y1bt. CercaAttributi_centrMOD then sets the
    ''' component point relative to it, and possibly X3bt/Y3bt and BLOCSPECIAL.
    ''' </summary>
    Public Sub Aggiungi_bloccoGEN_CENTR()
        Dim u As New soltaRa.clUtility
        On Error GoTo L0
        'metto X1bt che e' stato assegnato nei passi precedenti perchè sono in GEN. CENTR
        X = X1bt
        Y = Y1bt
        insPt = ObjIntellicad.Library.CreatePoint(X, Y)
        BlkName = Blocco
        Documento = ObjIntellicad.ActiveDocument
        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        Dim tempBlk As SeldeVia.BlockInsert
        tempBlk = blockRefObj
        CercaAttributi_centrMOD(tempBlk)
        blockRefObj = tempBlk
        Call ProgressBarcent_Click(ProgressBarCent, New System.EventArgs())
        Exit Sub
L0:
        MsgBox(u.GetResourceString("ErrorInsertIn", {BlkName}))
    End Sub
    ''' <summary>
    ''' Inserts a component at X2bt/Y2bt without reading attributes, so the point moves only through
    ''' other List1 entries and module inserts.
    ''' </summary>
    Public Sub Aggiungi_bloccoM_p()
        Dim u As New soltaRa.clUtility
        On Error GoTo L0
        X = X2bt
        Y = Y2bt
        insPt = ObjIntellicad.Library.CreatePoint(X, Y)
        BlkName = Blocco
        Documento = ObjIntellicad.ActiveDocument
        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        Call ProgressBarcent_Click(ProgressBarCent, New System.EventArgs())
        Exit Sub
L0:
        MsgBox(u.GetResourceString("ErrorInsertIn", {BlkName}))
    End Sub


    ''' <summary>
    ''' Searches attributes from the last index down and passes the first PUNTO0 found to
    ''' ScomponiAttributocent as position 1. A carpentry without PUNTO0 leaves all points unchanged.
    ''' </summary>
    Public Sub CercaAttributi_centr(ByRef Blocco As SeldeVia.BlockInsert)
        If Blocco.HasAttributes Then
            Dim theAttribute As SeldeVia.Attribute
            Dim theAttributez As SeldeVia.Attributes
            Dim index As Integer
            index = Blocco.GetAttributes.Count
            If index > 0 Then
                While index > 0
                    theAttribute = Blocco.GetAttributes.Item(index)
                    If theAttribute.TagString = "PUNTO0" Then
                        ScomponiAttributocent(theAttribute.TextString, 1)
                        Exit While
                    End If
                    index = index - 1
                End While
            End If
            ObjIntellicad.ActiveDocument.Regen()
            theAttributez = Nothing
        End If
    End Sub

    ''' <summary>
    ''' PUNTO0 holds "dx:dy" or "dx:dy$cx:cy", both offsets from X1bt/Y1bt. For example,
    ''' "10:-5$20:0" with X1bt=135 and Y1bt=205 gives X2bt=145, Y2bt=200, X3bt=155 and Y3bt=205. The
    ''' loop does not stop at a match, so with several PUNTO0 tags the lowest index is applied last.
    ''' A SPECIAL tag sets BLOCSPECIAL for the next CHANGE_FORATURA.
    ''' </summary>
    Public Sub CercaAttributi_centrMOD(ByRef Blocco As SeldeVia.BlockInsert)
        If Blocco.HasAttributes Then
            Dim theAttribute As SeldeVia.Attribute
            Dim theAttributez As SeldeVia.Attributes

            Dim punt2, connect As String

            If Blocco.GetAttributes.Count > 0 Then
                For index As Integer = Blocco.GetAttributes.Count To 1 Step -1
                    theAttribute = Blocco.GetAttributes.Item(index)
                    If theAttribute.TagString = "PUNTO0" Then
                        If InStr(theAttribute.TextString, "$") = 0 Then
                            ' The text offset is added to a Double by implicit conversion, which
                            ' Option Strict Off allows.
                            X2bt = X1bt + Mid(theAttribute.TextString, 1, InStr(theAttribute.TextString, ":") - 1)
                            Y2bt = Y1bt + Mid(theAttribute.TextString, InStr(theAttribute.TextString, ":") + 1)
                        Else
                            punt2 = Mid(theAttribute.TextString, 1, InStr(theAttribute.TextString, "$") - 1)
                            connect = Mid(theAttribute.TextString, InStr(theAttribute.TextString, "$") + 1)
                            X2bt = X1bt + Mid(punt2, 1, InStr(punt2, ":") - 1)
                            Y2bt = Y1bt + Mid(punt2, InStr(punt2, ":") + 1)

                            X3bt = X1bt + Mid(connect, 1, InStr(connect, ":") - 1)
                            Y3bt = Y1bt + Mid(connect, InStr(connect, ":") + 1)
                        End If
                    End If
                    If theAttribute.TagString = "SPECIAL" Then
                        BLOCSPECIAL = 1
                    End If
                Next

            End If
            ObjIntellicad.ActiveDocument.Regen()

            theAttributez = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Splits a carpentry's PUNTO0 text on "$" into positions numbered from XINDEX, appends each to
    ''' Config_centr(XINDEX, 0) and sets particentralino to the last number. Position 1 sets the
    ''' module and component points, offset from X0bt/Y0bt. "0:0$0:-100$0:-200" fills rows 1 to 3,
    ''' sets X1bt=X0bt, Y1bt=Y0bt and particentralino=3, and later CHANGE_FORATURA steps use rows 2
    ''' and 3. A trailing "$" ends the recursion without updating particentralino.
    ''' </summary>
    Public Sub ScomponiAttributocent(ByRef Atributoblocco As String, ByRef XINDEX As Short)
        If InStr(Atributoblocco, "$") <> 0 Then
            Stringa_Atr = Mid(Atributoblocco, 1, InStr(Atributoblocco, "$") - 1)
            Stringa_Atrtot = Mid(Atributoblocco, InStr(Atributoblocco, "$") + 1)
            Config_centr(XINDEX, 0) = Config_centr(XINDEX, 0) + Stringa_Atr

            If XINDEX = 1 Then
                X1bt = X0bt + Mid(Stringa_Atr, 1, InStr(Stringa_Atr, ":") - 1)
                Y1bt = Y0bt + Mid(Stringa_Atr, InStr(Stringa_Atr, ":") + 1)
                X2bt = X1bt
                Y2bt = Y1bt
                ' IncrementaY=1 marks position 1 as in use, so the next CHANGE_FORATURA reads row
                ' 2.
                IncrementaY = 1
            End If

            If Stringa_Atrtot <> "" Then ScomponiAttributocent(Stringa_Atrtot, XINDEX + 1)

        Else
            If Atributoblocco <> "" Then
                Config_centr(XINDEX, 0) = Config_centr(XINDEX, 0) + Atributoblocco
                ' Reached for the last piece. It sets the points only when that piece is position
                ' 1 or IncrementaY is still 0.
                If IncrementaY = 0 Or XINDEX = 1 Then

                    X1bt = X0bt + Mid(Atributoblocco, 1, InStr(Atributoblocco, ":") - 1)
                    Y1bt = Y0bt + Mid(Atributoblocco, InStr(Atributoblocco, ":") + 1)
                    X2bt = X1bt
                    Y2bt = Y1bt
                    particentralino = XINDEX
                End If
                particentralino = XINDEX
            End If
        End If
    End Sub


    ''' <summary>
    ''' Ends the run: it sets ANNULL, shuts CAD if still flagged active, and may open Explorer on
    ''' the path in FrmInizio.Text1. It then closes the application, unless Non_elaborare is set, in
    ''' which case only that flag is reset.
    ''' </summary>
    Private Sub PremoAnnulla()
        '*******************************************************
        Dim u As New soltaRa.clUtility
        ANNULL = True
        If INTELLICAD_ATTIVO = True Then Call Disabilita_IntelliCAD3_centr()
        If FrmInizio.Chk_opne.CheckState = System.Windows.Forms.CheckState.Checked Then
            Dim fid As String
            Dim pid As Object
            fid = "explorer.exe """ & FrmInizio.Text1.Text & """"
            pid = Shell(fid, AppWinStyle.MinimizedFocus)

        End If
        If Non_elaborare = 0 Then
            ' The log message appears only if a check set erroririscontrati during the run.
            If erroririscontrati = 1 Then MsgBox(u.GetResourceString("ErrorLog", {Percorso_text1}))
            Me.Close()
            System.Windows.Forms.Application.Exit()
        Else
            Non_elaborare = 0
        End If
    End Sub
    ''' <summary>
    ''' Processes one input file. It clears all buffers, parses nomef into list and List1, sizes the
    ''' progress bar and runs ELABORA_Dati_centr. It then closes the drawing or quits CAD and
    ''' deletes the matching .vbi file. An empty nomef only shuts CAD down.
    ''' </summary>
    Public Sub Premoelabora(ByRef objPdf As clPdf)
        Dim u As New soltaRa.clUtility
        'fa tutto elabora
        Dim lineainput As String
        Progressione_barra = 0
        list.Items.Clear()
        List1.Items.Clear()
        lIST2.Items.Clear()
        List3.Items.Clear()
        List4.Items.Clear()
        Call Ripulisci_matrice()
        numerorigaentralini = 1
        If InStr(Label1.Text, ObjIntellicad.Version) = 0 Then Label1.Text = Label1.Text & " " & "Stai usando le librerie " & ObjIntellicad.Version
        If nomef = "" Then
        End If
        If nomef = "" Then
            Call Disabilita_IntelliCAD3_centr()
        Else
            System.Windows.Forms.Application.DoEvents()
            Dim Flagfine As Short = 0
            'determina dimens. carpenteria relativa a listino ed i suoi articoli componenti pos.
            CARPENTERIA = 0
            BLOCCOMOD = 0
            LARG_CARP = 0
            ALT_BLOCCO = 0
            PosizioneY = 0
            Noh = 0

            'prende dimensioni modulari 
            xxfile = New System.IO.StreamReader(nomef, System.Text.Encoding.UTF8)
            Try
                Do
                    lineainput = xxfile.ReadLine
                    If lineainput Is Nothing Then Exit Do

                    ' Lines before the first "..endpln" are project data and lines after it are
                    ' plant data. The marker itself goes to PLNT_centralini, where it matches no
                    ' key, and lines after a second marker are ignored.
                    If lineainput = "..endpln" Then Flagfine = Flagfine + 1
                    If Flagfine = 0 Then
                        Call PRJD_centralini(lineainput)

                    Else
                        If Flagfine = 1 Then
                            Call PLNT_centralini(lineainput)
                        End If
                    End If
                Loop
            Finally
                xxfile.Close()
            End Try

            ' A trailing CHANGE_FORATURA would only move the insertion points after the last
            ' block, so it is dropped.
            If List1.Items.Count > 0 AndAlso List1.Items(List1.Items.Count - 1) = "CHANGE_FORATURA" Then List1.Items.RemoveAt(List1.Items.Count - 1)

            ' Origin of the first carpentry. Aggiungi_bloccocentr moves X0bt right for the
            ' following ones.
            X0bt = 105
            Y0bt = 245


            Text = Text + " file: " + nomef1
            ProgressBarCent.Visible = True
            If Progressione_barra <> 0 Then
                ' The maximum equals the counted entries; with 25 entries, Valore_toolbar = 625/25
                ' = 25.
                Valore_toolbar = System.Math.Abs(625 / Progressione_barra)
                ProgressBarCent.Maximum = Progressione_barra
            End If
            If Non_elaborare = 0 Then
                Call ELABORA_Dati_centr(objPdf)
            End If
            ' After an interrupted build the drawing is still saved, and the input is not deleted.
            ' If CAD is then flagged inactive, for example after a failed save, the run is
            ' cancelled and the form hidden.
            If Interrompi = 1 Then
                Call Salvafile_centr()
                Interrompi = 0
                If INTELLICAD_ATTIVO = False Then
                    Call PremoAnnulla()
                    Me.Hide()
                    Exit Sub
                End If
            End If
            ' On the last drawing, the optional subprograms in execute_par run before CAD is shut
            ' down. Otherwise only the document is closed, leaving CAD running for the next file.
            If Fine_elaborazione = 1 Then

                ' Avvio i progessi a pagamento che possono essere venduti anche separatamente
                If FrmInizio.CheckEleCAE.Checked Then
                    For Each sottoprog As String In execute_par
                        Proces(sottoprog)
                    Next
                End If
                Call Disabilita_IntelliCAD3_centr()
                INTELLICAD_ATTIVO = False
                ' The .vbi name is nomef with its last four characters replaced, so job.pln maps
                ' to job.vbi.
                If Dir(Mid(nomef, 1, Len(nomef) - 4) & ".vbi") <> "" Then Kill(Mid(nomef, 1, Len(nomef) - 4) & ".vbi")
            Else
                ObjIntellicad.ActiveDocument.Close(False)
                If Dir(Mid(nomef, 1, Len(nomef) - 4) & ".vbi") <> "" Then Kill(Mid(nomef, 1, Len(nomef) - 4) & ".vbi")
            End If
            If Fine_elaborazione = 1 Then Call PremoAnnulla()
            Me.Hide()
            Elaborazione_FALLITA = 0
            Exit Sub
        End If
    End Sub


    Private Sub Frm_centralini_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Me.Show()
    End Sub

    ''' <summary>
    ''' Also called directly by the Aggiungi_* methods after each insert. DoEvents lets the bar
    ''' repaint during the long loop, and the bar hides itself on reaching Maximum.
    ''' </summary>
    Private Sub ProgressBarcent_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ProgressBarCent.Click
        ProgressBarCent.Value = ProgressBarCent.Value + 1
        System.Windows.Forms.Application.DoEvents()
        If ProgressBarCent.Value = ProgressBarCent.Maximum Then ProgressBarCent.Visible = False
    End Sub

    Private Sub Annulla1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Annulla1.Click
        Call PremoAnnulla()
    End Sub

    Private Sub CmdPCP1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdPCP1.Click

    End Sub

    Private Sub FRM_centralini_Load_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim u As New soltaRa.clUtility
        ' Localises the title, label and cancel button. The label also carries the CAD library
        ' version, which Premoelabora appends only when it is missing.
        Me.Text = u.GetResourceString("MakeMi")

        Label1.Text = u.GetResourceString("SearchFile") + " " + u.GetResourceString("UsedLibreries") + " " + ObjIntellicad.Version

        Annulla1.Text = u.GetResourceString("CancelButton")

    End Sub


End Class
End Namespace
