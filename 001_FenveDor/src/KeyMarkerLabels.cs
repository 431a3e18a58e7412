/*
 * Holds user-chosen labels for the seven keys Z, X, C, V, B, N and M. GetMarkerLabel turns a key
 * press into display text, and the Serialize and Deserialize pairs save or load the whole set as
 * XML at RaltalinProGlobal.MarkerLabelsPath or a given path. A blank label, or one reading "none"
 * in any letter case, falls back to text built from the key itself. Both save and load swallow
 * their errors, so callers never see an exception from them.
 */
using System;
using System.IO;
using System.Text;
using System.Diagnostics;
using System.Xml.Serialization;

namespace FenveDor
{
	[Serializable]
    public class KeyMarkerLabels
    {
        #region Key Marker Text Parameters
        /// <summary>
        /// Labels start empty rather than null, and GetMarkerLabel and UserModified both treat an
        /// empty label as unset.
        /// </summary>
        public string KeyZ { get; set; } = string.Empty;
        public string KeyX { get; set; } = string.Empty;
        public string KeyC { get; set; } = string.Empty;
        public string KeyV { get; set; } = string.Empty;
        public string KeyB { get; set; } = string.Empty;
        public string KeyN { get; set; } = string.Empty;
        public string KeyM { get; set; } = string.Empty;
        #endregion

        public KeyMarkerLabels()
        {
        }

        /// <summary>
        /// The key is upper-cased first, so 'v' returns KeyV. A key outside the seven matches no
        /// case and leaves the label empty, so 'q' returns "Key Q".
        /// </summary>
        public string GetMarkerLabel(char key)
        {
            char KeyChar = char.ToUpper(key);
            string markerLabel = string.Empty;
            switch (KeyChar)
            {
                case 'Z':
                    markerLabel = KeyZ;
                    break;
                case 'X':
                    markerLabel = KeyX;
                    break;
                case 'C':
                    markerLabel = KeyC;
                    break;
                case 'V':
                    markerLabel = KeyV;
                    break;
                case 'B':
                    markerLabel = KeyB;
                    break;
                case 'N':
                    markerLabel = KeyN;
                    break;
                case 'M':
                    markerLabel = KeyM;
                    break;
            }

            // IsNullOrWhiteSpace is tested first, so ToLower never runs on null; "None" and "NONE"
            // also count as unset.
            if (string.IsNullOrWhiteSpace(markerLabel) || markerLabel.ToLower().Equals("none"))
            {
                return string.Format("Key {0}", KeyChar);
            }

            return markerLabel;
        }

        #region Equality Operators
        public override bool Equals(object obj)
        {
            // The runtime types must match exactly, so a subclass instance never equals a base
            // instance that has the same labels.
            if (obj == null || !(GetType().Equals(obj.GetType()))) return false;
            else
            {
                KeyMarkerLabels item = (KeyMarkerLabels)obj;
                // Uses ordinal string equality over all seven labels; null and empty are different
                // values here.
                return KeyZ == item.KeyZ && KeyX == item.KeyX && KeyC == item.KeyC && KeyV == item.KeyV && KeyB == item.KeyB && KeyN == item.KeyN && KeyM == item.KeyM;
            }
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();  //Not used. warning suppression for equals.
        }
        #endregion
        #region Helper Methods

        public bool UserModified
        {
            get
            {
                // True as soon as any single label is non-empty. A whitespace-only label counts as
                // modified here, although GetMarkerLabel still treats it as unset.
                return !string.IsNullOrEmpty(KeyZ) || !string.IsNullOrEmpty(KeyX) || !string.IsNullOrEmpty(KeyC) || !string.IsNullOrEmpty(KeyV) || !string.IsNullOrEmpty(KeyB) || !string.IsNullOrEmpty(KeyN) || !string.IsNullOrEmpty(KeyM);
            }
        }

        public void Serialize()
        {
            Serialize(RaltalinProGlobal.MarkerLabelsPath);
        }

        /// <summary>
        /// Overwrites any existing file at path. The ASCII encoder writes any non-ASCII character
        /// as '?'. Failures are logged through RaltalinProGlobal.Write instead of being thrown.
        /// </summary>
        public void Serialize(string path)
        {
            try
            {
                XmlSerializer serializer = new XmlSerializer(typeof(KeyMarkerLabels));

                // Writes the serialized file.
                using (TextWriter writer = new StreamWriter(path, false, Encoding.ASCII))
                {
                    serializer.Serialize(writer, this);
                }
            }
            catch (Exception ex)
            {
                RaltalinProGlobal.Write(new StackTrace(true), "FileFormats.RaltalinKeyMarkerLabels", string.Format("Serialize - {0}", ex.Message));
            }
        }

        public static KeyMarkerLabels Deserialize()
        {
            return Deserialize(RaltalinProGlobal.MarkerLabelsPath);
        }

        public static KeyMarkerLabels Deserialize(string path)
        {
            // Starts from an empty instance, so a missing file or unreadable XML returns all-empty
            // labels instead of throwing.
            KeyMarkerLabels items = new KeyMarkerLabels();

            try
            {

                // Construct an instance of the XmlSerializer with the type
                // of object that is being deserialized.
                XmlSerializer mySerializer = new XmlSerializer(typeof(KeyMarkerLabels));

                // To read the file, create a FileStream.
                using (TextReader reader = new StreamReader(path))
                {
                    // Call the Deserialize method and cast to the object type.
                    items = (KeyMarkerLabels)mySerializer.Deserialize(reader);
                }
            }
            catch
            {
            }
            return items;
        }
        #endregion
    }
}
