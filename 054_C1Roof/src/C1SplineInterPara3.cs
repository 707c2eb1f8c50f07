/*
 * Offers two shortcuts over the five-argument Create, which produces a Vector2List from cntPoints
 * and the given points. One shortcut passes flag 1 with the left and right vectors; the other
 * passes flag 0 with both vectors null. Dispose does no work beyond suppressing finalization.
 */
using System;
using System.Runtime.InteropServices;

using Torvolio.CyMath;

using Torvolio.CyMath.Collections;

namespace C1Roof
{
    public partial class C1SplineInterPara3
        : IDisposable
    {
        //// Konstruktoren
        public C1SplineInterPara3()
        {
            return;
        }

        //// Methoden
        public static Vector2List Create(Vector2 left, Vector2 right, int cntPoints, Vector2List Points)
        {
            return C1SplineInterPara3.Create(1, left, right, cntPoints, Points);
        }

        public static Vector2List Create(int cntPoints, Vector2List Points)
        {
            return C1SplineInterPara3.Create(0, (Vector2) null, (Vector2) null, cntPoints, Points);
        }

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            return;
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
            return;
        }
    }
}
