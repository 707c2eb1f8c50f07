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

    #region Klasse SolidParallelo

    [Serializable]
    public class SolidParallelo : NcBaseSolid
    {
        /// <summary>
        /// Konstruktor
        /// </summary>
        public SolidParallelo(NcBaseNode parent)
            : base(parent)
        {
        }  // SolidParallelo

        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="parent">Parent-Knoten im Baum</param>
        /// <param name="name">Name des Objekts</param>
        /// <param name="lenX">Plattenlänge (Länge in X-Richtung)</param>
        /// <param name="widthY">Plattenbreite (Länge in Y-Richtung)</param>
        /// <param name="heightZ">Plattenhöhe (Länge in Z-Richtung)</param>
        /// <param name="angle">Winkel</param>
        public SolidParallelo(NcBaseNode parent, string name, string lenX, string widthY, string heightZ, string angle)
            : base(parent)
        {
            // Name setzen
            Name = name;

            // Parameter hinzufuegen
            // Parameter(0) -> Plattenlänge (Länge in X-Richtung)
            // Parameter(1) -> Plattenbreite (Länge in Y-Richtung)
            // Parameter(2) -> Plattenhöhe (Länge in Z-Richtung)
            // Parameter(3) -> Winkel

			// Parameter
			Parameter.SetCapacity(4);

			// The order of these Add calls fixes the indices CreateSolid reads: LX, WY, HZ, AN.
			Parameter.Add(new NcPara("LX", 0.0, lenX));
			Parameter.Add(new NcPara("WY", 0.0, widthY));
			Parameter.Add(new NcPara("HZ", 0.0, heightZ));
			Parameter.Add(new NcPara("AN", 0.0, angle));
		}  // SolidParallelo

		/// <summary>
        /// Kopiert die Parameter des angegebenen Objekts in dieses Objekt.
        /// </summary>
        /// <param name="parentObj"></param>
        /// <returns></returns>
        public override NcBaseObj Clone(object parentObj)
        {
            // neues Objekt
            SolidParallelo newNode = new SolidParallelo(parentObj as NcBaseNode);

            // Inhalt kopieren
            newNode.Copy(this);

            return newNode;
        }  // Clone

		/// <summary>
		/// Konstruktor zur Deserialisierung.
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
        protected SolidParallelo(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }  // SolidParallelo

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
				double width = Parameter[0].mVal.dVal;
				double height = Parameter[1].mVal.dVal;
				double length = Parameter[2].mVal.dVal;
				double angle = Parameter[3].mVal.dVal;

				if( Util.Abs( width ) < 1e-08 )
					return false;

				if( Util.Abs( height ) < 1e-08 )
					return false;

				if( Util.Abs( length ) < 1e-08 )
					return false;

				if( Util.Abs( angle ) < 1e-08 )
					return false;

				// An angle above 180 is folded by 180 degrees, so 270 is treated as 90.
				if( angle > 180 )
					angle -= 180;

				double alpha = Util.DegreesToRadians( angle );

				double y = 0;

				// At 90 degrees the faces are perpendicular, so y stays 0 and x stays the height;
				// this also avoids dividing by tan and sin.
				if( Util.Abs( Util.Abs( angle ) - 90 ) > 1e-08 )
					y = ( length / Util.Tan( alpha ) ) * 0.5;
				
				// x is the height measured along Y, so the slanted cross-section keeps the given
				// thickness. At 30 degrees, a height of 10 gives x = 20.
				double x = height;

				if( Util.Abs( Util.Abs( angle ) - 90 ) > 1e-08 )
					x = height / Util.Sin( alpha );
				
				width = width / 2;
			
				// The section lies in the YZ plane at x = -width/2 and is swept by the full width
				// in +X, so the body is centred on x = 0.
				length = length / 2;

				// Polygon
				Poly3 poly1 = new Poly3();

				// 4 Ecken X,Y,Z
				poly1.Points.Add( new Vector3( -width, -y + x, -length ) );		// 1
				poly1.Points.Add( new Vector3( -width, y + x, length ) );		// 2
				poly1.Points.Add( new Vector3( -width, y, length ) );			// 5
				poly1.Points.Add( new Vector3( -width, -y, -length ) );			// 1

				// Richtung des Sweep
				Vector3 dir1 = new Vector3( 2 * width, 0, 0 );

				// Festkoerper erzeugen
				Solid solid = new Solid();
				
				solid.Sweep( poly1, dir1, MaterialID, MaterialID, MaterialID );

				// Festkoerper transformieren
				solid.Transform( new Matrix4( globMatrix ) );			

				mSolid = new SolidObj( globMatrix, this, solid, null );

				return true;
			}
			catch
			{
				return false;
			}
		}  // CreateSolid
    }  // class SolidParallelo

    #endregion
}
/// @}
