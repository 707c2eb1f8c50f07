using System;
using System.Security.Permissions;
using System.Runtime.Serialization;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.Solids
{
    /// <summary>
    /// \addtogroup BatiCAM
    /// @{
    /// </summary> 

    #region Klasse SolidComplexProfile

    [Serializable]
    public class SolidComplexProfile : NcBaseSolid
    {
        
        /// <summary>
        /// Konstruktor
        /// </summary>
        public SolidComplexProfile(NcBaseNode parent)
            : base(parent)
        {
        }

        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="parent">Parent-Knoten im Baum</param>
        /// <param name="name">Name des Objekts</param>
        /// <param name="lenZ">Profilhöhe (Länge in Z-Richtung)</param>
        /// <param name="lenProfil">Profillänge (Länge in XZ-Richtung)</param>
        /// <param name="TieEnde">Tiefe am Ende</param>
        /// <param name="MinTie">Minimale Tiefe</param>
        /// <param name="MaxTie">Maximale Tiefe</param>
        /// <param name="TieAnf">Tiefe am Anfang</param>
        /// <param name="Wi">Winkel im Rücken des Zinkens</param>
        /// <param name="cntSeg">Segmentanzahl</param>
        public SolidComplexProfile(
                NcBaseNode parent, 
				string name, 
				string lenZ, 
				string lenProfil, 
				string TieEnde, 
				string MinTie, 
				string MaxTie, 
				string TieAnf, 
				string Wi, 
				string cntSeg)
            : base(parent)
        {
            // Name setzen
            Name = name;

            // Parameter hinzufuegen
            // Parameter(0) -> Profilhöhe (Länge in Z-Richtung)
            // Parameter(1) -> Profillänge (Länge in XZ-Richtung)
            // Parameter(2) -> Tiefe am Ende
            // Parameter(3) -> Minimale Tiefe
            // Parameter(4) -> Maximale Tiefe
            // Parameter(5) -> Tiefe am Anfang
            // Parameter(6) -> Neigungswinkel des Rückens
            // Parameter(7) -> Segmentanzahl

			// Parameter
			Parameter.SetCapacity(7);

			// The order of these Add calls fixes the indices CreateSolid reads, so LZ must stay at
			// index 0 and N at index 7.
			Parameter.Add(new NcPara("LZ", 0.0, lenZ));
			Parameter.Add(new NcPara("LP", 0.0, lenProfil));
            Parameter.Add(new NcPara("TE", 0.0, TieEnde));
			Parameter.Add(new NcPara("MinT", 0.0, MinTie));
			Parameter.Add(new NcPara("MaxT", 0.0, MaxTie));
			Parameter.Add(new NcPara("TA", 0.0, TieAnf));
			Parameter.Add(new NcPara("Wi", 0.0, Wi));
			Parameter.Add(new NcPara("N", 0.0, cntSeg));
		}  // SolidComplexProfile

        /// <summary>
        /// Kopiert die Parameter des angegebenen Objekts in dieses Objekt.
        /// </summary>
        /// <param name="parentObj"></param>
        /// <returns></returns>
        public override NcBaseObj Clone(object parentObj)
        {
            // neues Objekt
            SolidComplexProfile newNode = new SolidComplexProfile(parentObj as NcBaseNode);

            // Inhalt kopieren
            newNode.Copy(this);

            return newNode;
        }  // Clone

        /// <summary>
        /// Konstruktor zur Deserialisierung.
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        protected SolidComplexProfile(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }  // SolidComplexProfile

        /// <summary>
        /// Erzeugt einen Festkörper
        /// </summary>
        /// <param name="globMatrix">Matrix</param>
        /// <returns>true -> alles OK</returns>
        public override bool CreateSolid(Matrix34 globMatrix)
        {
            try
            {
                // Profilhöhe
                double LZ = Parameter[0].mVal.dVal / 2;
                double LP = Parameter[1].mVal.dVal;
                double TE = Parameter[2].mVal.dVal;
                double MinT = Parameter[3].mVal.dVal;
                double MaxT = Parameter[4].mVal.dVal;
                double TA = Parameter[5].mVal.dVal;
                double angleBack = Parameter[6].mVal.dVal;
                int N = (int)Parameter[7].mVal.dVal;

                // LZ is already half the profile height, so a height of zero or nearly zero makes
                // a flat sweep and the body is refused.
                if (Util.Abs(LZ) < 1e-08)
                    return false;

                if (Util.Abs(LP) < 1e-08)
                    return false;

                // Util.Abs is never negative, so this check and the ones for MinT and TA never
                // return false, and any value of TE, MinT or TA is accepted.
                if (Util.Abs(TE) < -1e-08)
                    return false;

                if (Util.Abs(MinT) < -1e-08)
                    return false;

                if (Util.Abs(MaxT) < 1e-08)
                    return false;

                if (Util.Abs(TA) < -1e-08)
                    return false;

                // A back angle above 180 is folded back by 180 degrees, so 200 is treated as 20.
                if (angleBack > 180)
                    angleBack -= 180;

                double a = Util.DegreesToRadians(angleBack);

                // Fewer than 4 segments are raised to 4, so the curve always has at least four
                // sampled points.
                if (N < 4) // mindestens 4 Segmente
                    N = 4;

                // Stuetzstellen X
                double x0 = LP / 4;
                double x1 = LP / 4 * 3;
                double x2 = LP;

                // c1-c3 Koeffizienten
                double c1 = 0;
                double c2 = 0;
                double c3 = 0;

                // Z
                double z = 0;

                // X0
                double s = LP / N; // Schritt

                // Differenz
                double Td = MaxT - TA;

                // Differenz im Anfang
                double TAd = MinT - TA;

                // Differenz vorne
                double TVd = TE - TA;

                // This holds the curve point of the second-to-last step and is later used for the
                // slope at the profile end.
                Vector2 wbPunkt = new Vector2();

                // Punkt fuer den Rueckenwinkel
                double o = LZ / Math.Tan(Math.PI - a);

                // Poly erzeugen
                Poly3 poly2 = new Poly3();

                // Schrägung des Rückens
                poly2.Points.Add(new Vector3(o, LZ, -LZ));
                poly2.Points.Add(new Vector3(0, 0, -LZ));

                // s starts at LP/N, so the first sample lies one step in from the start, and the
                // last sample is at s = LP.
                for (int i = 0; i < N; i++)
                {
                    // Each coefficient is the Lagrange factor (s - 0)(s - xj)(s - xk) / ((xi -
                    // 0)(xi - xj)(xi - xk)), so c1 is 1 at x0 and 0 at 0, x1 and x2.
                    c1 = (s - 0) * (s - x1) * (s - x2) / ((x0 - 0) * (x0 - x1) * (x0 - x2));
                    c2 = (s - 0) * (s - x0) * (s - x2) / ((x1 - 0) * (x1 - x0) * (x1 - x2));
                    c3 = (s - 0) * (s - x0) * (s - x1) / ((x2 - 0) * (x2 - x0) * (x2 - x1));

                    // The curve is zero at x = 0 and reaches Td at LP/4, TAd at 3LP/4 and TVd at
                    // LP.
                    z = Td * c1 + TAd * c2 + TVd * c3;

                    // Points are written at -s, so the profile runs in negative X while s grows.
                    poly2.Points.Add(new Vector3(-s, z, -LZ));

                    if (i == (N - 2))
                        wbPunkt = new Vector2(s, z);

                    s += LP / N;
                }

                // The slope of the last curve segment is taken from the second-to-last sample to
                // the end point (LP, TVd).
                double winkel = Math.Atan((TVd-wbPunkt.y)/(LP - wbPunkt.x));

                double tangent = ((Math.PI / 2) - winkel);

                // s is reused here as the X overshoot of the end edge across a height of LZ.
                s = LZ / Math.Tan(tangent);

                poly2.Points.Add(new Vector3(-LP - s, TVd - LZ, -LZ));

                poly2.Points.Add(new Vector3(LZ, TVd - LZ, -LZ));

                poly2.Points.Add(new Vector3(LZ, LZ, -LZ));

                // The polygon lies at z = -LZ and is swept by 2*LZ, so the body is centred on z =
                // 0.
                Vector3 dir1 = new Vector3(0, 0, 2.0 * LZ);

                Solid solid1 = new Solid();

                solid1.Sweep(poly2, dir1, base.MaterialID, base.MaterialID, base.MaterialID);

                // Festkoerper transformieren
                solid1.Transform(new Matrix4(globMatrix));

                // The body is transformed by globMatrix before it is stored, and the same matrix
                // goes into the SolidObj.
                mSolid = new SolidObj(globMatrix, this, solid1, null);

                return true;
            }
            catch
            {
                // Any exception while building is reported only as false, and mSolid is then left
                // as it was.
                return false;
            }
        }  // CreateSolid

    }  // class SolidComplexProfile

    #endregion

}
/// @}
