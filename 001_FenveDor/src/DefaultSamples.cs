/*
 * Defines a fixed catalogue of sample descriptors, each pairing a one-byte identifier with a
 * resolution, plus a lookup that turns a raw identifier byte back into its descriptor. The high
 * nibble of an identifier names a channel: 0x00 for system samples, 0x10 to 0x50 for five profile
 * channels, and 0xC0, 0xD0 and 0xE0 for the DMI, GPS and event channels. The full byte names the
 * sample within that channel. Each nested static class holds one channel's Channel constant, its
 * Identifiers enum and one static readonly SampleDescript per identifier, mostly built from the
 * shared resolution constants. GetByteIdentifier masks the key to choose a channel class, then
 * matches the whole byte against that class's identifiers. It hands back the shared descriptor, or
 * a new (0, 0) descriptor when nothing matches.
 */
using System;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;

namespace FenveDor
{
    /// <summary>
    /// Plain value holder pairing a sample's identifier byte with its resolution. Its fields are
    /// public and writable, so any code holding a reference to one of the shared catalogue
    /// instances can change what every later lookup of that key sees. The XmlAttribute mappings
    /// write both values as attributes of a single element.
    /// </summary>
    [Serializable()]
    public class SampleDescript
    {
        /// <summary>
        /// Holds the full identifier byte, not only the low nibble. For every catalogue entry, the
        /// high nibble equals the Channel constant of the declaring class; for example,
        /// Profile_3.Laser_B is 0x3B under channel 0x30.
        /// </summary>
        [XmlAttribute("Identifier")]
        public byte Identifier;

        /// <summary>
        /// The catalogue uses the values 0, 1, 100, 1000, 8192, 16384 and 32768. A value of 0
        /// appears both on each RtpDeltaProfile entry and on the lookup's fallback result, so
        /// Resolution alone cannot tell those two apart.
        /// </summary>
        [XmlAttribute("Resolution")]
        public uint Resolution;

        /// <summary>
        /// XmlSerializer needs a public parameterless constructor to create an instance before
        /// filling in the attributes. The zeros set here match the descriptor GetByteIdentifier
        /// returns for an unknown key.
        /// </summary>
        public SampleDescript()
        {
            // Fields of a new object already default to zero, so these assignments only make the
            // starting state explicit.
            Identifier = 0;
            Resolution = 0;
        }

        /// <summary>
        /// Every catalogue entry and the lookup fallback are built through this constructor. It
        /// stores its arguments unchecked, so any byte and any resolution, including 0, are
        /// accepted.
        /// </summary>
        public SampleDescript(byte aIdentifier, uint aResolution)
        {
            Identifier = aIdentifier;
            Resolution = aResolution;
        }
    }

    /// <summary>
    /// Static catalogue made of resolution constants, one lookup method and one nested class per
    /// channel. Because the resolutions are const, they are compile-time values, so the nested
    /// classes' static readonly fields never read an unset resolution, whatever order the classes
    /// are initialised in.
    /// </summary>
    public static class DefaultSamples
    {
        /// <summary>
        /// Resolution 1 is given to counters and opaque values: the trigger sequence, time stamp,
        /// run start and end-of-run entries, and all fifteen GPS entries.
        /// </summary>
        public const uint Raw_Data_Resolution = 1;
        /// <summary>
        /// Shared by the system Speed and Battery entries. In all five profile channels it is also
        /// shared by the Profile, RawLaser, RawAccel, Speed and Laser_A to Laser_C entries.
        /// </summary>
        public const uint Standard_Profile_Resolution = 16384;
        /// <summary>
        /// Among the catalogue entries, only each profile channel's Texture entry takes this value.
        /// </summary>
        public const uint Standard_Texture_Resolution = 32768;
        /// <summary>
        /// Given to the flag and event entries: the system DMIError, SpeedError and TextureStart
        /// entries, the error entries of every profile channel, and all eight Events entries.
        /// </summary>
        public const uint Standard_Distance_Resolution = 8192;
        /// <summary>
        /// The three ProGpsDmi speed entries share this resolution.
        /// </summary>
        public const uint Standard_Speed_Resolution = 100;
        public const uint HighRes_Speed_Resolution = 655;
        /// <summary>
        /// Holds the same number as QuadEdge_Resolution, but Calibration_Scale reads this constant
        /// and QuadEdgeMillimeters reads the other, so either can change without affecting the
        /// other entry.
        /// </summary>
        public const uint CalibrationScale_Resolution = 1000;
        public const uint QuadEdge_Resolution = 1000;
        /// <summary>
        /// Equals 0, the same number passed as a literal to each RtpDeltaProfile entry and stored
        /// in the unknown-key fallback.
        /// </summary>
        public const uint IEEE754_Float = 0;

