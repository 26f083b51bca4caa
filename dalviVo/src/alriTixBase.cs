/*
 * Declares the interfaces that data objects and properties implement: HTML help, export part
 * numbers, HVAC device IO, technical specs, project version and the property contract. IElProp is
 * the core. A property formats its label and value against a TCalcData and returns a TEditData for
 * editing. It also reports category, unit, visibility, read-only state and messages, and computes
 * itself through calc. IElPropValue adds a user value beside the current value, typed as object or
 * as T.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Reflection;
using selriLia;
using VelbeTro;
using alritixBase.ICablingDB;

namespace dalviVo
{
    #region Foundation types
    /// <summary>
    /// Common base of the project, board and column data objects.
    /// </summary>
    public interface IElObject { }
    #endregion

    #region Interfaces

    public interface IHasHTMLHelp
    { // use as field GetType().GetCustomAttribute<ElPropHTMLHelp>();
        string GetHelp();
    }

    public interface IHVACPelnoviaExportPartNumber
    {
        /// <summary>
        /// Each entry pairs a user value with a part number for export.
        /// </summary>
        List<(int userVal, string partNumber)> pelnoviaExportPNs { get; }
    }

    public interface IHVACDeviceDbIO
    {
        HVACDeviceDbIO IO { get; }
    }

    public interface IHasTecSpec
    {
        List<TeTecSpec> GetAutomaticProposalTecSpec();
    }

    public interface IElProject
    {
        int ProjectVersion { get; set; }
    }

    public interface IElProp
    {
        string ShowLabel(TCalcData dat);
        string GetCategory();
        string GetUnit();
        string ShowData(TCalcData dat);
        TEditData EditData(TCalcData dat);
        bool IsBrowsable();
        bool IsReadOnly();
        bool UserValueSet();
        void ValToValUser();
        int GetIconSet();
        string GetWarningMessage();
        string GetFailureMessage();
        string GetWebSite();
        int calc(TCalcData dat);
        void ClearValues();
        TValState ValState { get; set; }
        TVisState VisState { get; set; }
    }

    public interface IElPropValue : IElProp
    {
        object ValUser { get; set; }
        object Val { get; set; }
    }

    /// <summary>
    /// Does not derive from the non-generic IElPropValue, so a property must implement both
    /// interfaces to be read either as object or as T.
    /// </summary>
    public interface IElPropValue<T> : IElProp
    {
        T ValUser { get; set; }
        T Val { get; set; }
    }

    public interface IContainsTypicalSchematics : INotifyPropertyChanged
    {
        /// <summary>
        /// Gets or sets the typicals schematics item list
        /// </summary>
        List<TypicalItem> TyplicalSchematics { get; set; }
    }

    #endregion
}
