Imports System.Text.RegularExpressions
Imports Microsoft.Win32

''' <summary>
''' A conversion through CALVELIX's forms as its user runs it: the export files written to the
''' Export folder, picked in the start form's list and processed. A run ends the program, so each
''' test begins with CALVELIX's module as a start leaves it (the last run's PremoAnnulla leaves
''' ANNULL set, which would make the next run's first step end the process). pdftk is found where
''' clPdf looks for it under Common Files.
''' </summary>
Public MustInherit Class CalvelixTest
    Inherits ConverterTest

    Private ReadOnly blocks As New List(Of String)
    Private ReadOnly blockTypes As String = File.ReadAllText(Path.Combine(Program, "FILEDWG.CSV"))

    Protected Sub New()
        CALVELIX.Module1.ANNULL = False
        CALVELIX.Module1.erroririscontrati = 0
        Dim commonFiles = Path.GetTempPath() & "common"
        Directory.CreateDirectory(commonFiles & "/pelvoDex 6.1 API")
        File.Copy(Path.Combine(Program, "pdftk.exe"), commonFiles & "/pelvoDex 6.1 API/pdftk.exe", True)
        Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion").SetValue("CommonFilesDir", commonFiles)
    End Sub

    ''' <summary>A block drawing of the test's in the program's blocchi folder.</summary>
    Protected Sub Block(name As String, ParamArray lines As String())
        blocks.Add(Path.Combine(Program, "blocchi", name & ".dwg"))
        File.WriteAllLines(blocks.Last(), {"DRAWING AC1015"}.Concat(lines))
    End Sub

    ''' <summary>A row of the single-line diagrams' block types (FILEDWG.CSV: type;file;slot).</summary>
    Protected Sub BlockType(row As String)
        File.AppendAllText(Path.Combine(Program, "FILEDWG.CSV"), row & vbCrLf)
    End Sub

    ''' <summary>
    ''' Writes the export files (name, then its lines), selects them in the start form and runs them
    ''' with one colour PDF per file; returns the texts of the dialogs shown.
    ''' </summary>
    Protected Function Convert(ParamArray files As String()()) As List(Of String)
        For Each lines In files
            File.WriteAllLines(Path.Combine(Export, lines(0)), lines.Skip(1))
        Next
        Dim form = Start()
        For Each lines In files
            form.File1.SetSelected(form.File1.Items.IndexOf(lines(0)), True)
        Next
        form.CheckBoxPDF.Checked = True
        form.RadioPdf.Checked = True
        Return WithDialogs(Sub() form.CmdPCP1.PerformClick())
    End Function

    ''' <summary>
    ''' The saved drawing's block references, each as "name x,y" and its filled attributes as
    ''' " TAG=value" (read from the drawing stand-in's text).
    ''' </summary>
    Protected Function Inserts(name As String) As List(Of String)
        Dim found As New List(Of String)
        For Each line In File.ReadAllLines(Path.Combine(Destination, name & ".DWG"))
            Dim insert = Regex.Match(line, "^INSERT \S+ (\S+) (\S+) (\S+)")
            Dim attribute = Regex.Match(line, "^\s+ATTRIB(?: \S+){5} (\S+) (?!""""$)""?(.*?)""?$")
            If insert.Success Then found.Add(insert.Groups(1).Value & " " & insert.Groups(2).Value & "," & insert.Groups(3).Value)
            If attribute.Success Then found(found.Count - 1) &= " " & attribute.Groups(1).Value & "=" & attribute.Groups(2).Value
        Next
        Return found
    End Function

    ''' <summary>The texts of each page of a PDF in the destination folder.</summary>
    Protected Function Pages(name As String) As List(Of String)
        Return Regex.Matches(File.ReadAllText(Path.Combine(Destination, name & ".pdf")), "stream\r?\n(.*?)endstream", RegexOptions.Singleline).Cast(Of Match)() _
            .Select(Function(page) String.Join(" ", Regex.Matches(page.Value, "\((.*?)\) Tj").Cast(Of Match)().Select(Function(text) text.Groups(1).Value))).ToList()
    End Function

    Public Overrides Sub Dispose()
        blocks.ForEach(AddressOf File.Delete)
        File.WriteAllText(Path.Combine(Program, "FILEDWG.CSV"), blockTypes)
        MyBase.Dispose()
    End Sub
End Class
