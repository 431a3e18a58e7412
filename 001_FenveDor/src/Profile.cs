using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml;
using System.Xml.Serialization;
using Analysis.Filter;
using Analysis.Interpolation;
using Analysis.Statistics;
using UnitsLib;

namespace FenveDor
{
	/// <summary>
	/// Contains the data and parameters for a wheel path profile
	/// </summary>
	[Serializable]
	[Guid("5b76675a-de32-11db-8314-0800200c9a66")]
	public class Profile
	{
		/// <summary>
		/// Create a default unknown profile
		/// </summary>
		public Profile()
		{
			this.Label = "";
			Identifier = new SampleDescript(0, 0);
			SampleRate = 0.25;
			Algorithm = ProfileAlgorithm.Undefined;
		}

		/// <summary>
		/// Create a profile for the given ODS number
		/// </summary>
		/// <param name="ods">The ODS identifier</param>
		public Profile(eODS ods)
		{
			Label = "";
			SampleRate = 0.25;
			// ODS values other than 1 to 5 leave Identifier null.
			switch (ods)
			{
				case eODS.ODS_1:
					Identifier = DefaultSamples.Profile_1.Profile;
					break;
				case eODS.ODS_2:
					Identifier = DefaultSamples.Profile_2.Profile;
					break;
				case eODS.ODS_3:
					Identifier = DefaultSamples.Profile_3.Profile;
					break;
				case eODS.ODS_4:
					Identifier = DefaultSamples.Profile_4.Profile;
					break;
				case eODS.ODS_5:
					Identifier = DefaultSamples.Profile_5.Profile;
					break;
			}
		}

		/// <summary>
		/// Creates a new profile for a given ODS
		/// </summary>
		/// <param name="ods">The ODS being used</param>
		/// <param name="sampledescript">The setup descript for this data</param>
		/// <param name="samplerate">The rate of sampling in milliseconds</param>
		/// <param name="analogfilter">The analog low pass filter, -1 none</param>
		/// <param name="antialiasing">The anti-aliasing filter, -1 for none</param>
		/// <param name="type">The type of hardware, BOTH by default</param>
		/// <param name="attribute">The hardware attribute, Undefined by default</param>
		/// <param name="xOffset">The horizontal position on the vehicle</param>
		/// <param name="yOffset">The vertical position on the vehicle</param>
		public Profile(eODS ods, SampleDescript sampledescript, double samplerate, double analogfilter, int antialiasing,
			DeviceType type, DeviceAttribute attribute, double xOffset, double yOffset)
		{
			string odsname = Enum.GetName(typeof(eODS), ods).Replace("_", " ");
			// A device type of 0 gives no suffix, for example "ODS 1" rather than "ODS 1 (type)".
			string typename = type == 0 ? "" : Enum.GetName(typeof(DeviceType), type);
			this.Label = odsname + (string.IsNullOrEmpty(typename) ? "" : string.Format(" ({0})", typename));
			Identifier = sampledescript;
			SampleRate = samplerate;
			AnalogFilter = analogfilter;
			AntiAliasing = antialiasing;
			Type = type;
			Attribute = attribute;
			XOffset = xOffset;
			YOffset = yOffset;
		}

		/// <summary>
		/// Builds a deep copy of the original profile.
		/// </summary>
		public Profile(Profile original)
		{
			//Copy over all of the basic properties
			Attribute = original.Attribute;
			Type = original.Type;
			XOffset = original.XOffset;
			YOffset = original.YOffset;
			Label = original.Label;
			Engine = original.Engine;
			Identifier = original.Identifier;
			SampleRate = original.SampleRate;
			SampleSpacing = original.SampleSpacing;
			HorizontalCalibrationFactor = original.HorizontalCalibrationFactor;
			HorizontalOffset = original.HorizontalOffset;
			AnalogFilter = original.AnalogFilter;
			AntiAliasing = original.AntiAliasing;
			PrePostRun = original.PrePostRun;
			AnalysisDir = original.AnalysisDir;
			ReverseFilterApplied = original.ReverseFilterApplied;
			//Copy over the data
			ElevationInch = original.ElevationInch.Clone();
			AccelerometerG = original.AccelerometerG.Clone();
			LaserInch = original.LaserInch.Clone();
			if (original.SpeedMph != null)
				SpeedMph = original.SpeedMph.Clone();
			//Filter information
			HighPassFilterFeet = original.HighPassFilterFeet;
			LowPassFilterFeet = original.LowPassFilterFeet;
			CollectionFilterFt = original.CollectionFilterFt;
			Speed = original.Speed;
		}

		/// <summary>
		/// Returns the samples description as an ODS
		/// </summary>
		[XmlIgnore]
		public eODS ODS
		{
			get
			{
				if (Identifier.Identifier == DefaultSamples.Profile_1.Profile.Identifier)
					return eODS.ODS_1;
				if (Identifier.Identifier == DefaultSamples.Profile_2.Profile.Identifier)
					return eODS.ODS_2;
				if (Identifier.Identifier == DefaultSamples.Profile_3.Profile.Identifier)
					return eODS.ODS_3;
				if (Identifier.Identifier == DefaultSamples.Profile_4.Profile.Identifier)
					return eODS.ODS_4;
				if (Identifier.Identifier == DefaultSamples.Profile_5.Profile.Identifier)
					return eODS.ODS_5;
				// Identifiers that match no default sample fall back to ODS 1.
				return eODS.ODS_1;
			}
		}

		/// <summary>
		/// Returns the ODS number as an integer
		/// </summary>
		[XmlIgnore]
		public int OdsNumber
		{
			get
			{
				switch (ODS)
				{
					case eODS.ODS_1:
						return 1;
					case eODS.ODS_2:
						return 2;
					case eODS.ODS_3:
						return 3;
					case eODS.ODS_4:
						return 4;
					case eODS.ODS_5:
						return 5;
					default:
						return 0;
				}
			}
		}

		/// <summary>
		/// The location of the profiling system
		/// </summary>
		[XmlIgnore]
		public ePosition Position
		{
			get
			{
				var position = ePosition.Undefined;
				// Offsets within plus or minus 1 mark the centre, and exactly 0 means the position
				// is undefined.
				if (XOffset < -1)
					position = ePosition.Left;
				else if (XOffset > 1)
					position = ePosition.Right;
				else if (XOffset != 0) position = ePosition.Center;
				return position;
			}
		}

