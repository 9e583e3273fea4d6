// Stand-in for DeepExCloud.CloudServiceWrapper, the client of the maker's licence server
// (MOD_DeepEXcloud.vb). No server is reachable: Connect always answers with a refusal, written in
// the reply format GetLicense parses ("status|...|message", encrypted). The aes helper really
// encrypts, because the saved-credentials files (Remote.TXT, Remote24.TXT) are written with
// EncryptToString and read back with DecryptString.
using System;
using System.Security.Cryptography;
using System.Text;

namespace DeepExCloud
{
    public class CloudServiceWrapper
    {
        public AesText aes { get; } = new AesText();

        /// <summary>Asks the licence server for a licence. Always refused: there is no server.</summary>
        public string Connect(string userName, string password, string activationCode, string productCode)
            => aes.EncryptToString("REFUSED||The licence server could not be reached; no licence was granted.");

        /// <summary>Tells the licence server a seat is released. There is no server and no seat was granted, so nothing is done.</summary>
        public void Disconnect(string userName, string password, string activationCode) { }
    }

    /// <summary>AES-256-CBC text encryption; output is Base64 of IV + cipher text.</summary>
    public class AesText
    {
        // Key for the local credentials files of this build (not a licence key).
        static readonly byte[] Key = new Rfc2898DeriveBytes("HelixPile local credentials",
            Encoding.UTF8.GetBytes("RemoteTXT-salt"), 10000).GetBytes(32);

        public string EncryptToString(string text)
        {
            using (var a = Aes.Create())
            {
                a.Key = Key; a.GenerateIV();
                byte[] plain = Encoding.UTF8.GetBytes(text ?? "");
                byte[] cipher;
                using (var enc = a.CreateEncryptor()) cipher = enc.TransformFinalBlock(plain, 0, plain.Length);
                byte[] all = new byte[16 + cipher.Length];
                Buffer.BlockCopy(a.IV, 0, all, 0, 16);
                Buffer.BlockCopy(cipher, 0, all, 16, cipher.Length);
                return Convert.ToBase64String(all);
            }
        }

        /// <summary>Decrypts text made by EncryptToString; text that is not such a cipher gives "".</summary>
        public string DecryptString(string cipherText)
        {
            try
            {
                byte[] all = Convert.FromBase64String((cipherText ?? "").Trim().Trim('"'));
                if (all.Length < 32) return "";
                using (var a = Aes.Create())
                {
                    a.Key = Key;
                    byte[] iv = new byte[16];
                    Buffer.BlockCopy(all, 0, iv, 0, 16);
                    a.IV = iv;
                    using (var dec = a.CreateDecryptor())
                        return Encoding.UTF8.GetString(dec.TransformFinalBlock(all, 16, all.Length - 16));
                }
            }
            catch (FormatException) { return ""; }
            catch (CryptographicException) { return ""; }
        }
    }
}
