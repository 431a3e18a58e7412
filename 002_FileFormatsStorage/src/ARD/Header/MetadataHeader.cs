/*
 * Reads and writes the XML header of a profile run: a set of fixed elements plus a free-form
 * key/value `Parameter` list, which many computed properties parse on each read. Parameter-backed
 * values are looked up through `GetParameter` and `GetParameterDouble`, parsed with
 * `RaltalinProGlobal.EnUsCulture`, and fall back to 0 or a fixed default when a key is missing or
 * unparseable. `Deserialize` builds an instance from bytes, a stream or a file path. It then
 * applies optional `ValueOverrides` to calibration, offsets and trigger positions, writing the
 * begin and end trigger differences back into those overrides. `InitializeRaltalinData` copies the
 * result into a `RaltalinData`, maps event sources to trigger sources, adds the starting station
 * equation, copies the plain parameters and attaches notes and marker labels.
 */
namespace FileFormatsStorage.ARD.Header
{
    #region "NameSpace Reference"

    using FenveDor;

    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Xml.Serialization;

    using UnitsLib;

    #endregion

    /// <summary>The metadata header.</summary>
    [XmlRoot("MetadataHeader")]
    public class MetadataHeader
    {
        #region Fields

        /// <summary>
        /// New instances carry "1.0"; when the XML supplies this element, the stored text replaces
        /// it.
        /// </summary>
        [XmlElement]
        public string FileVersion = "1.0";

        #endregion

        #region Constructors and Destructors

        /// <summary>Initializes a new instance of the <see cref="MetadataHeader"/> class.</summary>
        public MetadataHeader()
        {
            // `Events` is marked `XmlIgnore`, so deserialization never fills it; creating it here
            // (XmlSerializer also runs this constructor) lets `AddEvent` add markers without a
            // null check.
            this.Events = new Events();
        }

        #endregion

        #region Methods

        /// <summary>The add new param.</summary>
        /// <param name="key">The key.</param>
        /// <param name="value">The value.</param>
        private void AddNewParam(string key, string value)
        {
            // Keys compare ordinally and case-sensitively; when the key already exists the new
            // value is dropped and the first value stays, unlike `SetParameter`, which overwrites.
            var exists = this.Parameter.Any(x => x.Key == key);

            if (!exists)
            {
                this.Parameter.Add(new HeaderItem(key, value));
            }
        }

        /// <summary>The add event.</summary>
        /// <param name="et">The et.</param>
        /// <param name="es">The es.</param>
        /// <param name="trigger">The trigger.</param>
        public void AddEvent(EventType et, EventSource es, uint trigger)
        {
            // The trigger offset from `BeginningTrigger` is scaled by `TriggersPerFoot`; the uint
            // is promoted to double, so a trigger before the beginning gives a negative position.
            // Example with default settings (divisor 6, 13.33 per foot): begin 1000, trigger 1060
            // → 60 × 13.33 = 800.
            var d = (trigger - this.BeginningTrigger) * this.TriggersPerFoot;
            // The event source's enum name becomes the marker's text, and its last field is left
            // empty.
            this.Events.AddMarker(new Marker(d, et, es.ToString(), string.Empty));
        }

        /// <summary>Gets ProfileDateTime using DateTimeOffset semantics (calls DateTimeOffset.TryParse).
        /// This correctly respects any timezone offset specified in the recording metadata.</summary>
        [XmlIgnore]
        public DateTimeOffset RunDateTimeOffset
        {
            get
            {
                // When every parse below fails, `TryParse` leaves `MinValue` in `dt`, so an
                // unreadable or missing run time comes back as `DateTimeOffset.MinValue`.
                var dt = DateTimeOffset.MinValue;

                // Cultures are tried in a fixed order and the first success wins: invariant and
                // en-US read "03/04" month first, so a day-first Spanish format is used only when
                // the month-first reading fails (for example "25/03").
                if (DateTimeOffset.TryParse(this.RunDateTimeString, CultureInfo.InvariantCulture, 
                    DateTimeStyles.None, out dt))
                {
                    return dt;
                }

                if (DateTimeOffset.TryParse(this.RunDateTimeString, new CultureInfo("en-US"), 
                    DateTimeStyles.None, out dt))
                {
                    return dt;
                }
                else if (DateTimeOffset.TryParse(this.RunDateTimeString, new CultureInfo("es-ES"),
                    DateTimeStyles.None, out dt))
                {
                    return dt;
                }

                // The result of this last attempt is not checked; on failure `dt` holds
                // `MinValue`, as described above.
                DateTimeOffset.TryParse(this.RunDateTimeString, new CultureInfo("es-MX"), 
                    DateTimeStyles.None, out dt);
                return dt;
            }
        }

        /// <summary>
        /// Gets the profile date time using DateTime semantics (ignores timezome)
        /// </summary>
        [XmlIgnore]
        public DateTime RunDateTime
        {
            get
            {
                // Keeps the clock time exactly as written and drops the offset, so two runs
                // recorded in different zones can compare out of real order.
                return this.RunDateTimeOffset.DateTime;
            }
        }