		/// <summary>
		/// The type of hardware used to collect the profile, referenced to horizontal sampling rate
		/// </summary>
		[XmlIgnore]
		public DeviceType Type { get; set; }

		/// <summary>
		/// The brand of hardware used to collect the profile, trigger and analog filter frequencies
		/// </summary>
		[XmlIgnore]
		public DeviceAttribute Attribute
		{
			get { return _attribute; }
			set
			{
				_attribute = value;
				switch (_attribute)
				{
					case DeviceAttribute.DigitalProfilingSystem:
					case DeviceAttribute.DigitalNetworkModule_Profile:
					case DeviceAttribute.NetworkModule_Profiler3K:
						AnalogFilter = 0.0997;
						AntiAliasing = 0;
						break;
					case DeviceAttribute.Point3RadianAnalogFilter_24HzAntiAliasingFilter:
						AnalogFilter = 0.3;
						AntiAliasing = 24;
						break;
					case DeviceAttribute.Point3RadianAnalogFilter_NoAntiAliasingFilter:
						AnalogFilter = 0.3;
						AntiAliasing = 0;
						break;
					case DeviceAttribute.Point7RadianAnalogFilter_75HzAntiAliasingFilter:
						AnalogFilter = 0.7;
						AntiAliasing = 75;
						break;
					case DeviceAttribute.Point7RadianAnalogFilter_NoAntiAliasingFilter:
						AnalogFilter = 0.7;
						AntiAliasing = 0;
						break;
					case DeviceAttribute.Point8RadianAnalogFilter_132HzAntiAliasingFilter:
						AnalogFilter = 0.8;
						AntiAliasing = 132;
						break;
					case DeviceAttribute.Point8RadianAnalogFilter_NoAntiAliasingFilter:
						AnalogFilter = 0.8;
						AntiAliasing = 0;
						break;
					case DeviceAttribute.Point5RadianAnalogFilter_132HzAntiAliasingFilter:
						AnalogFilter = 0.5;
						AntiAliasing = 132;
						break;
				}
				//NOTE: MERLIN g2.3 network modules have a best guess value for this (Device ID 43), value updated by analysis
				DigitalShiftApplied =
					(_attribute == DeviceAttribute.DigitalNetworkModule_Profile ||
					 _attribute == DeviceAttribute.NetworkModule_Profiler3K ||
					 _attribute == DeviceAttribute.DigitalNetworkModule_Compaction ||
					 _attribute == DeviceAttribute.DigitalNetworkModule_Transverse);
			}
		}

		/// <summary>
		/// Holds the source of the sensor used in profile collection
		/// </summary>
		[XmlElement("Engine")]
		public SensorEngine Engine
		{
			// Derived from the attribute; the empty setter only lets XML serialization round-trip
			// the element, and any value read in is discarded.
			get { return IsDigital ? SensorEngine.Digital : SensorEngine.Analog; }
			set { }
		}

		/// <summary>
		/// The algorithm used to construct the profile
		/// </summary>
		[XmlIgnore]
		public ProfileAlgorithm Algorithm { get; set; }

		/// <summary>
		/// Is the profile vertical digital data or analog
		/// </summary>
		[XmlIgnore]
		public bool IsDigital
		{
            get
            {
                bool isDigital = false;

                switch (_attribute)
                {
                    case DeviceAttribute.DigitalProfilingSystem:
                    case DeviceAttribute.DigitalNetworkModule_Profile:
                    case DeviceAttribute.DigitalNetworkModule_RawLaser:
                    case DeviceAttribute.DigitalNetworkModule_PSM:
                    case DeviceAttribute.DigitalNetworkModule_Texture:
                    case DeviceAttribute.DigitalNetworkModule_Compaction:
                    case DeviceAttribute.DigitalNetworkModule_3D_2KCamera:
                    case DeviceAttribute.DigitalNetworkModule_3D_4KCamera:
                    case DeviceAttribute.NetworkModule_Profiler3K:
                    case DeviceAttribute.NetworkModule_Profiler3K_IMU:
                    case DeviceAttribute.DigitalNetworkModule_Transverse:
                        isDigital = true;
                        break;
                    default:
                        isDigital = false;
                        break;
                }
                return isDigital;
            }
		}

		/// <summary>
		/// Gets the trigger delay for digital equipment
		/// </summary>
		[XmlIgnore]
		public double DigitalDelaySec
		{
            get
            {
                double delaySec = 0;

                switch (Type)
                {
                    case DeviceType.SLS5200:
                    case DeviceType.RoLine1K:
                    case DeviceType.Optocator125:
                    case DeviceType.RoadMap:
                    case DeviceType.Optocator180:
                        switch (_attribute)
                        {
                            case DeviceAttribute.Point3RadianAnalogFilter_24HzAntiAliasingFilter:
                                delaySec = 0.0375;
                                break;
                            case DeviceAttribute.Point8RadianAnalogFilter_132HzAntiAliasingFilter:
                                delaySec = 0.006818181818181819;
                                break;
                            case DeviceAttribute.Point7RadianAnalogFilter_75HzAntiAliasingFilter:
                                delaySec = 0.012;
                                break;
                            case DeviceAttribute.DigitalProfilingSystem:
                                delaySec = 0.02;
                                break;
                            default:
                                delaySec = 0;
                                break;
                        }
                        break;
                    case DeviceType.RoLine3K:
                        delaySec = 0.305;
                        break;
                    case DeviceType.AR700:
                    case DeviceType.Gocator2342:
                    case DeviceType.AR550:
                        delaySec = 0.02;
                        break;
                    default:
                        delaySec = 0;
                        break;
                }
                return delaySec;
            }
        }

		/// <summary>
		/// Returns the number of samples in the run
		/// </summary>
		[XmlIgnore]
		public uint SampleCount
		{
			get { return ElevationInch.Count; }
		}

		/// <summary>
		/// Returns the number of Inches between samples
		/// </summary>
		[XmlIgnore]
		public double SampleSpacing
		{
			get
			{
				// A spacing set explicitly always takes priority over the value derived from
				// SampleRate.
				if (!_sampleSpacing.HasValue)
					return (int)(HorizontalCalibrationFactor * SampleRate) / HorizontalCalibrationFactor;
				return _sampleSpacing.Value;
			}
			set { _sampleSpacing = value; }
		}

		/// <summary>
		/// Returns the number of feet in the pre-run
		/// </summary>
		[XmlIgnore]
		public double PreRunFeet
		{
			get { return ElevationInch.Pre.Count * SampleSpacing; }
		}

