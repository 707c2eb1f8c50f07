using System;
using System.Drawing;

namespace Brivelin.PlugIns.PsiTherm.Elements.Boundarys
{
    /// <summary>
    /// One boundary condition of the DIN 4108 supplement 2 table: its kind, names, the
    /// temperature and surface resistance for the psi value and for the f value, and its colour.
    /// </summary>
    [Serializable]
    public class Boundary4108Entry
    {
        public BoundaryType type = BoundaryType.inside;
        public string name = string.Empty;
        public string name2 = string.Empty;
        public double psiTemp = 0.0;
        public double psiRs = 0.0;
        public double fTemp = 0.0;
        public double fRs = 0.0;
        public Color color = Color.Black;

        /// <summary>
        /// copy all values of another entry
        /// </summary>
        public void CopyValuesFrom(Boundary4108Entry source)
        {
            type = source.type;
            name = source.name;
            name2 = source.name2;
            psiTemp = source.psiTemp;
            psiRs = source.psiRs;
            fTemp = source.fTemp;
            fRs = source.fRs;
            color = source.color;
        }
    }
}
