/*
 * Simulates grinding on one section of a profile through a native routine, for two elevation
 * channels or for one. Each section-level Run turns the strategy's enabled grinding locations into
 * GrindingMethod entries with section-relative sample indices, pass directions and head height in
 * meters. It then fills the Grinder setup, depth limit and sample interval fields and calls the
 * matching low-level Run. The low-level Run reads those fields, so a direct call needs them set
 * first. After a successful run, each location's DeepGrindingWarning is set from the OverLimit
 * entries in the per-sample status.
 */
using System;
using LORDATIX.Profiles;

namespace ZaldaTix.Common.Analyses.Grinding;

public sealed class GrindingSimulationFilter
{
    /// <summary>
    /// Native grinder setup passed by reference; each section-level Run refills it from the
    /// strategy's Grinder before the native call.
    /// </summary>
    private NativeMethods.GrinderSetupPV4 Grinder;

    private float SampleInterval { get; set; }

    private float MaxGrindingDepth { get; set; }

    /// <summary>
    /// Two-channel version: the left and right elevations are simulated with the same grinding
    /// areas.
    /// </summary>
    public bool Run(Section aSection, float[] aSectionLeftElevation, float[] aSectionRightElevation, float aSampleInterval, GrindingStrategy aStrategy)
    {
        Grinder grinder = aStrategy.Grinder;
        // Holds one slot per location, skipped ones included, so slot j always matches
        // GrindingLocations[j]. Skipped slots stay default, with NumPasses 0 and null arrays.
        NativeMethods.GrindingMethod[] grindAreas = new NativeMethods.GrindingMethod[aStrategy.GrindingLocations.Count];
        // Starts at -1 and is incremented before any skip, so a continue still advances to the
        // next slot.
        int locationIndex = -1;
        foreach (GrindingLocation grindingLocation in aStrategy.GrindingLocations)
        {
            locationIndex++;
            // Skips disabled locations, locations wholly before or after the section, and empty or
            // inverted ranges where start is not below stop.
            if (!grindingLocation.Enabled.GetValue() || grindingLocation.StopIndex.GetValue() < aSection.StartIndex || grindingLocation.StartIndex.GetValue() > aSection.StopIndex || grindingLocation.StartIndex.GetValue() >= grindingLocation.StopIndex.GetValue())
            {
                continue;
            }

            // Ten slots per area; only the first NumPasses entries are filled.
            grindAreas[locationIndex].Direction = new eGrindingDirection[10];
            grindAreas[locationIndex].HeadHeight = new float[10];
            grindAreas[locationIndex].StartIndex = grindingLocation.StartIndex.GetValue();
            // Clamps the range to the section and then shifts it to be relative to the section.
            // Example: section 1000 to 1999 and location 900 to 1200 give start 1000, then 0, and
            // stop 1200, then 200.
            if (grindAreas[locationIndex].StartIndex < aSection.StartIndex)
            {
                grindAreas[locationIndex].StartIndex = aSection.StartIndex;
            }

            grindAreas[locationIndex].StartIndex -= aSection.StartIndex;
            grindAreas[locationIndex].StopIndex = grindingLocation.StopIndex.GetValue();
            if (grindAreas[locationIndex].StopIndex > aSection.StopIndex)
            {
                grindAreas[locationIndex].StopIndex = aSection.StopIndex;
            }

            grindAreas[locationIndex].StopIndex -= aSection.StartIndex;
            // Each direction setting becomes one or two passes, each with its own direction. A
            // value outside these six cases leaves NumPasses 0, so the area gets no passes and no
            // warning.
            switch (grindingLocation.Direction.GetValue())
            {
                case eGrindingDirection.Forward:
                    grindAreas[locationIndex].NumPasses = 1;
                    grindAreas[locationIndex].Direction[0] = eGrindingDirection.Forward;
                    break;
                case eGrindingDirection.ForwardForward:
                    grindAreas[locationIndex].NumPasses = 2;
                    grindAreas[locationIndex].Direction[0] = eGrindingDirection.Forward;
                    grindAreas[locationIndex].Direction[1] = eGrindingDirection.Forward;
                    break;
                case eGrindingDirection.ForwardReverse:
                    grindAreas[locationIndex].NumPasses = 2;
                    grindAreas[locationIndex].Direction[0] = eGrindingDirection.Forward;
                    grindAreas[locationIndex].Direction[1] = eGrindingDirection.Reverse;
                    break;
                case eGrindingDirection.Reverse:
                    grindAreas[locationIndex].NumPasses = 1;
                    grindAreas[locationIndex].Direction[0] = eGrindingDirection.Reverse;
                    break;
                case eGrindingDirection.ReverseForward:
                    grindAreas[locationIndex].NumPasses = 2;
                    grindAreas[locationIndex].Direction[0] = eGrindingDirection.Reverse;
                    grindAreas[locationIndex].Direction[1] = eGrindingDirection.Forward;
                    break;
                case eGrindingDirection.ReverseReverse:
                    grindAreas[locationIndex].NumPasses = 2;
                    grindAreas[locationIndex].Direction[0] = eGrindingDirection.Reverse;
                    grindAreas[locationIndex].Direction[1] = eGrindingDirection.Reverse;
                    break;
            }

            // Head height goes to the native code in meters, with the same value for every pass.
            float headHeight = grindingLocation.HeadHeight.GetValue(LORDATIX.Units.eUnit.Meters);
            for (int i = 0; i < grindAreas[locationIndex].NumPasses; i++)
            {
                grindAreas[locationIndex].HeadHeight[i] = headHeight;
            }
        }

        // Head position is passed as stored, while cutoff, tandem spread, wheelbase and depth
        // limit are converted to millimeters.
        Grinder.HeadPosition = grinder.HeadPosition.GetValue();
        Grinder.ShortWavelength = grinder.ShortWavelengthCutoff.GetValue(LORDATIX.Units.eUnit.Millimeters);
        Grinder.TandemSpread = grinder.TandemSpread.GetValue(LORDATIX.Units.eUnit.Millimeters);
        Grinder.WheelBase = grinder.Wheelbase.GetValue(LORDATIX.Units.eUnit.Millimeters);
        MaxGrindingDepth = aStrategy.MaxGrindingDepth.GetValue(LORDATIX.Units.eUnit.Millimeters);
        SampleInterval = aSampleInterval;
        // Holds one status per section sample; the relative area indices built above index into
        // it.
        eGrindStatus[] grindStatus = new eGrindStatus[aSection.Length];
        bool result = Run(aSectionLeftElevation, aSectionRightElevation, grindAreas, grindStatus);
        // Warnings change only when the run succeeds; on failure every location keeps its previous
        // warning.
        if (result)
        {
            // j is an int, so GrindingLocations[j] takes the location by position, matching the
            // slot order built above. The searched count is inclusive: start 0 and stop 200 check
            // 201 statuses.
            for (int j = 0; j < grindAreas.Length; j++)
            {
                // Looks for a too-deep status inside the location's relative range. Skipped
                // locations have no passes, so they are not ground and get no warning.
                if (grindAreas[j].NumPasses == 0 || Array.IndexOf(grindStatus, eGrindStatus.OverLimit, grindAreas[j].StartIndex, 1 + grindAreas[j].StopIndex - grindAreas[j].StartIndex) == -1)
                {
                    aStrategy.GrindingLocations[j].DeepGrindingWarning.SetValue(Value: false);
                }
                else
                {
                    aStrategy.GrindingLocations[j].DeepGrindingWarning.SetValue(Value: true);
                }
            }
        }

        return result;
    }

