using System;

namespace Torvolio.CyMath
{
  /// <summary>
  /// A number held by reference: an out value a method fills in, or an item of a
  /// DoubleCollection that can be changed in place.
  /// </summary>
  [Serializable]
  public class DoubleObject
  {
    #region FIELDS

    double value;

    #endregion // FIELDS

    #region CONSTRUCTORS

    public DoubleObject()
    {
    }

    public DoubleObject(double value)
    {
      this.value = value;
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    public double Value
    {
      get { return value; }
      set { this.value = value; }
    }

    #endregion // PROPERTIES
  }
}
