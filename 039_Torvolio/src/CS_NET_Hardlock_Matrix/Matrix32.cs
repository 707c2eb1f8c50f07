/*
 * Declares the dongle driver's native entry points for a 32-bit process as stateless P/Invoke
 * stubs, each passing its arguments straight into Matrix32.dll. The runtime loads that library on
 * the first call, not when the class loads. So a missing DLL surfaces then as
 * DllNotFoundException, and a missing export as EntryPointNotFoundException.
 */
using System;
using System.Runtime.InteropServices;

namespace CS_NET_Hardlock_Matrix
{
    /// <summary>
    /// Entry points of the 32-bit dongle driver library Matrix32.dll, which MatrixAPI calls in a
    /// 32-bit process.
    /// </summary>
    internal static class Matrix32
    {
        /// <summary>
        /// Each short or int result is returned to the caller unchanged. None of these declarations
        /// set SetLastError, so Marshal.GetLastWin32Error holds nothing from them.
        /// </summary>
        [DllImport("Matrix32.dll")]
        internal static extern short Init_MatrixAPI();

        [DllImport("Matrix32.dll")]
        internal static extern short Release_MatrixAPI();

        [DllImport("Matrix32.dll")]
        internal static extern int GetVersionAPI();

        [DllImport("Matrix32.dll")]
        internal static extern int GetVersionDRV();

        [DllImport("Matrix32.dll")]
        internal static extern int GetVersionDRV_USB();

        [DllImport("Matrix32.dll")]
        internal static extern short PausePrinterActivity();

        [DllImport("Matrix32.dll")]
        internal static extern short GetPortAdr(short DNG_Port);

        [DllImport("Matrix32.dll")]
        internal static extern short Dongle_Find();

        [DllImport("Matrix32.dll")]
        internal static extern short Dongle_Count(short DNG_Port);

        [DllImport("Matrix32.dll")]
        internal static extern int Dongle_Version(short DNG_Nummer, short DNG_Port);

        [DllImport("Matrix32.dll")]
        internal static extern short Dongle_Model(short DNG_Nummer, short DNG_Port);

        [DllImport("Matrix32.dll")]
        internal static extern short Dongle_MemSize(short DNG_Nummer, short DNG_Port);

        /// <summary>
        /// ref long hands the library the address of the caller's own 64-bit variable for the
        /// length of the call. After the call returns, that variable holds whatever the library
        /// wrote into it.
        /// </summary>
        [DllImport("Matrix32.dll")]
        internal static extern short Dongle_ReadData(int UserCode, ref long DataIn, short MaxVar, short DNG_Nummer, short DNG_Port);

        [DllImport("Matrix32.dll")]
        internal static extern short Dongle_ReadDataEx(int UserCode, ref long DataIn, short Fpos, short MaxVar, short DNG_Nummer, short DNG_Port);

        [DllImport("Matrix32.dll")]
        internal static extern short Dongle_WriteData(int UserCode, ref long DataOut, short MaxVar, short DNG_Nummer, short DNG_Port);

        [DllImport("Matrix32.dll")]
        internal static extern short Dongle_WriteDataEx(int UserCode, ref long DataOut, short Fpos, short MaxVar, short DNG_Nummer, short DNG_Port);

        /// <summary>
        /// ref int likewise passes the address of a 32-bit variable, so any value the library
        /// writes back shows up in the caller's variable.
        /// </summary>
        [DllImport("Matrix32.dll")]
        internal static extern short Dongle_WriteKey(int UserCode, ref int KeyData, short DNG_Nummer, short DNG_Port);

        [DllImport("Matrix32.dll")]
        internal static extern int Dongle_ReadSerNr(int UserCode, short DNG_Nummer, short DNG_Port);

        [DllImport("Matrix32.dll")]
        internal static extern short Dongle_EncryptData(int UserCode, ref int DataBlock, short DNG_Nummer, short DNG_Port);

        [DllImport("Matrix32.dll")]
        internal static extern short Dongle_DecryptData(int UserCode, ref int DataBlock, short DNG_Nummer, short DNG_Port);

        /// <summary>
        /// CharSet.Ansi marshals nFile as a null-terminated string in the system's ANSI code page.
        /// Characters outside that code page do not reach the library unchanged.
        /// </summary>
        [DllImport("Matrix32.dll", CharSet = CharSet.Ansi)]
        internal static extern short SetConfig_MatrixNet(short nAccess, string nFile);

        [DllImport("Matrix32.dll")]
        internal static extern short LogIn_MatrixNet(int UserCode, short AppSlot, short DNG_Nr);

        [DllImport("Matrix32.dll")]
        internal static extern short LogOut_MatrixNet(int UserCode, short AppSlot, short DNG_Nr);
    }
}