        /// <summary>
        /// Resolves a raw identifier byte in two steps: the high nibble picks a channel class, then
        /// the whole byte is matched against that class's identifiers. A match returns the shared
        /// static instance, so repeated calls with one key yield the same reference. Anything
        /// unmatched yields a fresh SampleDescript(0, 0). No catalogue identifier is 0, so a caller
        /// can test Identifier == 0 to detect a miss.
        /// </summary>
        public static SampleDescript GetByteIdentifier(byte key)
        {
            // Clearing the low nibble leaves the channel; for example, 0x3C & 0xF0 = 0x30 selects
            // the Profile_3 block, where 0x3C then returns Laser_C. The masked int is compared
            // with the byte Channel constants after implicit widening.
            switch(key & 0xF0)
            {
                // Inside DefaultSamples, the simple name System binds to the nested class below
                // rather than the System namespace, which is why System.Identifiers and
                // System.Speed resolve here. The DefaultSamples prefix on this label names that
                // same class.
                case DefaultSamples.System.Channel:
                    // System identifiers have 0 in their high nibble, so each key in this block
                    // equals its enum value directly. Key 0x00 itself matches no case and ends at
                    // the fallback.
                    switch(key)
                    {
                        // Enum members never convert implicitly to byte, so the explicit cast is
                        // what lets each one serve as a constant case label against the byte key.
                        case ((byte)System.Identifiers.Speed):
                            // Returns the static instance itself, not a copy, so a caller that
                            // writes to its fields alters the catalogue entry.
                            return System.Speed;
                        case ((byte)System.Identifiers.Battery):
                            return System.Battery;
                        case ((byte)System.Identifiers.TriggerSequence):
                            return System.TriggerSequence;
                        case ((byte)System.Identifiers.DMIError):
                            return System.DMIError;
                        case ((byte)System.Identifiers.SpeedError):
                            return System.SpeedError;
                        case ((byte)System.Identifiers.TextureStart):
                            return System.TextureStart;
                        case ((byte)System.Identifiers.StartRun):
                            return System.StartRun;
                        case ((byte)System.Identifiers.EndOfRun):
                            return System.EndOfRun;
                        default:
                            break;
                    }
                    // An unmatched key inside a known channel breaks out of both switches and
                    // reaches the fallback return; no other channel is tried.
                    break;
                // For example, key 0x1A masks to 0x10, lands in this block and returns
                // Profile_1.Laser_A with resolution 16384.
                case Profile_1.Channel:
                    switch (key)
                    {
                        case ((byte)Profile_1.Identifiers.Profile):
                            return Profile_1.Profile;
                        case ((byte)Profile_1.Identifiers.RawLaser):
                            return Profile_1.RawLaser;
                        case ((byte)Profile_1.Identifiers.RawAccel):
                            return Profile_1.RawAccel;
                        case ((byte)Profile_1.Identifiers.Speed):
                            return Profile_1.Speed;
                        case ((byte)Profile_1.Identifiers.Laser_A):
                            return Profile_1.Laser_A;
                        case ((byte)Profile_1.Identifiers.Laser_B):
                            return Profile_1.Laser_B;
                        case ((byte)Profile_1.Identifiers.Laser_C):
                            return Profile_1.Laser_C;
                        case ((byte)Profile_1.Identifiers.LaserError):
                            return Profile_1.LaserError;
                        case ((byte)Profile_1.Identifiers.AccelError):
                            return Profile_1.AccelError;
                        case ((byte)Profile_1.Identifiers.TempError):
                            return Profile_1.TempError;
                        // RtpDeltaProfile is the only profile entry whose resolution is 0.
                        case ((byte)Profile_1.Identifiers.RtpDeltaProfile):
                            return Profile_1.RtpDeltaProfile;
                        // Keys 0x15, 0x16 and 0x19 have catalogue entries in Profile_1 but no case
                        // in this block, so they arrive here and end at the fallback.
                        default:
                            break;
                    }
                    break;
                // Profile_2 to Profile_5 repeat the same eleven cases, with only the channel
                // nibble changed; for example, 0x2D returns Profile_2.LaserError with resolution
                // 8192.
                case Profile_2.Channel:
                    switch (key)
                    {
                        case ((byte)Profile_2.Identifiers.Profile):
                            return Profile_2.Profile;
                        case ((byte)Profile_2.Identifiers.RawLaser):
                            return Profile_2.RawLaser;
                        case ((byte)Profile_2.Identifiers.RawAccel):
                            return Profile_2.RawAccel;
                        case ((byte)Profile_2.Identifiers.Speed):
                            return Profile_2.Speed;
                        case ((byte)Profile_2.Identifiers.Laser_A):
                            return Profile_2.Laser_A;
                        case ((byte)Profile_2.Identifiers.Laser_B):
                            return Profile_2.Laser_B;
                        case ((byte)Profile_2.Identifiers.Laser_C):
                            return Profile_2.Laser_C;
                        case ((byte)Profile_2.Identifiers.LaserError):
                            return Profile_2.LaserError;
                        case ((byte)Profile_2.Identifiers.AccelError):
                            return Profile_2.AccelError;
                        case ((byte)Profile_2.Identifiers.TempError):
                            return Profile_2.TempError;
                        case ((byte)Profile_2.Identifiers.RtpDeltaProfile):
                            return Profile_2.RtpDeltaProfile;
                        default:
                            break;
                    }
                    break;
                // For example, key 0x34 masks to 0x30 and returns Profile_3.Speed with resolution
                // 16384.
                case Profile_3.Channel:
                    switch (key)
                    {
                        case ((byte)Profile_3.Identifiers.Profile):
                            return Profile_3.Profile;
                        case ((byte)Profile_3.Identifiers.RawLaser):
                            return Profile_3.RawLaser;
                        case ((byte)Profile_3.Identifiers.RawAccel):
                            return Profile_3.RawAccel;
                        case ((byte)Profile_3.Identifiers.Speed):
                            return Profile_3.Speed;
                        case ((byte)Profile_3.Identifiers.Laser_A):
                            return Profile_3.Laser_A;
                        case ((byte)Profile_3.Identifiers.Laser_B):
                            return Profile_3.Laser_B;
                        case ((byte)Profile_3.Identifiers.Laser_C):
                            return Profile_3.Laser_C;
                        case ((byte)Profile_3.Identifiers.LaserError):
                            return Profile_3.LaserError;
                        case ((byte)Profile_3.Identifiers.AccelError):
                            return Profile_3.AccelError;
                        case ((byte)Profile_3.Identifiers.TempError):
                            return Profile_3.TempError;
                        case ((byte)Profile_3.Identifiers.RtpDeltaProfile):
                            return Profile_3.RtpDeltaProfile;
                        default:
                            break;
                    }
                    break;
                // For example, key 0x47 masks to 0x40 and returns Profile_4.RtpDeltaProfile, whose
                // resolution is 0.
                case Profile_4.Channel:
                    switch (key)
                    {
                        case ((byte)Profile_4.Identifiers.Profile):
                            return Profile_4.Profile;
                        case ((byte)Profile_4.Identifiers.RawLaser):
                            return Profile_4.RawLaser;
                        case ((byte)Profile_4.Identifiers.RawAccel):
                            return Profile_4.RawAccel;
                        case ((byte)Profile_4.Identifiers.Speed):
                            return Profile_4.Speed;
                        case ((byte)Profile_4.Identifiers.Laser_A):
                            return Profile_4.Laser_A;
                        case ((byte)Profile_4.Identifiers.Laser_B):
                            return Profile_4.Laser_B;
                        case ((byte)Profile_4.Identifiers.Laser_C):
                            return Profile_4.Laser_C;
                        case ((byte)Profile_4.Identifiers.LaserError):
                            return Profile_4.LaserError;
                        case ((byte)Profile_4.Identifiers.AccelError):
                            return Profile_4.AccelError;
                        case ((byte)Profile_4.Identifiers.TempError):
                            return Profile_4.TempError;
                        case ((byte)Profile_4.Identifiers.RtpDeltaProfile):
                            return Profile_4.RtpDeltaProfile;
                        default:
                            break;
                    }
                    break;
                // Profile_5 is the highest profile channel. Keys 0x60 through 0xBF have no channel
                // case and fall to the outer default.
                case Profile_5.Channel:
                    switch (key)
                    {
                        case ((byte)Profile_5.Identifiers.Profile):
                            return Profile_5.Profile;
                        case ((byte)Profile_5.Identifiers.RawLaser):
                            return Profile_5.RawLaser;
                        case ((byte)Profile_5.Identifiers.RawAccel):
                            return Profile_5.RawAccel;
                        case ((byte)Profile_5.Identifiers.Speed):
                            return Profile_5.Speed;
                        case ((byte)Profile_5.Identifiers.Laser_A):
                            return Profile_5.Laser_A;
                        case ((byte)Profile_5.Identifiers.Laser_B):
                            return Profile_5.Laser_B;
                        case ((byte)Profile_5.Identifiers.Laser_C):
                            return Profile_5.Laser_C;
                        case ((byte)Profile_5.Identifiers.LaserError):
                            return Profile_5.LaserError;
                        case ((byte)Profile_5.Identifiers.AccelError):
                            return Profile_5.AccelError;
                        case ((byte)Profile_5.Identifiers.TempError):
                            return Profile_5.TempError;
                        case ((byte)Profile_5.Identifiers.RtpDeltaProfile):
                            return Profile_5.RtpDeltaProfile;
                        default:
                            break;
                    }
                    break;
                // The ProGpsDmi enum does not list its values in numeric order, but each case
                // matches one exact value, so the order here has no effect. For example, key 0xC6
                // returns QuadEdgeMillimeters with resolution 1000.
                case ProGpsDmi.Channel:
                    switch (key)
                    {
                        case ((byte)ProGpsDmi.Identifiers.OBDII_Speed_Kph):
                            return ProGpsDmi.OBDII_Speed_Kph;
                        case ((byte)ProGpsDmi.Identifiers.GPS_Speed_Kph):
                            return ProGpsDmi.GPS_Speed_Kph;
                        case ((byte)ProGpsDmi.Identifiers.Output_Speed_Kph):
                            return ProGpsDmi.Output_Speed_Kph;
                        case ((byte)ProGpsDmi.Identifiers.GPS_Quality_Calibration_State):
                            return ProGpsDmi.GPS_Quality_Calibration_State;
                        case ((byte)ProGpsDmi.Identifiers.Calibration_Scale):
                            return ProGpsDmi.Calibration_Scale;
                        // Identifier 0xCF returns the field named Trigger; this is the one case in
                        // the lookup whose field name differs from its enum member name.
                        case ((byte)ProGpsDmi.Identifiers.TriggerCount):
                            return ProGpsDmi.Trigger;
                        case ((byte)ProGpsDmi.Identifiers.QuadEdgeMillimeters):
                            return ProGpsDmi.QuadEdgeMillimeters;
                        default:
                            break;
                    }
                    break;
                // All fifteen GPS identifiers, 0xD1 to 0xDF, have a case here, and each returns a
                // resolution-1 entry.
                case GPS.Channel:
                    switch (key)
                    {
                        case ((byte)GPS.Identifiers.Part_1):
                            return GPS.Part_1;
                        case ((byte)GPS.Identifiers.Part_2):
                            return GPS.Part_2;
                        case ((byte)GPS.Identifiers.Part_3):
                            return GPS.Part_3;
                        case ((byte)GPS.Identifiers.Part_4):
                            return GPS.Part_4;
                        case ((byte)GPS.Identifiers.Part_5):
                            return GPS.Part_5;
                        case ((byte)GPS.Identifiers.Part_6):
                            return GPS.Part_6;
                        case ((byte)GPS.Identifiers.Part_7):
                            return GPS.Part_7;
                        case ((byte)GPS.Identifiers.Part_8):
                            return GPS.Part_8;
                        case ((byte)GPS.Identifiers.Part_9):
                            return GPS.Part_9;
                        case ((byte)GPS.Identifiers.Part_10):
                            return GPS.Part_10;
                        case ((byte)GPS.Identifiers.Part_11):
                            return GPS.Part_11;
                        case ((byte)GPS.Identifiers.Part_12):
                            return GPS.Part_12;
                        case ((byte)GPS.Identifiers.Part_13):
                            return GPS.Part_13;
                        case ((byte)GPS.Identifiers.Part_14):
                            return GPS.Part_14;
                        case ((byte)GPS.Identifiers.TotalTriggerCount):
                            return GPS.TotalTriggerCount;
                        default:
                            break;
                    }
                    break;
                // Five of the eight Events identifiers have cases; keys 0xE4, 0xEA and 0xEB reach
                // the inner default and end at the fallback.
                case Events.Channel:
                    switch (key)
                    {
                        case ((byte)Events.Identifiers.Marker):
                            return Events.Marker;
                        case ((byte)Events.Identifiers.Ignore):
                            return Events.Ignore;
                        case ((byte)Events.Identifiers.StartStop):
                            return Events.StartStop;
                        case ((byte)Events.Identifiers.AutoIgnore):
                            return Events.AutoIgnore;
                        // None is 0xEF, the top of the event range, not zero, so it is an ordinary
                        // hit rather than a miss.
                        case ((byte)Events.Identifiers.None):
                            return Events.None;
                        default:
                            break;
                    }
                    break;
                // Reached for the high nibbles 0x60 to 0xB0 and for 0xF0, which have no channel
                // class.
                default:
                    break;
            }

            // The fallback for every miss. A new object is built on each call, so comparing a
            // result by reference against a stored fallback never matches; check Identifier
            // instead.
            return new SampleDescript(0, 0);
        }


