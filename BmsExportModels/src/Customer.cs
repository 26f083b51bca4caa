/*
 * Holds a customer's name and address fields for export, plus a list of contacts that is created
 * the first time it is read.
 */
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.Serialization;

namespace BmsExportModels;

[DataContract(IsReference = true), Obfuscation(Exclude = true)]
public class Customer
{
    internal Customer() { }

    public Customer(string ragioneSociale, string city)
    {
        this.RagioneSociale = ragioneSociale;
        this.City = city;
    }

    [DataMember] public string RagioneSociale { get; set; }
    [DataMember] public string Address { get; set; }
    [DataMember] public string City { get; set; }
    [DataMember] public string Province { get; set; }
    [DataMember] public int? ZIP { get; set; }

    private List<CustomerContact> contacts;

    /// <summary>
    /// There is no setter, so callers add contacts to the list returned here. The ??= creates that
    /// list on first read, so it is never null.
    /// </summary>
    [DataMember]
    public List<CustomerContact> Contacts => contacts ??= new();
}
