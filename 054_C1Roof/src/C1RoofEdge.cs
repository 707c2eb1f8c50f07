/*
 * A 3D point used as a roof edge, built from coordinates and a tag passed straight to the base
 * Vector3. IsTyp is true when the TypeID of its Info equals the given number.
 */
using System;
using System.Reflection;
using System.Runtime.InteropServices;

namespace C1Roof
{
    [DefaultMember("Item")]
    public partial class C1RoofEdge
        : Brivelin.CyMath.Vector3
    {
        // Konstruktoren
        public C1RoofEdge(double x, double y, double z, object t)
            : base(x, y, z, t)
        {
            return;
        }

        //// Methoden
        [return:  MarshalAs(UnmanagedType.U1)]
        public bool IsTyp(int typ)
        {
            bool isTyp;
            isTyp = (this.Info.TypeID == typ);
            GC.KeepAlive(this);
            return isTyp;
        }
    }
}
