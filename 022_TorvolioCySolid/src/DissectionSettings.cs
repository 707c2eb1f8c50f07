/*
 * Holds the settings for dissection: an on/off flag, a minimum volume, a split-mark tolerance and
 * two optimization limits, and lets them be copied, cloned and serialized. Every copy path (the
 * copy constructor, CopyValuesTo, CopyValuesFrom and Clone) ends in the private CopyValuesOwn,
 * which writes all five fields from the source into the destination. Serialization stores each
 * field under a string key, and the protected constructor reads the same keys back, so the two
 * lists must stay in step.
 */
using Torvolio.PrilaZo;
using System;
using System.Runtime.Serialization;
using System.Security.Permissions;

namespace Torvolio.CySolid
{
    [Serializable()]
    public class DissectionSettings : ICloneable, ICopyable<DissectionSettings>, ISerializable
    {
        #region Public Constants

        public const double DefaultMinDissectionVolume = 0.001;

        #endregion

        #region Constructors

        /// <summary>
        /// The defaults are: enabled, a minimum volume of 0.001, a split-mark tolerance that reuses
        /// that same 0.001, at most 500 elements and at most 1000 iterations.
        /// </summary>
        public DissectionSettings()
        {
            this.enabled = true;
            this.minDissectionVolume = DefaultMinDissectionVolume;
            this.splitMarkTolerance = DefaultMinDissectionVolume;

            this.optimzationMaxElements = 500;
            this.optimzationMaxIterations = 1000;
        }
        /// <summary>
        /// This calls CopyValuesOwn on source directly, so a null source throws
        /// NullReferenceException rather than the BaseArgumentNullException raised by
        /// CopyValuesFrom.
        /// </summary>
        public DissectionSettings(DissectionSettings source)
        {
            source.CopyValuesOwn(this);
        }

        /// <summary>
        /// SerializationInfo throws SerializationException when a key is missing. The two
        /// optimization keys are stored with a capital first letter, unlike the other three, and
        /// must keep that spelling.
        /// </summary>
        protected DissectionSettings(SerializationInfo info, StreamingContext context)
        {
            this.enabled = info.GetBoolean("enabled");
            this.minDissectionVolume = info.GetDouble("minDissectionVolume");
            this.splitMarkTolerance = info.GetDouble("splitMarkTolerance");

            this.optimzationMaxElements = info.GetInt32("OptimzationMaxElements");
            this.optimzationMaxIterations = info.GetInt32("OptimzationMaxIterations");
        }

        #endregion

        #region Public Properties

        public bool Enabled
        {
            get { return this.enabled; }
            set { this.enabled = value; }
        }

        public double MinDissectionVolume
        {
            get { return this.minDissectionVolume; }
            set { this.minDissectionVolume = value; }
        }

        public double SplitMarkTolerance
        {
            get { return this.splitMarkTolerance; }
            set { this.splitMarkTolerance = value; }
        }

        public int OptimzationMaxElements
        {
            get { return this.optimzationMaxElements; }
            set { this.optimzationMaxElements = value; }
        }

        public int OptimzationMaxIterations
        {
            get { return this.optimzationMaxIterations; }
            set { this.optimzationMaxIterations = value; }
        }

        #endregion

        #region Public Functions (ICopyable Members)

        /// <summary>
        /// This delegates to destination.CopyValuesFrom so that an override on a derived
        /// destination runs. Copying onto itself returns early with no work.
        /// </summary>
        public void CopyValuesTo(DissectionSettings destination)
        {
            if (destination == null) { throw new BaseArgumentNullException("destination"); }
            if (object.ReferenceEquals(destination, this)) { return; }

            destination.CopyValuesFrom(this);
        }

        /// <summary>
        /// Derived classes can override this to copy their own fields as well, after calling the
        /// base version.
        /// </summary>
        public virtual void CopyValuesFrom(DissectionSettings source)
        {
            if (source == null) { throw new BaseArgumentNullException("source"); }
            if (object.ReferenceEquals(source, this)) { return; }

            source.CopyValuesOwn(this);
        }

        #endregion

        #region Public Functions (ICloneable Members)

        /// <summary>
        /// This always constructs a plain DissectionSettings, so a derived class must override it
        /// to get a clone of its own type.
        /// </summary>
        public virtual object Clone()
        {
            return new DissectionSettings(this);
        }

        #endregion

        #region Public Functions (ISerializable Members)

        /// <summary>
        /// The keys and their spelling here must match the ones read by the protected
        /// deserialization constructor.
        /// </summary>
        [SecurityPermission(SecurityAction.Demand, Flags = SecurityPermissionFlag.SerializationFormatter)]
        public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("enabled", this.enabled);
            info.AddValue("minDissectionVolume", this.minDissectionVolume);
            info.AddValue("splitMarkTolerance", this.splitMarkTolerance);
            info.AddValue("OptimzationMaxElements", this.optimzationMaxElements);
            info.AddValue("OptimzationMaxIterations", this.optimzationMaxIterations);
        }

        #endregion

        #region Nonpublic Functions

        /// <summary>
        /// Because this method is in the same class, it can set the destination's private fields
        /// directly. It does no null or self checks, so callers must do them.
        /// </summary>
        private void CopyValuesOwn(DissectionSettings destination)
        {
            destination.enabled = this.enabled;
            destination.minDissectionVolume = this.minDissectionVolume;
            destination.splitMarkTolerance = this.splitMarkTolerance;

            destination.optimzationMaxElements = this.optimzationMaxElements;
            destination.optimzationMaxIterations = this.optimzationMaxIterations;
        }

        #endregion

        #region Nonpublic Fields

        private bool enabled;

        private double minDissectionVolume;
        private double splitMarkTolerance;

        private int optimzationMaxElements;
        private int optimzationMaxIterations;

        #endregion
    }
}
