/*
 * Runs the curl and warp analysis. For each selected profile's section, it computes IRI ride
 * quality and per-slab pseudo gradients on the left channel and then the right channel. Analyze
 * first stores site parameters (thickness, modulus, Poisson ratio, k-value, joint window) in
 * private properties, converting each to fixed units. AnalyzeCurlWarp and AnalyzeRideQuality read
 * those properties, so they only work after Analyze has set them. Joints are filtered and ordered,
 * converted to distances from the section start, and passed to TGF_PV.dll. Slab midpoints that
 * fall in Ignore sections are dropped. Each selected profile yields two ProfileResult entries
 * whose units are converted for display.
 */
using Microsoft.Extensions.Logging;
using ZaldaTix.Common.Analyses.RQ;
using ZaldaTix.Common.Filters;
using System;
using System.Collections.Generic;
using System.Linq;
using LORDATIX;
using LORDATIX.Profiles;
using LORDATIX.Units;

namespace ZaldaTix.Common.Analyses.CW
{
    public class Analyzer
    {
        #region --- Fields ---

        /// <summary>
        /// Used only to record exceptions thrown by the native curl and warp call.
        /// </summary>
        private readonly ILogger<Analyzer> _logger;

        #endregion --> Fields <--

        #region --- Properties ---

        /// <summary>
        /// These site properties are overwritten on every Analyze call and copied into
        /// SiteStructureInfo for the native call.
        /// </summary>
        private float PccThickness { get; set; }

        private float PccModulus { get; set; }

        private float PccPoissonRatio { get; set; }

        private float KValue { get; set; }

        /// <summary>
        /// Held in millimeters and passed to the native routine as its jointRange argument.
        /// </summary>
        private float JointWindow { get; set; }

        /// <summary>
        /// Always IRI after Analyze sets it. AnalyzeRideQuality uses it both for the filter and for
        /// the result.
        /// </summary>
        private RideQualityIndex RideQualityIndex { get; set; }

        #endregion --> Properties <--

        #region --- Constructor ---

        public Analyzer()
        {
            _logger = Instrumentation.LoggerFactory.CreateLogger<Analyzer>();
        }

        #endregion --> Constructor <--

        #region --- Public Methods ---

        /// <summary>
        /// Runs the analysis
        /// </summary>
        /// <param name="analysis">The analysis</param>
        /// <param name="files">The collection of data files to run</param>
        public void Analyze(Analysis analysis, DataFileCollection files)
        {
            // Clear results from previous run
            analysis.ProfileResults.Clear();

            // Get site information that will be passed major parameters to the DLL
            PccThickness = analysis.PccThickness.GetValue(eUnit.Inches);
            PccModulus = analysis.PccModulus.GetValue(eUnit.PSI);
            PccPoissonRatio = analysis.PccPoissonsRatio.GetValue();
            KValue = analysis.KValue.GetValue(eUnit.SpcWtPsiPerInch);
            // The units are fixed here (inches, psi, unitless, SpcWtPsiPerInch, millimeters)
            // because the native library receives plain floats with no unit information.
            JointWindow = analysis.JointWindow.GetValue(eUnit.Millimeters);

            // The "this." prefix targets the property. The right-hand side resolves to the
            // RideQualityIndex enum type.
            this.RideQualityIndex = RideQualityIndex.IRI; // IRI only
            // Read once and applied to both channels of every selected profile.
            bool includeJointsInLeaveOuts = analysis.IncludeJointsInLeaveOuts.GetValue();

            // Process each profile
            foreach (SelectedProfile selectedProfile in analysis.SelectedProfiles)
            {
                // Profile Keys
                DataFile file = files[selectedProfile.FileKey.GetValue()];
                string fileKey = file.Key.GetValue();
                string sectionKey = selectedProfile.SectionKey.GetValue();
                // The section is looked up by key in the file, and its StartIndex and StopIndex
                // bound which joints are used.
                Section section = file.Sections[sectionKey];

                // Left profile
                Profile profile = file.Profiles.ItemByType(eChannelType.Left);

                // Calculate Ride Quality
                RideQualityResult rideQualityResult = AnalyzeRideQuality(file, profile, section);
                // Ride quality is computed from elevations in meters and only then converted to
                // the analysis display unit.
                rideQualityResult.SetUnits(analysis.UnitInfo);

                // Calculate Pseudo Gradient
                PseudoGradientResult pseudoGradientResult = AnalyzePseudoGradient(file, profile, section, includeJointsInLeaveOuts);
                pseudoGradientResult.SetUnits(analysis.UnitInfo);

                // Add result to the collection
                analysis.ProfileResults.Add(new ProfileResult(fileKey, profile.Key, sectionKey, pseudoGradientResult, rideQualityResult));

                // Right profile
                profile = file.Profiles.ItemByType(eChannelType.Right);

                // Calculate Ride Quality
                rideQualityResult = AnalyzeRideQuality(file, profile, section);
                rideQualityResult.SetUnits(analysis.UnitInfo);

                // Calculate Pseudo Gradient
                pseudoGradientResult = AnalyzePseudoGradient(file, profile, section, includeJointsInLeaveOuts);
                // The pseudo gradient is produced in MicrostrainsPerMeter and converted here to
                // per-millimeter or per-inch.
                pseudoGradientResult.SetUnits(analysis.UnitInfo);

                // Add result to the collection
                analysis.ProfileResults.Add(new ProfileResult(fileKey, profile.Key, sectionKey, pseudoGradientResult, rideQualityResult));
            }
        }

