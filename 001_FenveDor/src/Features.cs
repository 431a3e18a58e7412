/*
 * Turns a license key and a six-character serial number into a set of feature flags. A
 * 16-character key is read as eight hex bytes and decrypted with DES, using the serial number,
 * padded to eight ASCII characters, as both key and IV. The first seven bits of the plaintext
 * switch the features on. A key of any other length that starts with "$" is matched by keyword
 * instead. Any other input leaves every flag off with Valid false.
 */
using System;
using System.Diagnostics;
using System.Collections;
using System.Security.Cryptography;
using System.IO;
using System.Text;
using System.Globalization;

namespace FenveDor
{
    public class Features
    {
        #region Properties
        public bool Camera { get; private set; }
        public bool GPSTracer { get; private set; } 
        public bool Texture { get; private set; }
        public bool Transverse { get; private set; }
        public bool PSM { get; private set; }
        public bool GIS { get; private set; }
        public bool DMISelfCalibration { get; private set; }

        /// <summary>
        /// Valid is set only by the two-argument constructor and Disable leaves it alone, so a
        /// parameterless instance reports false.
        /// </summary>
        public bool Valid { get; private set; }
        #endregion

        public Features()
        {
            Disable();
        }

        public Features(String Key, String SerialNumber)
        {
            // If either length is wrong, the input goes to the keyword path; decryption is tried
            // only when both lengths are correct.
            if (Key.Length != 16 || SerialNumber.Length != 6)
            {
                Disable();
                Valid = false;
                if (Key.StartsWith("$")) //ignore encryption for custom key
                {
                    Disable();

                    // Matching is a case-insensitive substring search, so a key such as "$psm-3d"
                    // turns on PSM and Transverse while every other flag stays off.
                    if (Key.ToUpper().Contains("PSM"))
                        PSM = true;

                    if (Key.ToUpper().Contains("3D"))
                        Transverse = true;

                    if (Key.ToUpper().Contains("TEXTURE"))
                        Texture = true;

                    Valid = true;

                    return;
                }
            }
            else
            {
                try
                {
                    SerialNumber = "AE" + SerialNumber; //add AE to the serial number because we need the number to be 8 characters. 

                    // Each pair of hex characters becomes one byte, so the 16-character key yields
                    // 8 bytes, one DES block; a non-hex pair makes byte.Parse throw into the
                    // catch.
                    byte[] bytes = new byte[Key.Length / 2]; 
                    for (int i = 0; i < Key.Length; i += 2)
                    {
                        byte val = byte.Parse(Key.Substring(i, 2), NumberStyles.HexNumber);
                        bytes[i / 2] = val;
                    }

                    DES key = DES.Create();
                    // DES rejects a key or IV that is not eight bytes, which is why the serial was
                    // extended first.
                    key.Key = Encoding.ASCII.GetBytes(SerialNumber);
                    key.IV = Encoding.ASCII.GetBytes(SerialNumber);

                    MemoryStream memory = new MemoryStream();
                    CryptoStream decryption = new CryptoStream(memory, key.CreateDecryptor(), CryptoStreamMode.Write);
                    decryption.Write(bytes, 0, bytes.Length);
                    // Closing the stream flushes the final block and removes the padding; a wrong
                    // key or serial usually shows up here as a padding exception.
                    decryption.Close();

                    // BitArray numbers bits from the least significant bit of the first byte, so
                    // that bit drives Camera and bit 6 of the same byte drives DMISelfCalibration.
                    BitArray featurebits = new BitArray(memory.ToArray());
                    Camera = featurebits[0];
                    GPSTracer = featurebits[1];
                    Texture = featurebits[2];
                    Transverse = featurebits[3];
                    PSM = featurebits[4];
                    GIS = featurebits[5];
                    DMISelfCalibration = featurebits[6];

                    Valid = true;
                }
                catch (Exception ex)
                {
                    Disable();

                    // Bad-data failures get a short key or serial message; any other exception is
                    // logged with its full text.
                    if (ex.ToString().Contains("Bad Data"))
                        RaltalinProGlobal.Write(new StackTrace(true), "Features.Reload ", "Bad Key or Serial Number."); 
                    else
                        RaltalinProGlobal.Write(new StackTrace(true), "Features.Reload", ex.ToString());

                    Valid = false;
                }
            }
            return;
        }

        public void Disable()
        {
            Camera = false;
            GPSTracer = false;
            Texture = false;
            Transverse = false;
            PSM = false;
            GIS = false;
            DMISelfCalibration = false;
        }
    }
}
