/*
 * A half arched casement that reuses the arched casement logic with a half-arch shape. The first
 * constructor passes a new ShapeArchHalf to the base, and the Mirrored property reads and writes
 * that shape through a cast. GetTypeName picks a different display string for pointed arches.
 * Clone and CopyValuesFrom build on the base copy logic and add only a rebinding step or a type
 * check.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyPlugIn;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Serialization;

using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinTree;

namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
    #region CasementArchHalf

    /// <summary>
    /// Arched half casement.
    /// </summary>
    [System.Serializable]
    public class CasementArchHalf : CasementArch
    {
        #region Properties

        public bool Mirrored
        {
            get
            {
                // Current is the inherited shape cast to ShapeArchHalf, which is null when the
                // shape is of another type, so Mirrored depends on the shape being a half arch.
                return Current.Mirrored;
            }
            set
            {
                Current.Mirrored = value;
            }
        }

        private ShapeArchHalf Current
        {
            get
            {
                return (shape as ShapeArchHalf);
            }
        }

        #endregion

        #region Methods

        /// <see cref="Casement.GetTypeName"/>
        public override string GetTypeName()
        {
            // Pointed arches get their own resource string; every other ArchType uses the general
            // half-arch name.
            if (ArchType == ArchType.ArchTypePointed)
                return ResourceHelper.GetString("strCasementArchHalfPointed");
            else
                return ResourceHelper.GetString("strCasementArchHalf");
        }

        #endregion

        #region Cloning

        /// <see cref="Casement.Clone"/>
        public override object Clone()
        {
            // The copy constructor copies values, then ReconstructReferences rebinds the clone to
            // this casement's parent so it does not keep stale links.
            CasementArchHalf clone = new CasementArchHalf(this);
            clone.ReconstructReferences(parent);
            return clone;
        }

        #endregion

        #region ICopyable implementation

        /// <see cref="Casement.CopyValuesFrom"/>
        public override void CopyValuesFrom(Casement source)
        {
            // The base copy runs before the type check, so a source of the wrong type has already
            // had its base values copied when the exception is thrown.
            base.CopyValuesFrom(source);
            // Copying from itself returns before the type check, which would pass anyway.
            if (source == this)
                return;
            if (!(source is CasementArchHalf))
                throw new BaseArgumentException("Parameter has not type 'CasementArchHalf'.", "source");
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="CasementArchHalf"/> class.
        /// </summary>
        /// <param name="parentConstruction">Parent construction.</param>
        /// <param name="archType">Type of the arch.</param>
        public CasementArchHalf(Construction parentConstruction, ArchType archType)
            : base(parentConstruction, archType, new ShapeArchHalf())
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="CasementArchHalf"/> class.
        /// </summary>
        /// <param name="source">Source casement</param>
        public CasementArchHalf(CasementArchHalf source)
            : base(source)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="CasementArchHalf"/> class using an archive.
        /// </summary>
        /// <param name="info">Info.</param>
        /// <param name="context">Context.</param>
        protected CasementArchHalf(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }
        #endregion
    }

    #endregion
}
