/*
 * Turns one profile's elevations into a simulated profilograph trace and its lot and defect
 * statistics by calling the native routines. RunFilter is the entry point. CreateTrace computes
 * the trace and its valid index range, InitializeLots splits that range at the cropped segment
 * indexes, the trace is scaled by 1000, and the native statistics fill the lots and defects, which
 * are copied into the Result. DefectTemplate, WheelOffsets, SampleInterval, StartLocationIndex and
 * CroppedSegmentIndexes are set before RunFilter. The trace, its index range and the lots live in
 * fields between these steps, so the steps rely on running in this order on one instance.
 */
using System;
using System.Collections.ObjectModel;
using LORDATIX.Properties;
using LORDATIX.Units;
using LORDATIX.Profiles;
using ZaldaTix.Languages;

namespace ZaldaTix.Common.Analyses.PG
{
    public sealed class Filter
    {   //Private members
        
        #region "MEMBERS"
        private int miTraceStartIndex;
        private int miTraceStopIndex;
        
        private float[] mfTrace;

        private NativeMethods.FortranLotStat[] moLotStats;
        private NativeMethods.FortranDefectTemplate moDefectTemplate;
        /// <summary>
        /// Built-in offsets for the fixed wheel types; CreateTrace uses one of these arrays instead
        /// of WheelOffsets when Type is Wheels12, Wheels6 or Wheels2.
        /// </summary>
        private readonly float[] mfOffsets12Wheel = new float[6] { 2.67f, 3.43f, 4.19f, 4.95f, 3.43f, 4.19f };
        private readonly float[] mfOffsets6Wheel = new float[3] { 2.67f, 3.43f, 4.19f };
        private readonly float[] mfOffsets2Wheel = new float[1] { 2.67f };
        /// <summary>
        /// Passed to the native trace routine, which also receives its length as the offset count.
        /// Unless Type is a fixed wheel type, it must be set before CreateTrace, or reading Length
        /// throws.
        /// </summary>
        private float[] mfWheelOffsets;
        public ProfilographType Type { get; } = new ProfilographType();
        #endregion

        #region "Properties"
        
        /// <summary>
        /// Gets or sets the indexes of the analysis segment
        /// locations that are cropped from the Filter file.
        /// </summary>
        public ReadOnlyCollection<int> CroppedSegmentIndexes { get; set; }

        public float SampleInterval { get; set; }

        public int StartLocationIndex { get; set; }
        
        /// Set defect template as struc for FORTRAN compatibility;
        internal NativeMethods.FortranDefectTemplate DefectTemplate
        {
            set 
            {
                moDefectTemplate = value;
            }
        }

        /// Set wheel offsets for filter:
        public float[] WheelOffsets
        {
            set 
            { 
                mfWheelOffsets = value;
            }
        }

        #endregion

        /// <summary>
        /// Returns true when the native trace routine returns 1. On success, the trace between the
        /// native start and stop indexes is passed to the Result's cropped trace in meters, and
        /// those indexes become the Result's distance indexes. On failure, the Result is not
        /// touched.
        /// </summary>
        public bool CreateTrace(float[] afInput, int aiStartIndex, int aiStopIndex, Result aoResult)
        {
            FortranEvent LocalFortranEvent = new FortranEvent();
            bool bSuccess = false;

            // Sized to the input, because the same arraySize is passed to the native routine for
            // both the input and the output.
            mfTrace = new float[afInput.Length];
            
            // Type defaults to Custom, and Custom and Undefined both keep the offsets set through
            // WheelOffsets.
            switch (Type.GetValue())
            {
                case ProfilographType.eProfilographType.Wheels12:
                    mfWheelOffsets = mfOffsets12Wheel;
                    break;
                case ProfilographType.eProfilographType.Wheels2:
                    mfWheelOffsets = mfOffsets2Wheel;
                    break;
                case ProfilographType.eProfilographType.Wheels6:
                    mfWheelOffsets = mfOffsets6Wheel;
                    break;
                case ProfilographType.eProfilographType.Undefined:
                    break;
                case ProfilographType.eProfilographType.Custom:
                    break;
                default:
                    break;
            }
            
            // The native routine returns 1 on success and writes the trace's valid start and stop
            // indexes into the fields that InitializeLots and the statistics call read next.
            if (NativeMethods.FProfilographTrace(aiStartIndex, aiStopIndex, this.SampleInterval, this.mfWheelOffsets.Length, afInput.Length, this.mfWheelOffsets, afInput, mfTrace, out miTraceStartIndex, out miTraceStopIndex, ref LocalFortranEvent) == 1)
            {
                // The range is inclusive: start 10 and stop 409 give 400 samples.
                ArraySegment<float> croppedTrace = new ArraySegment<float>(this.mfTrace, miTraceStartIndex, (miTraceStopIndex - miTraceStartIndex) + 1);
                aoResult.TraceCropped.SetValues(croppedTrace, LORDATIX.Units.eUnit.Meters);

                aoResult.DistanceStartIndex.SetValue(miTraceStartIndex);
                aoResult.DistanceStopIndex.SetValue(miTraceStopIndex);
                bSuccess = true;
            }
            return bSuccess;
        }

