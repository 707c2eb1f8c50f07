/*
 * A general crease whose overhang starts at 0.5 instead of the base default 0. For any crease that
 * is not a verge, this lowers EavesHeight below Height by tan(pitch) times 0.5.
 */
using Torvolio.CyMath.Geo2D;

using Torvolio.CyMath;

namespace C1Roof
{
    public class C1RoofCrease 
        : C1RoofCreaseBase
    {
        //// Konstruktoren
        public C1RoofCrease()
            : base()
        {
            this.m_dOverhang = 0.5;
            return;
        }

        //// Methoden
        private static void CopyValues(C1RoofCrease a, C1RoofCrease b)
        {
            // a is the target and b the source: the base values are copied first, then the
            // overhang.
            C1RoofCreaseBase.CopyValues(a, (C1RoofCreaseBase) b);
            a.m_dOverhang = b.m_dOverhang;
            return;
        }
    }
}
