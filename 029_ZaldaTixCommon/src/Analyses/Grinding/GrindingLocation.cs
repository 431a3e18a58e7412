/*
 * Describes one grinding span over a profile as a Segment. It holds an enabled flag, start and
 * stop sample indices, head height, direction, passes and a deep-grinding warning. Every property
 * is registered in one PropertyCollection, and the XML load, the XML save and the unit-system
 * switch all go through that collection. Construction gives the location a new GUID key. Copying
 * from another location can keep the source key, so collections keyed on it still match.
 */
using System;
using System.Xml;
using LORDATIX;
using LORDATIX.Properties;
using LORDATIX.Units;

namespace ZaldaTix.Common.Analyses.Grinding;

public sealed class GrindingLocation : Segment
{
    /// <summary>
    /// Identifiers passed to each property's constructor; each of the seven properties gets a
    /// distinct value.
    /// </summary>
    private static class PropertyID
    {
        internal const int Enabled = 1;
        internal const int StartIndex = 2;
        internal const int StopIndex = 3;
        internal const int HeadHeight = 4;
        internal const int Direction = 5;
        internal const int Passes = 6;
        internal const int DeepGrindingWarning = 7;
    }

    private PropertyCollection Properties { get; }

    public TGBoolean Enabled { get; }

    public override TGInt32 StartIndex { get; }

    public override TGInt32 StopIndex { get; }

    public TGSingle HeadHeight { get; }

    public GrindingDirection Direction { get; }

    public TGInt32 Passes { get; }

    public TGBoolean DeepGrindingWarning { get; }

    public GrindingLocation()
    {
        // Format D gives the 36-character hyphenated GUID text, which GrindingLocationCollection
        // uses as the item key.
        Key = Guid.NewGuid().ToString("D");
        Properties = new PropertyCollection();
        Direction = new GrindingDirection(PropertyID.Direction);
        Properties.Add(Direction);
        Enabled = new TGBoolean(PropertyID.Enabled, "Enabled");
        Properties.Add(Enabled);
        Passes = new TGInt32(PropertyID.Passes, "Passes");
        Properties.Add(Passes);
        StartIndex = new TGInt32(PropertyID.StartIndex, "StartIndex");
        Properties.Add(StartIndex);
        StopIndex = new TGInt32(PropertyID.StopIndex, "StopIndex");
        Properties.Add(StopIndex);
        HeadHeight = new TGSingle(PropertyID.HeadHeight, "HeadHeight");
        HeadHeight.InitializeUnits(eUnit.Inches, eUnit.Inches, eUnit.Meters);
        Properties.Add(HeadHeight);
        DeepGrindingWarning = new TGBoolean(PropertyID.DeepGrindingWarning, "DeepGrindingWarning");
        Properties.Add(DeepGrindingWarning);
    }

    /// <summary>
    /// Copies values and route points from another location. Events are off while copying, so no
    /// per-property change events fire. The source's unit is then applied without converting the
    /// copied number. Route points are appended as new PointD copies to whatever Route already
    /// holds.
    /// </summary>
    public void Read(GrindingLocation aoSource, bool abUseSourceKey)
    {
        if (abUseSourceKey)
        {
            Key = aoSource.Key;
        }

        Properties.AllowEvents = false;
        Direction.SetValue(aoSource.Direction.GetValue());
        Enabled.SetValue(aoSource.Enabled.GetValue());
        HeadHeight.SetValue(aoSource.HeadHeight.GetValue());
        Passes.SetValue(aoSource.Passes.GetValue());
        StartIndex.SetValue(aoSource.StartIndex.GetValue());
        StopIndex.SetValue(aoSource.StopIndex.GetValue());
        DeepGrindingWarning.SetValue(aoSource.DeepGrindingWarning.GetValue());
        HeadHeight.SetUnit(aoSource.HeadHeight.Unit, abConvert: false);
        foreach (PointD item in aoSource.Route)
        {
            Route.Add(new PointD(item.X, item.Y));
        }

        Properties.AllowEvents = true;
    }

    /// <summary>
    /// The node must carry a Key attribute; the property values are then loaded into the registered
    /// properties.
    /// </summary>
    public void Read(XmlNode aoLocationNode)
    {
        Key = aoLocationNode.SelectSingleNode("@Key").InnerText;
        XMLReader.LoadData(Properties, aoLocationNode);
    }

    /// <summary>
    /// Writes a GrindingLocation element with the Key attribute and then the property values, the
    /// same layout Read(XmlNode) expects.
    /// </summary>
    public void Write(XmlWriter aoWriter)
    {
        aoWriter.WriteStartElement("GrindingLocation");
        aoWriter.WriteAttributeString("Key", Key);
        XMLWriter.Write(Properties, aoWriter);
        aoWriter.WriteEndElement();
    }

    public void SetUnits(UnitInformation aoUnits)
    {
        Properties.SetUnitSystem(aoUnits.UsingMetric);
    }
}
