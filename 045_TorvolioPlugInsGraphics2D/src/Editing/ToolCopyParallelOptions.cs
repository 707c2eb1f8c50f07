/*
 * Holds the three numbers that drive a parallel copy: how many copies, the first offset and how
 * much each further gap grows. Every copy between instances goes through one private field copy,
 * reached from the copy constructor, Clone and both CopyValues methods.
 */
using System;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.Graphics2D.Editing
{
  public class ToolCopyParallelOptions : ICloneable, ICopyable<ToolCopyParallelOptions>
  {
    #region fields

    // d: number of copies
    private int numberOfCopies;
    // x: distance of the parallel lines to the source line
    private double distance;
    // v: increasing of x each copy
    private double increaseDistance;

    #endregion fields

    #region ctor

    /// <summary>
    /// These defaults equal the fallbacks ToolCopyParallel uses when it reads the configuration.
    /// </summary>
    public ToolCopyParallelOptions()
    {
      this.numberOfCopies = 1;
      this.distance = 0.2;
      this.increaseDistance = 0;
    }

    public ToolCopyParallelOptions(ToolCopyParallelOptions source)
    {
      if (source == null)
      {
        throw new BaseArgumentNullException("source");
      }

      source.CloneLocalValuesTo(this);
    }

    #endregion ctor

    #region properties

    /// <summary>
    /// Returns a separate instance with the same three values, built by the copy constructor.
    /// </summary>
    public virtual object Clone()
    {
      return new ToolCopyParallelOptions(this);
    }

    public int NumberOfCopies
    {
      get { return numberOfCopies; }
      set { this.numberOfCopies = value; }
    }

    public double Distance
    {
      get { return this.distance; }
      set { this.distance = value; }
    }

    public double IncreaseDistance
    {
      get { return this.increaseDistance; }
      set { this.increaseDistance = value; }
    }

    #endregion properties

    #region methods

    public virtual void CopyValuesTo(ToolCopyParallelOptions destination)
    {
      if (destination == null)
      {
        throw new BaseArgumentNullException("destination");
      }

      // Copying onto itself does nothing; a null destination throws.
      if (destination == this)
      {
        return;
      }

      destination.CopyValuesFrom(this);
    }

    public virtual void CopyValuesFrom(ToolCopyParallelOptions source)
    {
      if (source == null)
      {
        throw new BaseArgumentNullException("source");
      }

      // Copying from itself does nothing; a null source throws.
      if (source == this)
      {
        return;
      }

      source.CloneLocalValuesTo(this);
    }

    /// <summary>
    /// Writes the private fields directly and bypasses the property setters.
    /// </summary>
    private void CloneLocalValuesTo(ToolCopyParallelOptions destination)
    {
      destination.numberOfCopies = this.numberOfCopies;
      destination.distance = this.distance;
      destination.increaseDistance = this.increaseDistance;
    }

    #endregion methods
  }
}
