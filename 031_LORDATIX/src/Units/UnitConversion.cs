/*
 * Loads the unit and category tables once from an XML resource embedded in the assembly and
 * exposes them as read-only static dictionaries. Each conversion call looks up both units, refuses
 * pairs from different categories, and hands the work to the UnitCategory object registered for
 * the source unit's category. Loading runs in the static constructor before any static member is
 * first used, so the dictionaries are full before a conversion runs.
 */
using System;
using System.Collections.ObjectModel;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Reflection;
using LORDATIX.Units.Categories;

namespace LORDATIX.Units;

public sealed class UnitConversion
{
    public static ReadOnlyDictionary<eUnitCategory, UnitCategory> Categories { get; private set; }

    public static ReadOnlyDictionary<eUnit, Unit> Units { get; private set; }

    private static readonly UnitConversion mInstance;

    /// <summary>
    /// Building the private instance is what fills Categories and Units. If loading throws, every
    /// later use of the class raises TypeInitializationException.
    /// </summary>
    static UnitConversion()
    {
        mInstance = new UnitConversion();
    }

    private UnitConversion()
    {
        var loDocument = new XmlDocument();

        Stream loXML;

        // GetManifestResourceStream returns null when no resource has this exact name, and
        // XmlReader.Create then throws ArgumentNullException. The stream is disposed once the
        // document has loaded.
        using (loXML = Assembly.GetExecutingAssembly().GetManifestResourceStream("LORDATIX.Units.Units.xml"))
        {
            using var reader = XmlReader.Create(loXML);
            loDocument.Load(reader);
        }

        // The path is relative to the document, so the root element must be Units with the Unit
        // elements directly beneath it.
        var loNodes = loDocument.SelectNodes("Units/Unit");
			
        // Create a dictionary to store all valid units.
        var units = new Dictionary<eUnit, Unit>(loNodes.Count);
        for (int liIndex = 0; liIndex < loNodes.Count; liIndex++)
        {
            // Get the current unit and add it to the dictionary.
            var loUnit = new Unit(loNodes[liIndex]);
            // Add throws on a repeated key, so each Unit element needs a distinct ID.
            units.Add(loUnit.ID, loUnit);
        }
			
        // Create a list to store all unit sets.
        loNodes = loDocument.SelectNodes("Units/Category");
			
        // Create a dictionary to store all valid categories.
        var categories = new Dictionary<eUnitCategory, UnitCategory>(loNodes.Count);
        // Categories with their own conversion subclasses go in first, so they take precedence
        // over the generic entries created from the XML below.
        categories.Add(eUnitCategory.Area, new Area());
        categories.Add(eUnitCategory.Mass, new Mass());
        categories.Add(eUnitCategory.Temperature, new Temperature());
        categories.Add(eUnitCategory.TemperatureDifferential, new TemperatureDifferential());
        categories.Add(eUnitCategory.PCCMaturityTempTimeFactor, new Maturity());
        categories.Add(eUnitCategory.PlaneAngle, new PlaneAngle());
        categories.Add(eUnitCategory.Pressure, new Pressure());
        categories.Add(eUnitCategory.Slope, new Slope());
        categories.Add(eUnitCategory.Distance, new Distance());
        categories.Add(eUnitCategory.TemporalFrequencies, new Frequency());
        categories.Add(eUnitCategory.Velocity, new Velocity());
        categories.Add(eUnitCategory.PSDAcceleration, new PSDAcceleration());
        categories.Add(eUnitCategory.PSDElevation, new PSDElevation());
        categories.Add(eUnitCategory.PSDSlopeWaveNumber, new PSDSlope());
        categories.Add(eUnitCategory.None, new Uncategorized());
        categories.Add(eUnitCategory.SpecificWeight, new SpecificWeight());

        for (int liIndex = 0; liIndex < loNodes.Count; liIndex++)
        {
            // Create units category
            eUnitCategory liCategory = (eUnitCategory)Enum.Parse(typeof(eUnitCategory), loNodes[liIndex].SelectSingleNode("@iID").Value);
            // A Category element whose ID is already present is skipped. Enum.Parse throws on an
            // ID that is not an eUnitCategory member, which aborts the whole load.
            if(!categories.ContainsKey(liCategory))
            {
                categories.Add(liCategory, new UnitCategory(liCategory, loNodes.Item(liIndex).SelectSingleNode("@sName").Value));
            }
        }
			
        Categories = new ReadOnlyDictionary<eUnitCategory, UnitCategory>(categories);
        Units = new ReadOnlyDictionary<eUnit, Unit>(units);
    }

