' Turns key=value lines from a project file into tagged entries in three list boxes on this form.
' PRJD handles project-level lines and PLNT handles switchboard lines; each is called once per
' input line and appends "value|TAG" strings, where the value is everything after the line's first
' "=". The list and List1 boxes collect header and board fields, ListTipico collects
' typical-scheme names, and FFM_Is_Canalis records the project type. Key tests are
' case-insensitive substring searches, so one line can match several keys and add several entries.
' Nothing here clears the lists, so entries build up across calls.
Option Compare Text

Imports soltaRa

Namespace CALVELIX
Partial Class frm_unifilare_bt
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set to True by PRJD when a TIPO_PROGETTO= value equals CANALIS, ignoring case; nothing here
    ''' resets it, so it stays True for all later lines.
    ''' </summary>
    Private FFM_Is_Canalis As Boolean

    ''' <summary>
    ''' List1 and list receive "value|TAG" strings, while ListTipico receives bare scheme names
    ''' without a tag.
    ''' </summary>
    Public WithEvents List1 As System.Windows.Forms.ListBox
    Public WithEvents list As System.Windows.Forms.ListBox
    Public WithEvents ListTipico As System.Windows.Forms.ListBox

    '===== DECODE THE PRJ FILE TO CREATE GRAFFED -> PRJ
    Sub PRJD(ByRef LineaInput As String)
        ' Any runtime error in the checks below jumps to ctrerr, which shows the ImportError
        ' resource text with the offending line instead of raising the error.
        On Error GoTo ctrerr
        Dim objclsutility As New clUtility

        ' InStr returns the 1-based match position, so any non-zero result counts as True; Mid
        ' from one past the first "=" keeps the rest of the line, so "CLIENTE=X1" becomes
        ' "X1|CLIENTE1".
        If InStr(LineaInput, "NOME_PROGETTO=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "IMPIANTO")
        End If

        If InStr(LineaInput, "DATA_CREAZIONE=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "DATA")
        End If

        If InStr(LineaInput, "CLIENTE=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "CLIENTE1")
        End If

        If InStr(LineaInput, "CLIENTE2=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "CLIENTE2")
        End If

        If InStr(LineaInput, "NOME_PROGETTO2=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "IMPIANTO2")
        End If

        If InStr(LineaInput, "ARCHIVIO=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "ARCHIVIO")
        End If


        If InStr(LineaInput, "DISEGNATORE=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "DISEGNATORE")
        End If

        If InStr(LineaInput, "TAVOLA=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "TAVOLA")
        End If

        ' A REVISIONE= line passes both this test and the later one, so its value is added to list
        ' twice, tagged REVISIONE and REV.
        If InStr(LineaInput, "REVISIONE=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "REVISIONE")
        End If

        If InStr(LineaInput, "INTESTAZIONE1=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "INTESTAZIONE1")
        End If

        If InStr(LineaInput, "INTESTAZIONE2=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "INTESTAZIONE2")
        End If

        If InStr(LineaInput, "INTESTAZIONE3=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "INTESTAZIONE3")
        End If

        If InStr(LineaInput, "INTESTAZIONE4=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "INTESTAZIONE4")
        End If


        If InStr(LineaInput, "REVISIONE=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "REV")
        End If

        ' Keys match as substrings, so this also fires on RIF_PROGETTO= lines; NOME_PROGETTO= and
        ' TIPO_PROGETTO= lines are left out. One input line can add several entries.
        If InStr(LineaInput, "PROGETTO=", CompareMethod.Text) <> 0 And InStr(LineaInput, "NOME_PROGETTO=", CompareMethod.Text) = 0 And InStr(LineaInput, "TIPO_PROGETTO=", CompareMethod.Text) = 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "PROGETTO")
        End If

        If InStr(LineaInput, "COMMITTENTE=", CompareMethod.Text) Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "COMMITTENTE1")
        End If

        If InStr(LineaInput, "COMMITTENTE2=", CompareMethod.Text) Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "COMMITTENTE2")
        End If

        If InStr(LineaInput, "COMMITTENTE3=", CompareMethod.Text) Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "COMMITTENTE3")
        End If

        If InStr(LineaInput, "COMMESSA=", CompareMethod.Text) Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "COMMESSA1")
        End If

        If InStr(LineaInput, "COMMESSA2=", CompareMethod.Text) Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "COMMESSA2")
        End If

        If InStr(LineaInput, "COMMESSA3=", CompareMethod.Text) Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "COMMESSA3")
        End If

        ' NOME_PROGETTO= lines already reached list through the IMPIANTO test at the top, so the
        ' name lands in both lists.
        If InStr(LineaInput, "NOME_PROGETTO=", CompareMethod.Text) Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "IMPIANTO")
        End If

        If InStr(LineaInput, "IMPIANTO_MONTE=", CompareMethod.Text) Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "Q_IMP_MONTE1")
        End If

        If InStr(LineaInput, "IMPIANTO_MONTE2=", CompareMethod.Text) Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "Q_IMP_MONTE2")
        End If


        ' TENSIONE= and TERRA= are matched as substrings, so any longer key ending in them also
        ' adds a Q_TENS or Q_S-NEUTRO entry.
        If InStr(LineaInput, "TENSIONE=", CompareMethod.Text) Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "Q_TENS")
        End If

        If InStr(LineaInput, "TERRA=", CompareMethod.Text) Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "Q_S-NEUTRO")
        End If

        If InStr(LineaInput, "FREQUENZA=", CompareMethod.Text) Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "Q_FRE")
        End If

        ' RIF_PROGETTO= lines also passed the PROGETTO= test above, so the value goes into both
        ' List1 and list, tagged PROGETTO in each.
        If InStr(LineaInput, "RIF_PROGETTO=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "PROGETTO")
        End If

        If InStr(LineaInput, "TIPO_PROGETTO=", CompareMethod.Text) Then
            Dim TipoProgetto As String = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
            ' This only turns the flag on; other project types leave an earlier True in place.
            If UCase(TipoProgetto) = "CANALIS" Then
                FFM_Is_Canalis = True
            End If
        End If
        ' Exit Sub keeps the normal path from falling into the error handler.
        Exit Sub
ctrerr:
        MsgBox(objclsutility.GetResourceString("ImportError", LineaInput))
    End Sub

    ''' <summary>
    ''' Parses one switchboard line the same way as PRJD. QUADRO_MONTE= and ARRIVO-LINEA= both feed
    ''' the Q_IMP_MONTE1 tag, and MARCATURA= goes to list while the other board fields go to List1.
    ''' </summary>
    Sub PLNT(ByRef LineaInput As String)
        Dim j As Integer
        Dim objclsutility As New clUtility
        On Error GoTo ctrerr

        If InStr(LineaInput, "QUADRO_MONTE=", CompareMethod.Text) Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "Q_IMP_MONTE1")
        End If

        If InStr(LineaInput, "MARCATURA=", CompareMethod.Text) Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "RIF_QUADRO")
        End If

        If InStr(LineaInput, "NOME_QUADRO=", CompareMethod.Text) Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "QUADRO1")
        End If

        ' This key has no "=", so any line containing ICTO anywhere matches. If such a line lacks
        ' "=", InStr gives 0 and Mid from position 1 returns the whole line as the value.
        If InStr(LineaInput, "ICTO", CompareMethod.Text) Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "Q_ICC")
        End If

        If InStr(LineaInput, "ARRIVO-LINEA=", CompareMethod.Text) Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "Q_IMP_MONTE1")
        End If

        If InStr(LineaInput, "IN_SBARRE=", CompareMethod.Text) Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "SB_IN")
        End If

        If InStr(LineaInput, "ICC_SBARRE=", CompareMethod.Text) Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "SB_ICC")
        End If

        If InStr(LineaInput, "CARPENTERIA=", CompareMethod.Text) Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "Q_CARPENTERIA")
        End If
        If InStr(LineaInput, "CLASSE_ISOLAMENTO=", CompareMethod.Text) Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "Q_ISOL")
        End If
        ' IP= is short enough to match inside any longer key ending in IP=, and each such key adds
        ' a Q_IP entry.
        If InStr(LineaInput, "IP=", CompareMethod.Text) Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "Q_IP")
        End If

        If InStr(LineaInput, "SCHEMI_TIPICI=", CompareMethod.Text) Then
            ' LineaInput is ByRef, so from here the caller's string is cut down too; it ends up
            ' holding whatever follows the last separator consumed.
            LineaInput = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
            ' UBound of the split equals the number of semicolons, so the loop runs once per
            ' separator: "A;B;" gives j = 2 and adds A and B.
            j = UBound(Split(LineaInput, ";", , CompareMethod.Text))
            For Indice = 1 To j
                If (InStr(LineaInput, ";", CompareMethod.Text) And LineaInput <> "") Then
                    ' Takes the text before the next ";" and then drops it along with the
                    ' separator, so text after the final ";" is never added.
                    ListTipico.Items.Add(Mid(LineaInput, 1, InStr(LineaInput, ";", CompareMethod.Text) - 1))
                    LineaInput = Mid(LineaInput, InStr(LineaInput, ";", CompareMethod.Text) + 1)
                End If
            Next
        End If


        Exit Sub
ctrerr:
        ' The message shows LineaInput as it stands when the error occurs, which after
        ' SCHEMI_TIPICI processing is the shortened remainder.
        MsgBox(objclsutility.GetResourceString("ImportError", LineaInput))
    End Sub
End Class
End Namespace
