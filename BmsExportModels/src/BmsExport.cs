using System.Reflection;
using System.Runtime.Serialization;

namespace BmsExportModels;

/// <summary>
/// Wrapper used for fast export/import of a project and a selected object.
/// Typically used only by the BMS Text Editor export/import command.
/// </summary>
[DataContract(IsReference = true), Obfuscation(Exclude = true)]
public class BmsExport
{
    /// <summary>
    /// Both references are stored as given, with no null check. Because the contract uses
    /// IsReference, an ExportObject taken from inside Project is written once and shared on import.
    /// </summary>
    public BmsExport(BmsProject project, BmsObject exportObject)
    {
        this.Project = project;
        this.ExportObject = exportObject;
    }


    /// <summary>
    /// The project containing the exported object.
    /// </summary>
    [DataMember]
    public BmsProject Project { get; set; }

    /// <summary>
    /// The object that was selected for export/import (may be any <see cref="BmsObject"/>).
    /// </summary>
    [DataMember]
    public BmsObject ExportObject { get; set; }
}
