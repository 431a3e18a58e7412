/*
 * Builds preset Grinder settings. Each factory method creates a new Grinder, sets a localized name
 * and fixed values for head position, short-wavelength cutoff, tandem spread and wheelbase, and
 * returns it. No state is shared, so a caller can edit the returned object without affecting later
 * presets. The presets differ only in name, head position, tandem spread and wheelbase; the cutoff
 * is 0.82 in every one of them.
 */
using ZaldaTix.Languages;

namespace ZaldaTix.Common.Analyses.Grinding;

public sealed class GrinderFactory
{
    /// <summary>
    /// Head position 0.5 and tandem spread 2.49 are the same as the 25-foot preset; the two differ
    /// only in name and in wheelbase, 18 versus 25.
    /// </summary>
    public static Grinder Create18Foot()
    {
        Grinder grinder = new Grinder();
        grinder.Name.SetValue(Strings.Grinder18Foot);
        grinder.HeadPosition.SetValue(0.5f);
        grinder.ShortWavelengthCutoff.SetValue(0.82f);
        grinder.TandemSpread.SetValue(2.49f);
        grinder.Wheelbase.SetValue(18f);
        return grinder;
    }

    public static Grinder Create20Foot()
    {
        Grinder grinder = new Grinder();
        grinder.Name.SetValue(Strings.Grinder20Foot);
        grinder.HeadPosition.SetValue(0.6f);
        grinder.ShortWavelengthCutoff.SetValue(0.82f);
        grinder.TandemSpread.SetValue(2f);
        grinder.Wheelbase.SetValue(20.25f);
        return grinder;
    }

    public static Grinder Create25Foot()
    {
        Grinder grinder = new Grinder();
        grinder.Name.SetValue(Strings.Grinder25Foot);
        grinder.HeadPosition.SetValue(0.5f);
        grinder.ShortWavelengthCutoff.SetValue(0.82f);
        grinder.TandemSpread.SetValue(2.49f);
        grinder.Wheelbase.SetValue(25f);
        return grinder;
    }

    public static Grinder CreateBumpGrinderRetracted()
    {
        Grinder grinder = new Grinder();
        grinder.Name.SetValue(Strings.GrinderBump1);
        grinder.HeadPosition.SetValue(0.83f);
        grinder.ShortWavelengthCutoff.SetValue(0.82f);
        grinder.TandemSpread.SetValue(2f);
        grinder.Wheelbase.SetValue(11f);
        return grinder;
    }

    public static Grinder CreateBumpGrinderExtended()
    {
        Grinder grinder = new Grinder();
        grinder.Name.SetValue(Strings.GrinderBump2);
        grinder.HeadPosition.SetValue(0.86f);
        grinder.ShortWavelengthCutoff.SetValue(0.82f);
        grinder.TandemSpread.SetValue(2f);
        grinder.Wheelbase.SetValue(13f);
        return grinder;
    }

    /// <summary>
    /// A custom grinder starts as the 18-foot preset, name included.
    /// </summary>
    public static Grinder CreateCustom()
    {
        return Create18Foot();
    }
}