        #endregion --> Public Methods <--

        #region --- Private Methods ---

        /// <summary>
        /// Never returns null. With fewer than two selected joints, or when the native call fails,
        /// it returns empty arrays with a NaN mean.
        /// </summary>
        private PseudoGradientResult AnalyzePseudoGradient(DataFile file, Profile profile, Section section, bool includeJointsInLeaveOuts)
        {
            // Prepare data to pass to CurlWarpAnalyses
            double distanceOffset = file.GetDistance(section.StartIndex, eUnit.Meters);
            float sampleInterval = file.SampleInterval.GetValue(eUnit.Meters);
            // Elevation is in millimeters here, but AnalyzeRideQuality asks for meters. Distances
            // and the sample interval are in meters.
            float[] elevation = file.GetElevationArray(profile.Key, section.Key, eUnit.Millimeters);
            // Materialized to a list because CreateSlabCenters indexes into it and the count is
            // checked just below.
            var joints = SelectJoints(file.Sections, profile, section, includeJointsInLeaveOuts).ToList();

            PseudoGradientResult result = null;

            // Need at least 2 joints to identify slabs
            if (joints.Count > 1)
            {
                // Create joint locations array
                float[] jointLocations = CreateJointDistances(file, distanceOffset, joints);

                // Calculate Curl Warp filter
                var pseudoGradient = AnalyzeCurlWarp(sampleInterval, distanceOffset, elevation, jointLocations);
                // Null means the native call threw, or it returned a code other than 1 or 9999.
                if (pseudoGradient != null)
                {
                    // Get array of slab centers (locations)
                    var slabCenters = CreateSlabCenters(joints);

                    var values = new List<float>(pseudoGradient.Length);
                    var locations = new List<double>(slabCenters.Length);

                    // The slab count is joints minus one, the same as the native output length, so
                    // index i pairs each center with its gradient. For example, 5 joints give 4
                    // slabs.
                    for (int i = 0; i < slabCenters.Length; i++)
                    {
                        // Don't include values in design joint design slabs
                        if (!file.Sections.Any(item => item.Type.GetValue() == eSectionType.Ignore &&
                                                            slabCenters[i] >= item.StartIndex && slabCenters[i] <= item.StopIndex))
                        {
                            locations.Add(slabCenters[i]);
                            values.Add(pseudoGradient[i]);
                        }
                    }

                    // calculate the mean
                    Arrays.Average(values, out float mean);

                    // Locations are sample indices, not distances, and they are not converted by
                    // SetUnits.
                    result = new PseudoGradientResult(values.ToArray(), locations.ToArray(), mean, eUnit.MicrostrainsPerMeter);
                }
            }

            return result ?? new PseudoGradientResult(Array.Empty<float>(), Array.Empty<double>(), float.NaN, eUnit.MicrostrainsPerMeter);
        }

        /// <summary>
        /// When includeJointsInLeaveOuts is true, returns every joint of the profile unchanged,
        /// with no section, note or ordering filter. Otherwise it keeps joints noted as Joint that
        /// lie inclusively within the section, sorts them by location index, and drops those inside
        /// any Ignore section.
        /// </summary>
        private static IReadOnlyList<Joint> SelectJoints(SectionCollection sections, Profile profile, Section section, bool includeJointsInLeaveOuts)
        {
            // No joints, return an empty array
            if (profile.Joints.Count == 0)
            {
                return Array.Empty<Joint>();
            }

            // Return all the joints
            if (includeJointsInLeaveOuts)
            {
                return profile.Joints;
            }

            // Don't include joints in a design joint
            var joints = new List<Joint>(profile.Joints.Count);

            // The location index is read once per joint and reused for both the range filter and
            // the sort.
            var selectedJoints = profile.Joints
                                        .Select(joint => new { joint, locationIndex = joint.LocationIndex.GetValue() })
                                        .Where(e => e.joint.JointNote.GetValue() == eJointNote.Joint &&
                                                    e.locationIndex >= section.StartIndex && e.locationIndex <= section.StopIndex)
                                        .OrderBy(e => e.locationIndex)
                                        .Select(e => e.joint);

            // This is a deferred query, so the section collection is rescanned on each Any call in
            // the loop below.
            var designJoints = sections.Where(item => item.Type.GetValue() == eSectionType.Ignore);

            foreach (Joint joint in selectedJoints)
            {
                double locationIndex = joint.LocationIndex.GetValue();

                if (!designJoints.Any(item => locationIndex >= item.StartIndex && locationIndex <= item.StopIndex))
                {
                    joints.Add(joint);
                }
            }

            return joints;
        }

