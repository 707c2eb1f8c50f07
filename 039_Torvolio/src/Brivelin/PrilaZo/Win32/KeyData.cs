using System;
using CS_NET_Hardlock_Matrix;

namespace Torvolio.PrilaZo.Win32
{
	/// <summary>
	/// Reads the licence options from the Matrix dongle (local or through the network licence
	/// file) through MatrixAPI. With no dongle every read fails and no option is granted.
	/// </summary>
	internal sealed class KeyData
	{
		/// <summary>Licence levels; each one is the bit of that number in the option value.</summary>
		public enum EdgDllLvl
		{
			eDGLVL_1 = 1,
			eDGLVL_10 = 10,
			eDGLVL_11 = 11,
			eDGLVL_12 = 12,
			eDGLVL_13 = 13,
			eDGLVL_14 = 14,
			eDGLVL_15 = 15,
		}

		// The vendor's user code of the dongle is not among the files and none is made up here,
		// so a real dongle refuses the reads as well.
		private readonly int userCode = 0;
		private readonly MatrixAPI api = new MatrixAPI();
		private short port = 0;

		public int DNG_Count = 0;
		public bool IsNetworking = false;

		/// <summary>
		/// Looks for a dongle on any port; true when at least one answers.
		/// </summary>
		public bool ReadHasLicense()
		{
			if (api.Init_MatrixAPI() < 0)
			{
				return false;
			}
			port = api.Dongle_Find();
			DNG_Count = (port > 0) ? api.Dongle_Count(port) : 0;
			return DNG_Count > 0;
		}

		/// <summary>
		/// Sets the network licence file up for the given access type and returns how many
		/// dongles it reaches (0 when none).
		/// </summary>
		public int ReadMatrixOption(short typeoption, string networkid)
		{
			if (api.SetConfig_MatrixNet(typeoption, networkid) < 0)
			{
				return 0;
			}
			return ReadHasLicense() ? DNG_Count : 0;
		}

		/// <summary>
		/// The network id of dongle number dngNr: its serial number (negative when it does not
		/// answer).
		/// </summary>
		public int ReadMatrixOption(short dngNr)
		{
			return api.Dongle_ReadSerNr(userCode, dngNr, port);
		}

		/// <summary>
		/// Reads the value at position fpos of dongle number dngNr; 0 when the dongle does not
		/// answer.
		/// </summary>
		public long ReadMtxOp(short fpos, short dngNr)
		{
			long data = 0;
			if (api.Dongle_ReadDataEx(userCode, ref data, fpos, (short)1, dngNr, port) < 0)
			{
				return 0;
			}
			return data;
		}

		/// <summary>
		/// A date stored as the number yyyymmdd. A number that is no date throws.
		/// </summary>
		public static DateTime MtxYMDToDate(long ymd)
		{
			return new DateTime((int)(ymd / 10000), (int)(ymd / 100 % 100), (int)(ymd % 100));
		}

		/// <summary>
		/// True when the option value grants the level (its bit is set).
		/// </summary>
		public static bool MtxFncPL(EdgDllLvl level, long options)
		{
			return (options & (1L << (int)level)) != 0;
		}
	}
}