        /// <summary>
        /// System level event data.
        /// </summary>
        public static class System
        {
            /// <summary>
            /// The channel identifier for System samples.
            /// </summary>
            public const byte Channel = 0;

            /// <summary>
            /// The identifiers for system samples.
            /// </summary>
            public enum Identifiers : byte
            {
                /// <summary>
                /// This enum is byte-based, unlike the int-based enums of the other channels; the
                /// (byte) casts in the catalogue give both kinds the same one-byte values.
                /// </summary>
                Speed = 0x01,           /// Speed is in .01 MPH. with 16384 resolution, each raw value is 0.25 MPH
                Battery = 0x02,
                TriggerSequence = 0x05,
                DMIError = 0x06,
                SpeedError = 0x07,
                TextureStart = 0x08,
                /// <summary>
                /// No case in GetByteIdentifier handles 0x09, so that key resolves to the (0, 0)
                /// fallback rather than to the TimeStamp entry.
                /// </summary>
                TimeStamp = 0x09,
                StartRun = 0x0A,
                /// <summary>
                /// 0x0F is the largest identifier channel 0 can hold, because 0x10 would mask into
                /// Profile_1's channel.
                /// </summary>
                EndOfRun = 0x0F
            }

            /// <summary>
            /// Speed is in .01 MPH. with resolution of 16384, each raw value is 0.25 MPH
            /// </summary>
            public static readonly SampleDescript Speed = new SampleDescript((byte)Identifiers.Speed, Standard_Profile_Resolution);