		/// <summary>
		/// Returns the number of feet in the collection
		/// </summary>
		[XmlIgnore]
		public double CollectionFeet
		{
			get
			{
				var len = ElevationInch.Run.Count*SampleSpacing;
				// The last sample is measured as a point, not a span, so n samples cover (n - 1)
				// spacings. For example, 5 samples at 0.25 give 1.25 - 0.25 = 1.0 ft. A run of one
				// sample or less is left as it is.
				return len - (len > SampleSpacing ? SampleSpacing : 0);
			}
		}

		/// <summary>
		/// Returns the number of feet in the post run
		/// </summary>
		[XmlIgnore]
		public double PostRunFeet
		{
			get { return ElevationInch.Post.Count*SampleSpacing; }
		}

		/// <summary>
		/// Returns the total number of feet
		/// </summary>
		[XmlIgnore]
		public double TotalFeet
		{
			get { return ElevationInch.Count*SampleSpacing; }
		}
        /// <summary>
        /// Returns an array of double measurements from the buffered pre-run data
        /// </summary>
        [XmlIgnore]
        public double[] PreRunLocations
        {
            get
            {
                var len = SampleSpacing;
                var tmpArray = new double[PreRunData.Length];
                var sum = -len;
                // Pre-run locations are negative and run toward zero, so the last pre-run sample
                // sits one spacing before collection point 0.
                for (var i = tmpArray.Length - 1; i >= 0; i--)
                {
                    tmpArray[i] = sum;
                    sum -= len;
                }
                return tmpArray;
            }
        }
		/// <summary>
		/// Gets the full preRun Location array from the list
		/// </summary>
		[XmlIgnore]
		public double[] FullPreRunLocations
		{
			get
			{
				var len = SampleSpacing;
				var tmpArray = new double[ElevationInch.Pre.Count];
				var sum = -len;
				for (var i = tmpArray.Length - 1; i >= 0; i--)
				{
					tmpArray[i] = sum;
					sum -= len;
				}
				return tmpArray;
			}
		}
		/// <summary>
		/// Returns an array of double measurements from the run
		/// </summary>
		[XmlIgnore]
		public double[] CollectionLocations
		{
			get
			{
				var len = SampleSpacing;
				//calculate our locations
				var tmp = new double[ElevationInch.Run.Count];
				for (var i = 0; i < tmp.Length; i++)
					tmp[i] = i*len;
				return tmp;
			}
		}

		/// <summary>
		/// Gets the full collection Location Array from the list
		/// </summary>
		[XmlIgnore]
		public double[] FullCollectionLocationsFeet
		{
			get
			{
				List<double> locations = new List<double>();
				locations.AddRange(FullPreRunLocations);
				locations.AddRange(CollectionLocations);
				locations.AddRange(FullPostRunLocations);
				return locations.ToArray();
			}
		}
		/// <summary>
		/// Returns an array of double measurements from the buffered post-run data
		/// </summary>
		[XmlIgnore]
		public double[] PostRunLocations
		{
			get
			{
				var len = SampleSpacing;
				var tmp = new double[PostRunData.Length];
				//calculate our locations
				for (var i = 0; i < tmp.Length; i++)
					tmp[i] = CollectionFeet + (i + 1)*len;
				return tmp;
			}
		}


		/// <summary>
		/// Gets the full post locations array
		/// </summary>
		[XmlIgnore]
		public double[] FullPostRunLocations
		{
			get
			{
				var len = SampleSpacing;
				var tmp = new double[ElevationInch.Post.Count];
				for (var i = 0; i < tmp.Length; i++)
				{
					tmp[i] = CollectionFeet + (i + 1)*len;
				}
				return tmp;
			}
		}

		/// <summary>
		/// Returns the prerun data, use this one as it buffers the data
		/// </summary>
		[XmlIgnore]
		public double[] PreRunData
		{
			get { return ElevationInch.PreTrimmed(PadPrePostRun, PrePostRun, SampleSpacing); }
		}

		/// <summary>
		/// Returns the collection data
		/// </summary>
		[XmlIgnore]
		public double[] CollectionData
		{
			get { return ElevationInch.Run.ToArray(); }
		}

		/// <summary>
		/// Returns the collection data in a completely bug-free way.  Making copies for NPMG!
		/// </summary>
		[XmlIgnore]
		public double[] CollectionDataArraySafe
		{
			get
			{
				// Returns a fresh copy under the lock so callers do not share the channel's list.
				lock (_lockObject)
				{
					return CollectionData.ToArray();
				}
			}
		}
		/// <summary>
		/// Returns the post run data, use this one as it buffers the data
		/// </summary>
		[XmlIgnore]
		public double[] PostRunData
		{
			get { return ElevationInch.PostTrimmed(PadPrePostRun, PrePostRun, SampleSpacing); }
		}
		
		/// <summary>
		/// Returns an array of the pre-run Profilgraph data in Ft-In.
		/// </summary>
		/// <param name="pad">Pads the front of the buffer with data to account for distance traveled until data could be collected</param>
		public double[] GetPreRunData(bool pad)
		{
			// Number of whole samples that fit in PrePostRun feet. For example, 500 / 0.25 = 2000.
			var totalPoints = (int)(PrePostRun/SampleSpacing);
			var tmpData = new double[0];
			//If we have plenty of elevation data
			if (ElevationInch.Pre.Count > totalPoints)
			{
				tmpData = new double[totalPoints];
				// Keeps the samples nearest the collection, meaning the tail of the pre-run.
				ElevationInch.Pre.CopyTo(ElevationInch.Pre.Count - totalPoints, tmpData, 0, totalPoints);
			}
			else //We dont have enough data to fill the pre-run
				if (pad)
				{
					tmpData = new double[totalPoints];
					//If we have some data, extrapolate square back towards beginning of buffer
					if (ElevationInch.Pre.Count > 0)
					{
						//Copy over the decimal data linear to the start of the buffer
						ElevationInch.Pre.CopyTo(0, tmpData, totalPoints - ElevationInch.Pre.Count,
							ElevationInch.Pre.Count);
						//Extrapolate the missing data from the first data in the series by starting a highpass and running it backwards
						var hp = new HighPassLegacy(SampleSpacing, AnalogFilter, Speed);
						var tmp = ElevationInch.Pre[0];
						// Fills backwards from the earliest real sample, feeding a constant input
						// through a fresh high-pass filter.
						for (var i = totalPoints - ElevationInch.Pre.Count - 1; i >= 0; i--)
							tmpData[i] = hp.Filter(tmp);
					}
				}
				else
				{
					tmpData = ElevationInch.Pre.ToArray();
				}
			return tmpData;
		}

