/*
 * Ensures the driver settings contain a profile for torvolio.exe in the program's own folder, sets
 * numeric setting 549528094 on it to 2 and saves. The API is initialized, a settings session is
 * loaded, the profile is found by name or created, and the executable is attached if missing. With
 * first argument "1" the outcome or error is shown in a TestForm, otherwise it is logged.
 */
using System;
using System.IO;
using System.Windows.Forms;
using Torvolio.PrilaZo;
using NvAPIWrapper;
using NvAPIWrapper.DRS;
using NvAPIWrapper.Native;
using NvAPIWrapper.Native.DRS.Structures;
using NvApiWrapper;

namespace NvAPIWrapper
{
    public static class NVIDIA
    {
        /// <summary>
        ///     The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            // Only an exact first argument of "1" selects the window; no arguments or any other
            // value selects logging.
            bool ShowWin = (args.Length != 0 && args[0] == "1");
            TestForm Tf = null;
            try
            {
                NVIDIA.Initialize();

                var exeName = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "torvolio.exe");
                DriverSettingsSession session = DriverSettingsSession.CreateAndLoad();
                DRSSessionHandle sessionHandle = session.Handle;

                bool isProfileInstalled;
                DriverSettingsProfile profile;
                try
                {
                    // Any exception from the lookup is treated as an absent profile, so a new one
                    // is created and isProfileInstalled stays false.
                    profile = session.FindProfileByName(exeName);
                    isProfileInstalled = true;
                }
                catch
                {
                    profile = DriverSettingsProfile.CreateProfile(session, exeName);
                    isProfileInstalled = false;
                }
                // This runs for existing profiles too, so an existing profile without an entry for
                // the path still gets one.
                if (session.FindApplication(exeName) == null)
                {
                    ProfileApplication.CreateApplication(profile, exeName, null, null, null, false);
                }

                profile.GetSetting(549528094u);
                profile.SetSetting(549528094u, 2u);

                // Writes the changes held in the session to the driver.
                DRSApi.SaveSettings(sessionHandle);

                if (ShowWin)
                {
                    Tf = new TestForm();
                    if (isProfileInstalled)
                    {
                        Tf.Message = "NVIDIA-Profile already installed";
                    }
                    else
                    {
                        Tf.Message = "NVIDIA -Profile successful created";
                    }
                    Application.Run(Tf);
                }
                else
                {
                    if (isProfileInstalled)
                    {
                        NVIDIALogging.Log("NVIDIA-Profile already installed");
                    }
                    else
                    {
                        NVIDIALogging.Log("NVIDIA -Profile successful created");
                    }
                }
            }
            catch(Exception Ex)
            {
                // Failures from any step, initialization through saving, land here; Error is set
                // before Message so the window shows the prefixed text.
                if (!ShowWin) { 
                    NVIDIALogging.Log(Ex.Message);
                }
                else
                {
                    Tf = new TestForm();
                    Tf.Error = true;
                    Tf.Message = Ex.Message;
                    if (Tf != null )
                        Application.Run(Tf);
                }
            }
        }

        public static void Initialize() => GeneralApi.Initialize();

    }
}
