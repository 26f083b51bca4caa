/*
 * Describes a supplier by stock code, name and address fields, country, notes and a
 * BmsSupplierType. It also has a settable last-edit date and a flag that marks user suppliers.
 */
using BmsExportModels.Enums;
using System;

namespace BmsExportModels;

public interface IBmsSupplier
{
    string CodStock { get; set; }
    string RagioneSociale { get; set; }
    string Address { get; set; }
    string City { get; set; }
    string Province { get; set; }
    int? ZIP { get; set; }
    string Country { get; set; }
    string Notes { get; set; }
    BmsSupplierType Type { get; set; }
	DateTime LastEditDate { get; set; }
	bool IsUserSupplier { get; set; }
}
