using System;
using System.Reflection;
using System.Windows.Forms;
using System.IO;
using Torvolio.PrilaZo.IO;

using System.Collections.Generic;

namespace Torvolio.PrilaZo.Win32
{
    /// <summary>
    /// Summary description for SevLock.
    /// </summary>
    public sealed partial class SevLockApi
    {
        //========	CONSTRUCTOR & DESTRUCTOR	========
        //********************************
        internal static LicData ld = null;
        //********************************
        internal  static KeyData     kd   = null;
        //********************************
        private SevLockApi() // singleton...
        {
            if (ld == null)
            {
                bool b;
                b = InitStatic();
            }
        }
        //********************************

        //========	DEFINITIONS	DEFINITIONS	========
        public enum UserData
        {
            UserName        = 0,  // sizeof(char) * 48
            UserCompany     = 1,  // sizeof(char) * 48
            UserAddress     = 2,  // sizeof(char) * 48
            UserPostalcode  = 3,  // sizeof(char) * 48
            UserCity        = 4,  // sizeof(char) * 48
            UserOtherInfo   = 5,  // sizeof(char) * 256
            UserKey         = 9,  // sizeof(char) * 48
        }

        public enum ErrorCode
        {
            None             = 0,  // no error occured
            NoDevLicense     = 1,  // developer License-file not found
            NoInit           = 2,  // SevLockInit not called
            NoAppID          = 3,  // AppID does not match
            MissingUserData  = 4,  // a user-data value is required
            SaveReg          = 5,  // Error in save registry
            DeleteReg        = 6,  // Error in delete registry
            WrongDate        = 7,  // not used any more
            RestartExceeded  = 8,  // restarts for license-key exceeded
            InvalidFile      = 9,  // file for SetDataFile not valid
            NoUserData       = 10, // no user-data filled in
            DeleteFile       = 11, // datafile could not be deleted
            BadIndex         = 12, // index for getxxx is incorrect
            Unknown          = 99  // other umknown error 
        }

        //========    PROPERTIES      ========
        //****************************
        public  static bool GlobalsReading = false;
        

        private static  int         isRegistered                    = 0; // =  0: Demo use | <> 0 Registered for use.
        private static  int         DemoStabilityDate               = 1; // =  0: Demo use | <> 0: Machine Data stabilization complete: Proceed normally
        
        private static  System.Reflection.Assembly  license_assembly       = null;        

        private static  bool        withLicenceForVW                = false;
        private static  bool        withLicenceForVELVATIX               = false;
        private static  bool        staticInitResult                = false;
        private static  bool        doneOnce                        = false;

        public static bool WithLicenceVW
        {
            get
            {
                // returns license validity based on license information obtained from dll and XML file
                return withLicenceForVW;
            }
        }

        public static bool WithLicenceVELVATIX
        {
            get
            {
                return withLicenceForVELVATIX;
            }
        }

        //========    END      ========


        //========	METHODS		========
        //****************************
        internal static int GetOSLoginTestValue()
        {
            try
            {
                string dllName32   = CryptoHelper.DecryptString("m6xedgdll.dll");
                string dllName64   = CryptoHelper.DecryptString("m6xedgdll.dll");
                string dllVerify   = CryptoHelper.DecryptString("PeldeVikExtender.dll");
                string dllType     = CryptoHelper.DecryptString(Constants.SeLoDLLType);
                string dllFunction = CryptoHelper.DecryptString("VerifyPeldeVikLicense");
                string xmlName     = CryptoHelper.DecryptString("PeldeVikLicenseData.xml");
                string dllName;

                if(IntPtr.Size == 4)
                {
                    dllName = dllName32;
                }
                else
                {
                    dllName = dllName64;
                }

                string dllPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, dllName);

                if(!File.Exists(dllPath))
                {
                    return 4; // license dll not found.
                }


                dllName = dllName.Replace(dllVerify, string.Empty);

                // load the 3rd party dll
                if (license_assembly == null)
                {
                    try
                    {
                        license_assembly = System.AppDomain.CurrentDomain.Load(dllName);
                    }
                    catch (Exception)
                    {
                        // Cannot load assembly
                        return 5;
                    }
                }

                string appPath = CryptoHelper.DecryptString("Brivelin");
                string appSubPath = CryptoHelper.DecryptString("Phoenix");

                string licensePath = Path.Combine(
                                                    Path.Combine(
                                                                    Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), 
                                                                    appPath),
                                                                    appSubPath
                                                                ),
                                                    xmlName);
                
