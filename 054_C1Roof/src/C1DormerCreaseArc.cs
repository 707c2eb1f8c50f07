/*
 * A crease kind that stores its parent section on construction and carries an eaves level, mPrick
 * and mMaxRungPrick, set to 0, 1 and 0.005 by default. It overrides IsDormerWing to return true,
 * where the base crease returns false.
 */
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace C1Roof
{
    public class C1DormerCreaseArc 
        : C1RoofCreaseBase
    {
        // Felddefinitionen
        public double mEavesLevel;
        public double mPrick;
        public double mMaxRungPrick;

        // Konstruktoren
        public C1DormerCreaseArc(C1RoofSection parentSection)
            : base()
        {
            // Only the back-reference is set here. The section's crease list is not touched, so
            // this crease appears there only after AddCrease.
            this.mParentSection = parentSection;
            this.mEavesLevel = 0.0;
            this.mPrick = 1.0;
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
