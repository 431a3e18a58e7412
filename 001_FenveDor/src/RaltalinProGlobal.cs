/*
 * Static hub for the application's file paths, shared flags and log writing. Every path is built
 * from a Raltalin folder under the machine-wide common application data directory, which has a 3D
 * subfolder. CreateRaltalinDirectory creates both folders and the profiler and performance logs
 * once per process. The log methods and the path getters call it before touching disk. Write keeps
 * the profiler log newest-first and capped in size, Copy snapshots that log under another name,
 * and WritePerf appends timing lines. All three share one lock.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Globalization;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;

namespace FenveDor
{
    public static class RaltalinProGlobal
	{
        /// <summary>
        /// Public and not readonly, so any code can replace this culture object.
        /// </summary>
        public static CultureInfo EnUsCulture = CultureInfo.CreateSpecificCulture("en-US");

        #region System Constants and File Extensions

		/// <summary>
		/// The backslash separators make these Windows-style paths. Every path field below is
		/// derived from this one when the type initializes.
		/// </summary>
		public static readonly string ConfigDirectory = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\Raltalin\\";
        public static readonly string Config3DDirectory = ConfigDirectory + "3D\\";
		public static readonly string UserJobsDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\\Jobs\\";
		public static readonly string ProfilerLogFilename = ConfigDirectory + "Profiler_6_1.log";
        public static readonly string PerfLogFilename = ConfigDirectory + "PerfLog_6_1.log";
        public static readonly string DebugDumpFilename = ConfigDirectory + "Debug_6_1.log";
        public static readonly string SystemLogFilename = ConfigDirectory + "System.log";
        public static readonly string AccelTestLog = ConfigDirectory + "AccelerometerTest.log";
        public static readonly string HorizontalCalibrationLog = ConfigDirectory + "HorizontalCalibration.log";

		#region Raltalin Pro Setup Files
		public static readonly string SetupFileName = "RaltalinSetup61.xml";
        public static readonly string SetupFileNamePrefix = "RaltalinSetup61";					// Used for recent setup history
        public static readonly string SetupFileNameSearch = "RaltalinSetup6*.xml";		        // Used for recent setup history
        public static readonly string SetupFilePath = ConfigDirectory + SetupFileName;
		public static readonly string CustomTablesFileName = "CustomTables.xml";
		public static readonly string CustomTablesFilePath = ConfigDirectory + CustomTablesFileName;

		// Roughness-Texture-Profile system
		public static readonly string RtpSetupFileName = "RaltalinRtpSetup2.xml";
		public static readonly string RtpSetupFilePath = ConfigDirectory + RtpSetupFileName;
		#endregion

		#region GPS Setup Files
		public static readonly string GpsTracerSetupFileName = "GpsTracerSetup.xml";
        public static readonly string GpsTracerSetupFilePath = ConfigDirectory + GpsTracerSetupFileName;
        public static readonly string GpsReferenceStationSettingsPath = ConfigDirectory + "ReferenceStationLastValues.xml";
        #endregion

		public static readonly string HeaderDirectory = ConfigDirectory;
        public static readonly string JobsPath = ConfigDirectory + "RaltalinDefault.job";
		public static readonly string RtpJobsPath = ConfigDirectory + "RaltalinRtpDefault.job";

        public static readonly string OffsetFilePath = ConfigDirectory + "RaltalinOffsets.xml";
        public static readonly string ViewerConfigPath = ConfigDirectory + "RaltalinViewConfig.xml";
        public static readonly string MarkerLabelsPath = ConfigDirectory + "RaltalinKeyMarkerLabels.xml";
        public static readonly string MarkerTypesPath = ConfigDirectory + "RaltalinMarkerTypes.xml";
        public static readonly string HorizontalTestTempPath = ConfigDirectory + "HorizntalTest.adf";
        public static readonly string TisCameraConfigPath = ConfigDirectory + "TisConfig.xml";
        public static readonly string RecentFilesPath = ConfigDirectory + "RecentFiles.xml";

        #endregion

        #region Debug and PerfLog Methods

        /// <summary>
        /// Read once at type initialization, so a debugger attached later has no effect unless this
        /// field is assigned.
        /// </summary>
        public static bool DebugMode = Debugger.IsAttached;

		/// <summary>
		/// Set only inside CreateRaltalinDirectory; the path getters test it to skip that call.
		/// </summary>
		private static bool DirectoryExists = false;

		/// <summary>
		/// Shared by Write, Copy and WritePerf, so reads and rewrites of the log files from
		/// different threads do not interleave.
		/// </summary>
		private static readonly object writerlock = new object();

		public static void Write(string source, string msg)
		{
			// Passes no stack trace, so the line number logs as 0 in debug mode.
			Write(null, source, msg);
		}

		public static void Write(StackTrace trace, string source, string msg)
		{
			int line = 0;
			lock (writerlock)
			{
				try
				{
					CreateRaltalinDirectory();

					if (DebugMode)  // Debugger.IsAttached get line number from stack trace - for stepping through code
					{
						if (trace != null)
						{
							// Frame 0 is the method where the StackTrace was built.
							// GetFileLineNumber gives 0 when no symbol information is available.
							line = trace.GetFrame(0).GetFileLineNumber();
						}
					}

					List<string> entries = new List<string>();
					// The whole log is read and rewritten on each call, so the cost grows with the
					// log's length.
					entries.AddRange(File.ReadAllLines(ProfilerLogFilename));

					string item;

					if (DebugMode)
					{
						item = string.Format("{0:G}: {1} Line {2} {3}", DateTime.Now, source, line, msg);
					}
					else
					{
						item = string.Format("{0:G}: {1} {2}", DateTime.Now, source, msg);
					}

					entries.Insert(0, item);
					// One line is added and at most one removed per call, so a log at 1024 lines
					// stays at 1024, and a longer file does not shrink.
					if (entries.Count > 1024)
					{
						// Get rid of the oldest entry
						entries.RemoveAt(entries.Count - 1);
					}

					// Write updated file
					File.WriteAllLines(ProfilerLogFilename, entries.ToArray());
				}
				catch
				{
					//Handle Write exception (usually can't write to common app directory as non-admin - Windows 7)
				}
			}
		}

        public static void Copy(string filename)
        {
            lock (writerlock)
            {
                try
                {
                    CreateRaltalinDirectory();

                    // Copies the full log text to a file of the given name inside ConfigDirectory,
                    // overwriting any file already there.
                    string logText = System.IO.File.ReadAllText(ProfilerLogFilename);

                    // open file

                    StreamWriter sw = new System.IO.StreamWriter(ConfigDirectory + filename);
                    sw.Write(logText);

                    // close file
                    sw.Close();

                }
                catch
                {
                    //Handle Write exception (usually can't write to common app directory as non-admin - Windows 7)
                }
            }
        }

        public static void WritePerf(string source, double Milliseconds, string Comment = "")
        {
            lock (writerlock)
            {
                    // There is no try/catch here, unlike Write and Copy, so I/O errors reach the
                    // caller; the lock statement still releases the lock.
                    CreateRaltalinDirectory();

                    // Milliseconds are divided by 1000, so 2500 logs as 2.5 seconds. Source is
                    // left-aligned in 40 characters and the value right-aligned in 10.
                    string item = string.Format("{0}, {1,-40},    {2,10}, seconds,    Comment: {3}",DateTime.Now.ToString(), source, Milliseconds / 1000.0, Comment);
                    File.AppendAllLines(PerfLogFilename, new string[] { item });
            }
        }

		#endregion

		#region Methods to get known paths or files

		public static bool ODS1CalChecked = false;
		public static bool ODS2CalChecked = false;
		public static bool ODS3CalChecked = false;
		public static bool ODS4CalChecked = false;
		public static bool ODS5CalChecked = false;
		/// <summary>
		/// Returns the full path of the newest *.geojson file at the top level of the config folder
		/// by creation time, or an empty string if there is none. The folder is not created here,
		/// so GetFiles throws if it does not exist yet.
		/// </summary>
		public static string GeoJsonPath
		{
			get
			{
                DirectoryInfo di = new DirectoryInfo(ConfigDirectory);
                List<FileInfo> fileInfos = new List<FileInfo>();
                fileInfos.AddRange(di.GetFiles(GeoJsonRoutePattern, SearchOption.TopDirectoryOnly));
                
                // Ascending order then Reverse puts the newest file first.
                FileInfo[] geoJsonFiles = fileInfos.OrderBy(p => p.CreationTime).Reverse().ToArray();
                if (geoJsonFiles.Length > 0)
                {
                    return geoJsonFiles[0].FullName;
                }
                return string.Empty;
			}
        }

        public static bool SimplifiedSetupWindow = false;

        public static bool StopPrinting = false;

        public static bool IgnoreOn = false;

        public static string RaltalinUserPath()
		{
			// The first call creates the folders and logs; once DirectoryExists is true, later
			// calls go straight to the return.
			if (!DirectoryExists)
			{
				CreateRaltalinDirectory();
			}
			return ConfigDirectory;
		}

		/// <summary>
		/// Returns the base ConfigDirectory, the same value as RaltalinUserPath, not
		/// Config3DDirectory.
		/// </summary>
		public static string Raltalin3DPath()
		{
			if (!DirectoryExists)
			{
				CreateRaltalinDirectory();
			}
			return ConfigDirectory;
		}
        public static readonly string Application3D2kPattern = "raltalin2048*.exe";
        public static readonly string Application3D4kPattern = "raltalin4096*.exe";

        public static string SoftwareLogFile()
		{
			if (!DirectoryExists)
			{
				CreateRaltalinDirectory();
			}
			return ProfilerLogFilename;
		}

		public static string SetupFile()
		{
			if (!DirectoryExists)
			{
				CreateRaltalinDirectory();
			}
			return SetupFilePath;
		}

		public static string CustomTablesFile()
		{
			if (!DirectoryExists)
			{
				CreateRaltalinDirectory();
			}
			return CustomTablesFilePath;
		}

		public static string GpsTracerSetupFile()
		{
			if (!DirectoryExists)
			{
				CreateRaltalinDirectory();
			}
			return GpsTracerSetupFilePath;
		}

		public static string SystemLogFile()
		{
			if (!DirectoryExists)
			{
				CreateRaltalinDirectory();
			}
			return SystemLogFilename;
		}

		public static string ViewerConfigFile()
		{
			if (!DirectoryExists)
			{
				CreateRaltalinDirectory();
			}
			return ViewerConfigPath;
		}
		#endregion

		public static int Version = 0;

        #region Geocoordinate File Naming Conventions
        public static readonly string GeoJsonRoutePattern = "*.geojson";

		public static readonly string RightOfWayImagesSuffix = "Images";
		public static readonly string IntensityImagesSuffix = "-IntensityImages";
		public static readonly string RangeImagesSuffix = "-RangeImages";

		public static readonly string ReferenceFileSearchExtension = ".reference.kml";
		/// <summary>
		/// Yields "*.reference.kml", and the filter becomes a "description|pattern" pair in the
		/// form file dialogs accept.
		/// </summary>
		public static readonly string ReferenceFileSearchPattern = string.Format("*{0}", ReferenceFileSearchExtension);
		public static readonly string ReferenceFileFilter = string.Format("Raltalin GPS Analysis Script ({0})|{1}", ReferenceFileSearchExtension, ReferenceFileSearchPattern);
        #endregion

        #region Private Methods

        /// <summary>
        /// Marks that the setup ran at all, separately from DirectoryExists. If a create call
        /// throws, the flag stays false and the next call tries again.
        /// </summary>
        private static bool HasCreatedRaltalinDirectory = false;

        private static void CreateRaltalinDirectory()
		{
            if (!HasCreatedRaltalinDirectory)
            {
                // make sure the directory exist
                if (!Directory.Exists(ConfigDirectory))
                {
                    Directory.CreateDirectory(ConfigDirectory);
                }

                if (!Directory.Exists(Config3DDirectory))
                {
                    Directory.CreateDirectory(Config3DDirectory);
                }

                // if it exists then set the boolean
                if (Directory.Exists(ConfigDirectory))
                {
                    // DirectoryExists is set only after confirming the folder is there.
                    DirectoryExists = true;
                }

                // Create files if they do not exist
                if (!File.Exists(ProfilerLogFilename))
                {
                    // File.Create returns an open stream; disposing it at once leaves an empty
                    // file that is not held open when Write later reads it.
                    File.Create(ProfilerLogFilename).Dispose();
                }

                if (!File.Exists(PerfLogFilename))
                {
                    File.Create(PerfLogFilename).Dispose();
                }

                HasCreatedRaltalinDirectory = true;
            }
		}
		#endregion
	}
}
