/*
 * Copies one defect record from the native profilograph statistics into unit-aware properties for
 * reports. Its only constructor is internal and takes the native struct, so instances come from
 * Filter.RunFilter, one for each defect the native call reports. X positions are in meters, while
 * Y positions and height are in millimeters, matching the trace that RunFilter scales to
 * millimeters before the statistics run.
 */
using LORDATIX.Properties;
using LORDATIX.Units;
using ZaldaTix.Languages;
using static ZaldaTix.Common.Analyses.PG.DefectType;

namespace ZaldaTix.Common.Analyses.PG
{
    public sealed class DefectStat
    {

        #region "PROPERTIES"
        public TGInt32 StartIndex {get;}
        public TGInt32 StopIndex { get; }
        public TGSingle StartX { get; }
        public TGSingle StartY { get; }
        public TGSingle StopX { get; }
        public TGSingle StopY { get; }
        public TGSingle Height { get; }
        public DefectType DefectType { get; }

        #endregion

        //Fortran structs as parameters
        internal DefectStat(NativeMethods.FortranDefectStat aoFortranDefectStat)
        {
            StartIndex = new TGInt32(0);
            StopIndex = new TGInt32(0);
            StartX = new TGSingle(0);
            StartY = new TGSingle(0);
            StopX = new TGSingle(0);
            StopY = new TGSingle(0);
            Height = new TGSingle(0);
            DefectType = new DefectType((int)ePGDefectType.None);

            // Units are set on the position and height properties before any value is stored in
            // them.
            StartX.InitializeUnits(eUnit.Meters);
            StartY.InitializeUnits(eUnit.Millimeters);
            StopX.InitializeUnits(eUnit.Meters);
            StopY.InitializeUnits(eUnit.Millimeters);
            Height.InitializeUnits(eUnit.Millimeters);

            StartIndex.SetValue(aoFortranDefectStat.StartIndex);
            StopIndex.SetValue(aoFortranDefectStat.StopIndex);
            StartX.SetValue(aoFortranDefectStat.StartX);
            StartY.SetValue(aoFortranDefectStat.StartY);
            StopX.SetValue(aoFortranDefectStat.StopX);
            StopY.SetValue(aoFortranDefectStat.StopY);
            Height.SetValue(aoFortranDefectStat.Height);
            // The native field is already typed as ePGDefectType, so whatever integer the native
            // code writes is stored as is, even a value outside the named members.
            DefectType.SetValue(aoFortranDefectStat.Type);
        }
    }

}