		/// <summary>
		/// Returns an array of the post run profilegraph data in Ft-In.
		/// </summary>
		public double[] GetPostRunData(bool pad)
		{
			var totalPoints = (int)(PrePostRun / SampleSpacing);
			var tmpData = new double[0];
			//If we have plenty of elevation data
			if (ElevationInch.Post.Count > totalPoints)
			{
				tmpData = new double[totalPoints];
				// Keeps the samples nearest the collection, meaning the head of the post-run.
				ElevationInch.Post.CopyTo(0, tmpData, 0, totalPoints);
			} //We dont have enough data to fill the post-run
			else if (pad)
			{
				tmpData = new double[totalPoints];
				//If we have some data, extrapolate square to end of buffer
				if (ElevationInch.Post.Count > 0)
				{
					//Copy over the decimal data linear to the start of the buffer
					ElevationInch.Post.CopyTo(0, tmpData, 0, ElevationInch.Post.Count);
					//Extrapolate the missing data from the last data in the series by starting a highpass and running it forewards
					var hp = new HighPassLegacy(SampleSpacing, AnalogFilter, Speed);
					var tmp = ElevationInch.Post[ElevationInch.Post.Count - 1];
					for (var i = ElevationInch.Post.Count; i < tmpData.Length; i++)
						tmpData[i] = hp.Filter(tmp);
				}//If we dont have postrun data, use the data from the elevation[run.Count-1]
				else
				{
					var hp = new HighPassLegacy(SampleSpacing, AnalogFilter, Speed);
					// With no post-run at all, padding grows from the last collection sample; this
					// assumes the run is not empty.
					var tmp = ElevationInch.Run[ElevationInch.Run.Count - 1];
					//Start a highpass and run it backwards from that data
					for (var i = 0; i < tmpData.Length; i++)
						tmpData[i] = hp.Filter(tmp);
				}
			}else
			{
				tmpData = ElevationInch.Post.ToArray();
			}
			return tmpData;
		}
		/// <summary>
		/// Adds an alarm to the profile at the specified feet
		/// </summary>
		/// <param name="source">The alarm being added</param>
		/// <param name="feet">The distance offset in feet</param>
		public void AddAlarm(ProfileAlarmSource source, double feet)
		{
			lock (_lockObject)
			{
				// Alarms are added under the lock; Reverse changes the list without taking it.
				AlarmList.Add(new ProfileAlarm(source, feet));
			}
		}

		#region DATA INTERPOLATION PUBLIC FUNCTIONS
		/// <summary>
		/// Method to interpolate a double array of any length to a new desired offset
		/// </summary>
		private double[] InterpolateDoubleArray(double[] prd, double FeetPerSample)
		{
			//Create the array and setup initial values
			var tmpArray = new double[(int)((prd.Length * SampleSpacing) / FeetPerSample)];
			//Create base values
			var baseFt = new double[prd.Length];
			for (var i = 0; i < baseFt.Length; i++)
				baseFt[i] = i * SampleSpacing;
			//Setup CubicSpline algorithm
			// ReSharper disable once InconsistentNaming
			if (baseFt.Length > 3)
			{
				var CSInterp = new CubicSpline(baseFt, prd, false);
				for (var i = 0; i < tmpArray.Length; i++)
					tmpArray[i] = CSInterp.Interpolate(i * FeetPerSample);
			}
			return tmpArray;
		}

		/// <summary>
		/// Method to interpolate a double array of any length to a new desired offset
		/// </summary>
		private double[] InterpolateFloatArray(float[] prd, double FeetPerSample)
		{
			//Create the array and setup initial values
			var tmpArray = new double[(int)((prd.Length * SampleSpacing) / FeetPerSample)];
			//Create base values
			var baseFt = new double[prd.Length];
			for (var i = 0; i < baseFt.Length; i++)
				baseFt[i] = i * SampleSpacing;
			//Setup CubicSpline algorithm
			// ReSharper disable once InconsistentNaming
			if (baseFt.Length > 3)
			{
				var CSInterp = new CubicSpline(baseFt, Array.ConvertAll(prd, x => (double)x), false);
				for (var i = 0; i < tmpArray.Length; i++)
					tmpArray[i] = (float)(CSInterp.Interpolate(i * FeetPerSample));
			}
			return tmpArray;
		}

		/// <summary>
		/// Returns the InterpolatedPreRunData to the specified Feet per Sample.
		/// </summary>
		public double[] InterpolatedPreRun(double FeetPerSample)
		{
			return InterpolateDoubleArray(PreRunData, FeetPerSample);
		}

		/// <summary>
		/// Returns the InterpolatedCollectionData to the specified Feet per Sample.
		/// </summary>
		public double[] InterpolatedCollection(double FeetPerSample)
		{
			if (ElevationInch.Run.Count <= 0)
				return new double[0];
			// The +1 keeps the end point. For example, 10 ft at 0.5 ft per sample gives 21 points,
			// from 0 to 10.
			var interpFt = new double[(int) (CollectionFeet/FeetPerSample) + 1];
			var interp =
				new CubicSpline(CollectionLocations, ElevationInch.Run.ToArray(),false);
			for (var i = 0; i < interpFt.Length; i++)
				interpFt[i] = interp.Interpolate(i*FeetPerSample);
			return interpFt;
		}

		/// <summary>
		/// Returns the InterpolatedPostRunData to the specified Feet per Sample.
		/// </summary>
		public double[] InterpolatedPostRun(double FeetPerSample)
		{
			return InterpolateDoubleArray(PostRunData, FeetPerSample);
		}

		/// <summary>
		/// Returns the InterpolatedPreRunLaserData to the specified Feet per Sample.
		/// </summary>
		public double[] InterpolatedPreRunLaser(double FeetPerSample)
		{
			return InterpolateDoubleArray(LaserInch.PreTrimmed(PadPrePostRun, PrePostRun, SampleSpacing), FeetPerSample);
		}

