using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using FenveDor.Orientation;
using UnitsLib;

namespace FenveDor
{
    /// <summary>
    /// One recorded run: the header values, the profiles and the other channels that a reader
    /// fills. The header values and the profile settings are XML-serialized (the .hdr of an
    /// .adf package); the channels read from data entries are not. Overrides set members by
    /// name, so the member names are part of the file formats.
    /// </summary>
    [Serializable]
    public class RaltalinData
    {
        #region Header values

        public string Version = "";
        public string FileName = "";
        public string FilePath = "";
        public ProfilerType Type = ProfilerType.HighSpeed;
        public DateTime CollectedDateTime;
        /// <summary>
        /// Time of the last edit; later than CollectedDateTime when the run was modified.
        /// </summary>
        public DateTime UserModified;
        public bool ModifiedEvents;

        public string SerialNumber = "";
        public string ModelNumber = "";
        public string Company = "";
        public string Operator = "";
        public string CertificationNumber = "";
        public string CertificationDate = "";
        public string CertificationLevel = "";
        public string District = "";
        public string Job = "";
        public string County = "";
        public string Division = "";
        public string Resident = "";
        public string Pavement = "";
        public string Lane = "";
        public string LaneCode = "";
        public string WheelPath = "";
        public string Pass = "";
        public string Route = "";
        public string Comments = "";
        public string Diagnostics = "";

        /// <summary>
        /// Station at the start of the run, in ReferenceUnits.
        /// </summary>
        public double BeginningReference;
        public LengthUnits ReferenceUnits = LengthUnits.Feet;
        public CollectionDirection CollectionDir;
        public AnalysisDirection AnalysisDir;
        public double AnalysisStartDecimal;
        public double AnalysisEndDecimal;
        public TexasRef TexasReference = new TexasRef();
        [XmlIgnore] public string[] TexasProHeaders = new string[0];

        public double BeginTrigger;
        public double EndTrigger;
        public TriggerSource BeginTriggerSource;
        public TriggerSource EndTriggerSource;
        public double BeginTimeOffsetTrigger;
        /// <summary>
        /// Feet between triggers: SystemDivisor counts of the horizontal calibration (counts a
        /// foot) make a trigger; with no divisor, the whole number of counts nearest below the
        /// requested sample rate, as the .ard metadata header works it out. With no calibration
        /// (MaxValue) it is the requested sample rate.
        /// </summary>
        public double FeetPerTrigger
        {
            get
            {
                if (HorizontalCalFactor == double.MaxValue) return RequestedSampleRate;
                int divisor = SystemDivisor > 0 ? SystemDivisor : (int)(HorizontalCalFactor * RequestedSampleRate);
                return divisor / HorizontalCalFactor;
            }
        }
        /// <summary>
        /// Feet between samples that the operator asked for.
        /// </summary>
        public double RequestedSampleRate = 0.25;
        public double HorizontalCalFactor = double.MaxValue;
        public int SystemDivisor = -1;
        /// <summary>
        /// Analog low-pass filter wavelength; 0 or less for none.
        /// </summary>
        public double AnalogFilter;
        public int AnitAliasingFilter;
        /// <summary>
        /// Length of the lead-in and lead-out runs.
        /// </summary>
        public double PrePost;
        public double DmiDelaySeconds;
        public double GpsOffsetFeet;
        public double GpsReferenceOffsetFeet;
        public double TransverseOffsetFeet;
        public double TransverseRangeMillimeters;
        public double SystemOffsetMeter;
        public bool ContainsGVD;
        public bool ContainsGVD_EDGE;
        public bool ContainsGVD_FEATURE;

        #endregion

        #region Channels

        public List<Profile> Profiles = new List<Profile>();
        [XmlIgnore] public List<StationEquation> Equations = new List<StationEquation>();
        [XmlIgnore] public Events Events = new Events();
        [XmlIgnore] public Speeds Speeds = new Speeds();
        [XmlIgnore] public GPSPoints GPS = new GPSPoints();
        [XmlIgnore] public Temperature Temperature = new Temperature();
        [XmlIgnore] public List<GpsDmiSample> GpsDmiSamples = new List<GpsDmiSample>();
        [XmlIgnore] public ImuData IMU = new ImuData("", 0, 0);
        [XmlIgnore] public List<ITextureData> Textures = new List<ITextureData>();
        [XmlIgnore] public Photos RightOfWayImages = new Photos();
        [XmlIgnore] public TpsData TPS;
        [XmlIgnore] public XCalibration3D IsmXCalibration;
        [XmlIgnore] public XCompensationReference ReferenceCompensation;
        [XmlIgnore] public DynamicHeader DynamicHeader;
        [XmlIgnore] public KeyMarkerLabels MarkerLabels = new KeyMarkerLabels();
        /// <summary>
        /// Header name and value pairs as read, including those with no member of their own.
        /// </summary>
        [XmlIgnore] public Dictionary<string, string> HeaderVals = new Dictionary<string, string>();

