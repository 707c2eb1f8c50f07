/*
 * Representation settings for holes: it adds no fields, binds the base settings to BaseHole keyed
 * by the hole type, and provides cloning and dialog page events.
 */
using System;
using Torvolio.CyGUI.Base;

namespace Torvolio.CaltaRa.Elements.Openings
{
    [Serializable]
    public class HoleRepresentationProperties : OpeningRepresentationProperties, ICyDialogPageProvider
    {
        protected HoleRepresentationProperties(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)

        {
        }

        /// <summary>
        /// The HoleType is cast to int and passed to the base alongside BaseHole.
        /// </summary>
        public HoleRepresentationProperties(HoleType holeType)
            : base(typeof(BaseHole), (int)holeType)
        {
        }

        public HoleRepresentationProperties(HoleRepresentationProperties source)
            : base(source)
        {
        }

        /// <summary>
        /// Raises adding then added with the same arguments and always returns true.
        /// </summary>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            AddDialogPagesEventArgs e = new AddDialogPagesEventArgs(args);
            FireAddingDialogPages(e);
            FireAddedDialogPages(e);
            return true;
        }

        public override object Clone()
        {
            return new HoleRepresentationProperties(this);
        }
    }
}