            /// <summary>
            /// Battery level as received from the PRO50 or Harrier. Nominally the Harrier will be at 1518 and the PRO50 will be at 1384.
            /// </summary>
            public static readonly SampleDescript Battery = new SampleDescript((byte)Identifiers.Battery, Standard_Profile_Resolution);

            /// <summary>
            /// Trigger sequence number, typically this is a counter.
            /// </summary>
            public static readonly SampleDescript TriggerSequence = new SampleDescript((byte)Identifiers.TriggerSequence, Raw_Data_Resolution);

            /// <summary>
            /// Track test log borne error flag.
            /// </summary>
            public static readonly SampleDescript DMIError = new SampleDescript((byte)Identifiers.DMIError, Standard_Distance_Resolution);

            /// <summary>
            /// Speed error flag.
            /// </summary>
            public static readonly SampleDescript SpeedError = new SampleDescript((byte)Identifiers.SpeedError, Standard_Distance_Resolution);

            /// <summary>
            /// Burst teture measurement flag.
            /// </summary>
            public static readonly SampleDescript TextureStart = new SampleDescript((byte)Identifiers.TextureStart, Standard_Distance_Resolution);

            /// <summary>
            /// Time stamp sample indicates how many samples actually accumulated from the time of the last known time stamp.
            /// </summary>
            public static readonly SampleDescript TimeStamp = new SampleDescript((byte)Identifiers.TimeStamp, Raw_Data_Resolution);

            /// <summary>
            /// Sample type is the identifier for the start of data collection in the survey design.
            /// The sample resolution is set to 1 and the value is 0 for RPD and Texture surveys, or 1 for profile surveys with texture.
            /// </summary>
            public static readonly SampleDescript StartRun = new SampleDescript((byte)Identifiers.StartRun, Raw_Data_Resolution);

            /// <summary>
            /// This sample will be the last sample of data for the run. If there was a data overflow condition
            /// the value of this sample will always be 1. If there was no data overflow the value of this sample will
            /// always be 2.
            /// </summary>
            public static readonly SampleDescript EndOfRun = new SampleDescript((byte)Identifiers.EndOfRun, Raw_Data_Resolution);
        }


        /// <summary>
        /// First of five profile channel classes that differ only in Channel and in the high nibble
        /// of each identifier. Keeping them in step means making the same edit in each class and in
        /// its matching block in GetByteIdentifier.
        /// </summary>
        public static class Profile_1
        {
            /// <summary>
            /// The channel identifier for Raw profile data samples from the lasers or accelerometers.
            /// </summary>
            public const byte Channel = 0x10;

            /// <summary>
            /// The identifiers for profile samples.
            /// </summary>
            public enum Identifiers
            {
                /// <summary>
                /// Each value is Channel plus a fixed low nibble, running from 1 for Profile up to
                /// F for TempError; low nibble 8 is not assigned in any profile channel.
                /// </summary>
                Profile = 0x11,
                RawLaser = 0x12,
                RawAccel = 0x13,
                Speed = 0x14,
                /// <summary>
                /// The lookup returns neither the CommError nor the TriggerError entry for keys
                /// 0x15 and 0x16.
                /// </summary>
                CommError = 0x15,
                TriggerError = 0x16,
                RtpDeltaProfile = 0x17,
                /// <summary>
                /// Texture, low nibble 9, is likewise not returned by the lookup.
                /// </summary>
                Texture = 0x19,
                Laser_A = 0x1A,
                Laser_B = 0x1B,
                Laser_C = 0x1C,
                LaserError = 0x1D,
                AccelError = 0x1E,
                TempError = 0x1F
            }

            /// <summary>
            /// The instance GetByteIdentifier returns for key 0x11, at the standard profile
            /// resolution of 16384.
            /// </summary>
            public static readonly SampleDescript Profile = new SampleDescript((byte)Identifiers.Profile, Standard_Profile_Resolution);

            /// <summary>
            /// The raw laser value from the profile header. All raw sample resolution is defaulted to 16384.
            /// </summary>
            public static readonly SampleDescript RawLaser = new SampleDescript((byte)Identifiers.RawLaser, Standard_Profile_Resolution);

            /// <summary>
            /// The raw Accel value from a Profile header. All raw sample resolution is defaulted to 16384.
            /// </summary>
            public static readonly SampleDescript RawAccel = new SampleDescript((byte)Identifiers.RawAccel, Standard_Profile_Resolution);

            /// <summary>
            /// The speed from a Profile header. All raw sample resolution is defaulted to 16384.
            /// </summary>
            public static readonly SampleDescript Speed = new SampleDescript((byte)Identifiers.Speed, Standard_Profile_Resolution);

