using System.Reflection;
using System.Runtime.Serialization;

namespace BmsExportModels;

/// <summary>
/// Concrete IO point counts implementation used by paragraphs, chapters and titles.
/// </summary>
[DataContract(IsReference = true), Obfuscation(Exclude = true)]
public class BmsIOPoints : IBmsIOPoints
{
    /// <summary>Number of Analog Input points.</summary>
    [DataMember]
    public int NumAI { get; set; }

    /// <summary>Number of Digital Input points.</summary>
    [DataMember]
    public int NumDI { get; set; }

    /// <summary>Number of Analog Output points.</summary>
    [DataMember]
    public int NumAO { get; set; }

    /// <summary>Number of Digital Output points.</summary>
    [DataMember]
    public int NumDO { get; set; }

    /// <summary>Number of additional points (PL).</summary>
    [DataMember]
    public int NumPL { get; set; }
}
