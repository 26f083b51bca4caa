' Translates a block-structured text description, fed one line per call to ECOL, into entries of
' the form value|TAG appended to lIST2, with a few short-circuit entries also going to List1.
' Lines are either KEY=value attributes or opening and closing markers (.ECOM, .ECOL, .END ...),
' and every check is a case-insensitive substring test, so one line can trigger several branches.
' Values that belong to a whole block, such as designations, cable counts and sections, TENS, CORR
' and accessories, are held in form fields and written only when the matching .END marker arrives,
' then cleared. Lines must therefore arrive in file order, with a block's attributes before its
' closing marker and MARCATURA= before the attributes stored under its index. Option Compare Text
' also makes plain = and <> string comparisons in this file case-insensitive.
Option Compare Text

Namespace CALVELIX
Partial Friend Class frm_unifilare_bt
    Inherits Form

    ''' <summary>
    ''' Runs every check in sequence against the single line and never returns early. The
    ''' closing-marker flushes at the top use state built by earlier calls, and the captures at the
    ''' bottom prepare state for later calls.
    ''' </summary>
    Sub ECOL(ByRef LineaInput As String)
        ' Used only to fetch localized message texts in the missing-value and error paths.
        Dim c As New soltaRa.clUtility

        ' Any runtime error, such as an index outside the bounds of SIGDistribuzione or
        ' SIG40-SIG60, jumps to L0. The remaining checks for this line are skipped, but entries
        ' already added for it stay in the lists.
        On Error GoTo L0

        ' Flags that a CONG block has just closed, so the next .END ECOL skips inserting the
        ' POT_ATTIVA entry.
        If InStr(UCase(LineaInput), ".END ECOM CONG", CompareMethod.Text) <> 0 Then BloccoCONG = 1

        If InStr(LineaInput, ".END ECOL", CompareMethod.Text) <> 0 Then
            ' Val turns an empty or non-numeric UTE_POT into 0, so the POT_ATTIVA insert happens
            ' unless a UTE_POTENZA= line has set it to 1. BloccoCONG is reset only along this zero
            ' path.
            If Val(UTE_POT) = 0 Then
                If BloccoCONG = 0 Then
                    ' Inserting at Count - 4 puts the entry before the last four items; with 10
                    ' items it goes to index 6. With four or fewer items nothing is inserted.
                    If (lIST2.Items.Count - 4) > 0 Then
                        lIST2.Items.Insert(lIST2.Items.Count - 4, POT_ATTIVA & "|C_P")
                    End If
                Else
                    BloccoCONG = 0
                End If
            End If
        End If

        If InStr(LineaInput, ".END ECOM I", CompareMethod.Text) <> 0 Or
            InStr(UCase(LineaInput), ".END ECOM GEN", CompareMethod.Text) <> 0 Or
            InStr(UCase(LineaInput), ".END ECOM LINEA", CompareMethod.Text) <> 0 Or
            InStr(UCase(LineaInput), ".END ECOM TRAFO", CompareMethod.Text) <> 0 Or
            InStr(LineaInput, ".END ECOM C", CompareMethod.Text) <> 0 Or
            InStr(LineaInput, ".END ECOM FUS", CompareMethod.Text) <> 0 Or
            InStr(LineaInput, ".END ECOM ACL", CompareMethod.Text) <> 0 Or
            InStr(LineaInput, ".END ECOM MCL", CompareMethod.Text) <> 0 Or
            InStr(LineaInput, ".END ECOM MCP", CompareMethod.Text) <> 0 Then
            ' Keeps the designation from two characters after the first ']': "[A] Q1" gives InStr
            ' 3, so Mid starts at 5 and yields "Q1". Without a ']' InStr returns 0, Mid starts at
            ' 2 and only the first character is dropped. An empty SIG yields just the tag.
            lIST2.Items.Add(Mid(SIG, InStr(SIG, "]", CompareMethod.Text) + 2) & "|DESCRIZIONE1")
            lIST2.Items.Add(SIG2 & "|DESCRIZIONE2")
            lIST2.Items.Add(SIG3 & "|DESCRIZIONE3")
            ' Distribution already carries its |DISTR tag from a DISTRIBUZIONE= or SEZ_DISTR=
            ' line. When neither appeared in the block, it is empty and an empty entry is added.
            lIST2.Items.Add(Distribution)
            Distribution = ""
            ' MARCAT is only read and cleared in this method, and it is written only when not
            ' empty.
            If MARCAT <> "" Then lIST2.Items.Add(MARCAT)
            ' Markers that contain Collegamento keep SIG4-SIG6 and Distribution1 past the flush,
            ' and all other markers clear them. SIG-SIG3 are cleared in both cases.
            If InStr(LineaInput, "Collegamento", CompareMethod.Text) = 0 Then
                SIG4 = ""
                SIG5 = ""
                SIG6 = ""
                Distribution1 = ""
            End If
            SIG = ""
            SIG2 = ""
            SIG3 = ""
            MARCAT = ""
            ' Clearing INT_ELAB stops this block's pole text from being attached to the next
            ' block's INT_TAGLIA= or SEZ_TAGLIA= entry.
            INT_ELAB = ""
            ' Accessories held from INT_ACCESSORI/SEZ_ACCESSORI, INT_ESECUZIONE and INT_COMANDO
            ' are written after the descriptions, each only if set, and then cleared.
            If BloccoAccessorio <> "" Then
                lIST2.Items.Add(BloccoAccessorio & "|ACCESSORI")
                BloccoAccessorio = ""
            End If
            If BloccoAccessorio1 <> "" Then
                lIST2.Items.Add(BloccoAccessorio1 & "|ACCESSORI")
                BloccoAccessorio1 = ""
            End If
            If BloccoAccessorio2 <> "" Then
                lIST2.Items.Add(BloccoAccessorio2 & "|ACCESSORI")
                BloccoAccessorio2 = ""
            End If
        End If

        ' Handles the cable block close. The Li exclusion keeps .END ECOM LINEA out of this
        ' branch, because that marker also contains .END ECOM L; under the Text comparison, Li
        ' matches LI.
        If InStr(LineaInput, ".END ECOM L", CompareMethod.Text) <> 0 And InStr(LineaInput, ".END ECOM Li", CompareMethod.Text) = 0 Then
            Dim cav_NF As String = ""
            Dim cav_F As String
            Dim cav_PE As String
            Dim cav_N As String
            ' Each conductor group becomes count x section, so 3 and 95 give 3x95. When both parts
            ' are empty the result is just x and is blanked. When only one part is set, such as 3
            ' with no section, 3x is kept.
            cav_F = N_CAV_F & "x" & S_CAV_F
            If cav_F = "x" Then cav_F = ""
            cav_N = N_CAV_N & "x" & S_CAV_N
            If cav_N = "x" Then cav_N = ""
            cav_PE = N_CAV_P & "x" & S_CAV_P
            If cav_PE = "x" Then cav_PE = ""
            cav_NF = cav_F & " " & cav_N & " " & cav_PE
            ' All five entries are written in this order, empty ones included. The captured values
            ' are then cleared so the next cable block starts empty.
            lIST2.Items.Add(Trim(cav_F) & "|C_SL")
            lIST2.Items.Add(Trim(cav_N) & "|C_SN")
            lIST2.Items.Add(Trim(cav_PE) & "|C_SPE")
            lIST2.Items.Add(TENS & "|C_U")
            lIST2.Items.Add(CORR & "|C_IB")
            N_CAV_F = ""
            N_CAV_N = ""
            N_CAV_P = ""
            S_CAV_F = ""
            S_CAV_N = ""
            S_CAV_P = ""
            TENS = ""
            CORR = ""
        End If

        ' INT_CONTAT holds the pole text from INT_POLI=, and the CTA close discards it. The same
        ' line also passes the .END ECOM C flush above.
        If InStr(LineaInput, ".END ECOM CTA", CompareMethod.Text) <> 0 Then INT_CONTAT = ""

        ' Writes the values captured from COORD_APP= and AVVIATORE=. They are not cleared here, so
        ' a later AT block without its own such lines repeats the previous ones.
        If InStr(LineaInput, ".END ECOM AT", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(BLOCCOINVERTER)
            lIST2.Items.Add(INVERTER_AT)
            lIST2.Items.Add(INVERTER_NAME)
        End If

        ' The TESYS close adds a fixed type entry rather than a captured value.
        If InStr(LineaInput, ".END ECOM TESYS", CompareMethod.Text) <> 0 Then lIST2.Items.Add("TIPO=TESYS")

        'Verifica del livello a cui si trova la linea o componente

        If InStr(LineaInput, "LIVELLO=", CompareMethod.Text) <> 0 Then
            ' LIVELLO= lines are copied unchanged, key included.
            lIST2.Items.Add(LineaInput)
        End If
        'Verifica del progressivo delle marcature
        If InStr(LineaInput, "MARCATURA=", CompareMethod.Text) <> 0 Then
            ' Val reads the leading number of the value, so MARCATURA=12 gives 12 and a
            ' non-numeric value gives 0. ProgressivoMarcatura then indexes SIGDistribuzione and
            ' SIG40-SIG60 for the rest of the block. NumTrafo, here TR12|APP_N, waits for a
            ' TRA_POT_CC= line.
            ProgressivoMarcatura = Val(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1))
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|CIRC_NUM")
            NumTrafo = "TR" & Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|APP_N"
        End If
        'Inserimento chiave apertura dove non è prevista dal database
        If InStr(LineaInput, "ECOL", CompareMethod.Text) <> 0 And InStr(LineaInput, "END", CompareMethod.Text) = 0 And InStr(LineaInput, "=", CompareMethod.Text) = 0 Then
            lIST2.Items.Add(LineaInput)
        End If

        'Inserimento chiave di chiusura dove non è prevista dal database

        If InStr(LineaInput, ".END", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(LineaInput)
        End If

        ' Opening .ECOM lines are copied unchanged, so a block's entries follow its opening
        ' marker.
        If InStr(LineaInput, ".ECOM", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(LineaInput)
        End If
        'Verifica della fusione al componente
        If InStr(LineaInput, "FUSE_NOME=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|APP_TIPO")
        End If
        'Verifica del numero di poli della fusione al componente
        If InStr(LineaInput, "FUSE_POLI=", CompareMethod.Text) <> 0 Then
            Dim INT_POLI As String
            INT_POLI = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)


            ' Reduces the pole text to its first character plus P or P+N: 3+N gives 3P+N, 4 gives
            ' 4P, and an empty value gives just P.
            If InStr(INT_POLI, "+", CompareMethod.Text) <> 0 Then
                INT_POLI = Mid(INT_POLI, 1, 1) & "P+N"
            Else
                INT_POLI = Mid(INT_POLI, 1, 1) & "P"
            End If


            lIST2.Items.Add(INT_POLI & "|F_POLI")
        End If
        'Verifica della potenza di cortocircuito nominale Icu della fusione al componente
        If InStr(LineaInput, "FUSE_PDI=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|APP_ICU")
        End If
        If InStr(LineaInput, "FUSE_LINK_TYPE=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|F_BASE")
        End If
        If InStr(LineaInput, "FUSE_ACCESSORI=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|ACCESSORI")
        End If
        If InStr(LineaInput, "FUSE_IN=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|F_IN")
        End If

        ' Copied raw. CAN_TIPO= lines also contain TIPO=, so they are copied here and also written
        ' with |TIPO further down.
        If InStr(LineaInput, "TIPO=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(LineaInput)
        End If

        If InStr(LineaInput, "ALIMENTAZIONE=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|PROVA")
        End If
        'Verifica dell'apparecchio di interruzione o sezionamento
        If InStr(LineaInput, "INT_NOME=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|APP_TIPO")
        End If
        If InStr(LineaInput, "INT_POLI=", CompareMethod.Text) <> 0 Then
            ' Uses the same reduction as FUSE_POLI. The result is not written here but kept in
            ' INT_ELAB for INT_TAGLIA= and SEZ_TAGLIA= in the same block, and in INT_CONTAT.
            INT_ELAB = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
            If InStr(INT_ELAB, "+", CompareMethod.Text) <> 0 Then
                INT_ELAB = Mid(INT_ELAB, 1, 1) & "P+N"
            Else
                INT_ELAB = Mid(INT_ELAB, 1, 1) & "P"
            End If
            INT_CONTAT = INT_ELAB
        End If
        ' CAV_SIGLA_ISOL=, CAV_SIGLA_ISOL2= and CAV_SIGLA= do not contain one another, so each
        ' such line reaches only its own branch.
        If InStr(LineaInput, "CAV_SIGLA_ISOL=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|NOTE1")
        End If
        If InStr(LineaInput, "CAV_SIGLA_ISOL2=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|NOTE2")
        End If
        '200609
        If InStr(LineaInput, "TIPOPSU=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|TIPO")
        End If
        If InStr(LineaInput, "MODELLOPSU=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|MODELLO")
        End If
        If InStr(LineaInput, "TIPOEGX=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|TIPO")
        End If
        If InStr(LineaInput, "MODELLOEGX=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|MODELLO")
        End If

        ' DESC= does not match DESC_CAD= lines, because there the key continues with _CAD before
        ' the =.
        If InStr(LineaInput, "DESC=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|TIPO")
        End If
        If InStr(LineaInput, "DESC_CAD=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|MODELLO")
        End If

        If InStr(LineaInput, "INT_SIGLA=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|APP_N")
        End If

        If InStr(LineaInput, "CTN_SIGLA=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|APP_N")
        End If
        'Verifica dell'apparecchio di contattore
        If InStr(LineaInput, "CNT_SIGLA=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|APP_N")
        End If
        If InStr(LineaInput, "SEZ_SIGLA=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|APP_N")
        End If
        'verifica dell'apparecchio di Cavo
        If InStr(LineaInput, "CAV_SIGLA=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|MORS_NUM")
        End If
        'verifica dell'apparecchio di Contattore su accessori
        If InStr(LineaInput, "CNT_ACCESSORI=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|ACCESSORI")
        End If
        'Verifica della potenza di cortocircuito nominale Icu dell'apparecchio di interruzione
        If InStr(LineaInput, "INT_PDI=", CompareMethod.Text) <> 0 Then
            ' INT_PDI, like several numeric keys below, is trimmed, while most other values keep
            ' any surrounding spaces.
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1).Trim & "|APP_ICU")
        End If

        'Verifica della tipologia di grandezza cercata in Interruttori aperti e automatici
        'Verifica delle Taglie nominali regolabili o no
        'Verifica delle Correnti di interruzione e sgancio
        If InStr(LineaInput, "INT_SGANCIATORE=", CompareMethod.Text) <> 0 Then
            ' Uses a fixed offset. INT_SGANCIATORE= is 16 characters long, so position 17 is the
            ' first value character only when the key starts the line.
            lIST2.Items.Add(Mid(LineaInput, 17) & "|A_CURVA")
        End If
        'Ricerca dell'apparecchio di interruzione su ammacchinamento
        If InStr(LineaInput, "ACL_SIGLA=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|APP_N")
        End If
        'Ricerca dell'apparecchio di interruzione su Motore
        If InStr(LineaInput, "MCL_SIGLA=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|APP_N")
        End If
        If InStr(LineaInput, "MCP_SIGLA=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|APP_N")
        End If

        If InStr(LineaInput, "INT_TAGLIA=", CompareMethod.Text) <> 0 Then
            Dim a As String
            ' With a pending pole text, the value's decimal comma becomes a dot (6,3 gives 6.3)
            ' and the poles follow as A_POLI. Without one, the raw value is written with its comma
            ' and no A_POLI entry.
            a = Replace(LineaInput, ",", ".")
            a = Mid(a, InStr(a, "=", CompareMethod.Text) + 1)
            If INT_ELAB <> "" Then
                lIST2.Items.Add(a & "|A_IN")
                lIST2.Items.Add(INT_ELAB & "|A_POLI")
            Else
                lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|A_IN")
            End If
        End If
        If InStr(LineaInput, "INT_REG_MAG=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1).Trim & "|A_ISD")
        End If
        If InStr(LineaInput, "INT_REG_TER=", CompareMethod.Text) <> 0 Then
            ' An empty INT_REG_TER value is reported through a message box and produces no A_IR
            ' entry. The rest of the line's checks still run.
            If Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) <> "" Then
                lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1).Trim & "|A_IR")
            Else
                MsgBox(c.GetResourceString("ImportErrorMissingValue", LineaInput))
            End If
        End If
        If InStr(LineaInput, "INT_REL_TER=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|A_TR")
        End If
        If InStr(LineaInput, "INT_REL_MAG=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|A_TSD")
        End If
        If InStr(LineaInput, "INT_LI=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1).Trim & "|A_II")
        End If
        If InStr(LineaInput, "INT_IG=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|A_IG")
        End If
        If InStr(LineaInput, "INT_TG=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|A_TG")
        End If
        If InStr(LineaInput, "DIF_NOME=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|D_TIPO")
        End If
        '200607 - Verifica delle distribuzioni
        If LineaInput.Length > 6 Then
            If LineaInput.Substring(0, 6) = "DISTR=" Then
                lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|D_TIPO")
            End If
        End If
        If InStr(LineaInput, "APP_N=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|APP_N")
        End If

        If InStr(LineaInput, "UPS_MODELLO=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|UPS_MODELLO")
        End If
        If InStr(LineaInput, "UPS_AUT=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|UPS_AUT")
        End If
        If InStr(LineaInput, "UPS_AN=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|UPS_AN")
        End If
        ' The numbered lamp keys do not contain LAMP_Q= or LAMP_MODELLO=, so they never reach the
        ' unnumbered lamp branches near the end.
        If InStr(LineaInput, "LAMP0_Q=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|LQ0")
        End If
        If InStr(LineaInput, "LAMP1_Q=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|LQ1")
        End If
        If InStr(LineaInput, "LAMP2_Q=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|LQ2")
        End If
        If InStr(LineaInput, "LAMP3_Q=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|LQ3")
        End If
        If InStr(LineaInput, "LAMP0_MODELLO=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|L_MODELLO0")
        End If
        If InStr(LineaInput, "LAMP1_MODELLO=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|L_MODELLO1")
        End If
        If InStr(LineaInput, "LAMP2_MODELLO=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|L_MODELLO2")
        End If
        If InStr(LineaInput, "LAMP3_MODELLO=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|L_MODELLO3")
        End If
        If InStr(LineaInput, "QUANTITA=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|QUANTITA")

        End If

        If InStr(LineaInput, "TIPOLAMPADA=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|TIPOLAMPADA")
        End If
        If InStr(LineaInput, "MODELLOLAMPADA=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|MODELLOLAMPADA")

        End If


        If InStr(LineaInput, "CTN_POLI=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|K_POLI")
        End If

        If InStr(LineaInput, "DISTRIBUZIONE=", CompareMethod.Text) <> 0 Then
            ' The value is kept three ways: Distribution for the next flush, Distribution1 until a
            ' flush without Collegamento, and SIGDistribuzione at the current marking index, which
            ' is 12 after MARCATURA=12.
            Distribution = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|DISTR"
            Distribution1 = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|DISTR"
            SIGDistribuzione(ProgressivoMarcatura) = "DISTR=" & Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
        End If
        ' SEZ_DISTR= stores the distribution exactly like DISTRIBUZIONE= and is also turned into a
        ' pole count below.
        If InStr(LineaInput, "SEZ_DISTR=", CompareMethod.Text) <> 0 Then
            Distribution = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|DISTR"
            Distribution1 = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|DISTR"
            SIGDistribuzione(ProgressivoMarcatura) = "DISTR=" & Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
        End If
        If InStr(LineaInput, "DIF_REG=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|D_IDN")
        End If
        If InStr(LineaInput, "DIF_CLASSE=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|D_CLASSE")
        End If
        If InStr(LineaInput, "DIF_CATEG=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|D_TDN")
        End If
        If InStr(LineaInput, "DIF_TDN=", CompareMethod.Text) <> 0 Then
            ' Values from this key get four leading spaces, unlike DIF_CATEG=, which uses the same
            ' tag without them.
            lIST2.Items.Add("    " & Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|D_TDN")
        End If

        If InStr(LineaInput, "SEZ_NOME=", CompareMethod.Text) <> 0 Then
            ' SEZ_NOME= writes the same value under two tags, APP_TIPO and D_TIPO.
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|APP_TIPO")
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|D_TIPO")
        End If
        If InStr(LineaInput, "SEZ_DIST=", CompareMethod.Text) <> 0 Then
            ' Takes the pole count from the distribution code after =: FN and FF give 2P, FFF
            ' gives 3P, and FFFN gives 4P. The exclusions keep the cases apart, since FFFN also
            ' contains FFF and FF and would otherwise add three entries.
            If InStr(LineaInput, "=FN", CompareMethod.Text) <> 0 Then lIST2.Items.Add("2P|A_POLI")
            If InStr(LineaInput, "=FF", CompareMethod.Text) <> 0 And InStr(LineaInput, "=FFF", CompareMethod.Text) = 0 Then lIST2.Items.Add("2P|A_POLI")
            If InStr(LineaInput, "=FFF", CompareMethod.Text) <> 0 And InStr(LineaInput, "=FFFN", CompareMethod.Text) = 0 Then lIST2.Items.Add("3P|A_POLI")
            If InStr(LineaInput, "=FFFN", CompareMethod.Text) <> 0 Then lIST2.Items.Add("4P|A_POLI")

        End If
        ' SEZ_DISTR= does not contain SEZ_DIST=, because R precedes the =, so this block and the
        ' one above never both fire for one line.
        If InStr(LineaInput, "SEZ_DISTR=", CompareMethod.Text) <> 0 Then
            If InStr(LineaInput, "=FN", CompareMethod.Text) <> 0 Then lIST2.Items.Add("2P|A_POLI")
            If InStr(LineaInput, "=FF", CompareMethod.Text) <> 0 And InStr(LineaInput, "=FFF", CompareMethod.Text) = 0 Then lIST2.Items.Add("2P|A_POLI")
            If InStr(LineaInput, "=FFF", CompareMethod.Text) <> 0 And InStr(LineaInput, "=FFFN", CompareMethod.Text) = 0 Then lIST2.Items.Add("3P|A_POLI")
            If InStr(LineaInput, "=FFFN", CompareMethod.Text) <> 0 Then lIST2.Items.Add("4P|A_POLI")
        End If

        If InStr(LineaInput, "SEZ_TAGLIA=", CompareMethod.Text) <> 0 Then
            ' Works like INT_TAGLIA= but without the comma replacement. Taglias keeps the last
            ' value after this call returns.
            Taglias = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
            If INT_ELAB <> "" Then
                lIST2.Items.Add(Taglias & "|A_IN")
                lIST2.Items.Add(INT_ELAB & "|A_POLI")
            Else
                lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|A_IN")
            End If
        End If
        If InStr(LineaInput, "CNT_NOME=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|K_TIPO")
        End If
        If InStr(LineaInput, "CNT_POLI=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|K_POLI")
        End If

        If InStr(LineaInput, "CNT_TAGLIA=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1).Trim & "|K_IN")
        End If
        If InStr(LineaInput, "CNT_BOBINA=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|K_U")
        End If
        If InStr(LineaInput, "CNT_CAT=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|K_CLASSE")
        End If

        If InStr(LineaInput, "TER_NOME=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|T_TIPO")
        End If
        If InStr(LineaInput, "TER_REG=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|T_IN")
        End If
        If InStr(LineaInput, "CAN_TIPO=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|TIPO")
        End If
        If InStr(LineaInput, "CAN_MODELLO=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|MODELLO")
        End If
        If InStr(LineaInput, "CAN_LUNGH=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|CAN_LUNG")
        End If
        'NOTE TRAFO

        If InStr(LineaInput, "TAP_MODELLO=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|TAP_MODELLO")
        End If
        If InStr(LineaInput, "GEN_POTENZA=", CompareMethod.Text) <> 0 Then
            ' GEN_POTENZA is written under DESCRIZIONE3, the same tag the flush uses for SIG3.
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|DESCRIZIONE3")
        End If
        If InStr(LineaInput, "TRA_POTENZA=", CompareMethod.Text) <> 0 Then
            ' The power value gets a kVA unit suffix.
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & " kVA|TRAFO_PN")
        End If
        If InStr(LineaInput, "TRA_TENS_MT=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|TENSIONE-U1")
        End If
        If InStr(LineaInput, "TRA_POT_CC=", CompareMethod.Text) <> 0 Then
            ' The TRA_POT_CC value itself is ignored. The pending NumTrafo from MARCATURA= is
            ' written and cleared, so a second such line without a new MARCATURA= adds an empty
            ' entry.
            lIST2.Items.Add(NumTrafo)
            NumTrafo = ""
        End If
        If InStr(LineaInput, "TRA_TENS_CC=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|VCC")
        End If
        If InStr(LineaInput, "ALI_ICC_MAX_F=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|C_ICCMAX")
        End If

        ' The same ALI_ICC_MAX_F value goes to lIST2 untrimmed as C_ICCMAX and, trimmed, to List1
        ' as Q_ICC. ICC_MAX_F_QUADRO= feeds List1 only.
        If InStr(LineaInput, "ALI_ICC_MAX_F=", CompareMethod.Text) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1).Trim & "|Q_ICC")
        End If
        If InStr(LineaInput, "ICC_MAX_F_QUADRO=", CompareMethod.Text) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1).Trim & "|Q_ICC")
        End If
        If InStr(LineaInput, "AVVIATORE=", CompareMethod.Text) <> 0 Then
            INVERTER_AT = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|AL_MOD"
        End If
        '20200629
        If InStr(LineaInput, "COORD_APP=", CompareMethod.Text) <> 0 Then
            INVERTER_NAME = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|AL_TIPO"
            ' Chooses the type entry written at .END ECOM AT: ATV anywhere in the value gives
            ' TIPO=AV_ATV, and anything else gives TIPO=AV_ATS.
            If InStr(INVERTER_NAME, "ATV", CompareMethod.Text) <> 0 Then
                BLOCCOINVERTER = "TIPO=AV_ATV"
            Else
                BLOCCOINVERTER = "TIPO=AV_ATS"
            End If
        End If
        If InStr(LineaInput, "ICC_MAX=", CompareMethod.Text) <> 0 Then
            ' ALI_ICC_MAX_F= and ICC_MAX_F_QUADRO= continue with _F before the =, so this branch
            ' matches only plain ICC_MAX= keys.
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|C_ICCMAX")
        End If
        If InStr(LineaInput, "CAV_ISOL=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|C_ISOL")
        End If
        If InStr(LineaInput, "CAV_LUNGH=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1).Trim & "|C_LUNGH")
        End If
        If InStr(LineaInput, "CAV_POSA=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|C_POSA")
        End If
        If InStr(LineaInput, "CAV_PORTATA=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1).Trim & "|C_IZ")
        End If


        If InStr(LineaInput, "UTE_POTENZA=", CompareMethod.Text) <> 0 Then
            ' Inserts three positions before the end: with 8 items the entry goes to index 5, and
            ' with three or fewer it is not inserted. UTE_POT is set either way, which suppresses
            ' the POT_ATTIVA insert at the next .END ECOL.
            If (lIST2.Items.Count - 3) > 0 Then
                lIST2.Items.Insert(lIST2.Items.Count - 3, Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|C_P")
            End If
            UTE_POT = 1
        End If
        If InStr(LineaInput, "POT_ATTIVA=", CompareMethod.Text) <> 0 Then
            POT_ATTIVA = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
            ' POT_ATTIVA_INIZIO keeps the first value seen while it still holds -9999, and later
            ' values replace only POT_ATTIVA.
            If POT_ATTIVA_INIZIO = "-9999" Then POT_ATTIVA_INIZIO = POT_ATTIVA
        End If
        If InStr(LineaInput, "POT_REATTIVA=", CompareMethod.Text) <> 0 Then
            ' This fallback applies only when POT_ATTIVA is 0 or empty at this point, so it
            ' depends on line order, and a later POT_ATTIVA= overwrites it. POT_ATTIVA is not
            ' cleared in this method, so a non-zero value from an earlier block also blocks the
            ' fallback.
            If POT_ATTIVA = "0" Or POT_ATTIVA = "" Then POT_ATTIVA = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
        End If


        If InStr(LineaInput, "ICC_MIN_F=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1).Trim & "|C_ICCMIN")
        End If
        If InStr(LineaInput, "TOT_DV=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1).Trim & "|C_DV")
        End If
        If InStr(LineaInput, "TENSIONE=", CompareMethod.Text) <> 0 Then
            ' TENS and CORR are held until the .END ECOM L flush writes them as C_U and C_IB and
            ' clears them.
            TENS = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1).Trim
        End If
        If InStr(LineaInput, "CORRENTE_IB=", CompareMethod.Text) <> 0 Then
            CORR = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1).Trim
        End If
        If InStr(LineaInput, "SIGLATURA=", CompareMethod.Text) <> 0 Then
            ' SIG-SIG3 feed the next flush and are cleared there, while the copies below in
            ' SIG4-SIG6 and the per-marking arrays outlive it.
            SIG = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
        End If
        If InStr(LineaInput, "SIGLATURA2=", CompareMethod.Text) <> 0 Then
            SIG2 = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
        End If
        If InStr(LineaInput, "SIGLATURA3=", CompareMethod.Text) <> 0 Then
            SIG3 = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
        End If
        If InStr(LineaInput, "SIGLATURA=", CompareMethod.Text) <> 0 Then
            ' Stored at the current ProgressivoMarcatura index, so MARCATURA= must come first in
            ' the block; otherwise the value lands at the previous block's index.
            SIG4 = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
            SIG40(ProgressivoMarcatura) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)

        End If
        If InStr(LineaInput, "SIGLATURA2=", CompareMethod.Text) <> 0 Then
            SIG5 = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
            SIG50(ProgressivoMarcatura) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
        End If
        If InStr(LineaInput, "SIGLATURA3=", CompareMethod.Text) <> 0 Then
            SIG6 = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
            SIG60(ProgressivoMarcatura) = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
        End If
        If InStr(LineaInput, "CAV_NUM_F=", CompareMethod.Text) <> 0 Then
            ' Counts are trimmed but sections are not, and both are combined only at .END ECOM L.
            N_CAV_F = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1).Trim
        End If
        If InStr(LineaInput, "CAV_NUM_N=", CompareMethod.Text) <> 0 Then
            N_CAV_N = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1).Trim
        End If
        If InStr(LineaInput, "CAV_NUM_P=", CompareMethod.Text) <> 0 Then
            N_CAV_P = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1).Trim
        End If
        If InStr(LineaInput, "CAV_SEZ_F=", CompareMethod.Text) <> 0 Then
            S_CAV_F = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
        End If
        If InStr(LineaInput, "CAV_SEZ_N=", CompareMethod.Text) <> 0 Then
            S_CAV_N = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
        End If
        If InStr(LineaInput, "CAV_SEZ_P=", CompareMethod.Text) <> 0 Then
            S_CAV_P = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
        End If

        If InStr(LineaInput, "INT_ACCESSORI=", CompareMethod.Text) <> 0 Then
            ' INT_ACCESSORI= and SEZ_ACCESSORI= share BloccoAccessorio, so when both appear in one
            ' block the later line wins.
            BloccoAccessorio = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
        End If
        If InStr(LineaInput, "SEZ_ACCESSORI=", CompareMethod.Text) <> 0 Then
            BloccoAccessorio = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
        End If
        If InStr(LineaInput, "INT_ESECUZIONE=", CompareMethod.Text) <> 0 Then

            ' A line containing Fisso anywhere is not recorded as an accessory.
            If InStr(LineaInput, "Fisso", CompareMethod.Text) = 0 Then
                BloccoAccessorio1 = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
            End If
        End If


        If InStr(LineaInput, "INT_COMANDO=", CompareMethod.Text) <> 0 Then
            ' Likewise, a line containing Standard anywhere is not recorded as an accessory.
            If InStr(LineaInput, "Standard", CompareMethod.Text) = 0 Then
                BloccoAccessorio2 = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)

            End If
        End If

        ' Numbered accessory keys are written at once, unlike the held BloccoAccessorio values
        ' that wait for the flush.
        If InStr(LineaInput, "INT_ACC1=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|ACCESSORI")
        End If
        If InStr(LineaInput, "INT_ACC2=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|ACCESSORI")
        End If
        If InStr(LineaInput, "INT_ACC3=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|ACCESSORI")
        End If
        If InStr(LineaInput, "CNT_ACC1=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|ACCESSORI")
        End If
        If InStr(LineaInput, "CNT_ACC2=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|ACCESSORI")
        End If
        If InStr(LineaInput, "CNT_ACC3=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|ACCESSORI")
        End If
        If InStr(LineaInput, "AVV_ACC1=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|ACCESSORI")
        End If
        If InStr(LineaInput, "AVV_ACC2=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|ACCESSORI")
        End If
        If InStr(LineaInput, "AVV_ACC3=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|ACCESSORI")
        End If
        If InStr(LineaInput, "TER_ACC1=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|ACCESSORI")
        End If
        If InStr(LineaInput, "TER_ACC2=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|ACCESSORI")
        End If
        If InStr(LineaInput, "TER_ACC3=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|ACCESSORI")
        End If
        If InStr(LineaInput, "LAMP_MODELLO=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|LAMP_MODELLO")
        End If
        If InStr(LineaInput, "LAMP_Q=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|LAMP_Q")
        End If
        If InStr(LineaInput, "LAMP_FLUSSO_LUMINOSO=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|LAMP_FLUSSO_LUMINOSO")
        End If
        If InStr(LineaInput, "LAMP_AUTONOMIA=", CompareMethod.Text) <> 0 Then
            lIST2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|LAMP_AUTONOMIA")
        End If
        ' Keeps the normal path from falling into the error handler.
        Exit Sub
L0:
        ' Shows the runtime error text with the localized ImportError message for this line. The
        ' error is handled here, so nothing is raised to the caller.
        MsgBox(Err.Description & vbCrLf & c.GetResourceString("ImportError", LineaInput))
    End Sub
End Class
End Namespace
