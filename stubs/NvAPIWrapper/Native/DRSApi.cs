// Stand-in for the NvAPIWrapper library (a managed binding of the NVIDIA driver API, nvapi64.dll):
// the driver settings (DRS) functions: sessions, profiles, applications and settings.
using System;
using System.Runtime.InteropServices;
using NvAPIWrapper.Native.DRS.Structures;
using NvAPIWrapper.Native.General;
using NvAPIWrapper.Native.Helpers;

namespace NvAPIWrapper.Native
{
    public static class DRSApi
    {
        // NVDRS_PROFILE_V1, NVDRS_APPLICATION_V3 and NVDRS_SETTING_V1: sizes and field offsets.
        internal const int ProfileSize = 4116;
        internal const int ApplicationSize = 16396;
        internal const int SettingSize = 12320;
        internal const int SettingIdOffset = 4100;
        internal const int SettingTypeOffset = 4104;
        internal const int SettingCurrentValueOffset = 8220;

        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        private delegate Status NvAPI_DRS_CreateSession(out IntPtr session);
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        private delegate Status NvAPI_DRS_SessionCall(IntPtr session);
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        private delegate Status NvAPI_DRS_FindProfileByName(IntPtr session, IntPtr name, out IntPtr profile);
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        private delegate Status NvAPI_DRS_CreateProfile(IntPtr session, IntPtr profileInfo, out IntPtr profile);
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        private delegate Status NvAPI_DRS_FindApplicationByName(IntPtr session, IntPtr name, out IntPtr profile, IntPtr application);
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        private delegate Status NvAPI_DRS_CreateApplication(IntPtr session, IntPtr profile, IntPtr application);
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        private delegate Status NvAPI_DRS_GetSetting(IntPtr session, IntPtr profile, uint settingId, IntPtr setting);
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        private delegate Status NvAPI_DRS_SetSetting(IntPtr session, IntPtr profile, IntPtr setting);

        public static DRSSessionHandle CreateSession()
        {
            IntPtr session;
            NvApiInterface.Check(NvApiInterface.Get<NvAPI_DRS_CreateSession>(0x0694D52E)(out session));
            return new DRSSessionHandle { MemoryAddress = session };
        }

        public static void LoadSettings(DRSSessionHandle session)
        {
            NvApiInterface.Check(NvApiInterface.Get<NvAPI_DRS_SessionCall>(0x375DBD6B)(session.MemoryAddress));
        }

        /// <summary>
        /// Writes the session's changes to the driver.
        /// </summary>
        public static void SaveSettings(DRSSessionHandle session)
        {
            NvApiInterface.Check(NvApiInterface.Get<NvAPI_DRS_SessionCall>(0xFCBC7E14)(session.MemoryAddress));
        }

        public static DRSProfileHandle FindProfileByName(DRSSessionHandle session, string profileName)
        {
            using (NvStructBuffer name = new NvStructBuffer(NvStructBuffer.UnicodeStringBytes, 0))
            {
                name.WriteUInt32(0, 0);
                name.WriteString(0, profileName);
                IntPtr profile;
                NvApiInterface.Check(NvApiInterface.Get<NvAPI_DRS_FindProfileByName>(0x7E4A9A0B)(session.MemoryAddress, name.Pointer, out profile));
                return new DRSProfileHandle { MemoryAddress = profile };
            }
        }

        /// <summary>
        /// Only the profile name is filled in; every other field of the profile structure goes to
        /// the driver as zero.
        /// </summary>
        public static DRSProfileHandle CreateProfile(DRSSessionHandle session, string profileName)
        {
            using (NvStructBuffer info = new NvStructBuffer(ProfileSize, 1))
            {
                info.WriteString(4, profileName);
                IntPtr profile;
                NvApiInterface.Check(NvApiInterface.Get<NvAPI_DRS_CreateProfile>(0xCC176068)(session.MemoryAddress, info.Pointer, out profile));
                return new DRSProfileHandle { MemoryAddress = profile };
            }
        }

        /// <summary>
        /// The profile that holds the application; false when no profile does.
        /// </summary>
        public static bool FindApplicationByName(DRSSessionHandle session, string applicationName, out DRSProfileHandle profile)
        {
            // The application record the driver fills in is dropped, and only the handle of the
            // profile that holds it comes back.
            using (NvStructBuffer name = new NvStructBuffer(NvStructBuffer.UnicodeStringBytes, 0))
            using (NvStructBuffer application = new NvStructBuffer(ApplicationSize, 3))
            {
                name.WriteUInt32(0, 0);
                name.WriteString(0, applicationName);
                IntPtr found;
                Status status = NvApiInterface.Get<NvAPI_DRS_FindApplicationByName>(0xEEE566B2)(session.MemoryAddress, name.Pointer, out found, application.Pointer);
                profile = new DRSProfileHandle { MemoryAddress = found };
                if (status == Status.ExecutableNotFound)
                {
                    return false;
                }
                NvApiInterface.Check(status);
                return true;
            }
        }

        public static void CreateApplication(DRSSessionHandle session, DRSProfileHandle profile, string applicationName, string friendlyName, string launcher, string fileInFolder, bool isMetro)
        {
            using (NvStructBuffer application = new NvStructBuffer(ApplicationSize, 3))
            {
                application.WriteString(8, applicationName);
                application.WriteString(4104, friendlyName);
                application.WriteString(8200, launcher);
                application.WriteString(12296, fileInFolder);
                application.WriteUInt32(16392, isMetro ? 1u : 0u);
                NvApiInterface.Check(NvApiInterface.Get<NvAPI_DRS_CreateApplication>(0x4347A9DE)(session.MemoryAddress, profile.MemoryAddress, application.Pointer));
            }
        }

        /// <summary>
        /// The current value of a DWORD setting of the profile.
        /// </summary>
        public static uint GetSetting(DRSSessionHandle session, DRSProfileHandle profile, uint settingId)
        {
            // Only the current value is read out of the filled structure; the rest of what the
            // driver returns about the setting is discarded.
            using (NvStructBuffer setting = new NvStructBuffer(SettingSize, 1))
            {
                NvApiInterface.Check(NvApiInterface.Get<NvAPI_DRS_GetSetting>(0x73BF8338)(session.MemoryAddress, profile.MemoryAddress, settingId, setting.Pointer));
                return setting.ReadUInt32(SettingCurrentValueOffset);
            }
        }

        /// <summary>
        /// Only DWORD settings can be written: the structure carries the id, a type field of 0 and
        /// the current value with all else zeroed, whereas NVAPI settings can also hold binary and
        /// string values.
        /// </summary>
        public static void SetSetting(DRSSessionHandle session, DRSProfileHandle profile, uint settingId, uint value)
        {
            using (NvStructBuffer setting = new NvStructBuffer(SettingSize, 1))
            {
                setting.WriteUInt32(SettingIdOffset, settingId);
                setting.WriteUInt32(SettingTypeOffset, 0);
                setting.WriteUInt32(SettingCurrentValueOffset, value);
                NvApiInterface.Check(NvApiInterface.Get<NvAPI_DRS_SetSetting>(0x577DD202)(session.MemoryAddress, profile.MemoryAddress, setting.Pointer));
            }
        }
    }
}
