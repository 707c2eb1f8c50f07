/*
 * A crease kind with no state of its own: the constructor only stores the parent section. Because
 * IsDormerWing is not overridden, it inherits the base answer false, unlike the arc, eyebrow and
 * trapezoidal kinds.
 */
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace C1Roof
{
    public class C1DormerCreaseShed 
        : C1RoofCreaseBase
    {
        // Konstruktoren
        public C1DormerCreaseShed(C1RoofSection parentSection)
            : base()
        {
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
