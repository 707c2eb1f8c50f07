/*
 * Defines a foil for power symbols that adds only a fixed localized display name and its own
 * cloning to the BFoilAEC base; every constructor passes straight through to the base.
 */
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Resources;
using Torvolio.CyCore;
using Torvolio.CaltaRa.Model;
using System;
using Torvolio.CyCore.Collections;


namespace Torvolio.CaltaRa
{
    [Serializable]
    public class BFoilPowerSymbols : BFoilAEC
    {
        public BFoilPowerSymbols(Document doc, BStory story, string name, WorkingPlane workingPlane)
            : base(doc, story, name, workingPlane)
        {
        }

        public BFoilPowerSymbols(Document doc, BStory story, string name, WorkingPlane workingPlane, bool selectable)
            : base(doc, story, name, workingPlane, selectable)
        {
        }

        public BFoilPowerSymbols(BFoilPowerSymbols source)
            : base(source)
        {
        }

        protected BFoilPowerSymbols(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        #region IUndoClone Members

        /// <summary>
        /// Copies through the copy constructor without assigning a new object GUID, unlike Clone.
        /// </summary>
        public override object CloneUndo()
        {
            return new BFoilPowerSymbols(this);
        }

        #endregion

        public override string NameExtended
        {
            get
            {
                return Strings.strPowerFoil;
            }
        }

        #region ICloneable Members

        public override object Clone()
        {
            BFoilPowerSymbols clone = new BFoilPowerSymbols(this);

            // With a fresh GUID, the clone and its source no longer share an object GUID.
            clone.objectGuid = Guid.NewGuid();

            return clone;
        }

        #endregion
    }
}
