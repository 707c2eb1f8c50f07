/*
 * A crease kind that stores its parent section and holds a form type, a local direction, an eaves
 * level and mMaxRungPrick. All of these start at zero except mMaxRungPrick, which starts at 0.005.
 * Like the arc kind, it answers true for IsDormerWing.
 */
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace C1Roof
{
    public class C1DormerCreaseEyebrow 
        : C1RoofCreaseBase
    {
        // Felddefinitionen
        public int mFormTyp;
        public double mLocalDirection;
        public double mEavesLevel;
        public double mMaxRungPrick;

        // Konstruktoren
        public C1DormerCreaseEyebrow(C1RoofSection parentSection)
            : base()
        {
            this.mParentSection = parentSection;
            this.mFormTyp = 0;
            this.mLocalDirection = 0.0;
            this.mEavesLevel = 0.0;
            this.mMaxRungPrick = 0.005;
            return;
        }

        //// Eigenschaften
        public override bool IsDormerWing
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return true;
            }
        }

        //// IDispose-Deklarationen
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            // Both branches pass the flag on unchanged, so the base class alone decides what
            // disposing releases.
            if (disposing)
            {
                base.Dispose(true);
            }
            else
            {
                base.Dispose(false);
            }
            return;
        }
    }
}
