// Stand-in for the NvAPIWrapper library (a managed binding of the NVIDIA driver API, nvapi64.dll):
// a session on the driver's settings.
using NvAPIWrapper.Native;
using NvAPIWrapper.Native.DRS.Structures;

namespace NvAPIWrapper.DRS
{
    public class DriverSettingsSession
    {
        private DriverSettingsSession(DRSSessionHandle handle)
        {
            Handle = handle;
        }

        public DRSSessionHandle Handle { get; private set; }

        /// <summary>
        /// Opens a session and loads the driver's current settings into it.
        /// </summary>
        public static DriverSettingsSession CreateAndLoad()
        {
            DRSSessionHandle handle = DRSApi.CreateSession();
            DRSApi.LoadSettings(handle);
            return new DriverSettingsSession(handle);
        }

        /// <summary>
        /// Throws NVIDIAApiException (ProfileNotFound) when there is no such profile.
        /// </summary>
        public DriverSettingsProfile FindProfileByName(string profileName)
        {
            return new DriverSettingsProfile(this, DRSApi.FindProfileByName(Handle, profileName));
        }

        /// <summary>
        /// The application of that executable, null when no profile holds it.
        /// </summary>
        public ProfileApplication FindApplication(string applicationName)
        {
            DRSProfileHandle profile;
            if (!DRSApi.FindApplicationByName(Handle, applicationName, out profile))
            {
                return null;
            }
            return new ProfileApplication(new DriverSettingsProfile(this, profile), applicationName);
        }
    }
}
