/*
 * Gives one instance API over the dongle functions by choosing between Matrix32 and Matrix64. The
 * constructor checks the pointer size once and stores the result in rt32. Every method then passes
 * its arguments unchanged to the matching static function and returns that function's result as
 * is, with no checks or translation of status codes. The static network fields are shared by all
 * instances, but none of the methods here read them.
 */
using System;

namespace CS_NET_Hardlock_Matrix
{
    public class MatrixAPI
    {
        // check for 32 bit or 64 bit environment
    	private bool rt32=false; 
    	
        /// <summary>
        /// IntPtr.Size gives the process bitness, not the operating system's. A 32-bit process on
        /// 64-bit Windows has a size of 4 and takes the Matrix32 path.
        /// </summary>
        public MatrixAPI()
        {
            if ( IntPtr.Size == 4 ) // 32 bit
            {
                rt32 = true;
            }
        }

        // network management variables
        public static bool useNetwork = false;
        /// <summary>
        /// The default comes from A.YZ.L(1) and is evaluated once, when the type is first
        /// initialized.
        /// </summary>
        public static string licenceNetFilePath = A.YZ.L(1);
        public static double netWorkCheckInterval = 10;

        // Management Functions
        public short Init_MatrixAPI()
        {
            // Each method follows this same branch, so a new function needs both a Matrix32 and a
            // Matrix64 counterpart with the same signature.
            if ( rt32 ) return Matrix32.Init_MatrixAPI();
            else return Matrix64.Init_MatrixAPI();
        }

        public short Release_MatrixAPI()
        {
            if ( rt32 ) return Matrix32.Release_MatrixAPI();
            else return Matrix64.Release_MatrixAPI();
        }

        public int GetVersionAPI()
        {
            if ( rt32 ) return Matrix32.GetVersionAPI();
            else return Matrix64.GetVersionAPI();
        }

        public int GetVersionDRV()
        {
            if ( rt32 ) return Matrix32.GetVersionDRV();
            else return Matrix64.GetVersionDRV();
        }

        public int GetVersionDRV_USB()
        {
            if ( rt32 ) return Matrix32.GetVersionDRV_USB();
            else return Matrix64.GetVersionDRV_USB();
        }

        // Printer OPD

        public short PausePrinterActivity()
        {
            if ( rt32 ) return Matrix32.PausePrinterActivity();
            else return Matrix64.PausePrinterActivity();
        }

        // Port functions

        public short GetPortAdr(short DNG_Port)
        {
            if ( rt32 ) return Matrix32.GetPortAdr(DNG_Port);
            else return Matrix64.GetPortAdr(DNG_Port);
        }

        // dongle access functions

        public short Dongle_Find()
        {
            if ( rt32 ) return Matrix32.Dongle_Find();
            else return Matrix64.Dongle_Find();
        }

        /// <summary>
        /// DNG_Port is passed through as given; its valid range is set by the callee, not here.
        /// </summary>
        public short Dongle_Count(short DNG_Port)
        {
            if ( rt32 ) return Matrix32.Dongle_Count(DNG_Port);
            else return Matrix64.Dongle_Count(DNG_Port);
        }

        /// <summary>
        /// Returns the callee's int directly rather than a short status, unlike most methods in
        /// this class.
        /// </summary>
        public int Dongle_Version(short DNG_Nummer, short DNG_Port)
        {
            if ( rt32 ) return Matrix32.Dongle_Version(DNG_Nummer, DNG_Port);
            else return Matrix64.Dongle_Version(DNG_Nummer, DNG_Port);
        }

        public short Dongle_Model(short DNG_Nummer, short DNG_Port)
        {
            if ( rt32 ) return Matrix32.Dongle_Model(DNG_Nummer, DNG_Port);
            else return Matrix64.Dongle_Model(DNG_Nummer, DNG_Port);
        }

        public short Dongle_MemSize(short DNG_Nummer, short DNG_Port)
        {
            if ( rt32 ) return Matrix32.Dongle_MemSize(DNG_Nummer, DNG_Port);
            else return Matrix64.Dongle_MemSize(DNG_Nummer, DNG_Port);
        }

        /// <summary>
        /// DataIn is passed by ref so the callee can write the data it reads into the caller's
        /// variable. MaxVar is passed along unchanged.
        /// </summary>
        public short Dongle_ReadData(Int32 UserCode, ref Int64 DataIn, Int16 MaxVar, short DNG_Nummer, short DNG_Port)
        {
            if ( rt32 ) return Matrix32.Dongle_ReadData(UserCode, ref DataIn, MaxVar, DNG_Nummer, DNG_Port);
            else return Matrix64.Dongle_ReadData(UserCode, ref DataIn, MaxVar, DNG_Nummer, DNG_Port);
        }

