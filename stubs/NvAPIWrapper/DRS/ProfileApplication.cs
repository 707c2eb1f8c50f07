// Stand-in for the NvAPIWrapper library (a managed binding of the NVIDIA driver API, nvapi64.dll):
// an executable attached to a profile.
using NvAPIWrapper.Native;

namespace NvAPIWrapper.DRS
{
    public class ProfileApplication
    {
        internal ProfileApplication(DriverSettingsProfile profile, string applicationName)
        {
            Profile = profile;
            ApplicationName = applicationName;
        }

        public DriverSettingsProfile Profile { get; private set; }

        public string ApplicationName { get; private set; }

        public static ProfileApplication CreateApplication(DriverSettingsProfile profile, string applicationName, string friendlyName, string launcher, string[] fileInFolders, bool isMetro)
        {
            string files = fileInFolders == null ? null : string.Join(":", fileInFolders);
            DRSApi.CreateApplication(profile.Session.Handle, profile.Handle, applicationName, friendlyName, launcher, files, isMetro);
            return new ProfileApplication(profile, applicationName);
        }
    }
}
