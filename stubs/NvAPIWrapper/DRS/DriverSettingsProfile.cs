// Stand-in for the NvAPIWrapper library (a managed binding of the NVIDIA driver API, nvapi64.dll):
// a profile of the driver's settings.
using NvAPIWrapper.Native;
using NvAPIWrapper.Native.DRS.Structures;

namespace NvAPIWrapper.DRS
{
    public class DriverSettingsProfile
    {
        internal DriverSettingsProfile(DriverSettingsSession session, DRSProfileHandle handle)
        {
            Session = session;
            Handle = handle;
        }

        public DriverSettingsSession Session { get; private set; }

        public DRSProfileHandle Handle { get; private set; }

        public static DriverSettingsProfile CreateProfile(DriverSettingsSession session, string profileName)
        {
            return new DriverSettingsProfile(session, DRSApi.CreateProfile(session.Handle, profileName));
        }

        /// <summary>
        /// The current value of a DWORD setting.
        /// </summary>
        public uint GetSetting(uint settingId)
        {
            return DRSApi.GetSetting(Session.Handle, Handle, settingId);
        }

        public void SetSetting(uint settingId, uint value)
        {
            DRSApi.SetSetting(Session.Handle, Handle, settingId, value);
        }
    }
}
