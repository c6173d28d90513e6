#pragma warning disable 1591

namespace JalteVex
{
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;
    using System;
    using System.Security.Cryptography;
    using System.Text;

    /// <summary>
    /// String and file hash functions. Supports MD5, SHA1, SHA256 and SHA512.
    /// </summary>
    public class Hashes
    {
        public Hashes()
        {
        }

        // === Instance hash methods === //

        /// <summary>
        /// Convert a string to a hash
        /// </summary>
        /// <param name="hash_type">MD5, SHA1, SHA256 and SHA512</param>
        /// <param name="text">String to hash</param>
        /// <param name="salt">(Optional) String containing 1 or more characters to further obscure string</param>
        public string iStringHash(string hash_type, string text, string salt = "")
        {
            return StringHash(hash_type, text, salt);
        }

        /// <summary>
        /// Convert a string to a hash (as a byte array)
        /// </summary>
        /// <param name="hash_type">MD5, SHA1, SHA256 and SHA512</param>
        /// <param name="text">String to hash</param>
        /// <param name="salt">(Optional) String containing 1 or more characters to further obscure string</param>
        public byte[] iStringHashBytes(string hash_type, string text, string salt = "")
        {
            return StringHashBytes(hash_type, text, salt);
        }

        /// <summary>
        /// Convert a file to a hash
        /// </summary>
        /// <param name="hash_type">MD5, SHA1, SHA256 and SHA512</param>
        /// <param name="file_name">File to hash</param>
        public string iFileHash(string hash_type, string file_name)
        {
            return FileHash(hash_type, file_name);
        }

        /// <summary>
        /// Convert a file to a hash (as a byte array)
        /// </summary>
        /// <param name="hash_type">MD5, SHA1, SHA256 and SHA512</param>
        /// <param name="file_name">File to hash</param>
        public byte[] iFileHashBytes(string hash_type, string file_name)
        {
            return FileHashBytes(hash_type, file_name);
        }

        // === Static Hash Methods === //
        /// <summary>
        /// Convert a string to a hash
        /// </summary>
        /// <param name="hash_type">MD5, SHA1, SHA256 and SHA512</param>
        /// <param name="text">String to hash</param>
        /// <param name="salt">(Optional) String containing 1 or more characters to further obscure string</param>
        public static string StringHash(string hash_type, string text, string salt = "")
        {
            // The salt is appended after the text, so text "ab" with salt "c" hashes the same as
            // text "abc" with no salt.
            text += salt;
            object hashMethod;

            // The algorithm name is lowercased before it is compared, so matching ignores case. A
            // null hash_type throws here.
            if (Operators.CompareString(hash_type.ToLower(), StringResources.Lookup(-204929282), false) == 0)
            {
                hashMethod = MD5.Create();
            }
            else if (Operators.CompareString(hash_type.ToLower(), StringResources.Lookup(-204929292), false) == 0)
            {
                hashMethod = SHA1.Create();
            }
            else if (Operators.CompareString(hash_type.ToLower(), StringResources.Lookup(-204928647), false) == 0)
            {
                hashMethod = SHA256.Create();
            }
            else if (Operators.CompareString(hash_type.ToLower(), StringResources.Lookup(-204929279), false) == 0)
            {
                hashMethod = SHA512.Create();
            }
            else
            {
                // An unknown algorithm returns a fixed string from resources instead of throwing,
                // so callers cannot tell it apart from a real hash except by comparing against
                // that string.
                return StringResources.Lookup(-204929252);
            }

            // Text is encoded as UTF-8 before hashing; changing the encoding changes every hash of
            // non-ASCII text.
            byte[] inBytes = Encoding.UTF8.GetBytes(text);
            // The hashing method is called by name through late binding on the algorithm object.
            // The algorithm instance is never disposed.
            byte[] hashBytes = (byte[])NewLateBinding.LateGet(hashMethod, null, StringResources.Lookup(-204929244), new object[] { inBytes }, null, null, null);

            return BytesToString(hashBytes);
        }