                // fall back to the license file next to the user configuration
                if (!File.Exists(licensePath))
                {
                    string licensePath2 = Path.Combine(Path.GetDirectoryName(GlobalConfig.UserConfig.Path), xmlName);

                    if (File.Exists(licensePath2))
                        licensePath = licensePath2;
                }

                string licenseInfo = null;

                foreach(Type t in license_assembly.GetTypes())
                {
                    if(t.GetInterface(dllType, true) != null)
                    {
                        Object[] oA = {licensePath, 0};

                        try
                        {
                            Object licenseObject = Activator.CreateInstance(t);

                            if (licenseObject != null)
                            {
                                withLicenceForVW = true;
                            }

                            object result = t.InvokeMember(dllFunction, System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod, null, licenseObject, oA);

                            if ((int)oA[1] == 1)
                            {
                                return 6; // XML File Not found!
                            }

                            licenseInfo = result as string;
                            break;
                        }
                        catch
                        {
                        }
                    }
                }

                string splitChars = CryptoHelper.DecryptString(Constants.SeLoSplitCharLicNo01);
                string[] seps = { splitChars };

                licenseInfo = CryptoHelper.DecryptString(licenseInfo);

                string[] licArray = licenseInfo.Split(seps, System.StringSplitOptions.None);
 
               
                string _currentHardWareID = FingerPrint.Value();

                if (string.Compare(licArray[4], _currentHardWareID) != 0)
                {
                    return 1; // Hardware Lock Fails
                }

                if (string.Compare(licArray[1],licArray[licArray.Length - 1]) != 0)
                {
                    return 3; // XML has been Tampered!                  
                }
              

                string[]  appsSet        = licArray[3].Split(new string[] {Constants.StrLicSep },System.StringSplitOptions.RemoveEmptyEntries);
                string    appSeperator   = CryptoHelper.DecryptString(Constants.AppSep);

               
                ld = new LicData();

                uint[] idFeatures = GetFeaturedIDs();

                ld.info = new LicInfo[idFeatures.Length];

                for (int i = 0; i < idFeatures.Length; i++ )
                {
                    ld.info[i] = new LicInfo();
                }

                ld.info[0].id = 0;
                ld.info[0].valid = true;


                for (int i = 0; i < appsSet.Length; i++)
                {
                    string[] appArray1 = appsSet[i].Split(new string[] { appSeperator }, System.StringSplitOptions.RemoveEmptyEntries);
                    uint featureID = Convert.ToUInt32(appArray1[0]);

                    ld.info[featureID].id = featureID;
                    ld.info[featureID].valid = true;
                
                    if(featureID == 5)
                    {
                        ld.standardLicenseFound = true;
                    }

                    if (appArray1.Length > 1)
                    {
                        string[] appArray2 = appArray1[1].Split(new char[] { '-' }, System.StringSplitOptions.RemoveEmptyEntries);

                        if (appArray2.Length == 3)
                        {
                            ld.info[featureID].expires = true;
                            appArray2[0] = appArray2[0].Replace(Constants.YearPrefix, "");

                            ld.info[featureID].year = Convert.ToInt16(appArray2[0]);
                            ld.info[featureID].month = Convert.ToInt16(appArray2[1]);
                            ld.info[featureID].day = Convert.ToInt16(appArray2[2]);
                        }
                    }
                }