		/// <summary>
		/// Returns the InterpolatedCollectionData to the specified Feet per Sample.
		/// </summary>
		public double[] InterpolatedCollectionLaser(double FeetPerSample)
		{
			if (LaserInch.Run.Count <= 0)
				return new double[0];
			var collectionLocations = CollectionLocations;
			var interpFt = new double[(int)(CollectionFeet / FeetPerSample) + 1];
			var XaxisValues = new double[collectionLocations.Length];
			for (var i = 0; i < XaxisValues.Length; i++)
			{
				XaxisValues[i] = collectionLocations[i];
			}
			var interp =
				new CubicSpline(XaxisValues, LaserInch.Run.ToArray(), false);
			for (var i = 0; i < interpFt.Length; i++)
				interpFt[i] = interp.Interpolate(i * FeetPerSample);
			return interpFt;
		}

		/// <summary>
		/// Returns the InterpolatedPostRunLaserData to the specified Feet per Sample.
		/// </summary>
		public double[] InterpolatedPostRunLaser(double FeetPerSample)
		{
			return InterpolateDoubleArray(LaserInch.PostTrimmed(PadPrePostRun, PrePostRun, SampleSpacing), FeetPerSample);
		}

		/// <summary>
		/// Returns the InterpolatedPreRunLaserData to the specified Feet per Sample.
		/// </summary>
		public double[] InterpolatedPreRunAccelerometer(double FeetPerSample)
		{
			return InterpolateDoubleArray(AccelerometerG.PreTrimmed(PadPrePostRun, PrePostRun, SampleSpacing), FeetPerSample);
		}

		/// <summary>
		/// Returns the InterpolatedCollectionData to the specified Feet per Sample.
		/// </summary>
		public double[] InterpolatedCollectionAccelerometer(double FeetPerSample)
		{
			if (AccelerometerG.Run.Count <= 0)
				return new double[0];
			var collectionLocations = CollectionLocations;
			var interpFt = new double[(int)(CollectionFeet / FeetPerSample) + 1];
			var XaxisValues = new double[collectionLocations.Length];
			for (var i = 0; i < XaxisValues.Length; i++)
			{
				// Locations are rounded through float before the spline is built.
				XaxisValues[i] = (float)collectionLocations[i];
			}
			var interp =
				new CubicSpline(XaxisValues, AccelerometerG.Run.ToArray(), false);
			for (var i = 0; i < interpFt.Length; i++)
				interpFt[i] = interp.Interpolate(i * FeetPerSample);
			return interpFt;
		}

		/// <summary>
		/// Returns the InterpolatedPostRunLaserData to the specified Feet per Sample.
		/// </summary>
		public double[] InterpolatedPostRunAccelerometer(double FeetPerSample)
		{
			return InterpolateDoubleArray(AccelerometerG.PostTrimmed(PadPrePostRun, PrePostRun, SampleSpacing), FeetPerSample);
		}

		/// <summary>
		/// Returns the InterpolatedPreRunTemperatureData to the specified Feet per Sample.
		/// </summary>
		public double[] InterpolatedPreRunTemperature(double FeetPerSample)
		{
			return InterpolateFloatArray(TemperatureF.PreTrimmed(PadPrePostRun, PrePostRun, SampleSpacing), FeetPerSample);
		}

		/// <summary>
		/// Returns the InterpolatedCollectionTemperatureData to the specified Feet per Sample.
		/// </summary>
		public double[] InterpolatedCollectionTemperature(double FeetPerSample)
		{
			if (TemperatureF.Run.Count <= 0)
				return new double[0];
			var collectionLocations = CollectionLocations;
			var interpFt = new double[(int)(CollectionFeet / FeetPerSample) + 1];
			var XaxisValues = new double[collectionLocations.Length];
			for (var i = 0; i < XaxisValues.Length; i++)
			{
				XaxisValues[i] = (float)collectionLocations[i];
			}
			var interp =
				new CubicSpline(XaxisValues, TemperatureF.Run.Select(d => (double)d).ToArray(), false);
			for (var i = 0; i < interpFt.Length; i++)
				interpFt[i] = interp.Interpolate(i * FeetPerSample);
			return interpFt;
		}

		/// <summary>
		/// Returns the InterpolatedPostRunTemperatureData to the specified Feet per Sample.
		/// </summary>
		public double[] InterpolatedPostRunTemperature(double FeetPerSample)
		{
			return InterpolateFloatArray(TemperatureF.PostTrimmed(PadPrePostRun, PrePostRun, SampleSpacing), FeetPerSample);
		}

		#endregion

		/// <summary>
		/// Reverses the profile, pre-run datas become collection, collection data becomes pre-run and post-run becomes collection (in reverse).
		/// </summary>
		public void Reverse()
		{
			//Reverse the alarm locations
			var lastFeet = CollectionLocations.Last();
			foreach (var alarm in AlarmList)
			{
				// For example, with the last location at 100 ft, an alarm at 30 ft moves to 70 ft.
				alarm.OffsetFeet = lastFeet - alarm.OffsetFeet;
			}
			//Reverse the data pools
			ElevationInch.Reverse();
			LaserInch.Reverse();
			AccelerometerG.Reverse();
			TemperatureF.Reverse();
			//Reverse the alarms
			AlarmList.Reverse();
		}

		/// <summary>
		/// Applies the reverse filter with the given speed
		/// </summary>
		/// <param name="CollectionSpeed">The average collection speed in mph</param>
		/// <param name="profiler">Profiler type to determine which filters to use: RTP does best with bandpass, ALL others do best with highpass</param>
		public void ReverseFilterData(double CollectionSpeed, ProfilerType profiler = ProfilerType.HighSpeed)
		{
			// Speed is always recorded, even when no filter is applied.
			Speed = CollectionSpeed;
			// The reverse filter is applied at most once; later calls on a real-time profiler
			// instead detrend the run and then low-pass filter it.
			if (!ReverseFilterApplied)
			{
				//RTP gets a bandpass filter applied
				if (profiler == ProfilerType.RealTime && CollectionLocations.Length > 0)
				{
					// Filtering runs post, run, then pre, which is travelling backwards along the
					// road.
					var bandPassFilter = new BandPassLegacy(1 / SampleSpacing, 2, 200);
					//Get our data
					var pre = ElevationInch.Pre.ToArray();
					var run = ElevationInch.Run.ToArray();
					var post = ElevationInch.Post.ToArray();
					//Filter them backwards
					bandPassFilter.ReverseFilter(ref post);
					bandPassFilter.ReverseFilter(ref run);
					bandPassFilter.ReverseFilter(ref pre);
					//Set our data
					ElevationInch.Pre = new List<double>(pre);
					ElevationInch.Run = new List<double>(run);
					ElevationInch.Post = new List<double>(post);
					ReverseFilterApplied = true;
				}
				//Everyone else gets a highpass filter applied
				else if (PostRunData.Length > 10 && CollectionSpeed > 5 && AnalogFilter > 0)
				{
					var highPassFilter = new HighPassLegacy(SampleSpacing, AnalogFilter, CollectionSpeed);
					//Get our data
					var pre = ElevationInch.Pre.ToArray();
					var run = ElevationInch.Run.ToArray();
					var post = ElevationInch.Post.ToArray();
					//Filter them
					highPassFilter.ReverseFilter(ref post);
					highPassFilter.ReverseFilter(ref run);
					highPassFilter.ReverseFilter(ref pre);
					//Set our data
					ElevationInch.Pre = new List<double>(pre);
					ElevationInch.Run = new List<double>(run);
					ElevationInch.Post = new List<double>(post);
					CollectionFilterFt = highPassFilter.collection_filter_ft;
					ReverseFilterApplied = true;
				}
			}
			else
			{
				//RTP needs a detrended filter applied
				if (profiler == ProfilerType.RealTime && CollectionLocations.Length > 0)
				{
					var run = ElevationInch.Run.ToArray();
					TrendLine.RemoveTrendLine(ref run);
					ElevationInch.Run = new List<double>(run);
					LowPassFilter(1);
				}
			}
		}

