/*
 * Holds grinding locations keyed by each location's GUID Key. It can create a location in place,
 * deep-copy its locations into another collection, and write them to XML in collection order.
 */
using System.Collections.ObjectModel;
using System.Xml;

namespace ZaldaTix.Common.Analyses.Grinding;

public sealed class GrindingLocationCollection : KeyedCollection<string, GrindingLocation>
{
    public GrindingLocation Add()
    {
        GrindingLocation grindingLocation = new GrindingLocation();
        Add(grindingLocation);
        return grindingLocation;
    }

    /// <summary>
    /// Copies keep their source keys, so the target must not already hold any of them; otherwise
    /// KeyedCollection throws on the duplicate key.
    /// </summary>
    public void CopyTo(GrindingLocationCollection aoTarget)
    {
        GrindingLocation grindingLocation;
        foreach (GrindingLocation item in this)
        {
            grindingLocation = new GrindingLocation();
            grindingLocation.Read(item, abUseSourceKey: true);
            aoTarget.Add(grindingLocation);
        }
    }

    internal void Write(XmlWriter writer)
    {
        foreach (GrindingLocation item in this)
        {
            item.Write(writer);
        }
    }

    protected override string GetKeyForItem(GrindingLocation item)
    {
        return item.Key;
    }
}
