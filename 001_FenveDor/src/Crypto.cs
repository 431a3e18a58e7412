using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace FenveDor
{
    /// <summary>
    /// https://stackoverflow.com/questions/1147221/how-to-encrypt-text-or-files-using-c-sharp
    /// </summary>
    internal static class Crypto
    {
        private static string sKey = "CHANGEME";

        private static string GenerateKey()
        {
            DESCryptoServiceProvider cryptoProvider =
        (DESCryptoServiceProvider)DES.Create();
            return Encoding.ASCII.GetString(cryptoProvider.Key);
        }

        internal static void EncryptFile(string sInputFilename, string sOutputFilename)
        {
            FileStream fsInput = new FileStream(sInputFilename, FileMode.Open, FileAccess.Read);
            DESCryptoServiceProvider cryptoProvider = new DESCryptoServiceProvider();
            cryptoProvider.Key = Encoding.ASCII.GetBytes(sKey);
            cryptoProvider.IV = Encoding.ASCII.GetBytes(sKey);
            ICryptoTransform transform = cryptoProvider.CreateEncryptor();

            byte[] data = new byte[fsInput.Length];
            fsInput.Read(data, 0, data.Length);
            fsInput.Close();

            FileStream fsOutput = new FileStream(sOutputFilename, FileMode.Create, FileAccess.Write);
            CryptoStream cryptostream = new CryptoStream(fsOutput, transform, CryptoStreamMode.Write);
            cryptostream.Write(data, 0, data.Length);
            cryptostream.Close();
            fsOutput.Close();
        }

        internal static void DecryptFile(string sInputFilename, string sOutputFilename)
        {
            DESCryptoServiceProvider cryptoProvider = new DESCryptoServiceProvider();
            cryptoProvider.Key = Encoding.ASCII.GetBytes(sKey);
            cryptoProvider.IV = Encoding.ASCII.GetBytes(sKey);

            FileStream fsInput = new FileStream(sInputFilename, FileMode.Open, FileAccess.Read);

            ICryptoTransform transform = cryptoProvider.CreateDecryptor();

            CryptoStream cryptostream = new CryptoStream(fsInput, transform, CryptoStreamMode.Read);

            StreamReader sr = new StreamReader(cryptostream);

            string text = sr.ReadToEnd();

            StreamWriter sw = new StreamWriter(sOutputFilename);
            sw.Write(text);
            sw.Flush();
            sw.Close();
        }

        internal static MemoryStream DecryptToMemory(string aInputFilename)
        {
            DESCryptoServiceProvider cryptoProvider = new DESCryptoServiceProvider();
            cryptoProvider.Key = Encoding.ASCII.GetBytes(sKey);
            cryptoProvider.IV = Encoding.ASCII.GetBytes(sKey);

            FileStream fsInput = new FileStream(aInputFilename, FileMode.Open, FileAccess.Read);

            ICryptoTransform transform = cryptoProvider.CreateDecryptor();

            CryptoStream cryptostream = new CryptoStream(fsInput, transform, CryptoStreamMode.Read);

            byte[] data = new byte[fsInput.Length];
            cryptostream.Read(data, 0, data.Length);
            cryptostream.Close();

            return new MemoryStream(data);
        }

        internal static MemoryStream DecryptToMemory(Stream stream)
        {
            DESCryptoServiceProvider cryptoProvider = new DESCryptoServiceProvider();
            cryptoProvider.Key = Encoding.ASCII.GetBytes(sKey);
            cryptoProvider.IV = Encoding.ASCII.GetBytes(sKey);
            ICryptoTransform transform = cryptoProvider.CreateDecryptor();

            CryptoStream cryptostream = new CryptoStream(stream, transform, CryptoStreamMode.Read);

            byte[] data = new byte[stream.Length];
            cryptostream.Read(data, 0, data.Length);
            cryptostream.Close();

            return new MemoryStream(data);
        }
    }
}