                ld.valid = true;
                ld.XmlFilePath = licArray[1];
                ld.XmlHWID = licArray[2];

                return 0;
            }
            catch(Exception)
            {
                return 2; // Licence token file unreadable/ corupted.
            }
        }
        //********************************
        internal static int InitMatrix(string password)
        {
            try
            {
                if(kd == null)
                {
                    return 2;
                }

                List<LicData>   list = new List<LicData>();
            
                int  iResult1     = 1;

                while(iResult1 <= kd.DNG_Count)
                {
                    long    matrixOptions   = kd.ReadMtxOp((short)1, (short)iResult1);
                    long    matrixDate      = kd.ReadMtxOp((short)2, (short)iResult1);
                    int     networkId       = kd.ReadMatrixOption((short)iResult1);

                    bool    dateExpires     = (matrixDate > 2000);

                    DateTime    expiryDate  = new DateTime(1999,1,1);

                    try
                    {
                        expiryDate = KeyData.MtxYMDToDate(matrixDate);
                    }
                    catch
                    {
                        dateExpires = false;
                    }


                    LicData lic = new LicData();

                    uint[]  featureIDs  = GetFeaturedIDs();

                    lic.info = new LicInfo[featureIDs.Length];

                    for(int j = 0; j < featureIDs.Length; j++)
                    {
                        lic.info[j] = new LicInfo();
                        lic.info[j].id = featureIDs[j];
                        lic.info[j].year = (short)expiryDate.Year;
                        lic.info[j].month = (short)expiryDate.Month;
                        lic.info[j].day = (short)expiryDate.Day;
                        lic.info[j].expires = dateExpires;
                    }

                    lic.info[0].id = 0;
                    lic.info[0].valid = true;
                    lic.info[0].expires = false;

                    for(int i = 1;i < lic.info.Length;i++)
                    {
                        uint featureID = (uint)lic.info[i].id;

                        switch(featureID)
                        {
                            case 1:
                                lic.info[i].valid = true;
                                lic.info[i].expires = false;
                                break;
                            case 21:
                                lic.info[i].valid = KeyData.MtxFncPL(KeyData.EdgDllLvl.eDGLVL_1, matrixOptions);
                                lic.info[i].expires = false;
                                break;
                            case 20:
                                lic.info[i].valid = KeyData.MtxFncPL(KeyData.EdgDllLvl.eDGLVL_10, matrixOptions);
                                lic.info[i].expires = false;
                                break;
                            case 27:
                                lic.info[i].valid = KeyData.MtxFncPL(KeyData.EdgDllLvl.eDGLVL_11, matrixOptions);
                                lic.info[i].DoNetworkCheck = kd.IsNetworking;                                 
                                break;
                            case 28:
                                lic.info[i].valid = KeyData.MtxFncPL(KeyData.EdgDllLvl.eDGLVL_12, matrixOptions);
                                lic.info[i].DoNetworkCheck = kd.IsNetworking;
                                break;
                            case 29:
                                lic.info[i].valid = KeyData.MtxFncPL(KeyData.EdgDllLvl.eDGLVL_13, matrixOptions);
                                lic.info[i].DoNetworkCheck = kd.IsNetworking;
                                break;
                            case 30:
                                lic.info[i].valid = KeyData.MtxFncPL(KeyData.EdgDllLvl.eDGLVL_14, matrixOptions);
                                lic.info[i].DoNetworkCheck = kd.IsNetworking;
                                break;
                            case 26:
                                lic.info[i].valid = KeyData.MtxFncPL(KeyData.EdgDllLvl.eDGLVL_15, matrixOptions);
                                lic.info[i].DoNetworkCheck = kd.IsNetworking;
                                break;
                            case 22:
                                    break;
                            case 23:
                                    break;
                            case 24:
                                    break;
                            case 25:
                                    break;
                        }
                    }

                    lic.valid = true;
                    lic.network = networkId.ToString();
                    list.Add(lic);
                    ++iResult1;
                }

                ld = list.Count > 0 ? list[0] : null;

                int     i2 = 1;

                while(i2 < list.Count)
                {
                    int j = 0;
                    while(j < ld.info.Length)
                    {
                        LicInfo limc1 = ld.info[j];
                        LicInfo limc2 = list[i2].info[j];

                        if(!limc1.valid)
                        {
                            if(limc2.valid)
                            {
                                ld.info[j] = limc2;
                                ld.network = list[i2].network;
                            }
                        }
                        j++;
                    }
                    i2++;
                }

                return 0;
            }
            catch(Exception ex)
            {
                DialogResult D = MessageBox.Show(ex.Message);
                return 2;
            }
        }
        //********************************

        //****************************************************
        private static uint[] GetFeaturedIDs()
        {
            uint[] id = new uint[31];

            id[0]  = 0;
            id[1]  = 1;
            id[2]  = 2;
            id[3]  = 3;
            id[4]  = 4;
            id[5]  = 5;
            id[6]  = 6;
            id[7]  = 7;
            id[8]  = 8;
            id[9]  = 9;
            id[10] = 10;
            id[11] = 11;
            id[12] = 12;
            id[13] = 13;
            id[14] = 14;
            id[15] = 15;
            id[16] = 16;
            id[17] = 17;
            id[18] = 18;
            id[19] = 19;
            id[20] = 20;
            id[21] = 21;
            id[22] = 22;
            id[23] = 23;
            id[24] = 24;
            id[25] = 25;
            id[26] = 26;
            id[27] = 27;
            id[28] = 28;
            id[29] = 29;
            id[30] = 30;

            return id;
        }
        //****************************************************
        //****************************
        internal  static void InitData()
        {
            if(ld == null)
            {
                ld   = new LicData();
                uint[]  idFeatures = GetFeaturedIDs();
                ld.info = new LicInfo[idFeatures.Length];

                for(int i = 0; i < ld.info.Length;i++)
                {
                    ld.info[i] = new LicInfo();

                }

                ld.info[0].id = 0;
                ld.info[0].valid = true;

                ld.info[1].id = 1;
                ld.info[1].valid = true;
            }
        }
        //****************************
        private static bool InitStatic()
        {
            try
            {
                ld = new LicData();

                uint[] idFeatures = GetFeaturedIDs();

                ld.InitData(idFeatures);

                return true;
            }
            catch
            {
                ld = new LicData();
                return false;
            }
        }
        //********************************


        //---------------------------
        public  static int Init(string userName, string organization, string licenseKey)
        {
            //---------------------
            if(SevLockHelper.sl_lib != null)
            {
                return 1;
            }

            if(ld   == null)
            {
                bool b = InitStatic();
            }

            return 1;
        }
        //---------------------------

        public  static string  VerifyDLL()
        {
            return "";
        }
        //---------------------------
        public  static int  SetDataFile(string fileName)
        {
            return -1;      // not supported
        }

             
       private static bool  IsFeatureRegistered(int iFeature)
       {
            if(ld.info[iFeature].expires.Equals(false))
            {
                return ld.info[iFeature].valid;
            }
            int iResult = ld.info[iFeature].SetExpiredDays();

            return ld.info[iFeature].valid && iResult > 0;
        }

       internal static int iHasExpired
       {
           //********************************
           get
           {
               try
               {
                   if(ld == null || ld.info == null)
                   {
                       bool b1 = InitStatic();
                   }
                   if(ld   != null)
                   {
                       if(ld.info != null)
                       {}
                       else
                       {
                           return 0;
                       }
                   }
                   else
                   {
                       return 0;
                   }
                   if(ld.info[5].valid)
                   {
                       return 1;
                   }
                   else
                   {
                       return 0;
                   }
                   
               }
               catch(Exception ex)
               {
                   Logging.Log(null, ex.StackTrace, LoggingType.ExceptionCaught);
                   return -1;
               }
           }
           //********************************
       }
        //-------------------------
       internal  static  bool      CheckRegistration()
       {
           try
           {
               if(SevLockHelper.IsRegistered())
               {
                   return true;
               }

               if(doneOnce)
               {
                   return staticInitResult;
               }
               else
               {
                   staticInitResult  = InitStatic();
                   doneOnce = true;
               }

               if(ld == null || ld.info == null)
               {
                   return false;
               }

               return ld.info[0].valid;
           }
           catch
           {
               return false;
           }
       }
        //-------------------------

        //****************************
       private  static bool ConnectedWithEdgeMatrixDngServer()
        {
            string  licensefile =CryptoHelper.DecryptString(Constants.SeyetFileName);
            string  licensenetfile = Path.Combine(CS_NET_Hardlock_Matrix.MatrixAPI.licenceNetFilePath, licensefile);
            bool    valid2  =  InitMtxFilePath((short)3, licensenetfile);
            return valid2;
        }
        //********************************
        //****************************
        private  static bool ConnectedWithInfactDngServer()
        {
            string  licensefile = CryptoHelper.DecryptString(Constants.SeDNetFileName);
            string  licensenetfile = Path.Combine(CS_NET_Hardlock_Matrix.MatrixAPI.licenceNetFilePath, licensefile);
            bool    valid2  =  InitMtxFilePath((short)4, licensenetfile);
            return valid2;
        }
        //********************************
        private  static void CheckOnFirstMessaging(string msg)
        {
            string    caption = Constants.MsgTxtCaption;
            MessageBox.Show(msg, caption, MessageBoxButtons.OK, MessageBoxIcon.Information);
        }
        //****************************
        private  static bool InitMtxFilePath(short typeoption,string networkid)
        {
            try
            {
                if(File.Exists(networkid))
                {
                    if(kd == null)
                    {
                        kd = new KeyData();
                    }
                    kd.IsNetworking = true;

                    if(kd.ReadMatrixOption(typeoption,networkid) > 0)
                    {
                        if(SevLockApi.InitMatrix(string.Empty) != 0)
                        {
                            return false;
                        }
                    }
                    else
                    {
                        CheckOnFirstMessaging(Constants.MsgTxtFileLicense);
                    }
                }
                else
                {
                    CheckOnFirstMessaging(Constants.MsgTxtNoFl1 + networkid + Constants.MsgTxtNoFl2);
                }

                return true;
            }
            catch
            {
                return false;
            }
            finally
            {
                if(kd != null)
                {
                    kd.IsNetworking = false;
                }
            }
        }
        //********************************
        internal  static void  InitLicAction(string userKey, ref int keyResult)
        {
            try
            {
               if(SevLockHelper.IsRegistered())
                {
                    return;
                }
                if(CS_NET_Hardlock_Matrix.MatrixAPI.useNetwork)
                {
                    string  mgCryKey = CryptoHelper.EncryptString(userKey);

                    if(mgCryKey ==  Constants.LicenseStandard)
                    {
                        InitData();
                        keyResult  = (int)ErrorCode.None;
                    }
                    else if((mgCryKey ==  Constants.LicenseStandardSigFil)
                         || (mgCryKey ==  Constants.LicensePolyFil))
                    {
                        if(!ConnectedWithEdgeMatrixDngServer())
                        {
                            return;
                        }

                        keyResult  = (int)ErrorCode.None;
                    }
                    else if(mgCryKey ==  Constants.LicenseStandardPolyFil)
                    {
                        if(!ConnectedWithInfactDngServer())
                        {
                            return;
                        }

                        keyResult  = (int)ErrorCode.None;
                    }
                }
                else
                {
                    if(CheckKeyData())
                    {
                        keyResult  = SevLockApi.InitMatrix(userKey);
                    }
                }
            }
            catch
            {
                keyResult = (int)ErrorCode.NoInit;
            }
        }
        //******************************** InitLicAction() 
        //****************************
        internal  static bool IsAssembleEntitled()
        {
            if(!CheckKeyData())
            {
                return false;
            }

            for(int i = 2;i < ld.info.Length; i++)
            {
                if(ld.info[i].valid)
                {
                    return true;
                }
            }
            return false;
        }
        //********************************
        //****************************
        internal  static bool IsEntitled()
        {
            if(!CheckRegistration())
            {
                return false;
            }

            for(int i = 2; i < ld.info.Length; i++)
            {
                if(ld.info[i].valid)
                {
                    return true;
                }
            }
            return false;
        }
        //********************************
        //****************************
        internal static bool CheckKeyData()
        {
            try
            {
                if(SevLockHelper.IsRegistered())
                {
                    return true;
                }

                if(kd == null)
                {
                    KeyData dt = new KeyData();
                    if(dt.ReadHasLicense())
                    {
                        kd = dt;
                        return true;
                    }
                }

                if(kd == null)
                {
                    return false;
                }

                return true;
            }
            catch
            {
                return false;
            }
        }
        //********************************
        //**********************************
        private  static int IsFeature(string licId)
        {
            try
            { 
                if(ld.info == null)
                {
                    bool b1 = InitStatic();
                }

                if(ld.info[5].valid)
                {
                    return 5;
                }

                string licStr = CryptoHelper.EncryptString(licId);

                if(licStr == Constants.LicensePolyFil)
                {
                    if(IsFeatureRegistered(26))
                    {
                        return 26;
                    }
                }
                else if(licStr == Constants.LicenseStandard)
                {
                    if(IsFeatureRegistered(1))
                    {
                        return 1;
                    }
                }
                else if(licStr == Constants.LicenseStandardSigFil)
                {
                    if(IsFeatureRegistered(29))
                    {
                        return  29;
                    }
                    else if(IsFeatureRegistered(28))
                    {
                        return 28;
                    }
                    else if(IsFeatureRegistered(27))
                    {
                        return 27;
                    }
                }
                else if(licStr == Constants.LicenseStandardSjnFil)
                {
                    if(IsFeatureRegistered(21))
                    {
                        return 21;
                    }
                    else if(IsFeatureRegistered(20))
                    {
                        return 20;
                    }
                    else if(IsFeatureRegistered(29))
                    {
                        return 29;
                    }
                }
                else if(licStr == Constants.LicenseStandardPolyFil)
                {
                    if(IsFeatureRegistered(30))
                    {
                        return 30;
                    }
                }
                else if(ld.info[0].valid)
                {
                    return 0;
                }

                return -1;
            }
            catch
            {
                return -1;
            }
        }
        //********************************
        //********************************
        internal  static LicInfo GetLicInfo(int iD)
        {
            try
            {
                return ld.info[iD];
            }
            catch
            {
                return null;
            }
        }
        //********************************
        //********************************
        public  static int  StartUp(string appID)
        {
            //---------------
            if(SevLockHelper.IsRegistered())
            {
                return 1;
            }

            //-------------------
            if(SevLockHelper.sl_lib != null)
            {
                if(SevLockHelper.sl_lib.CheckAppID(appID))
                {
                    isRegistered = 1;
                    return 1;
                }
            }
            isRegistered = 0;
            //*************************
            int iFea = IsFeature(appID);
            //*************************
            if(iFea > 0)
            {
                LicInfo     li = GetLicInfo(iFea);

                if(li == null)
                {
                    return -1;
                }

                if(li.valid == true || (li.expires == true && li.SetExpiredDays() >= 0))
                {
                    isRegistered = 1;
                }
                return iFea;
            }
            else
            {
                return -1;
            }
        }
        //********************************
        internal  static int  CheckUnderLic(string appID)
        {
            return IsFeature(appID);
        }
        //********************************
        //---------------------------
        public  static string  AppID()
        {
            return "";      // not supported
        }
        //---------------------------
        public  static string  InstallDate()
        {
            return "";      // not supported
        }
        //---------------------------
        public  static int  StartedCount()
        {
            return 10;      // not supported
        }
        //---------------------------
        public  static int  DaysUsed()
        {
            return 10;      // not supported
        }
        //---------------------------
        public  static string  LastRunDate()
        {
            return "";      // not supported
        }
        //---------------------------
        public  static int  IsRegistered()
        {
            if(SevLockHelper.IsRegistered())
            {
                return 1;
            }
            return isRegistered;
        }
        //---------------------------
        public  static int  HasExpired()
        {
            if(SevLockHelper.IsRegistered())
            {
                return 0;      // not expired
            }
            return DemoStabilityDate;
        }
        //---------------------------
        public  static int  SetExpired(int expired)
        {
            if(SevLockHelper.sl_lib != null)
            {
                DemoStabilityDate = expired;
                if(expired == 0)
                {
                    isRegistered = 1;
                }
                else
                {
                    isRegistered = 0;
                }
                return 1;
            }

            if(ld.info != null)
            {
                DemoStabilityDate = expired;
                return 1;
            }
            return -1;
        }
        //---------------------------
        public  static int  GetUserCounter(int index)
        {
            return -1;      // not supported
        }
        //---------------------------
        public  static int  IncUserCounter(int index)
        {
            return -1;      // not supported
        }
        //---------------------------
        public  static string  GetUserData(UserData userData)
        {
            return "";      // not supported
        }
        //---------------------------
        public  static int  SetUserData(UserData userData, string data)
        {
            return -1;      // not supported
        }
        //---------------------------
        public  static ErrorCode  LastErrorCode()
        {
            return ErrorCode.None;      // not supported
        }
        //---------------------------
        public  static string  Version()
        {
            return "";      // not supported
        }
        //---------------------------
        public  static int  CheckKey(string key)
        {
            return 1;
        }
        //---------------------------
        public  static int  SaveUserData()
        {
            return 1;       // not supported
        }
        //---------------------------
        public  static int  ReadKeyFile(string fileName, int deleteFile)
        {
            SevLockHelper.IsRegistered();
            return 1;       // not supported
        }
        //---------------------------
        public  static int  WriteKeyFile(string fileName)
        {
            SevLockHelper.IsRegistered();
            return 1;       // not supported
        }
        //---------------------------
        public  static void  ReadUserData()
        {
            SevLockHelper.IsRegistered();
        }
        //---------------------------
        public  static int  RemoveData(int option)
        {
            SevLockHelper.IsRegistered();
            return 1;       // not supported
        }
        //---------------------------
        public  static int  ResetData(int data, int maxRestart)
        {
            SevLockHelper.IsRegistered();
            return 1;       // not supported
        }
        //---------------------------
        public  static int  ResetUserCounter(int index)
        {
            SevLockHelper.IsRegistered();
            return 1;       // not supported
        }
        //---------------------------
        public  static string  CreateNewKey(string appID)
        {
            SevLockHelper.IsRegistered();
            return "";      // not supported
        }
        //---------------------------
        public  static int  EnumMacAddresses()
        {
            SevLockHelper.IsRegistered();
            return 1;       // not supported
        }
        //---------------------------
        public  static string  MacAddress(int index)
        {
            SevLockHelper.IsRegistered();
            return "";      // not supported
        }
        //---------------------------
        public  static string  MacAdapter(int index)
        {
            SevLockHelper.IsRegistered();
            return "";      // not supported
        }
        //---------------------------
        public  static string  VolumeID(string driveLetter)
        {
            SevLockHelper.IsRegistered();
            return "";      // not supported
        }
        //---------------------------
    }  //  class  SevLockApi
    //************************
} // namespace
