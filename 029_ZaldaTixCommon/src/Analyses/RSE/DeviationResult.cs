/*
 * Carries the outcome of one native straightedge deviation run, built by Filter.Analyze in one of
 * three shapes: a caught exception, a failure event from the native call, or success data. Only
 * the four-argument constructor sets Success to true, and Analyzer reads Deviation between
 * StartIndex and StopIndex only then.
 */
using System;
using LORDATIX.Units;

namespace ZaldaTix.Common.Analyses.RSE
{
    public class DeviationResult
    {
        public bool Success { get; }

        public float[] Deviation { get; }

        public eUnit DeviationUnit { get; }

        public int StartIndex { get; }

        public int StopIndex { get; }

        public FortranEvent FortranEvent { get; }

        public Exception Exception { get; }

        public DeviationResult(Exception exception)
        {
            Exception = exception;
        }

        public DeviationResult(FortranEvent fortranEvent)
        {
            FortranEvent = fortranEvent;
        }

        public DeviationResult(float[] deviation, eUnit deviationUnit, int startIndex, int stopIndex)
        {
            Success = true;
            Deviation = deviation;
            DeviationUnit = deviationUnit;
            StartIndex = startIndex;
            StopIndex = stopIndex;
        }
    }
}
