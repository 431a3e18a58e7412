/*
 * Static helpers for scanning per-sample float arrays. FindDefectsPeak groups consecutive samples
 * that pass a threshold test into segments and records each segment's extreme value. The
 * MarkLeaveOuts methods mark the samples that fall inside a file's Ignore sections, with each
 * section widened by half a base length on both sides. They return the marks as int flags or
 * bools, or write NaN in place. Section indexes are file-wide, so each method subtracts its start
 * index to map them onto the local array.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using LORDATIX;
using LORDATIX.Profiles;
using Math = System.Math;

namespace ZaldaTix.Common
{
    public static class Utils
    {
        #region Methods

        /// <summary>
        /// aiExclusions must be at least as long as afArray; a nonzero entry blocks detection at
        /// that sample and ends an open run. Positive mode tests |value| &gt; threshold and the
        /// other mode tests |value| &lt; threshold. The extreme itself is found on signed values.
        /// Example: threshold 2 and [0, 3, -4, 1] open a run at index 1 and close it at index 3,
        /// and the maximum recorded is 3 at index 1.
        /// </summary>
        public static void FindDefectsPeak( float[] afArray, float afThreshold, bool abPositiveDeviations, int aiOffsetIndex, int[] aiExclusions, ICollection<SegmentStats> aoResults )
        {
            int liUpper = afArray.GetUpperBound(0);
            bool lbFinding = false;
            SegmentStats ltCurrentStats = null;
            for( int i = 0; i <= liUpper; i++ )
            {
                bool lbFound;
                if( aiExclusions[i] == 0 )
                {
                    if( abPositiveDeviations == true )
                    {
                        lbFound = Math.Abs( afArray[i] ) > afThreshold;
                    }
                    else
                    {
                        lbFound = Math.Abs( afArray[i] ) < afThreshold;
                    }
                }
                else
                {
                    lbFound = false;
                }
                if( lbFound == true )
                {
                    if( lbFinding == false )
                    {
                        ltCurrentStats = new SegmentStats();
                        ltCurrentStats.StartIndex.SetValue( i );
                        ltCurrentStats.ValueIndex = i;
                        lbFinding = true;
                    }
                }
                else if( lbFinding == true )
                {
                    // A run closed inside the loop gets the index of the first non-matching sample
                    // as its stop index.
                    ltCurrentStats.StopIndex.SetValue( i );

                    ArrayExtreme<float> ltExtreme;
                    if( abPositiveDeviations == true )
                    {
                        ltExtreme = Arrays.Maximum( afArray, ltCurrentStats.StartIndex.GetValue(), ltCurrentStats.StopIndex.GetValue() );
                    }
                    else
                    {
                        ltExtreme = Arrays.Minimum( afArray, ltCurrentStats.StartIndex.GetValue(), ltCurrentStats.StopIndex.GetValue() );
                    }

                    ltCurrentStats.ValueIndex = ltExtreme.Index;
                    ltCurrentStats.Value.SetValue( ltExtreme.Value );

                    // A positive offset shifts the segment's locations by that many samples.
                    if( aiOffsetIndex > 0 )
                    {
                        ltCurrentStats.AddLocationOffset( aiOffsetIndex );
                    }

                    aoResults.Add( ltCurrentStats );
                    lbFinding = false;
                }
            } //for loop
            // Closes a run that reaches the end of the array; here the stop index is the last
            // index, which belongs to the run.
            if( lbFinding == true )
            {
                ltCurrentStats.StopIndex.SetValue( liUpper );

                ArrayExtreme<float> ltExtreme;
                if( abPositiveDeviations == true )
                {
                    ltExtreme = Arrays.Maximum( afArray, ltCurrentStats.StartIndex.GetValue(), ltCurrentStats.StopIndex.GetValue() );
                }
                else
                {
                    ltExtreme = Arrays.Minimum( afArray, ltCurrentStats.StartIndex.GetValue(), ltCurrentStats.StopIndex.GetValue() );
                }

                ltCurrentStats.ValueIndex = ltExtreme.Index;
                ltCurrentStats.Value.SetValue( ltExtreme.Value );

                if( aiOffsetIndex > 0 )
                {
                    ltCurrentStats.AddLocationOffset( aiOffsetIndex );
                }

                aoResults.Add( ltCurrentStats );
            }
        }

        /// <summary>
        /// Uses the expansion's file and the start and stop indexes of its section.
        /// </summary>
        public static int[] MarkLeaveOutsForAnalysis( ExpandedSelection aoExpansion, float afBaselength )
        {
            return Utils.MarkLeaveOutsForAnalysis( aoExpansion.File, aoExpansion.Section.StartIndex, aoExpansion.Section.StopIndex, afBaselength );
        }

        /// <summary>
        /// Returns one flag per sample from start to stop inclusive, where 1 means leave the sample
        /// out; the array is empty when stop is before start.
        /// </summary>
        public static int[] MarkLeaveOutsForAnalysis( DataFile aoFile, int aiStartIndex, int aiStopIndex, float afBaselength )
        {
            int liBaseIndices;
            int liLength = aiStopIndex - aiStartIndex + 1;
            if( liLength <= 0 )
            {
                return new int[0];
            }
            int[] liOut = new int[liLength];
            if( afBaselength == 0 )
            {
                liBaseIndices = 0;
            }
            else
            {
                // Half the base length expressed in samples, with the base length taken in meters;
                // Convert.ToInt32 rounds to the nearest whole number. Example: 10 m at 0.25 m
                // spacing gives 20.
                liBaseIndices = Convert.ToInt32( 0.5 * afBaselength / aoFile.SampleInterval.GetValue( LORDATIX.Units.eUnit.Meters ) );
                // The bound is inclusive, so liBaseIndices + 1 leading samples are marked, capped
                // at the array length; 20 marks indexes 0 to 20.
                for( int i = 0; i <= Math.Min( liBaseIndices, liOut.Length - 1 ); i++ )
                {
                    liOut[i] = 1;
                }
            }
            foreach( Section section in aoFile.Sections.Where(aoSection => aoSection.Type.GetValue() == eSectionType.Ignore) )
            {
                // Widens the section by liBaseIndices on each side and shifts it to local indexes;
                // the loop stops before liStop and is clipped to the array.
                int liStart = section.StartIndex - liBaseIndices - aiStartIndex;
                int liStop = section.StopIndex + liBaseIndices - aiStartIndex;
                for( int i = Math.Max( 0, liStart ); i < Math.Min( liOut.Length, liStop ); i++ )
                {
                    liOut[i] = 1;
                }
            }
            if( afBaselength != 0 )
            {
                // Also marks the last liBaseIndices samples. Example: length 100 with 20 marks
                // indexes 80 to 99.
                for( int i = Math.Max( 0, liOut.Length - liBaseIndices ); i < liOut.Length; i++ )
                {
                    liOut[i] = 1;
                }
            }
            return liOut;
        }

        /// <summary>
        /// Marks only the widened Ignore sections, as true, and leaves the start and end of the
        /// range unmarked, unlike the int version.
        /// </summary>
        public static bool[] MarkLeaveOutsForAnalysisAsBoolean( DataFile aoFile, int aiStartIndex, int aiStopIndex, float afBaselength )
        {
            int liBaseIndices;
            bool[] liOut = new bool[(aiStopIndex - aiStartIndex) + 1];
            if( afBaselength == 0 )
            {
                liBaseIndices = 0;
            }
            else
            {
                liBaseIndices = Convert.ToInt32( 0.5 * afBaselength / aoFile.SampleInterval.GetValue( LORDATIX.Units.eUnit.Meters ) );
            }

            foreach( Section section in aoFile.Sections.Where(aoSection => aoSection.Type.GetValue() == eSectionType.Ignore) )
            {
                int liStart = section.StartIndex - liBaseIndices - aiStartIndex;
                int liStop = section.StopIndex + liBaseIndices - aiStartIndex;
                for( int i = Math.Max( 0, liStart ); i < Math.Min( liOut.Length, liStop ); i++ )
                {
                    liOut[i] = true;
                }
            }
            return liOut;
        }

        /// <summary>
        /// Writes NaN in place into data over widened Ignore sections; dataStartIndex is the file
        /// index of data[0].
        /// </summary>
        public static void MarkLeaveOutsForAnalysis2( DataFile file, IList<float> data, int dataStartIndex, float baselength )
        {
            int liBaseIndices;
            if( baselength == 0 )
            {
                liBaseIndices = 0;
            }
            else
            {
                // The cast truncates instead of rounding. Example: 0.5 × 10 / 0.3 ≈ 16.67 gives 16
                // here, while the other versions give 17.
                liBaseIndices = (int)( 0.5 * baselength / file.SampleInterval.GetValue( LORDATIX.Units.eUnit.Meters ) );
            }

            foreach( Section section in file.Sections.Where(aoSection => aoSection.Type.GetValue() == eSectionType.Ignore) )
            {
                int liStart = section.StartIndex - liBaseIndices - dataStartIndex;
                int liStop = section.StopIndex + liBaseIndices - dataStartIndex;
                for( int i = Math.Max( 0, liStart ); i < Math.Min( data.Count, liStop ); i++ )
                {
                    data[i] = float.NaN;
                }
            }
        }

        #endregion Methods
    }
}