    /// <summary>
    /// Low-level two-channel call. The length of profile1 is passed as the sample count for both
    /// profiles, and SampleInterval, MaxGrindingDepth and Grinder must already be set.
    /// </summary>
    public bool Run(float[] profile1, float[] profile2, NativeMethods.GrindingMethod[] grindAreas, eGrindStatus[] grindStatus)
    {
        int resultCode;
        FortranEvent fortranEvent = default(FortranEvent);
        try
        {
            // Only a return code of 1 counts as success. An exception is logged and replaced by
            // code 2, so the method returns false instead of throwing.
            resultCode = NativeMethods.grindsimu_2chan_PV4_dlldrv(SampleInterval, grindAreas.Length, profile1.Length, ref Grinder, grindAreas, MaxGrindingDepth, profile1, profile2, grindStatus, ref fortranEvent);
        }
        catch (Exception exception)
        {
            Instrumentation.AddException(exception, typeof(GrindingSimulationFilter));
            resultCode = 2;
        }

        return resultCode == 1;
    }

    /// <summary>
    /// Single-channel version of the section-level Run, with the same slot layout, pass mapping and
    /// warning update.
    /// </summary>
    public bool Run(Section aSection, float[] aSectionElevation, float aSampleInterval, GrindingStrategy aStrategy)
    {
        Grinder grinder = aStrategy.Grinder;
        NativeMethods.GrindingMethod[] grindAreas = new NativeMethods.GrindingMethod[aStrategy.GrindingLocations.Count];
        int locationIndex = -1;
        foreach (GrindingLocation grindingLocation in aStrategy.GrindingLocations)
        {
            locationIndex++;
            if (!grindingLocation.Enabled.GetValue())
            {
                continue;
            }

            // Here Intersect does the range check and section clipping. A -1 in either index skips
            // the location; otherwise the returned pair is stored as is.
            var (startIndex, stopIndex) = grindingLocation.Intersect(aSection.StartIndex, aSection.StopIndex, true);
            if (startIndex == -1 || stopIndex == -1)
            {
                continue;
            }

            grindAreas[locationIndex].StartIndex = startIndex;
            grindAreas[locationIndex].StopIndex = stopIndex;
            grindAreas[locationIndex].Direction = new eGrindingDirection[10];
            grindAreas[locationIndex].HeadHeight = new float[10];
            switch (grindingLocation.Direction.GetValue())
            {
                case eGrindingDirection.Forward:
                    grindAreas[locationIndex].NumPasses = 1;
                    grindAreas[locationIndex].Direction[0] = eGrindingDirection.Forward;
                    break;
                case eGrindingDirection.ForwardForward:
                    grindAreas[locationIndex].NumPasses = 2;
                    grindAreas[locationIndex].Direction[0] = eGrindingDirection.Forward;
                    grindAreas[locationIndex].Direction[1] = eGrindingDirection.Forward;
                    break;
                case eGrindingDirection.ForwardReverse:
                    grindAreas[locationIndex].NumPasses = 2;
                    grindAreas[locationIndex].Direction[0] = eGrindingDirection.Forward;
                    grindAreas[locationIndex].Direction[1] = eGrindingDirection.Reverse;
                    break;
                case eGrindingDirection.Reverse:
                    grindAreas[locationIndex].NumPasses = 1;
                    grindAreas[locationIndex].Direction[0] = eGrindingDirection.Reverse;
                    break;
                case eGrindingDirection.ReverseForward:
                    grindAreas[locationIndex].NumPasses = 2;
                    grindAreas[locationIndex].Direction[0] = eGrindingDirection.Reverse;
                    grindAreas[locationIndex].Direction[1] = eGrindingDirection.Forward;
                    break;
                case eGrindingDirection.ReverseReverse:
                    grindAreas[locationIndex].NumPasses = 2;
                    grindAreas[locationIndex].Direction[0] = eGrindingDirection.Reverse;
                    grindAreas[locationIndex].Direction[1] = eGrindingDirection.Reverse;
                    break;
            }

            float headHeight = grindingLocation.HeadHeight.GetValue(LORDATIX.Units.eUnit.Meters);
            for (int i = 0; i < grindAreas[locationIndex].NumPasses; i++)
            {
                grindAreas[locationIndex].HeadHeight[i] = headHeight;
            }
        }

        // Same native setup as the two-channel path: head position as stored, lengths and depth
        // limit in millimeters.
        Grinder.HeadPosition = grinder.HeadPosition.GetValue();
        Grinder.ShortWavelength = grinder.ShortWavelengthCutoff.GetValue(LORDATIX.Units.eUnit.Millimeters);
        Grinder.TandemSpread = grinder.TandemSpread.GetValue(LORDATIX.Units.eUnit.Millimeters);
        Grinder.WheelBase = grinder.Wheelbase.GetValue(LORDATIX.Units.eUnit.Millimeters);
        MaxGrindingDepth = aStrategy.MaxGrindingDepth.GetValue(LORDATIX.Units.eUnit.Millimeters);
        SampleInterval = aSampleInterval;
        // Status array sized to the section; the warnings below are set only when the native call
        // succeeds.
        eGrindStatus[] grindStatus = new eGrindStatus[aSection.Length];
        bool result = Run(aSectionElevation, grindAreas, grindStatus);
        if (result)
        {
            // Same test as the two-channel path: a location with passes gets a warning when any
            // status in its inclusive range is OverLimit.
            for (int j = 0; j < grindAreas.Length; j++)
            {
                if (grindAreas[j].NumPasses == 0 || Array.IndexOf(grindStatus, eGrindStatus.OverLimit, grindAreas[j].StartIndex, 1 + grindAreas[j].StopIndex - grindAreas[j].StartIndex) == -1)
                {
                    aStrategy.GrindingLocations[j].DeepGrindingWarning.SetValue(Value: false);
                }
                else
                {
                    aStrategy.GrindingLocations[j].DeepGrindingWarning.SetValue(Value: true);
                }
            }
        }

        return result;
    }

    /// <summary>
    /// Low-level single-channel call. The length of profile is the sample count, and the filter's
    /// fields must already be set.
    /// </summary>
    public bool Run(float[] profile, NativeMethods.GrindingMethod[] grindAreas, eGrindStatus[] grindStatus)
    {
        int resultCode;
        FortranEvent fortranEvent = default(FortranEvent);
        try
        {
            // Code 1 is success. An exception is logged and mapped to code 2, so the caller sees
            // false.
            resultCode = NativeMethods.grindsimu_1chan_PV4_dlldrv(SampleInterval, grindAreas.Length, profile.Length, ref Grinder, grindAreas, MaxGrindingDepth, profile, grindStatus, ref fortranEvent);
        }
        catch (Exception exception)
        {
            Instrumentation.AddException(exception, typeof(GrindingSimulationFilter));
            resultCode = 2;
        }

        return resultCode == 1;
    }
}
