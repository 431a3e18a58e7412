/*
 * Describes one measurement unit read from an XML element's attributes: its ID and category, the
 * USCS and Metric flags, short and long display names, and how many decimal digits to show. Two
 * static methods map abbreviation text and codes such as ft_i or Cel to unit IDs, and return None
 * when nothing matches. ToString renders either name, optionally wrapped in parentheses.
 */
using System;
using System.Globalization;
using System.Xml;

namespace LORDATIX.Units;

public sealed class Unit
{
    public string LongName { get; } = string.Empty;

    public string ShortName { get; } = string.Empty;

    public eUnit ID { get; }

    public eUnitCategory Category { get; }

    public int DecimalDigits { get; set; } = 2;

    public bool USCS { get; }

    public bool Metric { get; }

    /// <summary>
    /// Expects iID, iCategory, bUSCS, bMetric, sShortName and sLongName attributes on the element.
    /// SelectSingleNode returns null for a missing attribute, so reading its Value throws
    /// NullReferenceException; only DecimalDigits is optional.
    /// </summary>
    internal Unit(XmlNode aoNode)
    {
        // Enum.TryParse accepts either a member name or a number. If parsing fails, ID keeps its
        // default value instead of throwing.
        if (Enum.TryParse<eUnit>(aoNode.SelectSingleNode("@iID").Value, out eUnit unitId))
            ID = unitId;
        
        // Same rule as the ID: an unparsable category leaves Category at its default.
        if (Enum.TryParse<eUnitCategory>(aoNode.SelectSingleNode("@iCategory").Value, out var category))
            Category = category;
        
        // Convert.ToBoolean accepts "True" or "False" in any letter case and throws
        // FormatException on other text, such as "1".
        USCS = Convert.ToBoolean(aoNode.SelectSingleNode("@bUSCS").Value, CultureInfo.InvariantCulture);
        Metric = Convert.ToBoolean(aoNode.SelectSingleNode("@bMetric").Value, CultureInfo.InvariantCulture);
        ShortName = aoNode.SelectSingleNode("@sShortName").Value;
        LongName = aoNode.SelectSingleNode("@sLongName").Value;
        
        // An empty long name falls back to the short name, so the LongName formats still show
        // text.
        if (string.IsNullOrEmpty(this.LongName))
        {
            LongName = this.ShortName;
        }
        
        // When the attribute is absent or empty, DecimalDigits stays 2. Otherwise "3" sets it to
        // 3, and non-numeric text throws FormatException.
        XmlNode loAt = aoNode.SelectSingleNode("@DecimalDigits");
        if (loAt != null && loAt.InnerText.Length > 0)
        {
            DecimalDigits = Convert.ToInt32(loAt.Value, System.Globalization.NumberFormatInfo.InvariantInfo);
        }
    }

    /// <summary>
    /// Matching ignores case because the text is upper-cased with the invariant culture, so "km/h",
    /// "Km/H" and "kph" all give KPH. Spaces are not trimmed, so " ft" gives None.
    /// </summary>
    public static eUnit FromString(string asText)
    {
        switch (asText.ToUpperInvariant())
        {
            case "M":
            case "METERS":
            case "METER":
                {
                    return eUnit.Meters;
                }
            case "KM/H":
            case "KPH":
                {
                    return eUnit.KPH;
                }
            case "HZ":
                {
                    return eUnit.FreqHertz;
                }
            case "MM":
                {
                    return eUnit.Millimeters;
                }
            case "FEET":
            case "FOOT":
            case "FT":
                {
                    return eUnit.Feet;
                }
            case "MI/H":
            case "MPH":
                {
                    return eUnit.MPH;
                }
            case "INCHES":
            case "INCH":
            case "IN":
                {
                    return eUnit.Inches;
                }
            case "VPM":
                {
                    return eUnit.FreqVPM;
                }
            // The degree sign has no case, so only the letter after it is folded and "°c" matches
            // here.
            case "°C":
                {
                    return eUnit.DegreesC;
                }
            case "°F":
                {
                    return eUnit.DegreesF;
                }
            case "°K":
                {
                    return eUnit.DegreesK;
                }
            case "°R":
                {
                    return eUnit.DegreesR;
                }
            // Any text not listed, including an empty string, gives None rather than throwing.
            default:
                {
                    return eUnit.None;
                }
        }
    }