        /// <summary>
        /// Gets ProfileDateTime with timezone restored to UTC
        /// </summary>
        [XmlIgnore]
        public DateTime RunDateTimeUtc
        {
            get
            {
                // Subtracts the parsed offset: a time of 10:00 with offset -05:00 gives 15:00 UTC;
                // text with no offset is treated as local time by `DateTimeOffset.TryParse`.
                return this.RunDateTimeOffset.UtcDateTime;
            }
        }

        /// <summary>
        /// Raw text stored under the `RunDateTime` element; the three typed properties above parse
        /// it again on every read.
        /// </summary>
        [XmlElement("RunDateTime")]
        public string RunDateTimeString { get; set; }

        [XmlElement]
        public string ProfilerType { get; set; }

        /// <summary>
        /// Used as the starting station only when the `BEGINNING_STATION` parameter does not parse
        /// (see `InitializeRaltalinData`); the `BeginningReference` override replaces it during
        /// `Deserialize`.
        /// </summary>
        [XmlElement]
        public double BeginningReference { get; set; }
        /// <summary>Gets or sets the certification date.</summary>
        [XmlElement]
        public string CertificationDate { get; set; }

        /// <summary>Gets or sets the certification number.</summary>
        [XmlElement]
        public string CertificationNumber { get; set; }

        /// <summary>Gets or sets the company.</summary>
        [XmlElement]
        public string Company { get; set; }

        /// <summary>Gets or sets the collection dir.</summary>
        [XmlElement]
        public string CollectionDir { get; set; }

        /// <summary>
        /// Read-only and computed on each call: a positive `SystemDivisor` is used as given,
        /// otherwise the divisor is the truncated `HorizontalCalibrationFactor` / `SamplesPerFoot`.
        /// With the defaults 80 / 12 = 6.67 → 6, giving 80 / 6 = 13.33; with `SystemDivisor` 4 it
        /// gives 20.
        /// </summary>
        [XmlElement]
        public double TriggersPerFoot
        {
            get
            {
                var divisor = this.SystemDivisor > 0 ? this.SystemDivisor : (int)(this.HorizontalCalibrationFactor / this.SamplesPerFoot);
                return this.HorizontalCalibrationFactor / divisor;
            }
        }

        /// <summary>
        /// Gets the assembly version number.
        /// </summary>
        [XmlIgnore]
        internal string AssemblyVersion
        {
            get
            {
                // Removes any "(Debug)" marker and surrounding spaces, so the result can be
                // compared with a plain version string; it is empty when the parameter is absent.
                return this.GetParameter("$AssemblyVersion").Replace("(Debug)", string.Empty).Trim();
            }
        }

        /// <summary>
        /// Defaults to 80.0 until the XML or a `HorizontalCalibrationFactor` override in
        /// `Deserialize` replaces it; `TriggersPerFoot` and the end-trigger recomputation both
        /// depend on it.
        /// </summary>
        [XmlElement]
        public double HorizontalCalibrationFactor { get; set; } = 80.0;

        /// <summary>Gets the tape width in millimeters.</summary>
        [XmlIgnore]
        private double TapeWidthMillimeter
        {
            get
            {
                // A missing key gives an empty string, which skips the parse, and text that does
                // not parse also falls through, so both cases yield a width of 0.
                var s = this.GetParameter("TAPE_WIDTH");
                if (!string.IsNullOrEmpty(s))
                {
                    double r;
                    if (double.TryParse(s, NumberStyles.Any, RaltalinProGlobal.EnUsCulture, out r))
                    {
                        return r;
                    }
                }

                return 0;
            }
        }

        /// <summary>Gets the marker label z.</summary>
        public string MarkerLabelZ => this.GetParameter("MARKER_LABEL_Z");

        /// <summary>Gets the marker label x.</summary>
        public string MarkerLabelX => this.GetParameter("MARKER_LABEL_X");

        /// <summary>Gets the marker label c.</summary>
        public string MarkerLabelC => this.GetParameter("MARKER_LABEL_C");

        /// <summary>Gets the marker label v.</summary>
        public string MarkerLabelV => this.GetParameter("MARKER_LABEL_V");

        /// <summary>Gets the marker label b.</summary>
        public string MarkerLabelB => this.GetParameter("MARKER_LABEL_B");

        /// <summary>Gets the marker label n.</summary>
        public string MarkerLabelN => this.GetParameter("MARKER_LABEL_N");

        /// <summary>Gets the marker label m.</summary>
        public string MarkerLabelM => this.GetParameter("MARKER_LABEL_M");

        /// <summary>
        /// Converts the millimetre width through the `Conversions` constant; it is 0 whenever
        /// `TAPE_WIDTH` is missing or unparseable.
        /// </summary>
        [XmlIgnore]
        public double TapeWidthMeter => this.TapeWidthMillimeter / Conversions.METERS_TO_MILLIMETERS;

        /// <summary>Gets the tape offset in millimeters.</summary>
        [XmlIgnore]
        private double TapeOffsetMillimeters
        {
            get
            {
                // Same pattern as the tape width: a missing or unparseable `TAPE_OFFSET` counts as
                // 0 mm.
                var s = this.GetParameter("TAPE_OFFSET");
                if (!string.IsNullOrEmpty(s))
                {
                    double r;
                    if (double.TryParse(s, NumberStyles.Any, RaltalinProGlobal.EnUsCulture, out r))
                    {
                        return r;
                    }
                }

                return 0;
            }
        }

