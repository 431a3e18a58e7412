/*
 * Turns one pseudo-gradient result into a list of location and PSG pairs, plus axis titles and
 * number formats for the PDF chart. The constructor converts every location index to a distance
 * through the data file. Both formats are fixed at n2, which means two decimals with group
 * separators.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using ZaldaTix.Common;
using ZaldaTix.Common.Analyses.CW;
using LORDATIX.Profiles;
using static LORDATIX.Units.UnitConversion;

namespace ZaldaTix.Reports.Analyses.CW
{
    public class Psg
    {
        #region Properties (5) 

        public ReadOnlyCollection<PsgItem> Items { get; }

        public string LocationFormat { get; } = "";

        public string LocationTitle { get; } = "";

        public string PsgFormat { get; } = "";

        public string PsgTitle { get; } = "";

        #endregion Properties 

        #region Constructors (1) 

        public Psg(DataFile file, PseudoGradientResult result, UnitInformation units)
        {
            var items = new List<PsgItem>(result.LocationIndex.Length);
            // The read-only wrapper is a view over items, so the points added below show through
            // it.
            Items = new ReadOnlyCollection<PsgItem>(items);

            // This loop is driven by LocationIndex, so PseudoGradient needs at least as many
            // entries.
            for (int i = 0; i < result.LocationIndex.Length; i++)
            {
                var item = new PsgItem(file.GetDistance(result.LocationIndex[i], units.DistanceUnit), result.PseudoGradient[i]);
                items.Add(item);
            }

            LocationFormat = "n2";
            LocationTitle = units.LocationText;

            PsgFormat = "n2";
            PsgTitle = $@"PSG ({Units[units.PseudoGradient]})";
        }

        #endregion Constructors 
    }

    #region Classes (1)

    public class PsgItem
    {
        public double Location { get; }

        public double Psg { get; }

        public PsgItem(double location, double psg)
        {
            Psg = psg;
            Location = location;
        }
    }

    #endregion Classes 
}
