/*
 * Drives TLLInterface's online calls against local RefusingListener servers and checks both what
 * each request carries and how each reply is handled. Licensing sets ProductID to 4321 and builds
 * the interface from the chunk, and AssertCarriesIds requires that a request hold the hardware ID
 * and that product ID. The refusal reply comes back as the result of the activation and
 * deactivation calls, and the stored value stays as it was. Changing APIURL on the shared chunk
 * after construction redirects later calls, which the serial and revocation facts use to try other
 * replies.
 */
using JalteVex.EasyIntegration;
using Xunit;

namespace JalteVex.Tests
{
    public class OnlineTests
    {
        /// <summary>
        /// Returns the request unchanged so a caller can chain further Contains checks on it.
        /// </summary>
        private static string AssertCarriesIds(string request, TLLInterface licensing)
        {
            Assert.Contains(licensing.GetActualHardwareID(), request);
            Assert.Contains(licensing.InitChunk.ProductID.ToString(), request);
            return request;
        }

        private static TLLInterface Licensing(RegistryChunk setup)
        {
            // Set before construction, since the interface is built from this chunk and "4321"
            // must then appear in each request.
            setup.Chunk.ProductID = 4321;
            return new TLLInterface(setup.Chunk);
        }

        [Fact]
        public void ActivateTrialSendsTheEmailAndReturnsTheRefusal()
        {
            using (RefusingListener server = new RefusingListener())
            using (RegistryChunk setup = new RegistryChunk(server.Url))
            {
                TLLInterface licensing = Licensing(setup);
                Assert.Equal(TestData.Refusal, licensing.ActivateTrial("user@example.org"));
                Assert.Contains("user@example.org", AssertCarriesIds(server.NextRequest(), licensing));
                Assert.Null(setup.StoredValue);
            }
        }

        [Fact]
        public void ActivateSerialReturnsTheRefusalOrRegistersReason()
        {
            using (RefusingListener server = new RefusingListener())
            using (RefusingListener licenseServer = new RefusingListener(TestData.Base64(TestData.UnsignedLicenseXml)))
            using (RegistryChunk setup = new RegistryChunk(server.Url))
            {
                TLLInterface licensing = Licensing(setup);
                Assert.Equal(TestData.Refusal, licensing.ActivateSerial("SERIAL-0042"));
                string request = server.NextRequest();
                Assert.Contains(licensing.GetActualHardwareID(), request);
                Assert.Contains("SERIAL-0042", request);
                setup.Chunk.APIURL = licenseServer.Url;
                // An unsigned license from the second server fails verification, so the call
                // returns the text looked up by id -204928343 instead of the refusal, and nothing
                // is stored.
                Assert.Equal(StringResources.Lookup(-204928343), licensing.ActivateSerial("SERIAL-0042"));
                Assert.Null(setup.StoredValue);
            }
        }

        [Fact]
        public void ActivateHwidReturnsTheRefusalAndSilentReactivationSendsIt()
        {
            using (RefusingListener server = new RefusingListener())
            using (RegistryChunk setup = new RegistryChunk(server.Url))
            {
                TLLInterface licensing = Licensing(setup);
                Assert.Equal(TestData.Refusal, licensing.ActivateHWID());
                string request = AssertCarriesIds(server.NextRequest(), licensing);
                // Silent reactivation must send a request identical to the one ActivateHWID sent.
                licensing.AsyncSilentReactivation();
                Assert.Equal(request, server.NextRequest());
            }
        }

        [Fact]
        public void DeactivateLicenseKeepsTheStoredValueOnRefusal()
        {
            using (RefusingListener server = new RefusingListener())
            using (RegistryChunk setup = new RegistryChunk(server.Url))
            {
                setup.Store(new byte[] { 1, 2, 3 });
                TLLInterface licensing = Licensing(setup);
                Assert.Equal(TestData.Refusal, licensing.DeactivateLicense());
                AssertCarriesIds(server.NextRequest(), licensing);
                Assert.Equal(new byte[] { 1, 2, 3 }, setup.StoredValue);
            }
        }

        [Fact]
        public void RevocationCheckDeletesOnlyOnARevocationReply()
        {
            using (RefusingListener server = new RefusingListener())
            using (RefusingListener revoking = new RefusingListener(StringResources.Lookup(-204928032)))
            using (RegistryChunk setup = new RegistryChunk(server.Url))
            {
                setup.Store(new byte[] { 1, 2, 3 });
                TLLInterface licensing = Licensing(setup);
                Assert.True(licensing.OnlineRevocationCheck());
                AssertCarriesIds(server.NextRequest(), licensing);
                // With APIURL on a free port, the check still returns true and keeps the stored
                // value.
                setup.Chunk.APIURL = "http://127.0.0.1:" + TestData.FreePort() + "/";
                Assert.True(licensing.OnlineRevocationCheck());
                Assert.NotNull(setup.StoredValue);
                setup.Chunk.APIURL = revoking.Url;
                // Only the reply equal to the text looked up by id -204928032 makes the check
                // return false, and it deletes the stored value.
                Assert.False(licensing.OnlineRevocationCheck());
                Assert.Null(setup.StoredValue);
            }
        }

        [Fact]
        public void UsageInfoArrivesWithItsStatus()
        {
            using (RefusingListener server = new RefusingListener())
            using (RegistryChunk setup = new RegistryChunk(server.Url))
            {
                TLLInterface licensing = Licensing(setup);
                licensing.AsyncSendUsageInfo("usage status 7");
                string request = AssertCarriesIds(server.NextRequest(), licensing);
                Assert.Contains("usage status 7", request);
                // Besides the given status, the request must carry the text looked up by id
                // -204928855.
                Assert.Contains(StringResources.Lookup(-204928855), request);
            }
        }
    }
}
