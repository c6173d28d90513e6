/*
 * Checks that HardwareID yields a 64-digit uppercase hex ID that a fresh instance repeats and that
 * changes with the salt and with terminal-services mode, that setting HDDSerialAlgorithmVersion to
 * 3 throws and keeps 1, and that DeveloperLicense refuses an unsigned license while a later string
 * check leaves the stored ValidationError alone.
 */
using System;
using Xunit;

namespace JalteVex.Tests
{
    public class HardwareIdAndDeveloperLicenseTests
    {
        [Fact]
        public void HardwareIdFollowsSaltAndMode()
        {
            HardwareID hardwareId = new HardwareID();
            string first = hardwareId[false];
            Assert.Matches("^[0-9A-F]{64}$", first);
            // A second fresh instance with default settings must give the same ID as the first.
            Assert.Equal(first, new HardwareID()[false]);
            hardwareId.HardwareIDSalt = "other salt";
            string salted = hardwareId[false];
            Assert.NotEqual(first, salted);
            hardwareId.EnableTerminalServicesMode = true;
            Assert.NotEqual(salted, hardwareId[false]);
            // Turning the mode off again must bring back the salted ID, so the mode switch leaves
            // nothing behind.
            hardwareId.EnableTerminalServicesMode = false;
            Assert.Equal(salted, hardwareId[false]);
        }

        [Fact]
        public void BadHddAlgorithmVersionThrowsAndKeepsTheOldOne()
        {
            HardwareID hardwareId = new HardwareID();
            hardwareId.HDDSerialAlgorithmVersion = 1L;
            Assert.Throws<Exception>(() => hardwareId.HDDSerialAlgorithmVersion = 3);
            Assert.Equal(1, hardwareId.HDDSerialAlgorithmVersion);
        }

        [Fact]
        public void DeveloperLicenseIsRefusedAndCheckingLeavesTheValidationError()
        {
            DeveloperLicense.DeveloperLicenseContent = TestData.Base64(TestData.UnsignedLicenseXml);
            Assert.False(DeveloperLicense.ValidateDeveloperLicense());
            string validationError = DeveloperLicense.ValidationError;
            Assert.NotEqual(string.Empty, validationError);
            License license = null;
            string error = string.Empty;
            // Text that is not valid Base64 fails with its own error, which goes only to the ref
            // argument and must not overwrite ValidationError.
            Assert.False(DeveloperLicense.CheckDeveloperLicenseString("not base64!", ref license, ref error));
            Assert.NotEqual(validationError, error);
            Assert.Equal(validationError, DeveloperLicense.ValidationError);
        }
    }
}
