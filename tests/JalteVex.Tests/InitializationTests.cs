/*
 * Checks three ways of building TLLInterface from a setup chunk: from bytes encrypted with a key,
 * from the chunk object itself, and through ComInitializeBytes after a wrong key. RegistryChunk
 * supplies the chunk and is disposed at the end of each fact. An instance built from an object
 * must throw on any further ComInitializeObj or ComInitializeBytes call. A failed attempt with the
 * wrong key must still allow a later call with the right key to succeed.
 */
using System;
using JalteVex.EasyIntegration;
using Xunit;

namespace JalteVex.Tests
{
    public class InitializationTests
    {
        [Fact]
        public void InitializesFromEncryptedChunkAndChecksTheStoredLicense()
        {
            using (RegistryChunk setup = new RegistryChunk())
            {
                setup.Chunk.ProductID = 77;
                byte[] bytes = TestData.Encrypt(JsonHelper.JsonSerialize(setup.Chunk), "chunk key");
                // The constructor decrypts with the same key text used to encrypt, so the
                // ProductID set before serializing must come back.
                TLLInterface licensing = new TLLInterface(bytes, "chunk key");
                Assert.Equal(77, licensing.InitChunk.ProductID);
                Assert.Equal(setup.Chunk.PublicKey, licensing.InitChunk.PublicKey);
                Assert.Equal(StringResources.Lookup(-204928422), licensing.LastVerificationResult);
                Assert.Null(licensing.MyLicense);
            }
        }

        [Fact]
        public void InitializesFromObjectOnlyOnce()
        {
            using (RegistryChunk setup = new RegistryChunk())
            {
                setup.Chunk.TLLLicense = "developer license text";
                TLLInterface licensing = new TLLInterface(setup.Chunk);
                Assert.Same(setup.Chunk, licensing.InitChunk);
                // Building from the chunk copies its TLLLicense text into the static
                // DeveloperLicense content.
                Assert.Equal("developer license text", DeveloperLicense.DeveloperLicenseContent);
                Assert.Throws<Exception>(() => licensing.ComInitializeObj(setup.Chunk));
                Assert.Throws<Exception>(() => licensing.ComInitializeBytes(new byte[32]));
            }
        }

        [Fact]
        public void WrongChunkKeyLeavesInitializationPending()
        {
            using (RegistryChunk setup = new RegistryChunk())
            {
                byte[] bytes = TestData.Encrypt(JsonHelper.JsonSerialize(setup.Chunk), "chunk key");
                TLLInterface licensing = new TLLInterface();
                // A wrong key must throw without marking the instance initialized, so the retry
                // with the right key goes through.
                Assert.ThrowsAny<Exception>(() => licensing.ComInitializeBytes(bytes, "other key"));
                licensing.ComInitializeBytes(bytes, "chunk key");
                Assert.Equal(setup.Chunk.RegistryKey, licensing.InitChunk.RegistryKey);
            }
        }
    }
}
