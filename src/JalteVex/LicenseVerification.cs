#pragma warning disable 1591

namespace JalteVex
{
    using Microsoft.VisualBasic.CompilerServices;
    using System;
    using System.Security.Cryptography;
    using System.Security.Cryptography.Xml;
    using System.Text;
    using System.Xml;

    /// <summary>
    /// Checks that a license is an XML document signed, with an enveloped XML signature, by the
    /// private half of the public key set here.
    /// </summary>
    public class LicenseVerification
    {
        private string publicKey;
        private string obfuscationPassword;

        public LicenseVerification()
        {
            publicKey = string.Empty;
            obfuscationPassword = string.Empty;
        }

        /// <summary>
        /// The key is only stored here and read when a license is verified, so a bad key never
        /// throws from the constructor.
        /// </summary>
        public LicenseVerification(string publicKey) : this()
        {
            SetPublicKey(publicKey);
        }

        /// <summary>
        /// An RSA public key in .NET's XML form.
        /// </summary>
        public void SetPublicKey(string key)
        {
            publicKey = key;
        }

        /// <summary>
        /// When set, a license whose Base64 content is not XML is decrypted with this password first.
        /// </summary>
        public string ObfuscationPassword
        {
            get
            {
                return obfuscationPassword;
            }
            set
            {
                obfuscationPassword = value;
            }
        }

        /// <summary>
        /// Never throws. Returns true and a new License when the signature verifies; otherwise
        /// false, the reason in error and a null license.
        /// </summary>
        public bool VerifyLicenseString(string licenseText, ref string error, ref License license)
        {
            bool result;
            license = null;
            try
            {
                string encoded = licenseText.Replace(' ', '+');
                string xml = Encoding.UTF8.GetString(Convert.FromBase64String(encoded));
                if (!xml.TrimStart().StartsWith("<") && !string.IsNullOrEmpty(ObfuscationPassword))
                {
                    xml = new Rijndael().DecryptString(encoded, ObfuscationPassword);
                }
                XmlDocument document = new XmlDocument();
                document.PreserveWhitespace = true;
                document.LoadXml(xml);
                XmlNodeList signatures = document.GetElementsByTagName("Signature", SignedXml.XmlDsigNamespaceUrl);
                using (RSACryptoServiceProvider rsa = new RSACryptoServiceProvider())
                {
                    rsa.FromXmlString(publicKey);
                    if (signatures.Count != 1)
                    {
                        error = "The license must hold exactly one signature.";
                        result = false;
                    }
                    else
                    {
                        SignedXml signedXml = new SignedXml(document);
                        signedXml.LoadXml((XmlElement)signatures[0]);
                        if (signedXml.CheckSignature(rsa))
                        {
                            license = new License(document);
                            error = string.Empty;
                            result = true;
                        }
                        else
                        {
                            error = "The license signature is not valid.";
                            result = false;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                error = ex.Message;
                license = null;
                result = false;
                ProjectData.ClearProjectError();
            }
            return result;
        }
    }
}
