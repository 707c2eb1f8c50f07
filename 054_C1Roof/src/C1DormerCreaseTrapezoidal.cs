/*
 * A crease kind that adds no fields, stores its parent section on construction and overrides
 * IsDormerWing to return true. Its Dispose only hands the flag on to the base class.
 */
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace C1Roof
{
    public class C1DormerCreaseTrapezoidal 
        : C1RoofCreaseBase
    {
        // Konstruktoren
        public C1DormerCreaseTrapezoidal(C1RoofSection parentSection)
            : base()
        {
            // The section is not told about this crease, so AddCrease must still be called to list
            // it there.
            this.mParentSection = parentSection;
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