        /// <summary>
        /// Converts each joint's sample index to meters and subtracts the section start. For
        /// example, a joint at 112.5 m in a section starting at 100 m gives 12.5. The input order
        /// is preserved, and the sequence is enumerated twice (Count, then foreach).
        /// </summary>
        private static float[] CreateJointDistances(DataFile file, double distanceOffset, IEnumerable<Joint> joints)
        {
            // Create joint locations array
            int index = 0;
            float[] jointLocations = new float[joints.Count()];
            foreach (Joint joint in joints)
            {
                double locationIndex = joint.LocationIndex.GetValue();
                double distance = file.GetDistance(locationIndex, eUnit.Meters);

                jointLocations[index] = (float)(distance - distanceOffset);
                index++;
            }

            return jointLocations;
        }

        /// <summary>
        /// Returns midpoints between consecutive joints in sample-index units. For example, joints
        /// at 10, 30 and 70 give centers 20 and 50. It reads joints[0], so it needs a non-empty
        /// list; the caller guarantees at least two joints.
        /// </summary>
        private static double[] CreateSlabCenters(List<Joint> joints)
        {
            // Get array of slab centers (locations)
            double[] slabCenters = new double[joints.Count - 1];
            double lastJointLocation = joints[0].LocationIndex.GetValue();
            for (int i = 0; i < slabCenters.Length; i++)
            {
                double thisJointLocation = joints[i + 1].LocationIndex.GetValue();
                slabCenters[i] = lastJointLocation + (thisJointLocation - lastJointLocation) / 2.0;
                lastJointLocation = thisJointLocation;
            }

            return slabCenters;
        }

        /// <summary>
        /// Calculates the Curl and Warp (2GCI) values for each slab
        /// </summary>
        /// <param name="sampleInterval">The sample interval for the left and right profiles</param>
        /// <param name="distanceOffset">The start distance of the elevation data</param>
        /// <param name="profileElevation">The input left or right profile elevation data.</param>
        /// <param name="jointLocations">A set of floats representing the joint locations</param>
        /// <returns>The slab pseudo gradient values, or null on failure</returns>
        private float[] AnalyzeCurlWarp(float sampleInterval, double distanceOffset, float[] profileElevation, float[] jointLocations)
        {
            // Starts at 0 so that a thrown exception falls to the default case below and yields
            // null.
            var ret = 0;
            NativeMethods.SiteStructureInfo siteInfo;
            siteInfo.KValue = KValue;
            siteInfo.PccModulus = PccModulus;
            siteInfo.PccPoissonRatio = PccPoissonRatio;
            siteInfo.PccThickness = PccThickness;

            // One output slot per slab between consecutive joints.
            int numJointInfos = jointLocations.Length - 1;

            float[] slabPseudoRadius = new float[numJointInfos];
            float[] slabPseudoGradient = new float[numJointInfos];
            int[] curveFitErrorCode = new int[numJointInfos];

            // Passed by reference to the native call. Its contents are not read afterwards.
            FortranEvent fortEvent = new();

            try
            {
                ret = NativeMethods.TGF_2GCI_PV4_dlldrv(
                    profileElevation.Length,
                    jointLocations.Length,
                    sampleInterval,
                    (float)distanceOffset,
                    JointWindow,
                    ref siteInfo,
                    profileElevation,
                    jointLocations,
                    slabPseudoRadius,
                    slabPseudoGradient,
                    curveFitErrorCode,
                    ref fortEvent);
            }
            catch (Exception ex)
            {
                Instrumentation.AddException(ex, _logger);
            }

            // Codes 1 and 9999 keep the gradients. Every other code discards them. The pseudo
            // radius and curve fit error outputs are never returned.
            switch (ret)
            {
                case 1: // Success
                case 9999: // Warnings
                    break;

                default: // Error
                    slabPseudoGradient = null;
                    break;
            }

            return slabPseudoGradient;
        }

        /// <summary>
        /// Runs FilterFull over the section's elevations in meters, with the 250 filter off and
        /// leave-outs not excluded, and passes an empty int array. A null result becomes value 0
        /// with unit None.
        /// </summary>
        private RideQualityResult AnalyzeRideQuality(DataFile file, Profile profile, Section section)
        {
            float sampleInterval = file.SampleInterval.GetValue(eUnit.Meters);
            float[] elevation = file.GetElevationArray(profile.Key, section.Key, eUnit.Meters);

            FilterFull filter = new()
            {
                Use250Filter = false,
                ExcludeLeaveOuts = false,
                SampleInterval = sampleInterval,
                RQIndex = RideQualityIndex,
            };

            ResultsFull results = filter.RunFilter(elevation, Array.Empty<int>());
            if (results == null)
            {
                return new RideQualityResult(RideQualityIndex, 0, eUnit.None);
            }

            return new RideQualityResult(RideQualityIndex, results.Statistic.GetValue(), results.Statistic.Unit.ID);
        }

        #endregion --> Private Methods <--
    }
}
