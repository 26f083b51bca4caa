/*
 * A data-contract record of one customer contact's full name and job.
 */
using System.Reflection;
using System.Runtime.Serialization;

namespace BmsExportModels;

[DataContract(IsReference = true), Obfuscation(Exclude = true)]
public class CustomerContact
{
    [DataMember] public string FullName { get; set; }
    [DataMember] public string Job { get; set; }
}
