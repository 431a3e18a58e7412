using ZaldaTix.Common.Filters;
using ZaldaTix.Languages;
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml;
using System.Xml.XPath;
using LORDATIX.Properties;
using LORDATIX.Units;

namespace ZaldaTix.Common.Analyses.SAM
{
    /// <summary>
    /// A set of values for analyzing a profile for ride quality.
    /// </summary>
    public sealed class RideQualityInputs
    {
        /// <summary>
        /// Legacy property IDs pulled from PV2
        /// </summary>
        private static class LegacyPropertyID
        {
            internal const int ShortThreshold = 1;
            internal const int ShortSegmentLength = 2;
            internal const int LongThreshold = 4;
            internal const int LongSegmentLength = 5;
            internal const int FixedSegmentLength = 7;
            internal const int FixedThreshold = 8;
        }

        /// <summary>
        /// Property IDs used with <see cref="Properties"/>
        /// </summary>
        private static class PropertyID
        {
            internal const int SegmentLength = 1;
            internal const int Threshold = 2;
        }

        /// <summary>
        /// Type of Ride Quality analysis used for analyzing a profile. [Serialized]
        /// </summary>
        public RideQualityAnalysisType AnalysisType { get; }

        /// <summary>
        /// Ride Quality algorithm used for analyzing a profile. [Serialized]
        /// </summary>
        public RideQualityIndex RideQualityIndex { get; }

        /// <summary>
        /// Property collection used to store data.
        /// </summary>
        private PropertyCollection Properties { get; }

        /// <summary>
        /// Indicates whether 2-profile or combined profiles are being used.
        /// </summary>
        public bool IsCombinedProfiles { get; }

        /// <summary>
        /// [Serialized]
        /// </summary>
        public HistogramInputs HistogramInputs { get; }

        /// <summary>
        /// [Serialized]
        /// </summary>
        public TGSingle SegmentLength { get; }

        /// <summary>
        /// [Serialized]
        /// </summary>
        public TGSingle Threshold { get; }

        /// <summary>
        /// Key used to store and identify a combination of an analysis type
        /// and index type for ride quality analysis. [Serialized]
        /// </summary>
        public string Key { get; }

        /// <summary>
        /// Create a set of values used to weight and determine transverse profiles for
        /// Ride Quality analysis.
        /// </summary>
        /// <param name="analysisType">Analysis type for the inputs (ex: ShortContinous).</param>
        /// <param name="indexType">Ride quality index algorithm (ex: RN)</param>
        /// <param name="isCombinedProfiles">Indicates whether 2-profile or combined profiles are being used.</param>
        public RideQualityInputs(RideQualityAnalysisType analysisType, RideQualityIndex indexType, bool isCombinedProfiles)
        {
            // The key is built from the numeric values of both enums ("d" format), for example
            // "1-2", so renaming an enum member keeps saved keys valid but renumbering one does
            // not.
            Key = string.Format("{0:d}-{1:d}", analysisType, indexType);
            RideQualityIndex = indexType;
            AnalysisType = analysisType;

            // set up the property collection
            Properties = new PropertyCollection();

            // Setup the segment length property.
            SegmentLength = new TGSingle(PropertyID.SegmentLength, nameof(SegmentLength));
            // Segment length and threshold are added to Properties so that the PV5 XML path can
            // read and write them by their property IDs.
            Properties.Add(SegmentLength);

            // Set up the threshold property
            Threshold = new TGSingle(PropertyID.Threshold, nameof(Threshold));
            Properties.Add(Threshold);

            // Set up the Histogram inputs
            HistogramInputs = new HistogramInputs();
            // Only the PV5 XML path and the unit system are affected by this flag in the code
            // shown; Read and Write ignore it.
            IsCombinedProfiles = isCombinedProfiles;
        }

