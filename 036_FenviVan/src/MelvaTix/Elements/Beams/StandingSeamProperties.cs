using System;
using Torvolio.CyCore;
using Torvolio.CyGUI.Dialogs;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.CyNcStruct;
using Torvolio.PrilaZo;



using Torvolio.CyNcStruct.Solids;

using Torvolio.CySolid;
using Torvolio.CyVisu.Public;


namespace FenviVan.MelvaTix.Elements.Beams
{
    /// <summary>
    /// Dialog data defining the CrossSection of NC beams.
    /// </summary>
    [Serializable]
    public class StandingSeamProperties : TrapezoidaleProperties
    {
        #region Constructors
        /// <summary>
        /// The constructor creates standing seam properties.
        /// </summary>
        public StandingSeamProperties(Type baseObjectType, bool createDefaultMaterials)
            : base(baseObjectType, createDefaultMaterials)
        {
        }

        /// <summary>
        /// The copy constructor relies on the base copying all values, since this type has no
        /// fields of its own.
        /// </summary>
        public StandingSeamProperties(StandingSeamProperties source)
            : base(source)
        {
        }

        public StandingSeamProperties(StandingSeamProperties source, NcNode ncNode)
            : base(source, ncNode)
        {
        }

        protected StandingSeamProperties(System.Runtime.Serialization.SerializationInfo a, System.Runtime.Serialization.StreamingContext b)
            : base(a, b)
        {
        }
        #endregion
        

        #region ICyProvideCopy + ICyProvideCopy<CyDialogData>
        /// <summary>
        /// Clones this instance.
        /// </summary>
        /// <returns>A deep copy.</returns>
        public override System.Object Clone()
        {
            return new StandingSeamProperties(this);
        }

        /// <summary>
        /// Copies the values of the instance to another instance of the same type.
        /// </summary>
        /// <param name="destination">The destination.</param>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }

            if (destination == this)
            {
                return;
            }

            // A wrong type yields null here and is reported by the check below.
            StandingSeamProperties casted = destination as StandingSeamProperties;
            if (casted == null)
            {
                throw new BaseArgumentException("Parameter has not type \'TrapezoidaleProperties\'.", "destination");
            }

            // This type adds no fields, so the base copy covers everything.
            base.CopyValuesTo(destination);
        }

        /// <summary>
        /// Copies the values of an instance of the same type to this instance.
        /// </summary>
        /// <param name="source">The source.</param>
        public override void CopyValuesFrom(CyDialogData source)
        {
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }

            if (source == this)
            {
                return;
            }

            // A type check is used here, so a wrong type gets the argument exception instead of a
            // cast exception.
            if (!(source is StandingSeamProperties))
            {
                throw new BaseArgumentException("Parameter has not type \'TrapezoidaleProperties\'.", "source");
            }
            
            // This type adds no fields, so the base copy covers everything.
            base.CopyValuesFrom(source);
        }
        #endregion
    }
}
