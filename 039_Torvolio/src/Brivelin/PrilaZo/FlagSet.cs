/*
 * Static helpers that set, clear and test bit flags in int and uint values, with object overloads
 * that unbox both arguments as int and rethrow any failure as BaseInvalidCastException.
 */
using System;
namespace Brivelin.PrilaZo
{

	public sealed class FlagSet
	{

		#region Constructors

		private FlagSet()
		{
		}

		#endregion

		#region Methods

		public static void SetFlag(ref int flagSet, int flags)
		{
			// Example: 0b0101 with flags 0b0010 becomes 0b0111.
			flagSet = flagSet | flags;
		}

		public static void SetFlag(ref uint flagSet, uint flags)
		{
			flagSet = flagSet | flags;
		}

		/// <summary>
		/// If either argument is null or cannot be unboxed as int, the cast fails and is wrapped;
		/// on success the ref holds a boxed int, not the original boxed type.
		/// </summary>
		public static void SetFlag(ref object flagSet, object flags)
		{
			try
			{
				int set1 = (int)flagSet;
				SetFlag(ref set1, (int)flags);
				flagSet = set1;
			}
			catch (Exception ex)
			{
				throw new BaseInvalidCastException(A.YZ.L(823), ex);
			}
		}

		public static void RemoveFlag(ref int flagSet, int flags)
		{
			// Example: 0b0111 with flags 0b0010 removed leaves 0b0101.
			flagSet = flagSet & ~flags;
		}

		public static void RemoveFlag(ref uint flagSet, uint flags)
		{
			flagSet = flagSet & ~flags;
		}

		public static void RemoveFlag(ref object flagSet, object flags)
		{
			try
			{
				int set1 = (int)flagSet;
				RemoveFlag(ref set1, (int)flags);
				flagSet = set1;
			}
			catch (Exception ex)
			{
				throw new BaseInvalidCastException(A.YZ.L(892), ex);
			}
		}

		/// <summary>
		/// With flags 0 this is always true, since the masked value equals zero.
		/// </summary>
		public static bool AllFlagsSet(int flagSet, int flags)
		{
			return (flagSet & flags) == flags;
		}

		public static bool AllFlagsSet(uint flagSet, uint flags)
		{
			return (flagSet & flags) == flags;
		}

		public static bool AllFlagsSet(object flagSet, object flags)
		{
			try
			{
				return AllFlagsSet((int)flagSet, (int)flags);
			}
			catch (Exception ex)
			{
				throw new BaseInvalidCastException(A.YZ.L(967), ex);
			}
		}

		public static bool AnyFlagsSet(int flagSet, int flags)
		{
			// With flags 0 this is always false.
			return (flagSet & flags) != 0;
		}

		/// <summary>
		/// Both bytes are promoted to int before the AND.
		/// </summary>
		public static bool AnyFlagsSet(byte flagSet, byte flags)
		{
			return (flagSet & flags) != 0;
		}

		public static bool AnyFlagsSet(uint flagSet, uint flags)
		{
			return (flagSet & flags) != 0;
		}

		public static bool AnyFlagsSet(object flagSet, object flags)
		{
			try
			{
				return AnyFlagsSet((int)flagSet, (int)flags);
			}
			catch (Exception ex)
			{
				throw new BaseInvalidCastException(A.YZ.L(1044), ex);
			}
		}

		public static bool OnlyFlagsSet(int flagSet, int flags)
		{
			// Exact equality: 0b0110 against flags 0b0010 is false, though AllFlagsSet would
			// return true.
			return flagSet == flags;
		}

		public static bool OnlyFlagsSet(uint flagSet, uint flags)
		{
			return flagSet == flags;
		}

		public static bool OnlyFlagsSet(object flagSet, object flags)
		{
			try
			{
				return OnlyFlagsSet((int)flagSet, (int)flags);
			}
			catch (Exception ex)
			{
				throw new BaseInvalidCastException(A.YZ.L(1121), ex);
			}
		}

		#endregion

	}

}