    /// <summary>
    /// Uses the same case folding as FromString against a different code set, so "cel" and "CEL"
    /// both give DegreesC. "M" and "MM" map to different units, and any unlisted code gives None.
    /// </summary>
    public static eUnit FromUcumString(string asText)
    {
        switch (asText.ToUpperInvariant())
        {
            case "FT_I":
                {
                    return eUnit.Feet;
                }
            case "FT_US":
                {
                    return eUnit.USFeet;
                }
            case "M":
                {
                    return eUnit.Meters;
                }
            case "KM":
                {
                    return eUnit.Kilometers;
                }
            case "MI_I":
                {
                    return eUnit.Miles;
                }
            case "MM":
                {
                    return eUnit.Millimeters;
                }
            case "IN_I":
                {
                    return eUnit.Inches;
                }
            case "CM":
                {
                    return eUnit.Centimeters;
                }
            case "CEL":
                {
                    return eUnit.DegreesC;
                }
            case "DEGF":
                {
                    return eUnit.DegreesF;
                }
            case "M/S":
                {
                    return eUnit.MetersPerSec;
                }
            case "M/MIN":
                {
                    return eUnit.MeterPerMin;
                }
            case "FT_I/MIN":
                {
                    return eUnit.FeetPerMin;
                }
            case "KM/HR":
                {
                    return eUnit.KPH;
                }
            case "MI_I/HR":
                {
                    return eUnit.MPH;
                }
            case "HZ":
                {
                    return eUnit.FreqHertz;
                }
            case "HZ/MIN":
                {
                    return eUnit.FreqVPM;
                }
            case "STON_AV":
                {
                    return eUnit.Ton;
                }
            case "TNE":
                {
                    return eUnit.MetricTonne;
                }
            case "N":
                {
                    return eUnit.Newton;
                }
            case "LBF":
                {
                    return eUnit.LBF;
                }
            case "KPSI":
                {
                    return eUnit.KSI;
                }
            case "MPSI":
                {
                    return eUnit.MegaLbfPerInch;
                }
            case "MN/M2":
                {
                    return eUnit.MegaNewtonPerMeter;
                }
            case "LB/FT_I3":
                {
                    return eUnit.PCF;
                }
            case "KG/M3":
                {
                    return eUnit.KGPerCUM;
                }
            case "RAD":
                {
                    return eUnit.PlaneAngleRadians;
                }
            case "DEG":
                {
                    return eUnit.PlaneAngleDegrees;
                }
            case "IN_I/MI_I":
                {
                    return eUnit.InchesPerMile;
                }
            case "M/KM":
                {
                    return eUnit.MetersPerKM;
                }
            case "MM/KM":
                {
                    return eUnit.MillimetersPerKilometer;
                }
            default:
                {
                    return eUnit.None;
                }
        }
    }

    /// <summary>
    /// Plain ToString shows the short name, the same as the default branch of the formatted
    /// overload.
    /// </summary>
    public override string ToString()
    {
        return ShortName;
    }

    /// <summary>
    /// Wraps one of the two names according to the format. For a short name ft, the three short
    /// forms give "ft", "(ft)" and " (ft)", the last with a blank before the parenthesis.
    /// </summary>
    public string ToString(UnitFormat aiFormatting)
    {
        switch (aiFormatting)
        {
            case UnitFormat.LongNameNone:
                {
                    return LongName;
                }
            case UnitFormat.LongNameParantheses:
                {
                    return "(" + LongName + ")";
                }
            case UnitFormat.LongNameSpaceAndParantheses:
                {
                    return " (" + LongName + ")";
                }
            case UnitFormat.ShortNameNone:
                {
                    return ShortName;
                }
            case UnitFormat.ShortNameParantheses:
                {
                    return "(" + ShortName + ")";
                }
            case UnitFormat.ShortNameSpaceAndParantheses:
                {
                    return " (" + ShortName + ")";
                }
            // Any other format value falls back to the short name.
            default:
                {
                    return ShortName;
                }
        }
    }
}
