/*
 * A section kind that reports IsDormer true and remembers the section it belongs to, plus an index
 * that can be changed after construction. The base constructor turns the 3D line into the base
 * line and throws when the line is null. ParentSection here returns the stored section, where a
 * plain section returns null.
 */
using System.Runtime.InteropServices;

namespace C1Roof
{
    public class C1DormerSection 
        : C1RoofSection
    {
        // Felddefinitionen
        private C1RoofSection mParentSection;
        private int mDormerIndex;

        // Konstruktoren
        public C1DormerSection(Brivelin.CyMath.Geo3D.Line3 line, C1RoofSection parentSection, int dormerIndex)
            : base(line)
        {
            this.mDormerIndex = dormerIndex;
            this.mParentSection = parentSection;
            return;
        }

        //// Eigenschaften
        public override bool IsDormer
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return true;
            }
        }

        public override C1RoofSection ParentSection
        {
            get
            {
                return this.mParentSection;
            }
        }

        public int DormerIndex
        {
            get
            {
                return this.mDormerIndex;
            }

            set
            {
                this.mDormerIndex = value;
                return;
            }
        }
    }
}