        /// <summary>
        /// Same as Dongle_ReadData except that Fpos is passed between DataIn and MaxVar.
        /// </summary>
        public short Dongle_ReadDataEx(Int32 UserCode, ref Int64 DataIn, Int16 Fpos, Int16 MaxVar, short DNG_Nummer, short DNG_Port)
        {
            if ( rt32 ) return Matrix32.Dongle_ReadDataEx(UserCode, ref DataIn, Fpos, MaxVar, DNG_Nummer, DNG_Port);
            else return Matrix64.Dongle_ReadDataEx(UserCode, ref DataIn, Fpos, MaxVar, DNG_Nummer, DNG_Port);
        }

        public short Dongle_WriteData(Int32 UserCode, Int64 DataOut, Int16 MaxVar, short DNG_Nummer, short DNG_Port)
        {
            if ( rt32 ) return Matrix32.Dongle_WriteData(UserCode, ref DataOut, MaxVar, DNG_Nummer, DNG_Port);
            else return Matrix64.Dongle_WriteData(UserCode, ref DataOut, MaxVar, DNG_Nummer, DNG_Port);
        }

        /// <summary>
        /// Same as Dongle_WriteData except that Fpos is passed between DataOut and MaxVar.
        /// </summary>
        public short Dongle_WriteDataEx(Int32 UserCode, Int64 DataOut, Int16 Fpos, Int16 MaxVar, short DNG_Nummer, short DNG_Port)
        {
            if ( rt32 ) return Matrix32.Dongle_WriteDataEx(UserCode, ref DataOut, Fpos, MaxVar, DNG_Nummer, DNG_Port);
            else return Matrix64.Dongle_WriteDataEx(UserCode, ref DataOut, Fpos, MaxVar, DNG_Nummer, DNG_Port);
        }

        public short Dongle_WriteKey(Int32 UserCode, Int32 KeyData, short DNG_Nummer, short DNG_Port)
        {
            if ( rt32 ) return Matrix32.Dongle_WriteKey(UserCode, ref KeyData, DNG_Nummer, DNG_Port);
            else return Matrix64.Dongle_WriteKey(UserCode, ref KeyData, DNG_Nummer, DNG_Port);
        }

        /// <summary>
        /// Returns the callee's Int32 unchanged instead of a short status code.
        /// </summary>
        public Int32 Dongle_ReadSerNr(Int32 UserCode, short DNG_Nummer, short DNG_Port)
        {
            if ( rt32 ) return Matrix32.Dongle_ReadSerNr(UserCode, DNG_Nummer, DNG_Port);
            else return Matrix64.Dongle_ReadSerNr(UserCode, DNG_Nummer, DNG_Port);
        }

        public short Dongle_EncryptData(Int32 UserCode, Int32 DataBlock, short DNG_Nummer, short DNG_Port)
        {
            if ( rt32 ) return Matrix32.Dongle_EncryptData(UserCode, ref DataBlock, DNG_Nummer, DNG_Port);
            else return Matrix64.Dongle_EncryptData(UserCode, ref DataBlock, DNG_Nummer, DNG_Port);
        }

        public short Dongle_DecryptData(Int32 UserCode, Int32 DataBlock, short DNG_Nummer, short DNG_Port)
        {
            if ( rt32 ) return Matrix32.Dongle_DecryptData(UserCode, ref DataBlock, DNG_Nummer, DNG_Port);
            else return Matrix64.Dongle_DecryptData(UserCode, ref DataBlock, DNG_Nummer, DNG_Port);
        }

        // network features
        public short SetConfig_MatrixNet(Int16 nAccess, string nFile)
        {
            // nAccess and nFile are taken from the arguments; the static useNetwork and
            // licenceNetFilePath are not applied here.
            if ( rt32 ) return Matrix32.SetConfig_MatrixNet(nAccess, nFile);
            else return Matrix64.SetConfig_MatrixNet(nAccess, nFile);
        }

        /// <summary>
        /// UserCode, AppSlot and DNG_Nr are passed through in that order; no dongle port argument
        /// is involved.
        /// </summary>
        public short LogIn_MatrixNet(Int32 UserCode, Int16 AppSlot, Int16 DNG_Nr)
        {
            if ( rt32 ) return Matrix32.LogIn_MatrixNet(UserCode, AppSlot, DNG_Nr);
            else return Matrix64.LogIn_MatrixNet(UserCode, AppSlot, DNG_Nr);
        }

        /// <summary>
        /// Has the same argument list as LogIn_MatrixNet and forwards it the same way.
        /// </summary>
        public short LogOut_MatrixNet(Int32 UserCode, Int16 AppSlot, Int16 DNG_Nr)
        {
            if ( rt32 ) return Matrix32.LogOut_MatrixNet(UserCode, AppSlot, DNG_Nr);
            else return Matrix64.LogOut_MatrixNet(UserCode, AppSlot, DNG_Nr);
        }
    }
}
