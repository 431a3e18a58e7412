using LORDATIX.Properties;

namespace ZaldaTix.Common;
/// <summary>
/// This class is a base class for segment objects which add a value for a specific section.
/// </summary>
public sealed class SegmentStats : Segment
{
    /// <summary>
    /// Initializes a new instance of the <see cref="SegmentStats"/> class.
    /// </summary>
    public SegmentStats()
    {
        Length = new(0);
        Value = new(0);
    }

    /// <summary>
    /// Gets or sets the index in the quantity array where the value can be found.
    /// This is useful because there may not be a value for each and every location.
    /// </summary>
    public int ValueIndex { get; set; }

    /// <summary>
    /// Gets and sets the length of the section.
    /// </summary>
    public TGSingle Length { get; set; }

    /// <summary>
    /// Gets and sets the value of the section.
    /// </summary>
    public TGSingle Value { get; set; }

    /// <summary>
    /// Gets and sets the flag specifying if the value is valid.
    /// </summary>
    public bool Valid { get; set; }

    /// <summary>
    /// Gets or sets whether or not the segment should be left out of the statistics.
    /// </summary>
    /// <remarks>This is here for bump and rut analyses.</remarks>
    public bool LeaveOut { get; set; }

    /// <summary>
    /// Gets or sets whether or not the segment exceeds the information station threshold.
    /// </summary>
    /// <remarks>This is here for information station analysis.</remarks>
    public bool ExceedsThreshold { get; set; }

    /// <summary>
    /// Gets or sets a generic place to put an extra, station type specific, value.
    /// </summary>
    /// <remarks>This is here for rut analysis.</remarks>
    public int Value2 { get; set; }

    /// <summary>
    /// Adds a value to the start and stop locations.
    /// </summary>
    public void AddLocationOffset(int aiValue)
    {
        // Start, stop and ValueIndex move together so the value still lines up with the shifted
        // range.
        StartIndex.Add(aiValue);
        StopIndex.Add(aiValue);
        ValueIndex += aiValue;
    }


    public bool IsContainedIn(int aiStartIndex, int aiStopIndex)
    {
        // True on any overlap, including one shared endpoint, not only full containment.
        return (StartIndex.GetValue() <= aiStopIndex) && (StopIndex.GetValue() >= aiStartIndex);
    }

    public void SetUnitSystem(bool abMetric)
    {
        Length.SetUnitSystem(abMetric);
        Value.SetUnitSystem(abMetric);
    }
}