            /// <summary>
            /// If this sample is set to 1 this profile contained communication errors.
            /// </summary>
            public static readonly SampleDescript CommError = new SampleDescript((byte)Identifiers.CommError, Standard_Distance_Resolution);

            /// <summary>
            /// If this sample is set to 1 this profile contained a trigger error.
            /// </summary>
            public static readonly SampleDescript TriggerError = new SampleDescript((byte)Identifiers.TriggerError, Standard_Distance_Resolution);

            /// <summary>
            /// The only entry in this channel at the 32768 texture resolution.
            /// </summary>
            public static readonly SampleDescript Texture = new SampleDescript((byte)Identifiers.Texture, Standard_Texture_Resolution);

            /// <summary>
            /// The three per-laser entries share the profile resolution, and the lookup resolves
            /// all three, at keys 0x1A, 0x1B and 0x1C.
            /// </summary>
            public static readonly SampleDescript Laser_A = new SampleDescript((byte)Identifiers.Laser_A, Standard_Profile_Resolution);
            public static readonly SampleDescript Laser_B = new SampleDescript((byte)Identifiers.Laser_B, Standard_Profile_Resolution);
            public static readonly SampleDescript Laser_C = new SampleDescript((byte)Identifiers.Laser_C, Standard_Profile_Resolution);
            /// <summary>
            /// The error entries take the 8192 distance resolution, the same one used by the system
            /// flag entries.
            /// </summary>
            public static readonly SampleDescript LaserError = new SampleDescript((byte)Identifiers.LaserError, Standard_Distance_Resolution);

            public static readonly SampleDescript AccelError = new SampleDescript((byte)Identifiers.AccelError, Standard_Distance_Resolution);
            public static readonly SampleDescript TempError = new SampleDescript((byte)Identifiers.TempError, Standard_Distance_Resolution);

            /// <summary>
            /// The literal 0 has the same value as IEEE754_Float.
            /// </summary>
            public static readonly SampleDescript RtpDeltaProfile = new SampleDescript((byte)Identifiers.RtpDeltaProfile, 0);
        }


        /// <summary>
        /// Channel 0x20 copy of Profile_1; each identifier is 0x20 plus the same low nibble used in
        /// Profile_1.
        /// </summary>
        public static class Profile_2
        {
            /// <summary>
            /// The channel identifier for Raw profile data samples from the lasers or accelerometers.
            /// </summary>
            public const byte Channel = 0x20;

            /// <summary>
            /// The identifiers for profile samples.
            /// </summary>
            public enum Identifiers
            {
                /// <summary>
                /// Example of the layout: Profile is 0x20 + 1 = 0x21, and TempError is 0x20 + 0xF =
                /// 0x2F.
                /// </summary>
                Profile = 0x21,
                RawLaser = 0x22,
                RawAccel = 0x23,
                Speed = 0x24,
                CommError = 0x25,
                TriggerError = 0x26,
                RtpDeltaProfile = 0x27,
                Texture = 0x29,
                Laser_A = 0x2A,
                Laser_B = 0x2B,
                Laser_C = 0x2C,
                LaserError = 0x2D,
                AccelError = 0x2E,
                TempError = 0x2F
            }

            /// <summary>
            /// GetByteIdentifier returns this instance for key 0x21.
            /// </summary>
            public static readonly SampleDescript Profile = new SampleDescript((byte)Identifiers.Profile, Standard_Profile_Resolution);

            /// <summary>
            /// The raw laser value from the profile header. All raw sample resolution is defaulted to 16384.
            /// </summary>
            public static readonly SampleDescript RawLaser = new SampleDescript((byte)Identifiers.RawLaser, Standard_Profile_Resolution);

            /// <summary>
            /// The raw Accel value from a Profile header. All raw sample resolution is defaulted to 16384.
            /// </summary>
            public static readonly SampleDescript RawAccel = new SampleDescript((byte)Identifiers.RawAccel, Standard_Profile_Resolution);

            /// <summary>
            /// The speed from a Profile header. All raw sample resolution is defaulted to 16384.
            /// </summary>
            public static readonly SampleDescript Speed = new SampleDescript((byte)Identifiers.Speed, Standard_Profile_Resolution);

            /// <summary>
            /// If this sample is set to 1 this profile contained communication errors.
            /// </summary>
            public static readonly SampleDescript CommError = new SampleDescript((byte)Identifiers.CommError, Standard_Distance_Resolution);

            /// <summary>
            /// If this sample is set to 1 this profile contained a trigger error.
            /// </summary>
            public static readonly SampleDescript TriggerError = new SampleDescript((byte)Identifiers.TriggerError, Standard_Distance_Resolution);

            /// <summary>
            /// Key 0x29 masks into channel 0x20 but has no case there, so the lookup never returns
            /// this entry.
            /// </summary>
            public static readonly SampleDescript Texture = new SampleDescript((byte)Identifiers.Texture, Standard_Texture_Resolution);

            public static readonly SampleDescript Laser_A = new SampleDescript((byte)Identifiers.Laser_A, Standard_Profile_Resolution);
            public static readonly SampleDescript Laser_B = new SampleDescript((byte)Identifiers.Laser_B, Standard_Profile_Resolution);
            public static readonly SampleDescript Laser_C = new SampleDescript((byte)Identifiers.Laser_C, Standard_Profile_Resolution);
            public static readonly SampleDescript LaserError = new SampleDescript((byte)Identifiers.LaserError, Standard_Distance_Resolution);

            public static readonly SampleDescript AccelError = new SampleDescript((byte)Identifiers.AccelError, Standard_Distance_Resolution);
            public static readonly SampleDescript TempError = new SampleDescript((byte)Identifiers.TempError, Standard_Distance_Resolution);

            /// <summary>
            /// Uses resolution 0, matching the RtpDeltaProfile entry in each of the other profile
            /// channels.
            /// </summary>
            public static readonly SampleDescript RtpDeltaProfile = new SampleDescript((byte)Identifiers.RtpDeltaProfile, 0);

        }

        /// <summary>
        /// Channel 0x30 copy of Profile_1, covering keys 0x31 to 0x3F.
        /// </summary>
        public static class Profile_3
        {
            /// <summary>
            /// The channel identifier for Raw profile data samples from the lasers or accelerometers.
            /// </summary>
            public const byte Channel = 0x30;

