using System.Reflection;
using System.Runtime.Serialization;

namespace BmsExportModels;

/// <summary>
/// Print/report options that influence which sections of the project are displayed in exports.
/// </summary>
[DataContract(IsReference = true), Obfuscation(Exclude = true)]
public class BmsProjectPrintSettings
{
    /// <summary>Whether to include total amounts in reports.</summary>
    [DataMember]
    public bool DisplayTotal { get; set; }

    /// <summary>Whether to include order codes in reports.</summary>
    [DataMember]
    public bool DisplayOrderCode { get; set; }

    /// <summary>Whether to include item descriptions in reports.</summary>
    [DataMember]
    public bool DisplayItemDescription { get; set; }

    /// <summary>Whether to include paragraph details in the MT report.</summary>
    [DataMember]
    public bool DisplayParagraphDetailsInMT { get; set; }

    /// <summary>Whether to display titles in reports.</summary>
    [DataMember]
    public bool DisplayTitlesInReports { get; set; }

    /// <summary>Whether to display chapters in reports.</summary>
    [DataMember]
    public bool DisplayChaptersInReports { get; set; }
}