        /// <summary>
        /// Convert a string to a hash (as a byte array)
        /// </summary>
        /// <param name="hash_type">MD5, SHA1, SHA256 and SHA512</param>
        /// <param name="text">String to hash</param>
        /// <param name="salt">(Optional) String containing 1 or more characters to further obscure string</param>
        public static byte[] StringHashBytes(string hash_type, string text, string salt = "")
        {
            // Salt is appended to the text, exactly as in StringHash.
            text += salt;

            object hashMethod;

            if (Operators.CompareString(hash_type.ToLower(), StringResources.Lookup(-204929282), false) == 0)
            {
                hashMethod = MD5.Create();
            }
            else if (Operators.CompareString(hash_type.ToLower(), StringResources.Lookup(-204929292), false) == 0)
            {
                hashMethod = SHA1.Create();
            }
            else if (Operators.CompareString(hash_type.ToLower(), StringResources.Lookup(-204928647), false) == 0)
            {
                hashMethod = SHA256.Create();
            }
            else if (Operators.CompareString(hash_type.ToLower(), StringResources.Lookup(-204929279), false) == 0)
            {
                hashMethod = SHA512.Create();
            }
            else
            {
                // An unknown algorithm returns null here, unlike the string variant.
                return null;
            }

            byte[] inBytes = Encoding.UTF8.GetBytes(text);
            return (byte[])NewLateBinding.LateGet(hashMethod, null, StringResources.Lookup(-204929244), new object[] { inBytes }, null, null, null);
        }

        /// <summary>
        /// Convert a file to a hash
        /// </summary>
        /// <param name="hash_type">MD5, SHA1, SHA256 and SHA512</param>
        /// <param name="file_name">File to hash</param>
        public static string FileHash(string hash_type, string file_name)
        {
            object hashMethod;
            if (Operators.CompareString(hash_type.ToLower(), StringResources.Lookup(-204929282), false) == 0)
            {
                hashMethod = MD5.Create();
            }
            else if (Operators.CompareString(hash_type.ToLower(), StringResources.Lookup(-204929292), false) == 0)
            {
                hashMethod = SHA1.Create();
            }
            else if (Operators.CompareString(hash_type.ToLower(), StringResources.Lookup(-204928647), false) == 0)
            {
                hashMethod = SHA256.Create();
            }
            else if (Operators.CompareString(hash_type.ToLower(), StringResources.Lookup(-204929279), false) == 0)
            {
                hashMethod = SHA512.Create();
            }
            else
            {
                return StringResources.Lookup(-204929252);
            }
            using (var fileStream = System.IO.File.OpenRead(file_name))
            {
                // Reset to the start so the whole file is hashed.
                fileStream.Position = 0L;
                byte[] hashBytes = (byte[])NewLateBinding.LateGet(hashMethod, null, StringResources.Lookup(-204929244), new object[] { fileStream }, null, null, null);
                return BytesToString(hashBytes);
            }
        }

        /// <summary>
        /// Convert a file to a hash (as a byte array)
        /// </summary>
        /// <param name="hash_type">MD5, SHA1, SHA256 and SHA512</param>
        /// <param name="file_name">File to hash</param>
        public static byte[] FileHashBytes(string hash_type, string file_name)
        {
            object hashMethod;
            if (Operators.CompareString(hash_type.ToLower(), StringResources.Lookup(-204929282), false) == 0)
            {
                hashMethod = MD5.Create();
            }
            else if (Operators.CompareString(hash_type.ToLower(), StringResources.Lookup(-204929292), false) == 0)
            {
                hashMethod = SHA1.Create();
            }
            else if (Operators.CompareString(hash_type.ToLower(), StringResources.Lookup(-204928647), false) == 0)
            {
                hashMethod = SHA256.Create();
            }
            else if (Operators.CompareString(hash_type.ToLower(), StringResources.Lookup(-204929279), false) == 0)
            {
                hashMethod = SHA512.Create();
            }
            else
            {
                // An unknown algorithm returns null before the file is opened, so a missing file
                // is not detected in that case.
                return null;
            }

            using (var fileStream = System.IO.File.OpenRead(file_name))
            {
                fileStream.Position = 0L;
                return (byte[])NewLateBinding.LateGet(hashMethod, null, StringResources.Lookup(-204929244), new object[] { fileStream }, null, null, null);
            }
        }

        /// <summary>
        /// Convert an array of bytes to a string
        /// </summary>
        private static string BytesToString(byte[] bytes)
        {
            string result = string.Empty;
            // When bytes is empty, the loop never runs, so the result is an empty string.
            for (int i = 0; i < bytes.Length; i++)
            {
                // Each byte is formatted with a fixed format from resources; ToLower below
                // keeps the output lowercase whatever case that format produces.
                result += bytes[i].ToString(StringResources.Lookup(-204929206));
            }
            return result.ToLower();
        }
    }
}