        #endregion

        #region Derived values

        [XmlIgnore] public Profile Profile_1 => GetProfile(eODS.ODS_1);
        [XmlIgnore] public Profile Profile_2 => GetProfile(eODS.ODS_2);
        [XmlIgnore] public Profile Profile_3 => GetProfile(eODS.ODS_3);
        [XmlIgnore] public Profile Profile_4 => GetProfile(eODS.ODS_4);
        [XmlIgnore] public Profile Profile_5 => GetProfile(eODS.ODS_5);

        [XmlIgnore] public Profile ProfileLeft => Profiles.FirstOrDefault(p => p != null && p.Position == ePosition.Left);
        [XmlIgnore] public Profile ProfileRight => Profiles.FirstOrDefault(p => p != null && p.Position == ePosition.Right);
        [XmlIgnore] public Profile ProfileCenter => Profiles.FirstOrDefault(p => p != null && p.Position == ePosition.Center);

        /// <summary>
        /// Length of the collection: the longest collection of the profiles.
        /// </summary>
        [XmlIgnore]
        public double DistanceFeet => Profiles.Where(p => p != null).Select(p => p.CollectionFeet).DefaultIfEmpty(0).Max();

        /// <summary>
        /// Length of the collection in ReferenceUnits.
        /// </summary>
        [XmlIgnore]
        public double Distance => UnitConverter.Convert(DistanceFeet, LengthUnits.Feet, ReferenceUnits);

        [XmlIgnore]
        public double BeginningReferenceFeet => UnitConverter.Convert(BeginningReference, ReferenceUnits, LengthUnits.Feet);

        /// <summary>
        /// Station numbering of the run from its station equations, or from the beginning
        /// reference when there are none.
        /// </summary>
        [XmlIgnore]
        public DistanceStation Stationing =>
            Equations.Count > 0
                ? new DistanceStation(Equations.ToArray(), DistanceFeet)
                : new DistanceStation(new StationEquation(0, BeginningReference, ReferenceUnits, CollectionDir), DistanceFeet);

        [XmlIgnore]
        public string StartStation => Stationing.DistanceToStation(0, LengthUnits.Feet, AnalysisDir);

        [XmlIgnore]
        public string StopStation => Stationing.DistanceToStation(DistanceFeet, LengthUnits.Feet, AnalysisDir);

        #endregion

        private Profile GetProfile(eODS ods)
        {
            return Profiles.FirstOrDefault(p => p != null && p.ODS == ods);
        }

        /// <summary>
        /// Reverse-filters every profile at the average collection speed.
        /// </summary>
        public void ApplyReverseFilter()
        {
            foreach (Profile p in Profiles.Where(p => p != null))
                p.ReverseFilterData(Speeds.Average, Type);
        }

        /// <summary>
        /// Turns the profiles and speeds that run the other way round into the analysis
        /// direction.
        /// </summary>
        public void SyncToAnalysisDirection()
        {
            double distanceFeet = DistanceFeet;
            foreach (Profile p in Profiles.Where(p => p != null && p.AnalysisDir != AnalysisDir))
            {
                p.Reverse();
                p.AnalysisDir = AnalysisDir;
            }
            if (Speeds.AnalysisDir != AnalysisDir)
            {
                Speeds.Reverse(distanceFeet);
                Speeds.AnalysisDir = AnalysisDir;
            }
        }

        /// <summary>
        /// Reads the XML header of a run; on failure the error is logged and an empty run is
        /// returned.
        /// </summary>
        public static RaltalinData Deserialize(Stream stream)
        {
            RaltalinData tmp = new RaltalinData();
            try
            {
                XmlSerializer xmlrs = new XmlSerializer(typeof(RaltalinData));
                var settings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null };
                using (var reader = XmlReader.Create(stream, settings))
                    tmp = (RaltalinData)xmlrs.Deserialize(reader);
            }
            catch (Exception ex)
            {
                RaltalinProGlobal.Write(new StackTrace(true), "RaltalinData", "Deserialize - " + ex.Message);
            }
            return tmp;
        }
    }
}