        /// <summary>Gets the dmi delay seconds.</summary>
        [XmlIgnore]
        public double DmiDelaySeconds
        {
            get
            {
                // The delay counts only when `DMI_INPUT` is exactly "GPS_DMI" (case-sensitive);
                // otherwise it is 0 even if `DMI_DELAY_SEC` is present. `GetParameter` returns ""
                // rather than null for a missing key, so `Equals` can be called directly.
                if (this.GetParameter("DMI_INPUT").Equals("GPS_DMI"))
                {
                    var dmiDelay = this.GetParameter("DMI_DELAY_SEC");
                    double r;

                    if (double.TryParse(dmiDelay, NumberStyles.Any, RaltalinProGlobal.EnUsCulture, out r))
                    {
                        return r;
                    }
                }

                return 0;
            }
        }

        /// <summary>
        /// NaN marks "not read yet"; the getter replaces it with the parsed parameter on first
        /// access and returns that stored value afterwards.
        /// </summary>
        private double _gpsOffsetFeet = double.NaN;

        [XmlIgnore]
        public double GpsOffsetFeet
        {
            get
            {
                if (double.IsNaN(_gpsOffsetFeet))
                {
                    // The null culture falls back to en-US inside `GetParameterDouble`, and a
                    // missing or unparseable `GPS_OFFSET_FT` stores 0, which is no longer NaN, so
                    // the lookup is not repeated.
                    _gpsOffsetFeet = GetParameterDouble("GPS_OFFSET_FT", NumberStyles.Any, null, 0);
                }

                return _gpsOffsetFeet;
            }            
            set
            {
                // Writes the value as en-US text into every `GPS_OFFSET_FT` item, or appends a new
                // item when none exists; an override in `Deserialize` reaches the header through
                // this setter.
                SetParameter("GPS_OFFSET_FT", value.ToString(RaltalinProGlobal.EnUsCulture));                
            }
        }

        [XmlIgnore]
        public double TransverseOffsetFeet
        {
            get
            {
                // Parsed from the `3D_OFFSET_FT` parameter on every read with no stored copy; it
                // is 0 when missing or unparseable.
                return GetParameterDouble("3D_OFFSET_FT", NumberStyles.Any, null, 0);
            }
            set
            {
                // Stored as en-US text so that the en-US parse in the getter reads it back
                // unchanged.
                SetParameter("3D_OFFSET_FT", value.ToString(RaltalinProGlobal.EnUsCulture));
            }
        }

        [XmlIgnore]
        public double TransverseRangeMillimeters
        {
            get
            {
                // When `3D_VERT_RANGE_MM` is missing or unparseable, the range falls back to 254.
                return GetParameterDouble("3D_VERT_RANGE_MM", NumberStyles.Any, RaltalinProGlobal.EnUsCulture, 254);
            }
        }

        /// <summary>Gets the gps delay seconds.</summary>
        [XmlIgnore]
        public double GpsDelaySeconds => GetParameterDouble("GPS_DELAY_MSEC", NumberStyles.Any, RaltalinProGlobal.EnUsCulture, 0.0) / 1000;

        /// <summary>Gets the residence.</summary>
        [XmlIgnore]
        public string Residence => this.GetParameter("Residence");

        /// <summary>Gets the highway.</summary>
        [XmlIgnore]
        public string Highway => this.GetParameter("Highway");

        /// <summary>Gets the certification level.</summary>
        [XmlIgnore]
        public string CertificationLevel => this.GetParameter("CERTIFICATION_LEVEL");

        /// <summary>Gets the texas reference.</summary>
        [XmlIgnore]
        public TexasRef TexasReference
        {
            get
            {
                // Any non-empty station text goes to the `TexasRef` string constructor; an empty
                // or missing one gives a default-constructed `TexasRef`.
                var t = this.GetParameter("TX_BEGINNING_STATION");
                if (!string.IsNullOrEmpty(t))
                {
                    return new TexasRef(t);
                }

                return new TexasRef();
            }
        }

        public double CrossSlopeDegrees
        {
            get
            {
                // The parameter may hold several comma-separated readings, and the result is their
                // average.
                var str = this.GetParameter("CrossSlopeDegrees");

                var rollList = new List<double>();
                var nums = str.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);

                foreach (var s in nums)
                {
                    double r;
                    // Entries that fail to parse or are NaN are skipped. Because the text is split
                    // on commas first, "1.5,,2.5,x" averages 1.5 and 2.5 to 2.0, and a decimal
                    // comma such as "1,5" is read as 1 and 5, giving 3.
                    if (double.TryParse(s, NumberStyles.Any, RaltalinProGlobal.EnUsCulture, out r) && !double.IsNaN(r))
                    {
                        rollList.Add(r);
                    }
                }

                if (rollList.Count > 0)
                {
                    return rollList.Average();
                }

                // A missing key or a list with no usable number gives 0.
                return 0;
            }
        }

