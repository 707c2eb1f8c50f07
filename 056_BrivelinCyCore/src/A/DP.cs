using System;
using System.Runtime.CompilerServices;
using Msg = Torvolio.CyCore.ResourceHelper;
using CyCore = Torvolio.CyCore;
using Torvolio.CyCore.Licensing;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Win32;

namespace A
{
    /// <summary>The version dependant part of the license handling.</summary>
    /// <remarks>
    /// This code must exist in all application versions
    /// Version informations that identify the application and the license parameters
    /// </remarks>
    class DP : ILicenseComponent
    {
        #region private members

        /// <summary>private member properties defined by the SevLock license scheme</summary>
        const string AppId = "CAADone";

        // internationally dependant texts
        readonly string appl = Msg.GetString(PP.L(69371));
        /// <summary>
        /// The localized texts are resolved once, when the instance is created, so a later change
        /// of UI language is not reflected in these fields.
        /// </summary>
        readonly string pub = Msg.GetString(PP.L(69396));
        readonly string producer = Msg.GetString(PP.L(69354));

        // source file dependant number (<Major>.<Minor>.<Build>.<Revision>)
        readonly string versionString = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();

        #endregion private members

        #region public constructor

        /// <summary>
        /// On a 64-bit process the extra text is appended to the application name, so the name
        /// shown differs between 32-bit and 64-bit builds.
        /// </summary>
        public DP()
        {
            // IntPtr.Size is 8 only when the process runs as 64-bit; on a 32-bit process,
            // including one on a 64-bit Windows, the name stays unchanged.
            if (IntPtr.Size == 8)
            {
                appl += PP.L(125196);
            }
        }

        #endregion public constructor

        #region version informations

        /// <summary>
        /// This method is used to set the display text fields in the about dialog box and in the version class
        /// </summary>
        internal void SetVersionInformation()
        {
            // Any exception is logged, and the Version fields keep whatever was assigned before
            // the failing step.
            try
            {
                // Starts from licensed, non-demo values; each branch below may override them and
                // return early.
                CyCore.Application.Version.Demo = false;
                CyCore.Application.Version.TrialDaysLeft = trial;

                // A negative result from the init marks the trial as expired and sets demo mode,
                // without looking at any license data.
                int iRet = SevLockHelper.InitSevlock(AppId);
                if (iRet < 0)
                {
                    CyCore.Application.Version.TrialDaysLeft = 0; // set value to trial expired
                    CyCore.Application.Version.Demo = true;
                    return;
                }
                // A demo user keeps the trial days set above; only the Demo flag changes.
                if (SevLockHelper.DemoUserDayUsed >= 0) // valid demo user
                {
                    CyCore.Application.Version.Demo = true;
                    return;
                }
                // A student license ends the trial count at 0 and skips reading the company, key
                // and seller.
                if (SevLockHelper.IsStudent == 1) // valid student user
                {
                    CyCore.Application.Version.TrialDaysLeft = 0;
                    CyCore.Application.Version.Student = true;
                    return;
                }

                // Access has to be initialized with the current trial length before IsRegistered
                // is queried.
                bool bIsInit = SevLockHelper.InitializeAccess(AppId, trial);
                if (SevLockApi.IsRegistered() == 0) // Trial version without a valid license file
                {
                    CyCore.Application.Version.TrialDaysLeft = 0; // set value to trial expired
                    CyCore.Application.Version.Demo = true;
                }
                else
                {
                    // read out license informations and write them to the Version class
                    if (CyCore.Application.Version.Student)
                    {
                        CyCore.Application.Version.LicenceCompany = CyCore.ResourceHelper.GetString(PP.L(6522));
                    }
                    else
                    {
                        CyCore.Application.Version.LicenceCompany = SevLockHelper.UserCompany;
                    }

                    CyCore.Application.Version.Licencekey = SevLockHelper.UserLicenseKey;

                    // The license number and the license key are the same value.
                    string num = SevLockHelper.UserLicenseKey;
                    CyCore.Application.Version.LicenceNumber = num;

                    string sell = SevLockHelper.LicenseSeller;
                    CyCore.Application.Version.LicenceSeller = sell;
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// This method is used to compute which licensing scheme should be applied. The trial and other parameters are bind only to some versions.
        /// Thus the content of this method is individual for each application version.
        /// </summary>
        /// <param name="product">The product.</param>
        /// <param name="platform">The platform.</param>
        internal void ComputeLicenseScheme(string product, string platform)
        {
            // Decides the trial length from the product; an unknown product leaves both trial and
            // Purpose unchanged, so the 14-day default applies.
            if (product == PP.L(125148))
            {
                // 60 days trial
                trial = 60;
                Purpose = platform;
            }
            else if (product == PP.L(125163))
            {
                // 30 days trial
                trial = 30;
                Purpose = platform;
            }
            else if (product == PP.L(125174))
            {
                // 45 days trial
                trial = 45;
                Purpose = platform;
            }
            else if (product == PP.L(125185))
            {
                // 60 days trial
                trial = 60;
                Purpose = platform;
            }
        }

        #endregion version informations

        #region ILicenseComponent Members

        public string ApplicationID
        {
            get
            {
                return AppId;
            }
        }

        public bool IsLicensed
        {
            get
            {
                // Each licensing query initializes access again with the current trial length,
                // because the value may have changed through ComputeLicenseScheme.
                bool bIsInit = SevLockHelper.InitializeAccess(this.ApplicationID, trial);
                return SevLockApi.IsRegistered() != 0;
            }
        }

        public int TrialDaysLeft
        {
            get
            {
                // Unlike the other members, this one reads the days without initializing access
                // first.
                return SevLockHelper.TrialDaysLeft(this.ApplicationID);
            }
        }

        public bool TrialExpired
        {
            get
            {
                bool bIsInit = SevLockHelper.InitializeAccess(this.ApplicationID, trial);
                // Besides returning true, this getter also resets the global TrialDaysLeft to 0 as
                // a side effect.
                if (SevLockApi.HasExpired() != 0)
                {
                    CyCore.Application.Version.TrialDaysLeft = 0; // set value to trial expired
                    return true;
                }
                return false;
            }
        }

        public int ReadLicenseFile(string path)
        {
            try
            {
                // A missing file returns 9 without touching the license system; an exception
                // returns 0.
                if (!System.IO.File.Exists(path))
                {
                    return 9;
                }
                bool bIsInit = SevLockHelper.InitializeAccess(this.ApplicationID, trial);
                return SevLockApi.ReadKeyFile(path, 0); // paths + file name.
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Error);
                return 0;
            }
        }

        public int LastErrorCode
        {
            get
            {
                bool bIsInit = SevLockHelper.InitializeAccess(this.ApplicationID, trial);
                return (int)SevLockApi.LastErrorCode();
            }
        }

        public string APP
        {
            get
            {
                return appl;
            }
        }

        public string Version
        {
            get
            {
                return versionString;
            }
        }

        public string Published
        {
            get
            {
                return pub;
            }
        }

        public string Produced
        {
            get
            {
                return producer;
            }
        }

        #endregion ILicenseComponent Members

        #region private data fields

        /// <summary>
        /// The trial length and Purpose are static, so they are shared by every DP instance and
        /// stay set after ComputeLicenseScheme.
        /// </summary>
        private static int trial = 14; // default trial time is 14 days
        private static string Purpose = null;

        #endregion private data fields

        public static string FilePath
        {
            get
            {
                return Purpose;
            }
        }
    } // DP class
} // namespace A
