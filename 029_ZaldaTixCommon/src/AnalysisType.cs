/*
 * A TGInt32 property whose stored integer holds an eAnalysisType value, with a typed getter and
 * setter and two text forms: a localized display name taken from Strings and a fixed short code.
 * Both text forms return an empty string for None and for any value they do not list. The
 * short-code switch covers RideStats, RideStatsContinuous and SegmentedRideStats, but the display
 * switch does not, so those three give an empty display name.
 */
using ZaldaTix.Languages;
using LORDATIX.Properties;

namespace ZaldaTix.Common;

/// <summary>
/// Represents the analysis type for an analysis template.  This should
/// be used instead of a straight TGInt32 to decrease the possibility of 
/// a programming error.
/// 
/// Removing analyses from this list will screw up previous versions
/// from reading analysis templates (well, crash might not be the right
/// word for it).
/// </summary>
public sealed class AnalysisType : TGInt32
{
    #region Constructors (2)

    /// <summary>
    /// Constructor taking only an ID: it sets the inherited-Int32 data type marker and pushes true
    /// onto moReady. Unlike the other constructor, it sets no name and no value.
    /// </summary>
    public AnalysisType(int aiID)
    {
        ID = aiID;
        DataType = eDataType.DTInheritedInt32;
        moReady.Push(true);
    }

    /// <summary>
    /// Passes the ID and name to TGInt32 and then stores the enum's integer directly in miValue, so
    /// the starting value is set without going through SetValue.
    /// </summary>
    public AnalysisType(eAnalysisType aiValue, int aiID, string asName) : base(aiID, asName)
    {
        DataType = eDataType.DTInheritedInt32;
        miValue = (int)aiValue;
    }
    #endregion Constructors

    #region Methods (6)

    // Public Methods (6) 

    public new eAnalysisType GetValue()
    {
        // Hides the base integer getter. The cast is unchecked, so an integer that matches no enum
        // member is returned unchanged and falls to the default arm of both text switches.
        return (eAnalysisType)miValue;
    }
    public void SetValue(eAnalysisType Value)
    {
        miValue = (int)Value;
    }

    public override string ToString()
    {
        return ToString(GetValue());
    }

    public static string ToString(eAnalysisType Value) => Value switch
    {
        eAnalysisType.None => "",
        eAnalysisType.CrossCorrelation => Strings.AnalysisCC,
        eAnalysisType.LocalizedRoughness => Strings.AnalysisRoughness,
        eAnalysisType.PowerSpectralDensity => Strings.AnalysisPSD,
        eAnalysisType.PrecisionBias => Strings.AnalysisPB,
        eAnalysisType.ProfilerCertification => Strings.AnalysisCertification,
        eAnalysisType.Profilograph => Strings.AnalysisProfilograph,
        eAnalysisType.RideQuality => Strings.AnalysisRideQuality,
        eAnalysisType.RollingStraightedge => Strings.AnalysisStraightedge,
        eAnalysisType.SmoothnessAssurance => Strings.AnalysisSA,
        eAnalysisType.AutomatedFaulting => Strings.AnalysisFaulting,
        eAnalysisType.OWL => Strings.AnalysisOWL,
        eAnalysisType.APS => Strings.AnalysisAPS,
        eAnalysisType.CurlAndWarp => Strings.AnalysisCW,
        eAnalysisType.Screener => Strings.AnalysisScreener,
        _ => "",
    };
    public static string ToShortString(eAnalysisType Value) => Value switch
    {
        eAnalysisType.None => "",
        eAnalysisType.CrossCorrelation => "CC",
        eAnalysisType.LocalizedRoughness => "LR",
        eAnalysisType.PowerSpectralDensity => "PSD",
        eAnalysisType.PrecisionBias => "PB",
        eAnalysisType.ProfilerCertification => "PCM",
        eAnalysisType.Profilograph => "PG",
        eAnalysisType.RideQuality => "RQ",
        eAnalysisType.RideStats => "RS",
        eAnalysisType.RideStatsContinuous => "RSC",
        eAnalysisType.RollingStraightedge => "RSE",
        eAnalysisType.SegmentedRideStats => "SRS",
        eAnalysisType.SmoothnessAssurance => "SAM",
        eAnalysisType.AutomatedFaulting => "AFM",
        eAnalysisType.OWL => "OWL",
        eAnalysisType.APS => "APS",
        eAnalysisType.CurlAndWarp => "CW",
        eAnalysisType.Screener => "Screener",
        _ => ""
    };
    public string ToShortString()
    {
        return ToShortString(GetValue());
    }

    #endregion Methods
}