        /// <summary>
        /// Load previous parameters from a saved analysis file
        /// </summary>
        /// <param name="node">XML node with analysis properties.</param>
        public void Read(System.Xml.XPath.XPathNavigator node)
        {
            XPathNavigator loadNode;

            // if this is an imported Pv2 xml load the values from the pv2 nodes
            if (node.Name == "SmoothnessAnalysis")
            {
                // A PV2 file keeps the settings of every analysis type in one node, so the
                // analysis type picks which legacy property IDs and histogram node apply here.
                switch (AnalysisType)
                {
                    case RideQualityAnalysisType.ShortContinuous:
                        loadNode = node.SelectSingleNode($"Property[@ID={LegacyPropertyID.ShortThreshold}]");
                        XMLReader.LoadData(Threshold, loadNode);
                        loadNode = node.SelectSingleNode($"Property[@ID={LegacyPropertyID.ShortSegmentLength}]");
                        XMLReader.LoadData(SegmentLength, loadNode);
                        // load histogram inputs node
                        {
                            var histogramInputNode = node.SelectSingleNode("HistogramInputsShort");
                            HistogramInputs.Read(histogramInputNode);
                        }
                        break;
                    case RideQualityAnalysisType.LongContinuous:
                        loadNode = node.SelectSingleNode($"Property[@ID={LegacyPropertyID.LongThreshold}]");
                        XMLReader.LoadData(Threshold, loadNode);
                        loadNode = node.SelectSingleNode($"Property[@ID={LegacyPropertyID.LongSegmentLength}]");
                        XMLReader.LoadData(SegmentLength, loadNode);
                        // load histogram inputs node
                        {
                            var histogramInputNode = node.SelectSingleNode("HistogramInputsLong");
                            HistogramInputs.Read(histogramInputNode);
                        }
                        break;
                    case RideQualityAnalysisType.FixedInterval:
                        loadNode = node.SelectSingleNode($"Property[@ID={LegacyPropertyID.FixedThreshold}]");
                        XMLReader.LoadData(Threshold, loadNode);
                        loadNode = node.SelectSingleNode($"Property[@ID={LegacyPropertyID.FixedSegmentLength}]");
                        XMLReader.LoadData(SegmentLength, loadNode);
                        // load histogram inputs node
                        {
                            var histogramInputNode = node.SelectSingleNode("HistogramInputsFixed");
                            HistogramInputs.Read(histogramInputNode);
                        }
                        break;

                    // Any other analysis type loads nothing from a PV2 node and keeps its
                    // constructor defaults.
                    default:
                        break;
                }
            }
            else // if this is a PV5 xml load the normal way
            {
                // A PV5 node stores the properties under the IDs from PropertyID, which are not
                // the same numbers as the legacy IDs.
                XMLReader.LoadData(Properties, node);

                loadNode = node.SelectSingleNode("HistogramInputs");
                HistogramInputs.Read(loadNode);
            }
        }

        /// <summary>
        /// Write the analysis parameters to an xml file.
        /// </summary>
        /// <param name="writer">XML node to write properties.</param>
        public void Write(XmlWriter writer)
        {
            // The Key attribute is written before the child content because XmlWriter only accepts
            // attributes ahead of child elements.
            writer.WriteAttributeString("Key", Key);
            XMLWriter.Write(Properties, writer);

            writer.WriteStartElement("HistogramInputs");
            HistogramInputs.Write(writer);
            writer.WriteEndElement();
        }

        /// <summary>
        /// Change the unit system for the ride quality inputs.
        /// </summary>
        /// <param name="aoUnitInfo">Unit information to use for units.</param>
        public void SetUnitSystem(UnitInformation aoUnitInfo)
        {
            // segment length does not have a template unit - so the user does not have a choice to change the units here
            // the user may change units in the setting screens - which will then update the unit preferences for this property.
            if (aoUnitInfo.UsingMetric)
            {
                SegmentLength.SetUnit(eUnit.Meters, true);
            }
            else
            {
                SegmentLength.SetUnit(eUnit.Feet, true);
            }

            // unless 2-profile the threshold is a template property - so set the unit preference to the templated unit 
            // (changes to the settings screens will change the unit preferences for properties)
            if (RideQualityIndex != RideQualityIndex.RN)
            {
                Threshold.SetUnit(aoUnitInfo.RideQualityUnit, true);
            }

            // The preferred units must be set before this call, so that switching the unit system
            // picks them up.
            Properties.SetUnitSystem(aoUnitInfo.UsingMetric);
            HistogramInputs.SetUnitSystem(aoUnitInfo);
        }
    }

    /// <summary>
    /// Holds a collection of Ride Quality inputs for screener.
    /// </summary>
    public class RideQualityInputsCollection : ReadOnlyDictionary<string, RideQualityInputs>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RideQualityInputsCollection"/> class.
        /// </summary>
        /// <param name="dictionary">Collection of RQ inputs.</param>
        public RideQualityInputsCollection(System.Collections.Generic.IDictionary<string, RideQualityInputs> dictionary) 
            : base(dictionary)
        {
        }

        /// <summary>
        /// Look up an individual ride quality input by computing the type of ride quality and the
        /// type of analysis.
        /// </summary>
        /// <param name="analysis">Analysis type for the inputs (ex: ShortContinous).</param>
        /// <param name="rideQualityType">Ride quality index algorithm (ex: RN)</param>
        /// <returns>Parameters for ride quality analysis.</returns>
        public RideQualityInputs this[RideQualityAnalysisType analysis, RideQualityIndex rideQualityType]
        { 
            get
            {
                // get the matching ride quality inputs that correspond to the specified index types
                var rq = this.SingleOrDefault(item => item.Value.AnalysisType == analysis && item.Value.RideQualityIndex == rideQualityType);
                return rq.Value;
            }
        }
    }
}
