namespace Torvolio.PrilaZo
{
  using System;

  /// <summary>
  /// Static bit helpers; the Object overloads accept only boxed Int32 values.
  /// </summary>
  public sealed class FlagSet
  {
    private FlagSet() { }

    public static void SetFlag(ref Int32 flagSet, Int32 flags) {
      // Example: flagSet 0b0101 with flags 0b0010 gives 0b0111.
      flagSet = flagSet | flags;
    }

    public static void SetFlag(ref UInt32 flagSet, UInt32 flags) {
      flagSet = flagSet | flags;
    }

    public static void SetFlag(ref Object flagSet, Object flags) {
      try {
        // Unboxing needs an exact Int32, so a boxed enum, long or uint throws and is rethrown as
        // BaseInvalidCastException.
        Int32 flagSetConverted = (Int32)flagSet;
        SetFlag(ref flagSetConverted, (Int32)flags);
        flagSet = flagSetConverted;
      } catch (Exception e) {
        throw new BaseInvalidCastException("SetFlag: given type not supported.", e);
      }
    }

    public static void RemoveFlag(ref Int32 flagSet, Int32 flags) {
      // Example: flagSet 0b0111 with flags 0b0010 gives 0b0101.
      flagSet = flagSet & ~flags;
    }

    public static void RemoveFlag(ref UInt32 flagSet, UInt32 flags) {
      flagSet = flagSet & ~flags;
    }

    public static void RemoveFlag(ref Object flagSet, Object flags) {
      try {
        Int32 flagSetConverted = (Int32)flagSet;
        RemoveFlag(ref flagSetConverted, (Int32)flags);
        flagSet = flagSetConverted;
      } catch (Exception e) {
        throw new BaseInvalidCastException("RemoveFlag: given type not supported.", e);
      }
    }

    /// <summary>
    /// Checks wether all flags are set in given flagset.
    /// </summary>
    public static bool AllFlagsSet(Int32 flagSet, Int32 flags) {
      // Empty flags (0) always returns true.
      return (flagSet & flags) == flags;
    }

    /// <summary>
    /// Checks wether all flags are set in given flagset.
    /// </summary>
    public static bool AllFlagsSet(UInt32 flagSet, UInt32 flags) {
      return (flagSet & flags) == flags;
    }

    /// <summary>
    /// Checks wether all flags are set in given flagset.
    /// </summary>
    public static bool AllFlagsSet(Object flagSet, Object flags) {
      try {
        return AllFlagsSet((Int32)flagSet, (Int32)flags);
      } catch (Exception e) {
        throw new BaseInvalidCastException("AllFlagsSet: given type not supported.", e);
      }
    }

    /// <summary>
    /// Checks wether any flags are set in given flagset.
    /// </summary>
    public static bool AnyFlagsSet(Int32 flagSet, Int32 flags) {
      // Empty flags (0) always returns false.
      return (flagSet & flags) != 0;
    }

    /// <summary>
    /// Checks wether any flags are set in given flagset.
    /// </summary>
    public static bool AnyFlagsSet(UInt32 flagSet, UInt32 flags) {
      return (flagSet & flags) != 0;
    }

    /// <summary>
    /// Checks wether any flags are set in given flagset.
    /// </summary>
    public static bool AnyFlagsSet(Object flagSet, Object flags) {
      try {
        return AnyFlagsSet((Int32)flagSet, (Int32)flags);
      } catch (Exception e) {
        throw new BaseInvalidCastException("AnyFlagsSet: given type not supported.", e);
      }
    }

    /// <summary>
    /// Checks wether only the given flags are set in the given flagset.
    /// </summary>
    public static bool OnlyFlagsSet(Int32 flagSet, Int32 flags) {
      // This is plain equality: flagSet 0b0011 with flags 0b0001 gives false.
      return (flagSet == flags);
    }

    /// <summary>
    /// Checks wether only the given flags are set in the given flagset.
    /// </summary>
    public static bool OnlyFlagsSet(UInt32 flagSet, UInt32 flags) {
      return (flagSet == flags);
    }

    /// <summary>
    /// Checks wether only the given flags are set in the given flagset.
    /// </summary>
    public static bool OnlyFlagsSet(Object flagSet, Object flags) {
      try {
        return OnlyFlagsSet((Int32)flagSet, (Int32)flags);
      } catch (Exception e) {
        throw new BaseInvalidCastException("OnlyFlagsSet: given type not supported.", e);
      }
    }
  }
}
