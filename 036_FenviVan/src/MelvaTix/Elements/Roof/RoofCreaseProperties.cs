/*
 * Wraps one crease data object as serializable dialog properties. Copies deep-clone the crease,
 * and serialization stores it under the key "data", which the serialization constructor reads
 * back. Data returns the held instance itself, so changes made through it change these properties
 * directly.
 */
using System;
using System.Runtime.Serialization;
using FenviVan.MelvaTix.IxreTia;
using Torvolio.CyGUI.Base;

namespace FenviVan.MelvaTix.Elements.Roof
{
    [Serializable]
    public class RoofCreaseProperties : AECRoofPartialProperties
    {
        private Crease crease;

        public RoofCreaseProperties(Type baseObjectType, FenviVan.MelvaTix.IxreTia.Crease data, int subType) : base(baseObjectType, subType, false)
        {
            this.crease = data;
        }

        public RoofCreaseProperties(RoofCreaseProperties source) : base(source)
        {
            Copy(this, source);
        }

        protected RoofCreaseProperties(SerializationInfo info, StreamingContext cntxt) : base(info, cntxt)
        {
            crease = (Crease)info.GetValue("data", typeof(Crease));
        }

        private static void Copy(RoofCreaseProperties dst, RoofCreaseProperties src)
        {
            // Copying onto an equal object is skipped, and in every other case the crease is
            // deep-cloned rather than shared.
            if (dst.Equals(src))
            {
                return;
            }
            dst.crease = src.crease.Clone() as Crease;
        }

        public override object Clone()
        {
            return new RoofCreaseProperties(this);
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("data", crease);
        }

        public Crease Data
        {
            get
            {
                return crease;
            }
        }
    }
}