        /// <summary>
        /// Builds the lot boundaries from CroppedSegmentIndexes. With no indexes, the whole trace
        /// is one lot. Otherwise there is one slot for each index plus one more. Each index inside
        /// the trace closes a lot that began at the previous boundary, an index before the trace
        /// leaves a 0-0 lot, and the first index past the trace closes a final lot at the trace
        /// stop and ends the loop; any later slots stay 0-0.
        /// </summary>
        private void InitializeLots()
        {
            int curStart;
            // Holds the previous boundary; starting it at the trace start makes the first lot
            // begin there.
            int curStop = miTraceStartIndex;
            int traceStart = miTraceStartIndex;
            int traceStop = miTraceStopIndex;

            if (CroppedSegmentIndexes.Count == 0)
            {
                moLotStats = new NativeMethods.FortranLotStat[1];
                moLotStats[0].StartIndex = traceStart;
                moLotStats[0].StopIndex = traceStop;
                return;
            }

            moLotStats = new NativeMethods.FortranLotStat[CroppedSegmentIndexes.Count + 1];

            for (int i = 0; i < CroppedSegmentIndexes.Count; i++)
            {
                // A segment index before the trace start gives an empty 0-0 lot and does not move
                // the boundary.
                if (CroppedSegmentIndexes[i] < traceStart)
                {
                    moLotStats[i].StartIndex = 0;
                    moLotStats[i].StopIndex = 0;
                }
                else if (CroppedSegmentIndexes[i] > traceStop)
                {
                    // Example: a trace from 0 to 1000 with indexes 400 and 1200 gives lots 0-400
                    // and 401-1000, and the extra slot stays 0-0.
                    moLotStats[i].StartIndex = curStop + 1;
                    moLotStats[i].StopIndex = traceStop;
                    break;
                }
                else
                {
                    curStart = curStop;
                    curStop = CroppedSegmentIndexes[i];
                    moLotStats[i].StartIndex = curStart;
                    moLotStats[i].StopIndex = curStop;
                }

                // Example: a trace from 0 to 1000 with indexes 400 and 800 gives lots 0-400,
                // 400-800 and 800-1000, so adjacent lots share their boundary index.
                if (i == (CroppedSegmentIndexes.Count-1))
                {
                    moLotStats[i + 1].StartIndex = curStop;
                    moLotStats[i + 1].StopIndex = traceStop;
                }
            }

        }

        /// <summary>
        /// Run a profilograph filter on the given raw elevation. The results are placed in the given
        /// result object.
        /// </summary>
        /// <param name="afInput">Single array of raw elevation data</param>
        /// <returns>True if the analyses are run to completion</returns>
        public bool RunFilter(float[] afInput, int aiStartIndex, int aiStopIndex, Result aoResult)
        {
            FortranEvent FortEvent = new FortranEvent();
            // Fixed-size buffers for the native routine to write into; only the first liNumDefects
            // entries of the defect buffer are read back.
            NativeMethods.FortranDefectStat[] aoMustGrindDefectStats = new NativeMethods.FortranDefectStat[5000];
            int liNumDefects;
            NativeMethods.FortranDefectStat[] aoDefectStats = new NativeMethods.FortranDefectStat[5000];
            int liNumBumps;
            bool bSuccess = false;

            try
            {
                mfTrace = new float[afInput.Length];

                if (CreateTrace(afInput, aiStartIndex, aiStopIndex, aoResult))
                {
                    InitializeLots();

                    // The statistics run on the trace multiplied by 1000, in place, matching the
                    // millimeter values in the defect template.
                    LORDATIX.Arrays.MultiplyByScalar(1000.0f, mfTrace);
                    if (NativeMethods.FProfilographStats(miTraceStartIndex, miTraceStopIndex, this.SampleInterval, ref moDefectTemplate, mfTrace.Length, mfTrace, moLotStats.Length, moLotStats, out liNumDefects, aoDefectStats, out liNumBumps, aoMustGrindDefectStats, ref FortEvent) == 1)
                    {
                        for (int i = 0; i < moLotStats.Length; i++)
                        {
                            // Shifts lot indexes by the basis section start. Example: lot 0-400
                            // with a start of 250 becomes 250-650.
                            moLotStats[i].StartIndex += StartLocationIndex;
                            moLotStats[i].StopIndex += StartLocationIndex;
                            aoResult.LotStats.Add(new LotStat(moLotStats[i]));
                        }
                        for (int i = 0; i < liNumDefects; i++)
                        {
                            aoResult.DefectStats.Add(new DefectStat(aoDefectStats[i]));
                        }
                    }

                    // Success depends only on the trace: if the statistics call does not return 1,
                    // RunFilter still returns true, with no lots or defects added.
                    bSuccess = true;
                }
                else
                {
                    aoResult.FortranEvent = FortEvent;
                }
            }
            catch
            {
                // Any exception, such as unset offsets or segment indexes, becomes a false return;
                // the Result may already hold the cropped trace and its indexes.
                bSuccess = false;
            }

            return bSuccess;
        }
    }
}
