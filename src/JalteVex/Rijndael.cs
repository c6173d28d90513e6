#pragma warning disable 1591

namespace JalteVex
{
    using System;
    using System.Security.Cryptography;
    using System.Text;

    /// <summary>
    /// Decrypts Base64 text made of a 16-byte IV followed by Rijndael (AES) CBC cipher text with
    /// PKCS7 padding; the key is the SHA-256 of the key text's UTF-8 bytes.
    /// </summary>
    internal class Rijndael
    {
        public string DecryptString(string base64, string key)
        {
            byte[] data = Convert.FromBase64String(base64);
            using (RijndaelManaged aes = new RijndaelManaged())
            using (SHA256 sha = SHA256.Create())
            {
                aes.Mode = CipherMode.CBC;
                aes.Padding = PaddingMode.PKCS7;
                aes.Key = sha.ComputeHash(Encoding.UTF8.GetBytes(key));
                byte[] iv = new byte[16];
                Array.Copy(data, iv, 16);
                aes.IV = iv;
                using (ICryptoTransform decryptor = aes.CreateDecryptor())
                {
                    return Encoding.UTF8.GetString(decryptor.TransformFinalBlock(data, 16, data.Length - 16));
                }
            }
        }
    }
}
