Imports System.Reflection
Imports Microsoft.VisualBasic.ApplicationServices

' The converter keeps its state in modules and default instances: tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The converter as its user starts it, in the test process. The program's folder is the test
''' output, where the build puts the program with its data (EMF-DWG.csv, Zallanex_Converter.ini,
''' Locale\, libwinapi.so); MONO_REGISTRY_PATH points at a copy of the seeded registry; the process's
''' TEMP (obj/temp, set by the project) holds the Export folder, emptied for each test, and a new
''' destination folder for each test, written to the ini as the one chosen last.
''' </summary>
Public MustInherit Class ConverterTest
    Implements IDisposable

    Protected Shared ReadOnly Program As String = AppDomain.CurrentDomain.BaseDirectory
    Protected Shared ReadOnly Export As String = Path.GetTempPath() & "Export"
    Protected ReadOnly Destination As String = Path.GetTempPath() & Guid.NewGuid().ToString("N")

    Shared Sub New()
        Dim registry = Path.GetTempPath() & "registry"
        If Directory.Exists(registry) Then Directory.Delete(registry, True)
        FileIO.FileSystem.CopyDirectory(Path.Combine(Program, "registry"), registry)
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", registry)
        ' clPdf runs pdftk.exe from beside the running program (here the test host) or else from
        ' CommonFilesDir's pelvoDex 6.1 API folder: the registry copy points CommonFilesDir at one holding it.
        Dim common = Path.GetTempPath() & "common"
        Directory.CreateDirectory(Path.Combine(common, "pelvoDex 6.1 API"))
        For Each name In {"pdftk.exe", "pdftk.exe.config"}
            File.Copy(Path.Combine(Program, name), Path.Combine(common, "pelvoDex 6.1 API", name), True)
        Next
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion").SetValue("CommonFilesDir", common)
        ' The emf names of the test blocks (tests/Converter.Tests/blocchi), and one of a block that is missing, read at start.
        File.WriteAllLines(Path.Combine(Program, "EMF-DWG.csv"), {"ARRIVO.EMF;arrivo", "MCB.EMF;mcb", "NOSUCH.EMF;nosuch"})
        ' The test host is neither the entry assembly nor the caller that My.Application.Info and
        ' soltaRa's resources take the program's folder and title from: both are given the program.
        Dim converter = GetType(NordeZo.FrmInizio).Assembly
        GetType(ApplicationBase).GetField("m_AssemblyInfo", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(My.Application, New AssemblyInfo(converter))
        GetType(soltaRa.clUtility).GetField("rm", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing,
            Activator.CreateInstance(GetType(soltaRa.clUtility).Assembly.GetType("soltaRa.clResourcesManager"), converter.Location))
    End Sub

    Protected Sub New()
        If Directory.Exists(Export) Then Directory.Delete(Export, True)
        Directory.CreateDirectory(Export)
        Directory.CreateDirectory(Destination)
        NordeZo.Read_Writeini.WriteINI("FileDati", "Percorso", Destination)
    End Sub

    ''' <summary>Opens the start form as the program does (My.Forms' default instance, shown).</summary>
    Protected Shared Function Start() As NordeZo.FrmInizio
        My.Forms.FrmInizio.Show()
        Return My.Forms.FrmInizio
    End Function

    ''' <summary>Starts the program again after a run, whose Application.Exit posted a quit that the new form's dialogs would take.</summary>
    Protected Shared Function Restart() As NordeZo.FrmInizio
        My.Forms.FrmInizio = Nothing
        Application.DoEvents()
        Return Start()
    End Function

    ''' <summary>Clicks a control as its user does: a link on its first link, anything else on itself.</summary>
    Protected Shared Sub Click(control As Control)
        Dim link = TryCast(control, LinkLabel)
        control.GetType().GetMethod(If(link Is Nothing, "OnClick", "OnLinkClicked"), BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(control, {If(link Is Nothing, EventArgs.Empty, New LinkLabelLinkClickedEventArgs(link.Links(0)))})
    End Sub

    ''' <summary>
    ''' Runs action while a timer answers each modal dialog it opens (message boxes, folder browsers)
    ''' with answer, by default closing it. Returns what each showed: a message box's text, another
    ''' dialog's caption.
    ''' </summary>
    Protected Shared Function WithDialogs(action As Action, Optional answer As Action(Of Form) = Nothing) As List(Of String)
        Dim answered As New List(Of Form)
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    For Each dialog In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal AndAlso Not answered.Contains(f)).ToList()
                        answered.Add(dialog)
                        If answer Is Nothing Then dialog.Close() Else answer(dialog)
                    Next
                End Sub
            timer.Start()
            action()
        End Using
        Return answered.Select(Function(f) If(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f), f.Text)).Cast(Of String).ToList()
    End Function

    ''' <summary>Writes an export file as the design program leaves it in the Export folder.</summary>
    Protected Shared Sub WriteExport(name As String, ParamArray lines As String())
        File.WriteAllLines(Path.Combine(Export, name), lines)
    End Sub

    ''' <summary>Selects every listed export file and runs them through CmdPCP1; returns the messages shown.</summary>
    Protected Shared Function Convert(form As NordeZo.FrmInizio, Optional answer As Action(Of Form) = Nothing) As List(Of String)
        For i = 0 To form.File1.Items.Count - 1
            form.File1.SetSelected(i, True)
        Next
        Return WithDialogs(Sub() form.CmdPCP1.PerformClick(), answer)
    End Function

    ''' <summary>
    ''' The block references of a drawing in the destination (the drawing stand-in's text format), each as
    ''' "name x y" followed by its attributes as " TAG=value".
    ''' </summary>
    Protected Function Inserts(drawing As String) As List(Of String)
        Dim found As New List(Of String)
        For Each line In File.ReadAllLines(Path.Combine(Destination, drawing))
            Using fields As New FileIO.TextFieldParser(New StringReader(line.Trim())) With {.HasFieldsEnclosedInQuotes = True, .Delimiters = {" "}}
                Dim t = fields.ReadFields()
                If t(0) = "INSERT" Then found.Add(String.Join(" ", t(2), t(3), t(4)))
                If t(0) = "ATTRIB" AndAlso found.Count > 0 Then found(found.Count - 1) &= " " & t(6) & "=" & t(7)
            End Using
        Next
        Return found
    End Function

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        My.Forms.FrmInizio = Nothing
        ' Takes the quit that the program's Application.Exit posts, which would end the next test's dialogs.
        Application.DoEvents()
        Directory.Delete(Destination, True)
    End Sub
End Class