        /// <summary>Gets the notes.</summary>
        [XmlIgnore]
        public NoteMarker[] Notes
        {
            get
            {
                // Scans all parameters in stored order, so the notes come out in the order their
                // items appear in the header.
                var notes = new List<NoteMarker>();

                foreach (var item in this.Parameter)
                {
                    // `@Note` values have the form offset|time|text, while `@Resume` and `@Stop`
                    // values have offset|time; the fields are parsed with the en-US culture.
                    if (item.Key.Equals("@Note"))
                    {
                        // The split has no limit, so note text that itself contains '|' gives more
                        // than three parts and the whole entry is skipped.
                        var s = item.Value.Split(new char[] { '|' });
                        if (s.Length == 3)
                        {
                            try
                            {
                                NoteMarker note = default(NoteMarker);
                                note.Note = s[2];
                                // A bad time or offset throws here, and the empty catch drops that
                                // entry without a trace while the scan continues.
                                note.Time = DateTime.Parse(s[1], RaltalinProGlobal.EnUsCulture);
                                note.OffsetFeet = double.Parse(s[0], RaltalinProGlobal.EnUsCulture);
                                // Only `@Note` entries are marked as user notes; resume and stop
                                // entries get generated text and false.
                                note.UserNote = true;

                                notes.Add(note);
                            }
                            catch
                            {
                            }
                        }
                    }
                    else if (item.Key.Equals("@Resume"))
                    {
                        var s = item.Value.Split(new char[] { '|' });
                        if (s.Length == 2)
                        {
                            try
                            {
                                NoteMarker note = default(NoteMarker);
                                note.Time = DateTime.Parse(s[1], RaltalinProGlobal.EnUsCulture);
                                note.OffsetFeet = double.Parse(s[0], RaltalinProGlobal.EnUsCulture);
                                // The generated text uses `ToShortTimeString`, so its format
                                // follows the current culture, not en-US.
                                note.Note = "Resume at " + note.Time.ToShortTimeString();
                                note.UserNote = false;

                                notes.Add(note);
                            }
                            catch
                            {
                            }
                        }
                    }
                    else if (item.Key.Equals("@Stop"))
                    {
                        var s = item.Value.Split(new char[] { '|' });
                        if (s.Length == 2)
                        {
                            try
                            {
                                NoteMarker note = default(NoteMarker);
                                note.Time = DateTime.Parse(s[1], RaltalinProGlobal.EnUsCulture);
                                note.OffsetFeet = double.Parse(s[0], RaltalinProGlobal.EnUsCulture);
                                note.Note = "Stopped at " + note.Time.ToShortTimeString();
                                note.UserNote = false;

                                notes.Add(note);
                            }
                            catch
                            {
                            }
                        }
                    }
                }

                // A new array is built on each read, and it is empty when no entry qualifies.
                return notes.ToArray();
            }
        }

        /// <summary>Gets or sets the model number.</summary>
        [XmlElement]
        public string ModelNumber { get; set; }

        /// <summary>Gets or sets the operator.</summary>
        [XmlElement]
        public string Operator { get; set; }

        /// <summary>Gets or sets the serial number.</summary>
        /// <value>The serial number.</value>
        [XmlElement]
        public string SerialNumber { get; set; }

        /// <summary>Gets or sets a value indicating whether use si units.</summary>
        [XmlElement]
        public bool UseSIUnits { get; set; }

        /// <summary>Gets or sets the metadata marker system parameter list.</summary>
        [XmlElement]
        public List<HeaderItem> Parameter { get; set; }

        /// <summary>
        /// Gets the metadata marker list.
        /// </summary>
        [XmlElement("Events")]
        public List<EventMarker> LegacyEvents { get; set; }

        /// <summary>Gets or sets the metadata marker list.</summary>
        [XmlIgnore]
        public Events Events { get; set; }

        /// <summary>
        /// Gets the beginning trigger.
        /// </summary>
        [XmlElement]
        public double BeginningTrigger { get; set; }

        /// <summary>
        /// During `Deserialize`, overriding the begin trigger switches this to `StartPassMarker`
        /// unless it is `Manual`; `InitializeRaltalinData` maps it to a `TriggerSource`.
        /// </summary>
        [XmlElement]
        public EventSource BeginningTriggerSource{ get; set; }

        /// <summary>
        /// Can change in three places: it is stretched by a calibration override and replaced by
        /// `AdjustedEndTrigger` in `Deserialize`, and it is recomputed for one version string in
        /// `InitializeRaltalinData`.
        /// </summary>
        [XmlElement]
        public double EndingTrigger { get; set; }

        /// <summary>
        /// Only when this is `StartPassMarker` does a calibration override rescale `EndingTrigger`,
        /// and the version-specific recomputation also checks for it.
        /// </summary>
        [XmlElement]
        public EventSource EndingTriggerSource { get; set; }
        
        /// <summary>
        /// Adds the tape offset and width in millimetres before converting, so offset 50 and width
        /// 100 give 150 mm expressed in metres; both parts count as 0 when their parameters are
        /// missing.
        /// </summary>
        [XmlIgnore]
        public double SystemOffsetMeter => (this.TapeOffsetMillimeters + this.TapeWidthMillimeter) * Conversions.MILLIMETERS_TO_METERS;

        #endregion

        #region Properties

        /// <summary>Gets the profile district.</summary>
        [XmlElement]
        public string District { get; set; }

