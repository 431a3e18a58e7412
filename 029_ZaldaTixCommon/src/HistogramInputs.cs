/*
 * Holds histogram settings (lower and upper bound, bin interval and an auto-create flag) as typed
 * properties in one collection, plus a plain IsEnabled flag kept outside that collection. Any
 * value change inside the collection is re-raised as ValueChanged. Read and Write move the
 * collection to and from XML. SetUnitSystem gives the three numeric properties the ride-quality
 * unit, but only when Interval carries units. Validate checks the settings for the range slider.
 */
using LORDATIX.Properties;
using LORDATIX.Units;

namespace ZaldaTix.Common;

using System;
using System.Xml;

using LORDATIX.Properties;
using LORDATIX.Units;
using System.Xml.XPath;

public sealed class HistogramInputs
{
    /// <summary>
    /// These IDs key the properties in the collection and in the XML that Read and Write exchange.
    /// </summary>
    private static class PropertyID
    {
        internal const int LowerBound = 2;
        internal const int UpperBound = 3;
        internal const int Interval = 4;
        internal const int AutoCreate = 5;
    }

    #region Properties (6)

    private PropertyCollection Properties { get; }
    public TGSingle LowerBound { get; }
    public TGSingle UpperBound { get; }
    public TGSingle Interval { get; }

    public TGBoolean AutoCreate { get; }

    public bool IsEnabled { get; set; }

    #endregion Properties

    #region Constructors (1)

    public HistogramInputs()
    {
        Interval = new TGSingle(PropertyID.Interval, "Interval");
        LowerBound = new TGSingle(PropertyID.LowerBound, "LowerBound");
        UpperBound = new TGSingle(PropertyID.UpperBound, "UpperBound");
        AutoCreate = new TGBoolean(PropertyID.AutoCreate, "AutoCreate");

        Properties = new PropertyCollection();
        Properties.Add(Interval);
        Properties.Add(LowerBound);
        Properties.Add(UpperBound);
        Properties.Add(AutoCreate);

        // Forwards collection changes to ValueChanged. The changed property's ID is dropped, so
        // listeners learn only that something changed.
        Properties.ValueChanged += Properties_ValueChanged;
    }

    #endregion Constructors


    #region Events (1)

    public event EventHandler ValueChanged;

    #endregion Events

    #region Delegates and Events (1)

    private void Properties_ValueChanged(int aiID)
    {
        ValueChanged?.Invoke(this, EventArgs.Empty);
    }

    #endregion Delegates and Events


    #region Methods (4)

    public void Read(IXPathNavigable aoNode)
    {
        XMLReader.LoadData(Properties, aoNode.CreateNavigator());
    }

    public void Write(XmlWriter writer)
    {
        XMLWriter.Write(Properties, writer);
    }

    public void SetUnitSystem(UnitInformation unitInfo)
    {
        if (Interval.HasUnits)
        {
            Interval.SetUnit(unitInfo.RideQualityUnit, true);
            LowerBound.SetUnit(unitInfo.RideQualityUnit, true);
            UpperBound.SetUnit(unitInfo.RideQualityUnit, true);
        }
    }

    /// <summary>
    /// Verifies the values are valid.  This is used for the range slider
    /// </summary>
    /// <returns></returns>
    public bool Validate()
    {
        // Requires a positive interval and a lower bound strictly below the upper one. For
        // example, bounds 0 to 5 with interval 1 pass, while equal bounds or an interval of 0
        // fail.
        bool bRtn = Interval.GetValue() > 0;
        if (bRtn)
        {
            bRtn = LowerBound.GetValue() < UpperBound.GetValue();
        }
        return bRtn;
    }
    #endregion Methods
}
