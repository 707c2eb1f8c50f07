using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Serialization;

using Infragistics.Win.UltraWinTree;

namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
    /// <summary>
    /// Base class for a bar. A bar depends on a <see cref="BarArrangement"/>.
    /// </summary>
    [Serializable]
    public abstract class BarBase : ICloneable, ICopyable<BarBase>, ISerializable
    {
        #region Methods

        /// <see cref="ICloneable.Clone"/>
        public abstract object Clone();

        /// <summary>
        /// Computes the geometry.
        /// </summary>
        /// <param name="preCalcAreaBox">Pre calc area box.</param>
        protected internal abstract void ComputeGeometry(BBox2 preCalcAreaBox);

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="BarBase"/> class.
        /// </summary>
        /// <param name="parentArrangement">Parent arrangement.</param>
        public BarBase(BarArrangement parentArrangement)
        {
            if (parentArrangement == null)
                throw new BaseArgumentNullException("parentArrangement");

            // The arrangement owns the bar; it is shared, not copied.
            parent = parentArrangement;
            // With no flags set, all four end coordinates may be moved.
            flags = BarFlags.None;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="BarBase"/> class.
        /// </summary>
        /// <param name="srcInfo">Source information.</param>
        public BarBase(BarBase srcInfo)
        {
            if (srcInfo == null)
                throw new BaseArgumentNullException("srcInfo");

            // Copying shares the parent and flags and makes its own contour.
            srcInfo.doCopyTo(this);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="BarBase"/> class using a serialization-info object.
        /// </summary>
        /// <param name="info">Info.</param>
        /// <param name="context">Context.</param>
        protected BarBase(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            // Only the flags are restored. The parent is set by ReconstructReferences, and the
            // contour stays null until ComputeGeometry runs.
            flags = (BarFlags)info.GetValue("flags", typeof(BarFlags));
        }

        #endregion

        #region ICopyable implementation

        /// <see cref="ICopyableTo{BarBase}.CopyValuesTo"/>
        public void CopyValuesTo(BarBase destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");
            if (destination == this)
                return;

            // Goes through the virtual CopyValuesFrom so derived classes also copy their own
            // fields.
            destination.CopyValuesFrom(this);
        }

        /// <see cref="ICopyableFrom{BarBase}.CopyValuesFrom"/>
        public virtual void CopyValuesFrom(BarBase source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source");
            if (source == this)
                return;

            source.doCopyTo(this);
        }

        #endregion

        #region Property accessors

        /// <summary>
        /// Gets the parent arrangement.
        /// </summary>
        /// <value>The parent arrangement.</value>
        public BarArrangement Parent
        {
            get
            {
                return parent;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the start position of this bar shouldn't be changed in x-direction.
        /// </summary>
        public bool FixStartPosX
        {
            get
            {
                // Checking a single flag with AllFlagsSet tests just that bit.
                return FlagSet.AllFlagsSet(flags, BarFlags.FixStartPosX);
            }
            set
            {
                // FlagSet works on int, so the flags are changed through a temporary. Other flags
                // are left unchanged.
                int tmp = (int)flags;
                if (value)
                    FlagSet.SetFlag(ref tmp, (int)BarFlags.FixStartPosX);
                else
                    FlagSet.RemoveFlag(ref tmp, (int)BarFlags.FixStartPosX);
                flags = (BarFlags)tmp;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the start position of this bar shouldn't be changed in y-direction.
        /// </summary>
        public bool FixStartPosY
        {
            get
            {
                return FlagSet.AllFlagsSet(flags, BarFlags.FixStartPosY);
            }
            set
            {
                int tmp = (int)flags;
                if (value)
                    FlagSet.SetFlag(ref tmp, (int)BarFlags.FixStartPosY);
                else
                    FlagSet.RemoveFlag(ref tmp, (int)BarFlags.FixStartPosY);
                flags = (BarFlags)tmp;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the end position of this bar shouldn't be changed in x-direction.
        /// </summary>
        public bool FixEndPosX
        {
            get
            {
                return FlagSet.AllFlagsSet(flags, BarFlags.FixEndPosX);
            }
            set
            {
                int tmp = (int)flags;
                if (value)
                    FlagSet.SetFlag(ref tmp, (int)BarFlags.FixEndPosX);
                else
                    FlagSet.RemoveFlag(ref tmp, (int)BarFlags.FixEndPosX);
                flags = (BarFlags)tmp;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the end position of this bar shouldn't be changed in y-direction.
        /// </summary>
        public bool FixEndPosY
        {
            get
            {
                return FlagSet.AllFlagsSet(flags, BarFlags.FixEndPosY);
            }
            set
            {
                int tmp = (int)flags;
                if (value)
                    FlagSet.SetFlag(ref tmp, (int)BarFlags.FixEndPosY);
                else
                    FlagSet.RemoveFlag(ref tmp, (int)BarFlags.FixEndPosY);
                flags = (BarFlags)tmp;
            }
        }

        /// <summary>
        /// Gets the start pos.
        /// </summary>
        /// <value>The start pos.</value>
        public abstract Vector2 StartPos
        {
            get;
        }

        /// <summary>
        /// Gets the end pos.
        /// </summary>
        /// <value>The end pos.</value>
        public abstract Vector2 EndPos
        {
            get;
        }

        /// <summary>
        /// Gets a value indicating whether this <see cref="BarBase"/> is computed or not.
        /// </summary>
        /// <value><c>true</c> if computed; otherwise, <c>false</c>.</value>
        public bool IsComputed
        {
            get
            {
                // A bar counts as computed once it has a contour. The contour is not serialized,
                // so a loaded bar is not computed.
                return (contour != null);
            }
        }

        /// <summary>
        /// Gets the contour.
        /// </summary>
        /// <value>The contour.</value>
        public Poly2 Contour
        {
            get
            {
                return contour;
            }
        }

        public virtual void Translate(double dx, double dy)
        {
            // Does nothing before the geometry has been computed.
            if (contour != null)
                contour.Translate(dx, dy);
        }
        #endregion

        #region Serialization

        #region ISerializable implementation

        /// <see cref="ISerializable.GetObjectData"/>
        public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // The flags are the only persisted state; parent and contour are rebuilt after
            // loading.
            info.AddValue("flags", flags);
        }

        #endregion

        #region Reconstruction

        protected internal virtual void ReconstructReferences(BarArrangement parentArrangement)
        {
            // Called after deserialization, since the archive holds no parent.
            parent = parentArrangement;
        }

        #endregion
        #endregion

        #region Properties
        #endregion

        #region Members

        /// <summary>
        /// The parent arrangement.
        /// </summary>
        protected BarArrangement parent;

        protected BarFlags flags;

        protected Poly2 contour;
        #endregion

        #region Private methods

        /// <summary>
        /// Copies values to.
        /// </summary>
        /// <param name="dest">The destination.</param>
        private void doCopyTo(BarBase dest)
        {
            dest.parent = parent;
            dest.flags = flags;

            // An existing destination polygon is reused so other references to it see the new
            // points. A null source contour clears the destination's.
            if (contour != null)
            {
                if (dest.contour != null)
                    dest.contour.CopyValuesFrom(contour);
                else
                    dest.contour = new Poly2(contour);
            }
            else
                dest.contour = null;
        }


        #endregion
    }
}