            /// <summary>
            /// The identifiers for profile samples.
            /// </summary>
            public enum Identifiers
            {
                /// <summary>
                /// The low nibbles match Profile_1's, so Profile_3.Laser_A is 0x30 + 0xA = 0x3A.
                /// </summary>
                Profile = 0x31,
                RawLaser = 0x32,
                RawAccel = 0x33,
                Speed = 0x34,
                CommError = 0x35,
                TriggerError = 0x36,
                RtpDeltaProfile = 0x37,
                Texture = 0x39,
                Laser_A = 0x3A,
                Laser_B = 0x3B,
                Laser_C = 0x3C,
                LaserError = 0x3D,
                AccelError = 0x3E,
                TempError = 0x3F
            }

            public static readonly SampleDescript Profile = new SampleDescript((byte)Identifiers.Profile, Standard_Profile_Resolution);

            /// <summary>
            /// The raw laser value from the profile header. All raw sample resolution is defaulted to 16384.
            /// </summary>
            public static readonly SampleDescript RawLaser = new SampleDescript((byte)Identifiers.RawLaser, Standard_Profile_Resolution);

            /// <summary>
            /// The raw Accel value from a Profile header. All raw sample resolution is defaulted to 16384.
            /// </summary>
            public static readonly SampleDescript RawAccel = new SampleDescript((byte)Identifiers.RawAccel, Standard_Profile_Resolution);

            /// <summary>
            /// The speed from a Profile header. All raw sample resolution is defaulted to 16384.
            /// </summary>
            public static readonly SampleDescript Speed = new SampleDescript((byte)Identifiers.Speed, Standard_Profile_Resolution);

            /// <summary>
            /// If this sample is set to 1 this profile contained communication errors.
            /// </summary>
            public static readonly SampleDescript CommError = new SampleDescript((byte)Identifiers.CommError, Standard_Distance_Resolution);

            /// <summary>
            /// If this sample is set to 1 this profile contained a trigger error.
            /// </summary>
            public static readonly SampleDescript TriggerError = new SampleDescript((byte)Identifiers.TriggerError, Standard_Distance_Resolution);

            /// <summary>
            /// Like the other Texture entries, it is not reachable through the lookup.
            /// </summary>
            public static readonly SampleDescript Texture = new SampleDescript((byte)Identifiers.Texture, Standard_Texture_Resolution);

            public static readonly SampleDescript Laser_A = new SampleDescript((byte)Identifiers.Laser_A, Standard_Profile_Resolution);
            public static readonly SampleDescript Laser_B = new SampleDescript((byte)Identifiers.Laser_B, Standard_Profile_Resolution);
            public static readonly SampleDescript Laser_C = new SampleDescript((byte)Identifiers.Laser_C, Standard_Profile_Resolution);
            public static readonly SampleDescript LaserError = new SampleDescript((byte)Identifiers.LaserError, Standard_Distance_Resolution);

            public static readonly SampleDescript AccelError = new SampleDescript((byte)Identifiers.AccelError, Standard_Distance_Resolution);
            public static readonly SampleDescript TempError = new SampleDescript((byte)Identifiers.TempError, Standard_Distance_Resolution);

            public static readonly SampleDescript RtpDeltaProfile = new SampleDescript((byte)Identifiers.RtpDeltaProfile, 0);
        }

        /// <summary>
        /// Channel 0x40 copy of Profile_1, covering keys 0x41 to 0x4F.
        /// </summary>
        public static class Profile_4
        {
            /// <summary>
            /// The channel identifier for Raw profile data samples from the lasers or accelerometers.
            /// </summary>
            public const byte Channel = 0x40;

            /// <summary>
            /// The identifiers for profile samples.
            /// </summary>
            public enum Identifiers
            {
                /// <summary>
                /// Same low nibbles again; for example, RawAccel is 0x40 + 3 = 0x43.
                /// </summary>
                Profile = 0x41,
                RawLaser = 0x42,
                RawAccel = 0x43,
                Speed = 0x44,
                CommError = 0x45,
                TriggerError = 0x46,
                RtpDeltaProfile = 0x47,
                Texture = 0x49,
                Laser_A = 0x4A,
                Laser_B = 0x4B,
                Laser_C = 0x4C,
                LaserError = 0x4D,
                AccelError = 0x4E,
                TempError = 0x4F
            }

            public static readonly SampleDescript Profile = new SampleDescript((byte)Identifiers.Profile, Standard_Profile_Resolution);

            /// <summary>
            /// The raw laser value from the profile header. All raw sample resolution is defaulted to 16384.
            /// </summary>
            public static readonly SampleDescript RawLaser = new SampleDescript((byte)Identifiers.RawLaser, Standard_Profile_Resolution);

            /// <summary>
            /// The raw Accel value from a Profile header. All raw sample resolution is defaulted to 16384.
            /// </summary>
            public static readonly SampleDescript RawAccel = new SampleDescript((byte)Identifiers.RawAccel, Standard_Profile_Resolution);

            /// <summary>
            /// The speed from a Profile header. All raw sample resolution is defaulted to 16384.
            /// </summary>
            public static readonly SampleDescript Speed = new SampleDescript((byte)Identifiers.Speed, Standard_Profile_Resolution);

            /// <summary>
            /// If this sample is set to 1 this profile contained communication errors.
            /// </summary>
            public static readonly SampleDescript CommError = new SampleDescript((byte)Identifiers.CommError, Standard_Distance_Resolution);

            /// <summary>
            /// If this sample is set to 1 this profile contained a trigger error.
            /// </summary>
            public static readonly SampleDescript TriggerError = new SampleDescript((byte)Identifiers.TriggerError, Standard_Distance_Resolution);

            public static readonly SampleDescript Texture = new SampleDescript((byte)Identifiers.Texture, Standard_Texture_Resolution);

            public static readonly SampleDescript Laser_A = new SampleDescript((byte)Identifiers.Laser_A, Standard_Profile_Resolution);
            public static readonly SampleDescript Laser_B = new SampleDescript((byte)Identifiers.Laser_B, Standard_Profile_Resolution);
            public static readonly SampleDescript Laser_C = new SampleDescript((byte)Identifiers.Laser_C, Standard_Profile_Resolution);
            public static readonly SampleDescript LaserError = new SampleDescript((byte)Identifiers.LaserError, Standard_Distance_Resolution);