    /// <summary>
    /// Converts from one unit to a new unit.
    /// </summary>
    public static bool ConvertScalar(float afOldValue, out float afNewValue, eUnit aiOldUnit, eUnit aiNewUnit)
    {
        bool success = false;
        // The Units indexer throws KeyNotFoundException for a unit that had no element in the
        // resource. Units from different categories give false with a result of 0.
        if (Units[aiOldUnit].Category != Units[aiNewUnit].Category)
        {
            afNewValue = 0;
            return success;
        }

        // Identical units copy the value and succeed without consulting the category. Because of
        // this, a category such as Area, whose factor for a same-unit pair is 0, still converts
        // correctly.
        if (aiOldUnit == aiNewUnit)
        {
            afNewValue = afOldValue;
            success = true;
        }
        else
        {
            // Otherwise the source unit's category object produces both the result and the success
            // flag.
            success = Categories[Units[aiOldUnit].Category].ConvertScalar(afOldValue, out afNewValue, aiOldUnit, aiNewUnit);
        }

        return success;
    }

    public static bool ConvertScalar(double afOldValue, out double afNewValue, eUnit aiOldUnit, eUnit aiNewUnit)
    {
        bool success = false;
        if (Units[aiOldUnit].Category != Units[aiNewUnit].Category)
        {
            afNewValue = 0;
            return success;
        }

        if (aiOldUnit == aiNewUnit)
        {
            afNewValue = afOldValue;
            success = true;
        }
        else
        {
            success = Categories[Units[aiOldUnit].Category].ConvertScalar(afOldValue, out afNewValue, aiOldUnit, aiNewUnit);
        }

        return success;
    }

    /// <summary>
    /// Converts from one unit to a new unit.
    /// </summary>
    public static bool ConvertArray(float[] afValues, eUnit aiOldUnit, eUnit aiNewUnit)
    {
        // Unlike ConvertScalar, there is no same-unit shortcut here, so the category object
        // receives every same-category pair, identical units included.
        if (Units[aiOldUnit].Category != Units[aiNewUnit].Category)
        {
            return false;
        }

        return Categories[Units[aiOldUnit].Category].ConvertArray(afValues, aiOldUnit, aiNewUnit);
    }

    /// <summary>
    /// Converts from one unit to a new unit.
    /// </summary>
    public static bool ConvertArray(float[] afOldValues, ref float[] afNewValues, eUnit aiOldUnit, eUnit aiNewUnit)
    {
        // Uses the same category check, then passes both arrays to the category's two-array
        // overload.
        if (Units[aiOldUnit].Category != Units[aiNewUnit].Category)
        {
            return false;
        }

        return Categories[Units[aiOldUnit].Category].ConvertArray(afOldValues, afNewValues, aiOldUnit, aiNewUnit);
    }

    public static bool ConvertArray(double[] afValues, eUnit aiOldUnit, eUnit aiNewUnit)
    {
        // Double-precision counterpart with the same category check and no same-unit shortcut.
        if (Units[aiOldUnit].Category != Units[aiNewUnit].Category)
        {
            return false;
        }

        return Categories[Units[aiOldUnit].Category].ConvertArray(afValues, aiOldUnit, aiNewUnit);
    }

    public static bool ConvertArray(double[] afOldValues, double[] afNewValues, eUnit aiOldUnit, eUnit aiNewUnit)
    {
        if (Units[aiOldUnit].Category != Units[aiNewUnit].Category)
        {
            return false;
        }

        return Categories[Units[aiOldUnit].Category].ConvertArray(afOldValues, afNewValues, aiOldUnit, aiNewUnit);
    }
}