		/// <summary>
		/// High pass filters the course contours at the specified feet per cycle
		/// </summary>
		/// <param name="CutoffFeet">The cutoff feet for the filter</param>
		public void HighPassFilter(double CutoffFeet)
		{
			//If we are higher than the new filter length, apply the new one
			if (HighPassFilterFeet == 0 || HighPassFilterFeet > CutoffFeet)
			{
				var pre = new double[0];
				var run = new double[0];
				var post = new double[0];
				Butterworth.HighPassCopy(CutoffFeet, SampleSpacing, ElevationInch.Pre.ToArray(), ElevationInch.Run.ToArray(),
					ElevationInch.Post.ToArray(), out pre, out run, out post);
				ElevationInch.Pre = new List<double>(pre);
				ElevationInch.Run = new List<double>(run);
				ElevationInch.Post = new List<double>(post);
				HighPassFilterFeet = CutoffFeet;
			}
		}

		public void LowPassFilter(double CutoffFeet)
		{
			//If we are higher than the new filter length, apply the new one
			if (LowPassFilterFeet == 0 || LowPassFilterFeet < CutoffFeet)
			{
				var pre = new double[0];
				var run = new double[0];
				var post = new double[0];
				Butterworth.LowPass(CutoffFeet, SampleSpacing, ElevationInch.Pre.ToArray(), ElevationInch.Run.ToArray(),
					ElevationInch.Post.ToArray(), out pre, out run, out post);
				ElevationInch.Pre = new List<double>(pre);
				ElevationInch.Run = new List<double>(run);
				ElevationInch.Post = new List<double>(post);
				LowPassFilterFeet = CutoffFeet;
			}
		}