            public static readonly SampleDescript AccelError = new SampleDescript((byte)Identifiers.AccelError, Standard_Distance_Resolution);
            public static readonly SampleDescript TempError = new SampleDescript((byte)Identifiers.TempError, Standard_Distance_Resolution);

            /// <summary>
            /// Returned for key 0x47, with resolution 0.
            /// </summary>
            public static readonly SampleDescript RtpDeltaProfile = new SampleDescript((byte)Identifiers.RtpDeltaProfile, 0);
        }

        /// <summary>
        /// Channel 0x50 copy of Profile_1 and the highest profile channel, covering keys 0x51 to
        /// 0x5F.
        /// </summary>
        public static class Profile_5
        {
            /// <summary>
            /// The channel identifier for Raw profile data samples from the lasers or accelerometers.
            /// </summary>
            public const byte Channel = 0x50;

            /// <summary>
            /// The identifiers for profile samples.
            /// </summary>
            public enum Identifiers
            {
                /// <summary>
                /// For example, Speed is 0x50 + 4 = 0x54, which the lookup maps to this channel's
                /// Speed entry.
                /// </summary>
                Profile = 0x51,
                RawLaser = 0x52,
                RawAccel = 0x53,
                Speed = 0x54,
                CommError = 0x55,
                TriggerError = 0x56,
                RtpDeltaProfile = 0x57,
                Texture = 0x59,
                Laser_A = 0x5A,
                Laser_B = 0x5B,
                Laser_C = 0x5C,
                LaserError = 0x5D,
                AccelError = 0x5E,
                TempError = 0x5F
            }

            public static readonly SampleDescript Profile = new SampleDescript((byte)Identifiers.Profile, Standard_Profile_Resolution);

            /// <summary>
            /// The raw laser value from the profile header. All raw sample resolution is defaulted to 16384.
            /// </summary>
            public static readonly SampleDescript RawLaser = new SampleDescript((byte)Identifiers.RawLaser, Standard_Profile_Resolution);

            /// <summary>
            /// The raw Accel value from a Profile header. All raw sample resolution is defaulted to 16384.
            /// </summary>
            public static readonly SampleDescript RawAccel = new SampleDescript((byte)Identifiers.RawAccel, Standard_Profile_Resolution);

            /// <summary>
            /// The speed from a Profile header. All raw sample resolution is defaulted to 16384.
            /// </summary>
            public static readonly SampleDescript Speed = new SampleDescript((byte)Identifiers.Speed, Standard_Profile_Resolution);

            /// <summary>
            /// If this sample is set to 1 this profile contained communication errors.
            /// </summary>
            public static readonly SampleDescript CommError = new SampleDescript((byte)Identifiers.CommError, Standard_Distance_Resolution);

            /// <summary>
            /// If this sample is set to 1 this profile contained a trigger error.
            /// </summary>
            public static readonly SampleDescript TriggerError = new SampleDescript((byte)Identifiers.TriggerError, Standard_Distance_Resolution);

            public static readonly SampleDescript Texture = new SampleDescript((byte)Identifiers.Texture, Standard_Texture_Resolution);

            public static readonly SampleDescript Laser_A = new SampleDescript((byte)Identifiers.Laser_A, Standard_Profile_Resolution);
            public static readonly SampleDescript Laser_B = new SampleDescript((byte)Identifiers.Laser_B, Standard_Profile_Resolution);
            public static readonly SampleDescript Laser_C = new SampleDescript((byte)Identifiers.Laser_C, Standard_Profile_Resolution);
            public static readonly SampleDescript LaserError = new SampleDescript((byte)Identifiers.LaserError, Standard_Distance_Resolution);

            public static readonly SampleDescript AccelError = new SampleDescript((byte)Identifiers.AccelError, Standard_Distance_Resolution);
            public static readonly SampleDescript TempError = new SampleDescript((byte)Identifiers.TempError, Standard_Distance_Resolution);

            /// <summary>
            /// Resolution 0, like the RtpDeltaProfile entries of the other four profile channels.
            /// </summary>
            public static readonly SampleDescript RtpDeltaProfile = new SampleDescript((byte)Identifiers.RtpDeltaProfile, 0);
        }

        /// <summary>
        /// Channel 0xC0 holds three speed readings, the GPS quality and calibration state, a
        /// calibration scale, a quad edge distance and a trigger count.
        /// </summary>
        public static class ProGpsDmi
        {
            /// <summary>
            /// Keys 0xC0 to 0xCF are routed to this class by the lookup's mask; the bare value 0xC0
            /// matches no identifier.
            /// </summary>
            public const byte Channel = 0xC0;

            /// <summary>
            /// The identifiers for profile samples.
            /// </summary>
            public enum Identifiers
            {
                /// <summary>
                /// Output_Speed_Kph is 0xC5 even though it is listed third. Values 0xC7 to 0xCE are
                /// not assigned, and TriggerCount takes the last slot, 0xCF.
                /// </summary>
                OBDII_Speed_Kph = 0xC1,
                GPS_Speed_Kph = 0xC2,
                Output_Speed_Kph = 0xC5,
                GPS_Quality_Calibration_State = 0xC3,          // 3 bit HDOP value, 2 bit state machine value, and the lowest bit is the calibration flag
                Calibration_Scale = 0xC4,
                QuadEdgeMillimeters = 0xC6,
                TriggerCount = 0xCF
            }

