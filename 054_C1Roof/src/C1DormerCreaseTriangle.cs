/*
 * A crease kind that only stores its parent section and keeps the base IsDormerWing answer false.
 * Its Dispose hands the flag straight to the base class.
 */
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace C1Roof
{
    public class C1DormerCreaseTriangle 
        : C1RoofCreaseBase
    {
        // Konstruktoren
        public C1DormerCreaseTriangle(C1RoofSection parentSection)
            : base()
        {
            // Sets only the back-reference; the crease is not added to the section's list.
            this.mParentSection = parentSection;
            return;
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