		public void DigitalShiftData(double DigitalDelay, Speeds SystemSpeedData, Speeds GpsSpeedData, double OffsetIn, double DmiDelay = 0)
		{
			// OffsetIn is in inches, and the locations below are in feet.
			double horizontalOffset = OffsetIn / Conversions.FEET_TO_INCHES;
            // Runs only once per profile and only when there is some collection distance; digital
            // network-module attributes set the flag ahead of time, so they skip this.
            if (!DigitalShiftApplied && CollectionFeet > 0)
			{
				// The flag is set before any work is done, so a failed shift is not retried on the
				// next call.
				DigitalShiftApplied = true;
				try
				{
					// The shifted point set spans pre-run, collection and post-run in that order,
					// so newLocations stays in ascending order for the spline as long as each
					// shift is small next to the sample spacing.
					var totalPointsToShift = FullPreRunLocations.Length + (ElevationInch.Run.Count) + FullPostRunLocations.Length;
					// These are feet per mph: multiplying by a speed in mph
					// gives the distance covered during the delay. For example, 60 mph with a 0.02
					// s delay covers about 88 * 0.02 = 1.76 ft.
					var gpsFeetPerMph = Conversions.MPH_TO_FPS * DigitalDelay;
					// The DMI delay is negated so that it moves points the opposite way to the GPS
					// delay; it only applies when GPS speed data was given.
					var dmiFeetPerMph = Conversions.MPH_TO_FPS * -DmiDelay;
					var newLocations = new double[totalPointsToShift];
					var newElevations = new double[totalPointsToShift];
					//Build cubic spline interpolaters for speed data
					CubicSpline sysSpeedSpl = SystemSpeedData.BuildCubicSpline(false);
					// A cubic spline needs more than three points, so GPS speed with three or
					// fewer collection values is ignored and its term drops to zero.
					CubicSpline gpsSpeedSpl = GpsSpeedData.CollectionValues.Count > 3 ? GpsSpeedData.BuildCubicSpline(false) : null;
					//Shift the points
					int idx = 0;
					//PreRun
					var preLocs = FullPreRunLocations;
					var preDat = ElevationInch.Pre.ToArray();
					for (var i = 0; i < preLocs.Length; i++)
					{
						//Method uses mph data to determine profile shift, this allows us
						//to determine the shift if the profiler stopped for any period of time
						newLocations[idx] = preLocs[i]
						                    - sysSpeedSpl.Interpolate(preLocs[i]) * gpsFeetPerMph
						                    - (gpsSpeedSpl != null ? gpsSpeedSpl.Interpolate(preLocs[i]) * dmiFeetPerMph : 0)
						                    - horizontalOffset;
						newElevations[idx] = preDat[i];
						idx++;
					}
					//Collections
					var colLocs = CollectionLocations;
					var colDat = ElevationInch.Run.ToArray();
					for (var i = 0; i < colLocs.Length; i++)
					{
						//Method uses mph data to determine profile shift, this allows us
						//to determine the shift if the profiler stopped for any period of time
						newLocations[idx] = colLocs[i]
						                    - sysSpeedSpl.Interpolate(colLocs[i]) * gpsFeetPerMph
						                    - (gpsSpeedSpl != null ? gpsSpeedSpl.Interpolate(colLocs[i]) * dmiFeetPerMph : 0)
						                    - horizontalOffset;
						newElevations[idx] = colDat[i];
						idx++;
					}
					//PostRun
					var postLocs = FullPostRunLocations;
					var postDat = ElevationInch.Post.ToArray();
					for (var i = 0; i < postLocs.Length; i++)
					{
						//Method uses mph data to determine profile shift, this allows us
						//to determine the shift if the profiler stopped for any period of time
						newLocations[idx] = postLocs[i]
						                    - sysSpeedSpl.Interpolate(postLocs[i]) * gpsFeetPerMph
						                    - (gpsSpeedSpl != null ? gpsSpeedSpl.Interpolate(postLocs[i]) * dmiFeetPerMph : 0)
						                    - horizontalOffset;
						newElevations[idx] = postDat[i];
						idx++;
					}
					//Get offsets
					var preOffset = 0.0;
					// If the speed trace is empty or throws, the offset stays 0 and the limit
					// falls back to the unshifted first location.
					try
					{
						var startSpeed = SystemSpeedData.FullSpeedMPH[0];
						preOffset = 
							startSpeed * gpsFeetPerMph
							- (gpsSpeedSpl != null ? startSpeed * dmiFeetPerMph : 0)
							- horizontalOffset;
					}
					catch
					{
					}
					var postOffset = 0.0;
					try
					{
						var stopSpeed = SystemSpeedData.Last;
						postOffset = -(stopSpeed)*gpsFeetPerMph
						             + (gpsSpeedSpl != null ? -(stopSpeed*dmiFeetPerMph) : 0)
						             - horizontalOffset;
					}
					catch
					{
					}
					//Calculate our limits
					var preFt = (FullPreRunLocations.Length > 0 ? FullPreRunLocations[0] : colLocs.Length > 0 ? colLocs[0] : 0) + preOffset;
					// The post-run limit reads colLocs when there is no post-run, so a profile
					// with no collection samples would fail here; the CollectionFeet > 0 check
					// above keeps that case out.
					var postFt = (FullPostRunLocations.Length > 0 ? FullPostRunLocations[FullPostRunLocations.Length - 1] : colLocs[colLocs.Length - 1]) + postOffset;
					//Instantiate our interpolator
					var interp = new CubicSpline(newLocations, newElevations, false);
					//Interpolate our prerun
					var filtered = new List<double>();
					var locations = FullPreRunLocations;
					for (var i = 0; i < locations.Length; i++)
					{
						// Pre-run samples whose shifted position falls at or before preFt are
						// dropped rather than extrapolated, so the pre-run can come out shorter
						// than it went in.
						if (locations[i] > preFt)
							filtered.Add(interp.Interpolate(locations[i]));
					}
					//Apply the pre-run
					ElevationInch.Pre = new List<double>(filtered.ToArray());
					ElevationInch.Pre.TrimExcess();
					//Interpolate our collection
					filtered = new List<double>();
					locations = CollectionLocations;
					for (var i = 0; i < locations.Length; i++)
					{
						filtered.Add(interp.Interpolate(locations[i]));
					}
					//Apply the collection
					ElevationInch.Run = new List<double>(filtered.ToArray());
					ElevationInch.Run.TrimExcess();
					//Interpolate our post-run
					filtered = new List<double>();
					locations = FullPostRunLocations;
					for (var i = 0; i < locations.Length; i++)
					{
						// Post-run samples at or past postFt are dropped the same way, so after
						// the shift the post-run can lose samples from its far end.
						if (locations[i] < postFt)
							filtered.Add(interp.Interpolate(locations[i]));
					}
					//Apply the post-run
					ElevationInch.Post = new List<double>(filtered.ToArray());
					ElevationInch.Post.TrimExcess();
				}
				catch (Exception ex)
				{
					RaltalinProGlobal.Write(new StackTrace(true), "Profile", "DigitalShiftData exception. - " + ex.Message);
				}
			}
		}

		/// <summary>
		/// Subtracts the collection average from all of the elevation data
		/// </summary>
		public void SubtractAverage()
		{
			// Guards against subtracting twice; AddAverage restores the same stored value.
			if (_profilographAverageSubtracted) return;
			//Calculate our average
			_profilographAverage = ElevationInch.Run.Average();
			//Subtract the average
			for (int i = 0; i < ElevationInch.Pre.Count; i++)
			{
				ElevationInch.Pre[i] -= _profilographAverage;
			}
			for (int i = 0; i < ElevationInch.Run.Count; i++)
			{
				ElevationInch.Run[i] -= _profilographAverage;
			}
			for (int i = 0; i < ElevationInch.Post.Count; i++)
			{
				ElevationInch.Post[i] -= _profilographAverage;
			}
			_profilographAverageSubtracted = true;
		}

		/// <summary>
		/// Adds the previously subtracted average back to all of the elevation data
		/// </summary>
		public void AddAverage()
		{
			// Has no effect unless SubtractAverage has run; the flag makes the two methods
			// strictly alternate.
			if (!_profilographAverageSubtracted) return;
			//Add the average
			for (int i = 0; i < ElevationInch.Pre.Count; i++)
			{
				ElevationInch.Pre[i] += _profilographAverage;
			}
			for (int i = 0; i < ElevationInch.Run.Count; i++)
			{
				ElevationInch.Run[i] += _profilographAverage;
			}
			for (int i = 0; i < ElevationInch.Post.Count; i++)
			{
				ElevationInch.Post[i] += _profilographAverage;
			}
			_profilographAverageSubtracted = false;
		}

		#region Serialization Functions
		/// <summary>
		/// Serializes the profile to XML bytes
		/// </summary>
		public byte[] Serialize()
		{
			// On failure an empty array is returned and the error is logged.
			byte[] stream = new byte[0];
			try
			{
				XmlSerializer xmlser = new XmlSerializer(typeof(Profile));
				MemoryStream mss = new MemoryStream();
				xmlser.Serialize(mss, this);
				mss.Seek(0, SeekOrigin.Begin);
				stream = mss.ToArray();
				mss.Close();
			}
			catch (Exception ex)
			{
				RaltalinProGlobal.Write(new StackTrace(true), "Profile", "Serialize - " + ex.Message);
			}
			return stream;
		}

