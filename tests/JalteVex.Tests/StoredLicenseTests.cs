/*
 * Checks how TLLInterface and its LicenseVerification treat license data that lacks a valid
 * signature from the chunk's key, whether it comes from a file, the registry, a string or a path
 * given to Register. Each test keeps its state in a RegistryChunk, with unsigned XML from TestData
 * as the main input. The assertions compare refusal texts and booleans, and expect no license
 * object and nothing stored.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Security.Cryptography.Xml;
using System.Text;
using System.Xml;
using JalteVex.EasyIntegration;
using Xunit;

namespace JalteVex.Tests
{
    public class StoredLicenseTests
    {
        [Fact]
        public void LicenseFileIsFoundThroughItsExpandedPathAndVerified()
        {
            string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            // The variable is set for the whole process, and the %…% form in the path must expand
            // to this folder; the separators stay as written.
            Environment.SetEnvironmentVariable("JALTEVEX_TEST_FOLDER", folder);
            using (RegistryChunk setup = new RegistryChunk())
            {
                setup.Chunk.LicenseFilePath = "%JALTEVEX_TEST_FOLDER%/license.lic";
                TLLInterface licensing = new TLLInterface(setup.Chunk);
                Assert.Equal(folder + "/license.lic", licensing.CurrentLicenseFilePath);
                // Before the file exists the result holds one text. After an unsigned file fails
                // verification the text differs, so reading the file replaced it.
                Assert.Equal(StringResources.Lookup(-204928422), licensing.LastVerificationResult);
                Directory.CreateDirectory(folder);
                File.WriteAllText(folder + "/license.lic", TestData.UnsignedLicenseXml);
                Assert.False(licensing.IsLicenseValid());
                Assert.NotEqual(StringResources.Lookup(-204928422), licensing.LastVerificationResult);
                Assert.Null(licensing.MyLicense);
            }
            Directory.Delete(folder, true);
        }

        [Fact]
        public void RegistryValueThatFailsVerificationIsNoLicense()
        {
            using (RegistryChunk setup = new RegistryChunk())
            {
                // The UTF-8 bytes of the unsigned XML are stored as a binary registry value.
                setup.Store(Encoding.UTF8.GetBytes(TestData.UnsignedLicenseXml));
                TLLInterface licensing = new TLLInterface(setup.Chunk);
                Assert.False(licensing.IsLicenseValid());
                Assert.NotEqual(StringResources.Lookup(-204928422), licensing.LastVerificationResult);
                Assert.Null(licensing.MyLicense);
            }
        }

        [Fact]
        public void VerificationRefusesAllButTheChunkKeysSignature()
        {
            using (RegistryChunk setup = new RegistryChunk())
            {
                LicenseVerification verification = new TLLInterface(setup.Chunk).LicenseVerificator;
                // The refusal for well-formed but unsigned XML is the baseline. Text that is not
                // base64, base64 that is not XML, and a signature from another key must each give
                // a different text.
                string noSignature = Refusal(verification, TestData.Base64(TestData.UnsignedLicenseXml));
                Assert.NotEqual(noSignature, Refusal(verification, "not base64!"));
                Assert.NotEqual(noSignature, Refusal(verification, TestData.Base64("plain text")));
                string wrongSignature = Refusal(verification, SignedByAnotherKey());
                Assert.NotEqual(noSignature, wrongSignature);
                verification.ObfuscationPassword = "obfuscation";
                // Once the password is set, input encrypted with it decrypts to the same unsigned
                // XML and gives the baseline text, so decryption happens before the signature
                // check.
                Assert.Equal(noSignature, Refusal(verification, Convert.ToBase64String(TestData.Encrypt(TestData.UnsignedLicenseXml, "obfuscation"))));
                verification.SetPublicKey("no key");
                // After a key text that is not a key, the other-key signature gets a refusal
                // different from before.
                Assert.NotEqual(wrongSignature, Refusal(verification, SignedByAnotherKey()));
            }
        }

        private static string Refusal(LicenseVerification verification, string text)
        {
            // Starting empty lets the NotEqual check prove the verifier wrote an error.
            string error = string.Empty;
            License license = null;
            Assert.False(verification.VerifyLicenseString(text, ref error, ref license));
            Assert.Null(license);
            Assert.NotEqual(string.Empty, error);
            return error;
        }

        /// <summary>
        /// A correctly formed signature made with a throwaway key, which the chunk's key refuses.
        /// </summary>
        private static string SignedByAnotherKey()
        {
            XmlDocument document = new XmlDocument();
            document.LoadXml(TestData.UnsignedLicenseXml);
            using (RSA key = RSA.Create())
            {
                SignedXml signedXml = new SignedXml(document) { SigningKey = key };
                // An empty URI signs the whole document; the enveloped transform leaves out the
                // Signature element appended afterwards.
                Reference reference = new Reference(string.Empty);
                reference.AddTransform(new XmlDsigEnvelopedSignatureTransform());
                signedXml.AddReference(reference);
                signedXml.ComputeSignature();
                document.DocumentElement.AppendChild(signedXml.GetXml());
            }
            return TestData.Base64(document.OuterXml);
        }

        [Fact]
        public void RegisterRefusesEveryFormAndStoresNothing()
        {
            string path = Path.GetTempFileName();
            using (RegistryChunk setup = new RegistryChunk())
            {
                TLLInterface licensing = new TLLInterface(setup.Chunk);
                File.WriteAllText(path, TestData.Base64(TestData.UnsignedLicenseXml));
                // A file holding base64, a file holding raw XML and a base64 string all give the
                // same refusal, while plain text returns "False". None of them writes the registry
                // value.
                Assert.Equal(StringResources.Lookup(-204928343), licensing.Register(path));
                File.WriteAllText(path, TestData.UnsignedLicenseXml);
                Assert.Equal(StringResources.Lookup(-204928343), licensing.Register(path));
                Assert.Equal(StringResources.Lookup(-204928343), licensing.Register(TestData.Base64(TestData.UnsignedLicenseXml)));
                Assert.Equal("False", licensing.Register("not a license!"));
                Assert.Null(setup.StoredValue);
            }
            File.Delete(path);
        }

        [Fact]
        public void DeleteLicenseInRegistryDeletesOnce()
        {
            using (RegistryChunk setup = new RegistryChunk())
            {
                // Arbitrary bytes: the delete succeeds without checking them, then returns false
                // once the value is gone.
                setup.Store(new byte[] { 1, 2, 3 });
                TLLInterface licensing = new TLLInterface(setup.Chunk);
                Assert.True(licensing.DeleteLicenseInRegistry());
                Assert.Null(setup.StoredValue);
                Assert.False(licensing.DeleteLicenseInRegistry());
            }
        }
    }
}