        /// <summary>Gets the profile job.</summary>
        [XmlElement]
        public string Job { get; set; }

        /// <summary>Gets the profile county.</summary>
        [XmlElement]
        public string County { get; set; }

        /// <summary>Gets the profile division.</summary>
        [XmlElement]
        public string Division { get; set; }

        /// <summary>Gets the profile resident.</summary>
        [XmlElement]
        public string Resident { get; set; }

        /// <summary>Gets the profile pavement.</summary>
        [XmlElement]
        public string Pavement { get; set; }

        /// <summary>Gets the profile lane.</summary>
        [XmlElement]
        public string Lane { get; set; }

        /// <summary>Gets the profile wheel path.</summary>
        [XmlElement]
        public string WheelPath { get; set; }

        /// <summary>Gets the profile pass.</summary>
        [XmlElement]
        public string Pass { get; set; }

        /// <summary>Gets the profile route.</summary>
        [XmlElement]
        public string Route { get; set; }

        /// <summary>Gets the profile comments.</summary>
        [XmlElement]
        public string Comments { get; set; }

        #endregion

        #region Public Methods and Operators

        /// <summary>The serialize.</summary>
        /// <returns>The <see cref="byte[]"/>.</returns>
        public byte[] Serialize()
        {
            // Stays empty on failure: the exception is only written to the console, so callers
            // receive a zero-length array instead of an error.
            var b = new byte[0];

            try
            {
                // XmlSerializer writes only public read/write fields and properties without
                // `XmlIgnore`, so computed values such as the run time accessors are not written.
                var ser = new XmlSerializer(typeof(MetadataHeader));
                var ms = new MemoryStream();

                ser.Serialize(ms, this);
                ms.Seek(0, SeekOrigin.Begin);
                b = ms.ToArray();

                ms.Close();
            }
            catch (Exception ex)
            {
                Console.WriteLine("MetadataHeader > Serialize - " + ex.Message);
            }

            return b;
        }