            /// <summary>
            /// All three speed entries share resolution 100, so their raw values scale alike.
            /// </summary>
            public static readonly SampleDescript Output_Speed_Kph = new SampleDescript((byte)Identifiers.Output_Speed_Kph, Standard_Speed_Resolution);
            public static readonly SampleDescript OBDII_Speed_Kph = new SampleDescript((byte)Identifiers.OBDII_Speed_Kph, Standard_Speed_Resolution);
            public static readonly SampleDescript GPS_Speed_Kph = new SampleDescript((byte)Identifiers.GPS_Speed_Kph, Standard_Speed_Resolution);
            /// <summary>
            /// The literal 1 equals Raw_Data_Resolution.
            /// </summary>
            public static readonly SampleDescript GPS_Quality_Calibration_State = new SampleDescript((byte)Identifiers.GPS_Quality_Calibration_State, 1);           // unitless
            /// <summary>
            /// Reads CalibrationScale_Resolution, which is 1000.
            /// </summary>
            public static readonly SampleDescript Calibration_Scale = new SampleDescript((byte)Identifiers.Calibration_Scale, CalibrationScale_Resolution);
            /// <summary>
            /// The literal 1 gives the trigger count the same resolution as the other counters.
            /// </summary>
            public static readonly SampleDescript Trigger = new SampleDescript((byte)Identifiers.TriggerCount, 1);
            /// <summary>
            /// Reads QuadEdge_Resolution, which is 1000 and independent of the calibration
            /// constant.
            /// </summary>
            public static readonly SampleDescript QuadEdgeMillimeters = new SampleDescript((byte)Identifiers.QuadEdgeMillimeters, QuadEdge_Resolution);
        }

        /// <summary>
        /// Channel 0xD0 splits a GPS record into fourteen numbered parts and ends with a total
        /// trigger count.
        /// </summary>
        public static class GPS
        {
            public const byte Channel = 0xD0;

            /// <summary>
            /// Each Part_n equals Channel + n; for example, Part_12 = 0xD0 + 12 = 0xDC.
            /// TotalTriggerCount takes the last slot, 0xDF.
            /// </summary>
            public enum Identifiers { Part_1 = 0xD1, Part_2 = 0xD2, Part_3 = 0xD3, Part_4 = 0xD4, Part_5 = 0xD5, Part_6 = 0xD6,
                Part_7 = 0xD7, Part_8 = 0xD8, Part_9 = 0xD9, Part_10 = 0xDA, Part_11 = 0xDB, Part_12 = 0xDC, Part_13 = 0xDD, Part_14 = 0xDE,
                TotalTriggerCount = 0xDF
            }

            /// <summary>
            /// Every GPS entry uses resolution 1, so the raw values carry no scaling.
            /// </summary>
            public static readonly SampleDescript Part_1 = new SampleDescript((byte)Identifiers.Part_1, Raw_Data_Resolution);
            public static readonly SampleDescript Part_2 = new SampleDescript((byte)Identifiers.Part_2, Raw_Data_Resolution);
            public static readonly SampleDescript Part_3 = new SampleDescript((byte)Identifiers.Part_3, Raw_Data_Resolution);
            public static readonly SampleDescript Part_4 = new SampleDescript((byte)Identifiers.Part_4, Raw_Data_Resolution);
            public static readonly SampleDescript Part_5 = new SampleDescript((byte)Identifiers.Part_5, Raw_Data_Resolution);
            public static readonly SampleDescript Part_6 = new SampleDescript((byte)Identifiers.Part_6, Raw_Data_Resolution);
            public static readonly SampleDescript Part_7 = new SampleDescript((byte)Identifiers.Part_7, Raw_Data_Resolution);
            public static readonly SampleDescript Part_8 = new SampleDescript((byte)Identifiers.Part_8, Raw_Data_Resolution);
            public static readonly SampleDescript Part_9 = new SampleDescript((byte)Identifiers.Part_9, Raw_Data_Resolution);
            public static readonly SampleDescript Part_10 = new SampleDescript((byte)Identifiers.Part_10, Raw_Data_Resolution);
            public static readonly SampleDescript Part_11 = new SampleDescript((byte)Identifiers.Part_11, Raw_Data_Resolution);
            public static readonly SampleDescript Part_12 = new SampleDescript((byte)Identifiers.Part_12, Raw_Data_Resolution);
            public static readonly SampleDescript Part_13 = new SampleDescript((byte)Identifiers.Part_13, Raw_Data_Resolution);
            public static readonly SampleDescript Part_14 = new SampleDescript((byte)Identifiers.Part_14, Raw_Data_Resolution);
            /// <summary>
            /// Returned by the lookup for key 0xDF.
            /// </summary>
            public static readonly SampleDescript TotalTriggerCount = new SampleDescript((byte)Identifiers.TotalTriggerCount, Raw_Data_Resolution);
        }

        /// <summary>
        /// Channel 0xE0 holds the event entries, all at the same resolution.
        /// </summary>
        public static class Events
        {
            public const byte Channel = 0xE0;

            /// <summary>
            /// None is listed first but has the value 0xEF. Values 0xE6 to 0xE9 and 0xEC to 0xEE
            /// are not assigned.
            /// </summary>
            public enum Identifiers { None = 0xEF, Marker = 0xE1, Ignore = 0xE2, StartStop = 0xE3, ReStation = 0xE4, AutoIgnore = 0xE5,
                Pause = 0xEA, Resume = 0xEB }

            /// <summary>
            /// Every event entry uses the 8192 distance resolution.
            /// </summary>
            public static readonly SampleDescript None = new SampleDescript((byte)Identifiers.None, Standard_Distance_Resolution);
            public static readonly SampleDescript Marker = new SampleDescript((byte)Identifiers.Marker, Standard_Distance_Resolution);
            public static readonly SampleDescript Ignore = new SampleDescript((byte)Identifiers.Ignore, Standard_Distance_Resolution);
            public static readonly SampleDescript StartStop = new SampleDescript((byte)Identifiers.StartStop, Standard_Distance_Resolution);
            /// <summary>
            /// Not returned by GetByteIdentifier; key 0xE4 gives the fallback.
            /// </summary>
            public static readonly SampleDescript ReStation = new SampleDescript((byte)Identifiers.ReStation, Standard_Distance_Resolution);
            public static readonly SampleDescript AutoIgnore = new SampleDescript((byte)Identifiers.AutoIgnore, Standard_Distance_Resolution);
            /// <summary>
            /// Pause (0xEA) and Resume (0xEB) are likewise not returned by the lookup.
            /// </summary>
            public static readonly SampleDescript Pause = new SampleDescript((byte)Identifiers.Pause, Standard_Distance_Resolution);
            public static readonly SampleDescript Resume = new SampleDescript((byte)Identifiers.Resume, Standard_Distance_Resolution);
        }
    }
}
