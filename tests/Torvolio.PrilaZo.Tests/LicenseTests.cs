/*
 * Writes a license file without a signature to a temp file with a unique name.
 * LicenseHelper.AddLicense must return false for the app that the file names, and must throw for
 * any other app name.
 */
using System;
using System.IO;
using Torvolio.PrilaZo.Licensing;
using Xunit;

namespace Torvolio.PrilaZo.Tests
{
    public class LicenseTests
    {
        [Fact]
        public void UnsignedLicenceIsRefusedAndOneForAnotherAppThrows()
        {
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".xml");
            File.WriteAllText(file, "<license id=\"1\" expiration=\"2999-01-01T00:00:00\" type=\"Standard\" UserName=\"X\"><name>App</name></license>");
            try
            {
                Assert.False(LicenseHelper.AddLicense(file, "App"));
                Assert.Throws<LicensingValidationException>(() => LicenseHelper.AddLicense(file, "Other"));
            }
            finally
            {
                // The temp file is deleted even when an assertion fails.
                File.Delete(file);
            }
        }
    }
}
