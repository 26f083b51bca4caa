Imports System.Text.RegularExpressions

''' <summary>
''' A conversion through CALVELIX's forms as its user runs it: the export files written to the
''' Export folder, picked in the start form's list and processed. A run ends the program, so each
''' test begins with CALVELIX's module as a start leaves it (the last run's PremoAnnulla leaves
''' ANNULL set, which would make the next run's first step end the process).
''' </summary>
Public MustInherit Class CalvelixTest
    Inherits ConverterTest

    Private ReadOnly blocks As New List(Of String)
    Private ReadOnly blockTypes As String = File.ReadAllText(Path.Combine(Program, "FILEDWG.CSV"))

    Protected Sub New()
        CALVELIX.Module1.ANNULL = False
        CALVELIX.Module1.erroririscontrati = 0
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

    ''' <summary>Starts the program with one colour PDF per file asked for.</summary>
    Protected Shared Function StartWithPdfs() As NordeZo.FrmInizio
        Dim form = Start()
        form.CheckBoxPDF.Checked = True
        form.RadioPdf.Checked = True
        Return form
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
