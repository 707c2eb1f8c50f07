using System;
using System.Security.Permissions;
using System.Runtime.Serialization;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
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

    #region Klasse SolidDovetail

    [Serializable]
    public class SolidDovetail : NcBaseSolid
    {
        /// <summary>
        /// Konstruktor
        /// </summary>
        public SolidDovetail(NcBaseNode parent)
            : base(parent)
        {
        }  // SolidDovetail

        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="parent">Parent-Knoten im Baum</param>
        /// <param name="name">Name des Objekts</param>
        /// <param name="lenX">Schwalbenschwanzbreite (Länge in X-Richtung)</param>
        /// <param name="radius1">Kleiner Rundungsradius</param>
        /// <param name="radius2">Großer Rundungsradius</param>
        /// <param name="cone">Neigung</param>
        /// <param name="depth">Tiefe</param>
        /// <param name="cntSegs">Segmentanzahl</param>
        public SolidDovetail(NcBaseNode parent, string name, string lenX, string radius1, string radius2, string cone, string depth, string cntSegs, string addLen)
            : base(parent)
        {
            // Name setzen
            Name = name;

            // Parameter hinzufuegen
            // Parameter(0) -> Schwalbenschwanzbreite (Länge in X-Richtung)
            // Parameter(1) -> Kleiner Rundungsradius
            // Parameter(2) -> Großer Rundungsradius
            // Parameter(3) -> Neigung
            // Parameter(4) -> Tiefe
            // Parameter(5) -> Segmentanzahl
            // Parameter(6) -> Schwanzverlängerung

			Parameter.SetCapacity(7);

			// The order of these Add calls fixes the indices CreateSolid reads, so LX must stay at
			// index 0 and AL at index 6.
			Parameter.Add(new NcPara("LX", 0.0, lenX));
			Parameter.Add(new NcPara("R1", 0.0, radius1));
			Parameter.Add(new NcPara("R2", 0.0, radius2));
            Parameter.Add(new NcPara("KO", 0.0, cone));
			Parameter.Add(new NcPara("T", 0.0, depth));
			Parameter.Add(new NcPara("N", 0.0, cntSegs));
            Parameter.Add(new NcPara("AL", 0.0, addLen));
		}  // SolidDovetail

		/// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="parent">Parent-Knoten im Baum</param>
        /// <param name="name">Name des Objekts</param>
        /// <param name="lenX">Schwalbenschwanzbreite (Länge in X-Richtung)</param>
        /// <param name="radius1">Kleiner Rundungsradius</param>
        /// <param name="radius2">Großer Rundungsradius</param>
        /// <param name="cone">Neigung</param>
        /// <param name="depth">Tiefe</param>
        /// <param name="cntSegs">Segmentanzahl</param>
        /// <param name="addLen">Schwanzverlängerung</param>
        /// <param name="addWidth">Schwanzverbreiterung</param>
        public SolidDovetail(NcBaseNode parent, string name, string lenX, string radius1, string radius2, string cone, string depth, string cntSegs, string addLen, string addWidth)
            : base(parent)
        {
            // Name setzen
            Name = name;

            // Parameter hinzufuegen
            // Parameter(0) -> Schwalbenschwanzbreite (Länge in X-Richtung)
            // Parameter(1) -> Kleiner Rundungsradius
            // Parameter(2) -> Großer Rundungsradius
            // Parameter(3) -> Neigung
            // Parameter(4) -> Tiefe
            // Parameter(5) -> Segmentanzahl
            // Parameter(6) -> Schwanzverlängerung
            // Parameter(7) -> Schwanzverbreiterung

			Parameter.SetCapacity(8);

			// This overload alone adds a parameter at index 7; CreateSolid reads it only when
			// Count > 7, and otherwise uses an extra width of 0.
			Parameter.Add(new NcPara("LX", 0.0, lenX));
			Parameter.Add(new NcPara("R1", 0.0, radius1));
			Parameter.Add(new NcPara("R2", 0.0, radius2));
            Parameter.Add(new NcPara("KO", 0.0, cone));
			Parameter.Add(new NcPara("T", 0.0, depth));
			Parameter.Add(new NcPara("N", 0.0, cntSegs));
            Parameter.Add(new NcPara("AL", 0.0, addLen));
            Parameter.Add(new NcPara("AW", 0.0, addWidth));
        }  // SolidDovetail

        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="parent">Parent-Knoten im Baum</param>
        /// <param name="name">Name des Objekts</param>
        /// <param name="lenX">Schwalbenschwanzbreite (Länge in X-Richtung)</param>
        /// <param name="radius1">Kleiner Rundungsradius</param>
        /// <param name="radius2">Großer Rundungsradius</param>
        /// <param name="cone">Neigung</param>
        /// <param name="depth">Tiefe</param>
        /// <param name="cntSegs">Segmentanzahl</param>
        public SolidDovetail(NcBaseNode parent, string name, string lenX, string radius1, string radius2, string cone, string depth, string cntSegs)
            : base(parent)
        {
            // Name setzen
            Name = name;

            // Parameter hinzufuegen
            // Parameter(0) -> Schwalbenschwanzbreite (Länge in X-Richtung)
            // Parameter(1) -> Kleiner Rundungsradius
            // Parameter(2) -> Großer Rundungsradius
            // Parameter(3) -> Neigung
            // Parameter(4) -> Tiefe
            // Parameter(5) -> Segmentanzahl
            // Parameter(6) -> Schwanzverlängerung

			Parameter.SetCapacity(7);

			Parameter.Add(new NcPara("LX", 0.0, lenX));
			Parameter.Add(new NcPara("R1", 0.0, radius1));
			Parameter.Add(new NcPara("R2", 0.0, radius2));
            Parameter.Add(new NcPara("KO", 0.0, cone));
			Parameter.Add(new NcPara("T", 0.0, depth));
			Parameter.Add(new NcPara("N", 0.0, cntSegs));
            // Without an addLen argument, the extension is stored as "0", so CreateSolid adds no
            // extension.
            Parameter.Add(new NcPara("AL", 0.0, "0"));
		}  // SolidDovetail

		/// <summary>
		/// Konstruktor zur Deserialisierung.
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
        protected SolidDovetail(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }  // SolidDovetail

		/// <summary>
        /// Kopiert die Parameter des angegebenen Objekts in dieses Objekt.
        /// </summary>
        /// <param name="parentObj"></param>
        /// <returns></returns>
        public override NcBaseObj Clone(object parentObj)
        {
            // neues Objekt
            SolidDovetail newNode = new SolidDovetail(parentObj as NcBaseNode);

            // Inhalt kopieren
            newNode.Copy(this);

            return newNode;
        }  // Clone

        /// <summary>
        /// Erzeugt einen Festkörper
        /// </summary>
        /// <param name="globMatrix">Matrix</param>
        /// <returns>true -> alles OK</returns>
		public override bool CreateSolid(Matrix34 globMatrix)
		{
			try
			{
				// Parameter holen
				double lenX = Parameter[0].mVal.dVal;
                double radius1 = Parameter[1].mVal.dVal;
                double radius2 = Parameter[2].mVal.dVal;
                double cone = Parameter[3].mVal.dVal;
                double depth = Parameter[4].mVal.dVal;
                double cntSegs = Parameter[5].mVal.dVal;
                double addLen = Parameter[6].mVal.dVal; // abstand zwischen keil und kerbe
                double addWidth = 0;

                // Objects made by the seven-parameter constructors have no index 7, and reading it
                // would throw.
                if (Parameter.Count > 7)
                {
                    addWidth = Parameter[7].mVal.dVal;
                }

				if( Util.Abs( lenX ) < 1e-08 )
					return false;

				if( Util.Abs( radius1 ) < 1e-08 )
					return false;

				if( Util.Abs( radius2 ) < 1e-08 )
					return false;

                if (Util.Abs(depth) < 1e-08)
                    return false;

				if( cone < -1e-05 )
					return false;

                // A cone between 0 and 1e-05 degrees is snapped to 0, so tan and sin in
                // GetKonturPoints get exactly 0.
                if (cone < 1e-05)
                    cone = 0;

                if (Math.Abs(depth) < 1e-05)
					return false;

                cone = Util.DegreesToRadians(cone);

                int cntSeg = (int)cntSegs;

                // The segment count is capped at 100, which limits the size of the point arrays.
                if (cntSeg > 100)
                    cntSeg = 100;

				// Werte die gebraucht werden um die Schablone einzubauen

				double obereB = lenX - ( radius1 - radius2 );

				// Anzahl Konturpunkte
				int CntPunkte = cntSeg;

				// With 1 or 2 segments, GetKonturPoints draws a straight taper instead of an arc,
				// and the top contour uses the full lenX.
				if( CntPunkte < 3 )
				{
                    CntPunkte = 1;
					obereB = lenX;
				}

				// Punktelist
				Vector2[] GPkt = new Vector2[ CntPunkte + 3 ];

				bool ok = GetKonturPoints( cone, lenX, radius1, CntPunkte, GPkt );

				if( !ok )
					return false;

				int CntPkt = CntPunkte + 3;

				// haelfte in z-richtung
                double dZ = 0.5 * lenX;
                double thick2 = 0.5 * depth;

                // Brett
				Poly3List Board = new Poly3List();

				Poly3 poly1 = new Poly3();

				// The bottom face is added in reverse order and the top face in forward order, so
				// both faces point outward for Construct.
				for( int i = (( CntPkt ) - 1); i >= 0; i-- )
				{
					poly1.Points.Add( new Vector3( GPkt[i].x, GPkt[i].y, (-thick2)));							
				}
				
				Board.Add( poly1 );

				// obere
				Vector2[] Gpt = new Vector2[ CntPunkte + 3 ];

                ok = GetKonturPoints(cone, obereB, radius2, CntPunkte, Gpt);

				if( !ok )
					return false;

				poly1 = new Poly3();

				for( int i = 0; i < ( CntPkt ); i++ )
				{
					poly1.Points.Add( new Vector3( Gpt[i].x, Gpt[i].y, thick2));							
				}

				Board.Add( poly1 );

				long Cntcontour = CntPunkte + 3;

                // Each side face joins point i to point i+1 on the bottom and on the top, and the
                // last face wraps back to point 0.
                for (int i = 0; i < Cntcontour; i++)
                {
                    poly1 = new Poly3();

                    int nex = i + 1;

                    if (nex >= Cntcontour)
                        nex = 0;

                    poly1.Points.Add(new Vector3(GPkt[i].x, GPkt[i].y, (-0.5 * depth)));		//Bottom	
                    poly1.Points.Add(new Vector3(GPkt[nex].x, GPkt[nex].y, (-0.5 * depth)));
                    poly1.Points.Add(new Vector3(Gpt[nex].x, Gpt[nex].y, (0.5 * depth)));
                    poly1.Points.Add(new Vector3(Gpt[i].x, Gpt[i].y, (0.5 * depth)));	//Ende

                    Board.Add(poly1);
                }

                // Festkoerper erzeugen
                Solid solid = new Solid();

                solid.Construct(Board, mMatID);

                // verlängert den Schwanz?
                if (Math.Abs(addLen) > 1e-05)
                {
                    double gg;

                    // A positive addLen sizes the extension to the wider of the two start widths,
                    // and a negative one to the narrower; in both cases the extension grows in -X
                    // by |addLen|.
                    if (addLen > 0)
                        gg = Util.Max(Util.Abs(GPkt[0].y), Util.Abs(Gpt[0].y));
                    else
                        gg = Util.Min(Util.Abs(GPkt[0].y), Util.Abs(Gpt[0].y));

                    addLen = Util.Abs(addLen);

                    // addWidth widens the extension on each side, so the total width grows by
                    // 2*addWidth.
                    gg += addWidth;

                    Poly3 p1 = new Poly3();

                    p1.Points.Add(new Vector3(0, -gg, -thick2));
                    p1.Points.Add(new Vector3(0, gg, -thick2));
                    p1.Points.Add(new Vector3(-addLen, gg, -thick2));
                    p1.Points.Add(new Vector3(-addLen, -gg, -thick2));

                    Vector3 v1 = new Vector3(0, 0, (2 * thick2));

                    Solid v2 = new Solid();

                    v2.Sweep(p1, v1, mMatID, mMatID, mMatID);

                    solid.Union(v2);
                }

                // rueckwaerts um die 1/2 lenX verschieben
                Matrix34 trans = Matrix34.Translation(-dZ, 0, 0);

                // The half-width shift is applied before globMatrix, so it acts in local
                // coordinates, and the contour runs from -lenX/2 to +lenX/2.
                trans = trans * globMatrix;
				
                solid.Transform(new Matrix4(trans));			

				// The stored matrix is globMatrix without the shift, even though the body includes
				// it.
				mSolid = new SolidObj( globMatrix, this, solid, null );

				return true;
			}
			catch
			{
				return false;
			}
		}  // CreateSolid

        /// \brief Berechnet die Konturpunkte der Darstellung eines Schwanzes in der Ebene
        ///   Die Darstellung ist horizontal und entlang der x-Achse
        /// 
		/// \param [in]		dAlpha		Winkel des Schwanzes in Bogenmass
		/// \param [in]		dLen		Laenge der Darstellung in mm in x-Richtung
		/// \param [in]		dRad		Radius des Kreissegments in mm in Y-Richtung
		/// \param [in]		lCntSeg		Anzahl der Segmente des Kreissegments
		/// \param [out]	pP			Array der Konturpunkten
		/// \return			true: Berechnung fehlerfrei, false: Zugriff ausserhalb der Arraygrenze
		/// 
		/// <pre>
		/// Beispiel: Parameter der Konturpunkten
		/// 
		///       w3               r2
		///    w2      w6      r1   w8
		///       w7           r3   w9
		///    w1               r4
		///
		/// \endpre
		///
        public static bool GetKonturPoints(double dAlpha, double dLen, double dRad, long lCntSeg, Vector2[] pP)
        {
            // Winkel Cosinus . direkte Strecke oben
            double direktOben = dRad * Math.Sin(dAlpha);

            // Winkel Cosinus . direkte Strecke unten
            double direktUnten = dRad - direktOben;

            // Winkel Sinus . direkte Strecke normal zummer Verbindungslinie Mittelpunkt-Wendepunkt
            double Pkt3y = dRad * Math.Cos(dAlpha);
 
            // Berechnung der Segmente
            double h = dLen - direktUnten;

            // The arc does not fit if dLen does not exceed dRad - dRad*sin(dAlpha), and the method
            // then returns false.
            if( h < 1e-05 )
                return false;	

			// Wert fuer den Sprung nach aussen
			double Sprung = h * Math.Tan(dAlpha);

			// Hilfsvariablen f. Kreissegment
			double d_o = 0;
			double e_w = 0;

			// Kreissegmentmittelpunkt
			Vector2 Kmitt = new Vector2();

			// ohne Segmente
			if( lCntSeg < 3 )
			{
				// In the straight case, the arc is replaced by the chord from the start point to
				// the point at angle -PI/2 + dAlpha. That chord is then cut at x = dLen and
				// mirrored in Y.
				double CounDown = ( 3.1415926535897932 - ( 2*dAlpha ) ) / 1;
				double Wwinkel = ( -1.5707963267948966 + dAlpha );

				Kmitt = new Vector2( (dLen - dRad), 0 );
										
				pP[ 0 ] = new Vector2( 0, (-Pkt3y - Sprung) );
				pP[ 1 ] = new Vector2( Kmitt.x + ( dRad * Math.Cos( Wwinkel ) ), Kmitt.y + ( dRad * Math.Sin( Wwinkel )) );
				pP[ 3 ] = new Vector2( 0, (Pkt3y + Sprung) );

                // These two points define a vertical line at x = dLen; only the direction matters
                // for the intersection.
                Vector2 p1 = new Vector2( dLen, -0.1 );
				Vector2 p2 = new Vector2( dLen, 0.1 );

				Line2 l1 = new Line2( pP[0], pP[1] );
				Line2 l2 = new Line2( p1, p2 );

				IntersectionResult iResultu = l1.Intersection( l2 );

				if( !iResultu.IsIntersecting )
					return false;
				else
				{
					pP[ 1 ] = new Vector2( iResultu.Intersection2.x, iResultu.Intersection2.y );
					
					pP[ 2 ] = new Vector2( iResultu.Intersection2.x, -iResultu.Intersection2.y );
				}
			    
				return true;
			}

			// Konturpunkte					
			// Anfang X0,Y0
			pP[ 0 ] = new Vector2( 0, -Pkt3y - Sprung );

			// N节hte
			Kmitt = new Vector2( dLen - dRad, 0 );  

			// cos%
			e_w = ( 3.1415926535897932 - ( 2*dAlpha ) ) / lCntSeg;

			// internWinkel
			d_o = ( -1.5707963267948966 + dAlpha );  

			// P = RechPoint
			long i = 0;

			// The loop runs lCntSeg + 1 times and covers the angle PI - 2*dAlpha; for dAlpha = 0
			// this is a half circle from -90 to +90 degrees.
			for( i = 0; i <= lCntSeg; i++ )
			{ 
				// pP must hold at least lCntSeg + 3 points, or an IndexOutOfRange is thrown and
				// caught by the caller.
				pP[ 1 + i ] = new Vector2( Kmitt.x + ( dRad * Math.Cos( d_o ) ), Kmitt.y + ( dRad * Math.Sin( d_o )) );
				
				d_o = d_o + e_w;				
			}

			// Abschluss
			pP[ 1 + i ] = new Vector2( 0, Pkt3y + Sprung );

			return true;
		}  // GetKonturPoints
    }  // class SolidDovetail

    #endregion
}
/// @}