        /// <summary>The deserialize.</summary>
        /// <param name="b">The b.</param>
        /// <returns>The <see cref="MetadataHeader"/>.</returns>
        public static MetadataHeader Deserialize(byte[] b, ValueOverrides vo = null)
        {
            // A failed parse or override step is logged and thrown on to the caller.
            MetadataHeader header;

            try
            {
                // The whole buffer is parsed from position 0; overrides are then applied to the
                // new instance, never to the source bytes.
                var xs = new XmlSerializer(typeof(MetadataHeader));
                var ms = new MemoryStream(b);

                ms.Seek(0, SeekOrigin.Begin);

                // The override steps below run only after a successful parse.
                header = (MetadataHeader)xs.Deserialize(ms);

                ms.Close();

                // Without overrides the header is returned exactly as parsed. The order of the
                // steps below matters: the calibration stretch uses `BeginningTrigger` before any
                // `AdjustedBeginTrigger` replaces it, and the end difference is measured against
                // the possibly stretched `EndingTrigger`.
                if (vo != null)
                {
                    if (vo.ContainsKey(OverrideKey.TransverseOffsetFeet))
                    {
                        // `GetValue` returns an object, and this cast succeeds only when a boxed
                        // double was stored; any other boxed type throws, and the outer catch logs
                        // and rethrows it.
                        header.TransverseOffsetFeet = (double)vo.GetValue(OverrideKey.TransverseOffsetFeet);
                    }

                    if (vo.ContainsKey(OverrideKey.GpsOffsetFeet))
                    {
                        // Goes through the `GpsOffsetFeet` setter, so the override ends up in the
                        // `GPS_OFFSET_FT` parameter and `InitializeRaltalinData` later copies it
                        // into the `HeaderVals` it builds.
                        header.GpsOffsetFeet = (double)vo.GetValue(OverrideKey.GpsOffsetFeet);
                    }

                    if (vo.ContainsKey(OverrideKey.HorizontalCalibrationFactor))
                    {
                        // Because we changed the speed of recording, we will stretch
                        // The total trigger difference allow accurate calculation
                        // of total profile length.

                        var hcf = (double)vo.GetValue(OverrideKey.HorizontalCalibrationFactor);
                        // Ratio of the stored factor to the new one, taken before the field is
                        // replaced; for example, old 80 and new 100 give 0.8.
                        var stretchCoefficient = header.HorizontalCalibrationFactor / hcf;

                        header.HorizontalCalibrationFactor = hcf;

                        if (header.EndingTriggerSource == EventSource.StartPassMarker)
                        {
                            // Both `TriggersPerFoot` reads happen after the new factor is set, so
                            // they cancel and the end trigger becomes begin + (end − begin) ×
                            // coefficient. Example: begin 1000, end 9000, coefficient 0.8 → 1000 +
                            // 8000 × 0.8 = 7400.
                            var totalDistance = (header.EndingTrigger - header.BeginningTrigger) / header.TriggersPerFoot;
                            var scaledDistance = totalDistance * (header.TriggersPerFoot * stretchCoefficient);

                            header.EndingTrigger = header.BeginningTrigger + scaledDistance;
                        }
                    }

                    if (vo.ContainsKey(OverrideKey.AdjustedBeginTrigger))
                    {
                        // The shift is recorded in the caller's overrides before the trigger is
                        // replaced, as new minus old: adjusted 1200 against stored 1000 adds 200.
                        vo.Add(OverrideKey.BeginTriggerDifference, (double)vo.GetValue(OverrideKey.AdjustedBeginTrigger) - header.BeginningTrigger);
                        header.BeginningTrigger = (double)vo.GetValue(OverrideKey.AdjustedBeginTrigger);

                        // A manually chosen source stays `Manual`; any other source is reported as
                        // `StartPassMarker` once the trigger is overridden.
                        if (header.BeginningTriggerSource != EventSource.Manual)
                        {
                            header.BeginningTriggerSource = EventSource.StartPassMarker;
                        }
                    }

                    if (vo.ContainsKey(OverrideKey.AdjustedEndTrigger))
                    {
                        // The end difference is old minus new, the reverse of the begin case: a
                        // stored 9000 adjusted to 8800 records 200, so pulling either end inward
                        // gives a positive value.
                        vo.Add(OverrideKey.EndTriggerDifference, header.EndingTrigger - (double)vo.GetValue(OverrideKey.AdjustedEndTrigger));
                        header.EndingTrigger = (double)vo.GetValue(OverrideKey.AdjustedEndTrigger);

                        if (header.EndingTriggerSource != EventSource.Manual)
                        {
                            header.EndingTriggerSource = EventSource.StartPassMarker;
                        }
                    }

                    if(vo.ContainsKey(OverrideKey.BeginningReference))
                    {
                        // This replaces the element value only; `InitializeRaltalinData` still
                        // prefers a parseable `BEGINNING_STATION` parameter over it.
                        header.BeginningReference = (double)vo.GetValue(OverrideKey.BeginningReference);
                    }
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine("MetadataHeader > Deserialize - " + ex.Message);
                throw;
            }

            return header;
        }

        /// <summary>The deserialize.</summary>
        /// <param name="ms">The memory stream.</param>
        /// <returns>The <see cref="MetadataHeader"/>.</returns>
        public static MetadataHeader Deserialize(MemoryStream ms, ValueOverrides vo = null)
        {
            // `ToArray` copies the stream's whole contents whatever its current position, so a
            // stream already read to its end still parses.
            return Deserialize(ms.ToArray(), vo);
        }

        /// <summary>The deserialize.</summary>
        /// <param name="path">The path.</param>
        /// <returns>The <see cref="MetadataHeader"/>.</returns>
        public static MetadataHeader Deserialize(string path, ValueOverrides vo = null)
        {
            // The file is opened for reading only, and disposing the `BinaryReader` also closes
            // the `FileStream`; its whole length is read in one call as an int.
            using (var br = new BinaryReader(new FileStream(path, FileMode.Open, FileAccess.Read)))
            {
                return Deserialize(br.ReadBytes((int)br.BaseStream.Length),vo);
            }
        }

        /// <summary>Sets the defaults.</summary>
        internal void InitializeRaltalinData(ref RaltalinData ad, ValueOverrides vo)
        {
            // First Metadata Item
            var ds = this.GetParameter("BEGINNING_STATION");
            double dv;

            // Starting unit chosen from `UseSIUnits`; the `$STATION_UNIT` parameter, when it names
            // a `LengthUnits` member, supplies the unit of `BEGINNING_STATION` instead.
            var units = this.UseSIUnits ? LengthUnits.Meters : LengthUnits.Feet;

            Enum.TryParse(this.GetParameter("$STATION_UNIT"), out units);

            // `BEGINNING_STATION` and its unit are used together only when the number parses and
            // the unit is not `Undefined`; otherwise both come from the `BeginningReference`
            // element and `UseSIUnits`.
            if (double.TryParse(ds, NumberStyles.Any, RaltalinProGlobal.EnUsCulture, out dv) && units != LengthUnits.Undefined)
            {
                ad.BeginningReference = dv;
                ad.ReferenceUnits = units;
            }
            else
            {
                ad.BeginningReference = this.BeginningReference;
                ad.ReferenceUnits = this.UseSIUnits ? LengthUnits.Meters : LengthUnits.Feet;
            }

            ad.CertificationDate = this.CertificationDate;
            ad.CertificationNumber = this.CertificationNumber;
            // Only the exact text "Negative" selects a negative direction; null, empty or any
            // other value counts as positive.
            ad.CollectionDir = this.CollectionDir == "Negative" ? CollectionDirection.Negative : CollectionDirection.Positive;
            ad.Company = this.Company;
            // Takes the offset-free clock time, so the collection time keeps the local time as
            // recorded.
            ad.CollectedDateTime = this.RunDateTime;
            ad.Version = this.AssemblyVersion;
            ad.HorizontalCalFactor = this.HorizontalCalibrationFactor;
            ad.SystemDivisor = this.SystemDivisor;
            ad.ModelNumber = this.ModelNumber;
            ad.Operator = this.Operator;
            // Converts samples per foot into feet per sample, so the default of 12 gives 0.0833.
            ad.RequestedSampleRate = 1.0 / this.SamplesPerFoot;
            ad.SerialNumber = this.SerialNumber;
            ad.CertificationLevel = this.CertificationLevel;
            // Missing text elements are replaced by "" before trimming, so the text fields of the
            // `RaltalinData` are never left null by these lines.
            ad.District = (this.District ?? "").Trim();
            ad.Job = (this.Job ?? "").Trim();
            ad.County = (this.County ?? "").Trim();
            ad.Division = (this.Division ?? "").Trim();
            // An empty `Resident` falls back to the `Residence` parameter, and an empty `Pavement`
            // falls back to `Highway`; `GetParameter` yields "" rather than null, so the `Trim`
            // call has a string to work on.
            ad.Resident = (string.IsNullOrEmpty(this.Resident) ? this.Residence : this.Resident ).Trim();
            ad.Pavement = (string.IsNullOrEmpty(this.Pavement) ? this.Highway : this.Pavement).Trim();
            ad.Lane = (this.Lane ?? "").Trim();
            ad.WheelPath = (this.WheelPath ?? "").Trim();
            ad.Pass = (this.Pass ?? "").Trim();
            ad.Route = (this.Route ?? "").Trim();
            ad.Comments = (this.Comments ?? "").Trim();
            ad.DmiDelaySeconds = this.DmiDelaySeconds;
            ad.TransverseOffsetFeet = this.TransverseOffsetFeet;
            ad.TransverseRangeMillimeters = this.TransverseRangeMillimeters;
            ad.SystemOffsetMeter = this.SystemOffsetMeter;
            ad.GpsOffsetFeet = this.GpsOffsetFeet;
            
            // The triggers are copied before the overrides and before the version-specific
            // recomputation below, and that recomputation can still replace `EndTrigger`.
            ad.BeginTrigger = this.BeginningTrigger;
            ad.EndTrigger = this.EndingTrigger;

            // Both switches use the same mapping: `Auto` and any value not listed become
            // `Undefined`, and the other sources map to the trigger source of the same name.
            switch (this.BeginningTriggerSource)
            {
                case EventSource.GpsMarker:
                    ad.BeginTriggerSource = TriggerSource.GpsMarker;
                    break;
                case EventSource.GpsMarkerDelay:
                    ad.BeginTriggerSource = TriggerSource.GpsMarkerDelay;
                    break;
                case EventSource.StartPassMarker:
                    ad.BeginTriggerSource = TriggerSource.StartPassMarker;
                    break;
                case EventSource.EndPassMarker:
                    ad.BeginTriggerSource = TriggerSource.EndPassMarker;
                    break;
                case EventSource.Auto:
                    ad.BeginTriggerSource = TriggerSource.Undefined;
                    break;
                case EventSource.Manual:
                    ad.BeginTriggerSource = TriggerSource.Manual;
                    break;
                default:
                    ad.BeginTriggerSource = TriggerSource.Undefined;
                    break;
            }
            switch (this.EndingTriggerSource)
            {
                case EventSource.GpsMarker:
                    ad.EndTriggerSource = TriggerSource.GpsMarker;
                    break;
                case EventSource.GpsMarkerDelay:
                    ad.EndTriggerSource = TriggerSource.GpsMarkerDelay;
                    break;
                case EventSource.StartPassMarker:
                    ad.EndTriggerSource = TriggerSource.StartPassMarker;
                    break;
                case EventSource.EndPassMarker:
                    ad.EndTriggerSource = TriggerSource.EndPassMarker;
                    break;
                case EventSource.Auto:
                    ad.EndTriggerSource = TriggerSource.Undefined;
                    break;
                case EventSource.Manual:
                    ad.EndTriggerSource = TriggerSource.Manual;
                    break;
                default:
                    ad.EndTriggerSource = TriggerSource.Undefined;
                    break;
            }

            ad.TexasReference = this.TexasReference;

            #region "Value Overrides"

            if (vo != null)
            {

                // A `ReferenceUnits` override replaces the unit chosen earlier; an override of
                // `Undefined` restores the `UseSIUnits`-based unit instead of keeping `Undefined`.
                if (vo.ContainsKey(OverrideKey.ReferenceUnits))
                {
                    var ru = (LengthUnits)vo.GetValue(OverrideKey.ReferenceUnits);

                    if (ru == LengthUnits.Undefined)
                    {
                        ad.ReferenceUnits = this.UseSIUnits ? LengthUnits.Meters : LengthUnits.Feet;
                    }
                    else
                    {
                        ad.ReferenceUnits = ru;
                    }
                }
                if (vo.ContainsKey(OverrideKey.ReferenceReceiverOffset))
                {
                    // The receiver offset is set only through this override; nothing in the header
                    // supplies it.
                    ad.GpsReferenceOffsetFeet = (double)vo.GetValue(OverrideKey.ReferenceReceiverOffset);
                }
            }

            #endregion "Value Overrides"

            // The first station equation, at position 0, uses the final reference and units, so it
            // has to come after the overrides above.
            ad.Equations.Add(new StationEquation(0, ad.BeginningReference, ad.ReferenceUnits, ad.CollectionDir));
            
            for(var i = 0;i<this.Parameter.Count;i++)
            {
                var key = this.Parameter[i].Key;
                var val = this.Parameter[i].Value;

                try
                {
                    // When a key repeats, the first occurrence wins here, whereas `GetParameter`
                    // returns the last one. Keys beginning with '@' (notes, resumes, stops) are
                    // left out because they reach the events through `Notes` instead.
                    if (!ad.HeaderVals.ContainsKey(key) && !key.StartsWith("@"))
                    {
                        ad.HeaderVals.Add(key,val);
                    }
                }
                catch (Exception ex)
                {
                    // A failure on one item is printed, and copying goes on with the next item.
                    Console.WriteLine(ex);
                }
            }

            #region "Correct old buggy 6.1.1.45 versions"

            if (ad.EndTriggerSource == TriggerSource.StartPassMarker && ad.Version == "6.1.1.45")
            {
                // With factor 80 and rate 1/12, round(6.67) = 7, so the value is 7 / 80 = 0.0875.
                var correctedHorizontalCalFactor =
                    (int)Math.Round(ad.HorizontalCalFactor * ad.RequestedSampleRate)
                    / ad.HorizontalCalFactor;
                var k = ad.EndTrigger - ad.BeginTrigger;
                var differenceInTrigger = k * correctedHorizontalCalFactor;
                // The trigger span times that value is divided by `ad.FeetPerTrigger` and added to
                // the begin trigger; the header's `EndingTrigger` is updated together with
                // `ad.EndTrigger`, so both hold the same value.
                this.EndingTrigger = ad.EndTrigger = ad.BeginTrigger + differenceInTrigger / ad.FeetPerTrigger;
            }

            #endregion "Correct old buggy 6.1.1.45 versions"

            // Notes are parsed from the `@Note`, `@Resume` and `@Stop` parameters; each marker
            // label is "" when its `MARKER_LABEL_*` parameter is missing.
            ad.Events.Notes = this.Notes;
            ad.MarkerLabels = new KeyMarkerLabels()
            {
                KeyB = this.MarkerLabelB,
                KeyC = this.MarkerLabelC,
                KeyM = this.MarkerLabelM,
                KeyN = this.MarkerLabelN,
                KeyV = this.MarkerLabelV,
                KeyX = this.MarkerLabelX,
                KeyZ = this.MarkerLabelZ
            };
        }
         
        /// <summary>Gets the parameter value.</summary>
        /// <param name="parameter">The parameter.</param>
        /// <returns>The <see cref="string"/>.</returns>
        public string GetParameter(string parameter)
        {
            // A missing key returns "" rather than null, and many callers rely on that when they
            // call string methods on the result directly.
            var val = string.Empty;

            try
            {
                foreach (var k in this.Parameter)
                {
                    // The loop does not stop at a match, so when a key repeats the last value
                    // wins; the comparison is ordinal and case-sensitive.
                    if (k.Key.Equals(parameter))
                    {
                        // We are only setting the last value possible..
                        val = k.Value; // Set the value
                    }
                }
            }
            catch(Exception ex)
            {
                // If `Parameter` or an item's key is null, the exception is printed and the value
                // found so far, usually "", is returned.
                Console.WriteLine(string.Format(">>{0}|{1}", ex.Source, ex.Message));
            }

            return val;
        }

        /// <summary>Gets the parameter double.</summary>
        /// <param name="key">Parameter name to use when performing key value lookup.</param>
        /// <param name="ns">Parsing rules for reference value when looking up numeric values.</param>
        /// <param name="culture">The culture.</param>
        /// <param name="defaultValue">Specifies the value to return if the value for the specified key cannot be parsed.</param>
        /// <returns>System Header value that corresponds to input key, <paramref name="defaultValue"/> otherwise.</returns>
        private double GetParameterDouble(string key, NumberStyles ns = NumberStyles.Any, CultureInfo culture = null, double defaultValue = 0.0)
        {
            // A missing key gives "", which never parses, so `defaultValue` comes back; for
            // example, "12.5" → 12.5 and "abc" → the default.
            var p = this.GetParameter(key);

            // A null culture means en-US, the same culture the setters use to write values.
            if (culture == null)
            {
                culture = RaltalinProGlobal.EnUsCulture;
            }

            double v;

            if (double.TryParse(p, ns, culture, out v))
            {
                return v;
            }
            else
            {
                return defaultValue;
            }
        }

        /// <summary>
        /// Every item with a matching key is overwritten, so duplicates stay in agreement; a new
        /// item is appended only when none matched.
        /// </summary>
        private void SetParameter(string key, string value)
        {
            var exists = false;

            foreach (var k in this.Parameter)
            {
                if (k.Key.Equals(key))
                {
                    exists = true;
                    k.Value = value;
                }
            }

            if (!exists)
            {
                Parameter.Add(new HeaderItem(key,value));
            }
        }


        #endregion

        /// <summary>
        /// -1 means no divisor was recorded; any value of 0 or less makes `TriggersPerFoot` derive
        /// the divisor from the calibration factor and `SamplesPerFoot`.
        /// </summary>
        [XmlElement]
        public int SystemDivisor { get; set; } = -1;

        /// <summary>
        /// Defaults to 12 samples per foot; it feeds the derived divisor in `TriggersPerFoot` and
        /// `RequestedSampleRate` in `InitializeRaltalinData`.
        /// </summary>
        [XmlElement]
        public double SamplesPerFoot = 12.0;
    }
}