		/// <summary>
		/// Deserializes a profile from XML bytes
		/// </summary>
		public static Profile Deserialize(byte[] b)
		{
			// On any failure a default profile is returned rather than null.
			Profile tmp = new Profile();
			try
			{
				XmlSerializer xmlrs = new XmlSerializer(typeof(Profile));
				MemoryStream mss = new MemoryStream(b);
				mss.Seek(0, SeekOrigin.Begin);
				// DTDs are prohibited and no resolver is used, so external entities are not
				// loaded.
				var settings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null };
				using (var reader = XmlReader.Create(mss, settings))
					tmp = (Profile)xmlrs.Deserialize(reader);
				mss.Close();
			}
			catch (Exception ex)
			{
				RaltalinProGlobal.Write(new StackTrace(true), "Profile", "Deserialize - " + ex.Message);
			}
			return tmp;
		}
		#endregion
		/// <summary>
		/// The label describing this data collection
		/// </summary>
		[XmlElement("Label")]
		public string Label;

		/// <summary>
		/// The sample descript identifying this as an ODS
		/// </summary>
		[XmlElement("Identifier")]
		public SampleDescript Identifier;

		/// <summary>
		/// The rate at which data was collected in milliseconds
		/// </summary>
		[XmlElement("SampleRate")]
		public double SampleRate { get; set; }

		/// <summary>
		/// Multiplication factor for inches and feet per sample
		/// </summary>
		[XmlElement("HorizontalCalibrationFactor")]
		public double HorizontalCalibrationFactor { get; set; } = 80;

		/// <summary>
		/// The offset in inches to adjust the speed data in inches
		/// </summary>
		[XmlElement("HorizontalOffset")]
		public double HorizontalOffset;

		/// <summary>
		/// The analog low pass filter cycles per inch (Low pass)
		/// </summary>
		[XmlElement("AnalogFilter")]
		public double AnalogFilter { get; set; }

		/// <summary>
		/// The digital cutoff in Hz (Low Pass)
		/// </summary>
		[XmlElement("AnitiAliasingFilter")]
		public int AntiAliasing { get; set; }

		/// <summary>
		/// track if we have applied the digital shift
		/// </summary>
		[XmlIgnore]
		public bool DigitalShiftApplied { get; private set; }

		/// <summary>
		/// The offset of the horizontal x0
		/// </summary>
		public double XOffset;

		/// <summary>
		/// The offset of the vertical
		/// </summary>
		public double YOffset;

		/// <summary>
		/// 2G conversion for the accelerometer device
		/// </summary>
		[XmlIgnore]
		public double AccelerometerScale2G;

		/// <summary>
		/// The distance in inches that the inch of the line begins at
		/// </summary>
		[XmlIgnore]
		public double BiasInch { get; set; }

		/// <summary>
		/// The zero line of the laser device
		/// </summary>
		[XmlIgnore]
		public double LaserZero;

		/// <summary>
		/// The microns per inch of the laser device
		/// </summary>
		[XmlIgnore]
		public double LaserScaleOneInch;

		/// <summary>
		/// If enabled will pad the prerun data length out if there is not enough data
		/// </summary>
		[XmlIgnore]
		public bool PadPrePostRun;

		/// <summary>
		/// The pre/post run length in feet
		/// </summary>
		[XmlElement("PrePostRun")]
		public double PrePostRun { get; set; } = 500;

		/// <summary>
		/// The offset to calibrate the distance between the trigger and sample collection
		/// </summary>
		[XmlIgnore]
		public double TriggerOffset;

		/// <summary>
		/// Holds the direction of collection
		/// </summary>
		[XmlElement("AnalysisDir")]
		public AnalysisDirection AnalysisDir;

		/// <summary>
		/// True if our data has been reverse filtered, this is a global setting and relevent to VI onl for this
		/// </summary>
		[XmlIgnore]
		public bool ReverseFilterApplied;

		/// <summary>
		/// The hardware of the profiling system used
		/// </summary>
		private DeviceAttribute _attribute;

		/// <summary>
		/// High pass filter cutoff feet
		/// </summary>
		[XmlIgnore]
		public double HighPassFilterFeet { get; private set; }

		/// <summary>
		/// Low pass filter cutoff feet
		/// </summary>
		[XmlIgnore]
		public double LowPassFilterFeet { get; private set; }

		/// <summary>
		/// Collection filter length calculated during highpass filter application
		/// </summary>
		[XmlElement("collection_filter_ft")]
		public double CollectionFilterFt;

		/// <summary>
		/// How long the collection filter will last in seconds
		/// </summary>
		[XmlIgnore]
		public double CollectionFilterSeconds;

		/// <summary>
		/// Look out VG and NPMG, VI has a 361 error
		/// </summary>
		[XmlIgnore]
		public double ZaldaTix361Error { get; set; }

		/// <summary>
		/// Lock object to prevent data thread errors with NPMG.  Use of the object for other programs is acceptable
		/// </summary>
		private object _lockObject = new object();

		/// <summary>
		/// Elevation data in feet
		/// </summary>
		[XmlIgnore]
		public ProfileChannel<double> ElevationInch = new ProfileChannel<double>();

		/// <summary>
		/// List of alarms in the profile
		/// </summary>
		[XmlIgnore]
		public List<ProfileAlarm> AlarmList = new List<ProfileAlarm>();

		/// <summary>
		/// The raw output of the Visual Inspector Laser
		/// </summary>
		[XmlIgnore]
		public ProfileChannel<Double> LaserInch = new ProfileChannel<double>();

		/// <summary>
		/// Holds the raw collection in G with the dc removed
		/// </summary>
		[XmlIgnore]
		public ProfileChannel<double> AccelerometerG = new ProfileChannel<double>();

		/// <summary>
		/// Holds the speed trace in Mph
		/// </summary>
		[XmlIgnore]
		public ProfileChannel<float> SpeedMph = new ProfileChannel<float>();

		/// <summary>
		/// Holds the temperature at sample collection time
		/// </summary>
		[XmlIgnore]
		public ProfileChannel<float> TemperatureF = new ProfileChannel<float>();

		/// <summary>
		/// Holds the auxillary samples
		/// </summary>
		[XmlIgnore]
		public AuxTemperature AuxTemp = new AuxTemperature();

		/// <summary>
		/// Extra attributes can be specified here
		/// </summary>
		[XmlIgnore]
		public Dictionary<string, string> ExtraAttributes { get; private set; } = new Dictionary<string, string>();

		/// <summary>
		/// The latest measured vehicle speed
		/// </summary>
		public double Speed;

		/// <summary>
		/// Holds the sample spacing manually set
		/// </summary>
		private double? _sampleSpacing;

		/// <summary>
		/// Private value to hold the profilograph average
		/// </summary>
		private double _profilographAverage;

		/// <summary>
		/// Private flag for the profilographaverage being subtracted
		/// </summary>
		private bool _profilographAverageSubtracted;
	}
}
