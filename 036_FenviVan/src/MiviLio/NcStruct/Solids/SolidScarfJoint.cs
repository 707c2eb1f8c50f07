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

    #region Klasse SolidScarfJoint

    [Serializable]
    public class SolidScarfJoint : NcBaseSolid
    {
        /// <summary>
        /// Konstruktor
        /// </summary>
        public SolidScarfJoint(NcBaseNode parent)
            : base(parent)
        {
        }  // SolidScarfJoint

        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="parent">Parent-Knoten im Baum</param>
        /// <param name="name">Name des Objekts</param>
        /// <param name="lenX">Plattenlänge (Länge in X-Richtung)</param>
        /// <param name="widthY">Plattenbreite (Länge in Y-Richtung)</param>
        /// <param name="heightZ">Plattenhöhe (Länge in Z-Richtung)</param>
        /// <param name="depth">Tiefe</param>
        public SolidScarfJoint(NcBaseNode parent, string name, string lenX, string widthY, string heightZ, string depth)
            : base(parent)
        {
            // Name setzen
            Name = name;

            // Parameter hinzufuegen
            // Parameter(0) -> Plattenlänge (Länge in X-Richtung)
            // Parameter(1) -> Plattenbreite (Länge in Y-Richtung)
            // Parameter(2) -> Plattenhöhe (Länge in Z-Richtung)
            // Parameter(3) -> Tiefe

			// Parameter
			Parameter.SetCapacity(4);

			// The order of these Add calls fixes the indices CreateSolid reads: LX, WY, HZ, TIE.
			Parameter.Add(new NcPara("LX", 0.0, lenX));
			Parameter.Add(new NcPara("WY", 0.0, widthY));
			Parameter.Add(new NcPara("HZ", 0.0, heightZ));
			Parameter.Add(new NcPara("TIE", 0.0, depth));
        }  // SolidScarfJoint

        /// <summary>
        /// Konstruktor zur Deserialisierung.
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        protected SolidScarfJoint(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }  // SolidScarfJoint

        /// <summary>
        /// Kopiert die Parameter des angegebenen Objekts in dieses Objekt.
        /// </summary>
        /// <param name="parentObj"></param>
        /// <returns></returns>
        public override NcBaseObj Clone(object parentObj)
        {
            // neues Objekt
            SolidScarfJoint newNode = new SolidScarfJoint(parentObj as NcBaseNode);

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
                double width = Parameter[0].mVal.dVal;
                double height = Parameter[1].mVal.dVal;
                double length = Parameter[2].mVal.dVal;
                double tiefe = Parameter[3].mVal.dVal;

                if (Util.Abs(width) < 1e-08)
                    return false;

                if (Util.Abs(height) < 1e-08)
                    return false;

                if (Util.Abs(length) < 1e-08)
                    return false;

                if (Util.Abs(tiefe) < 1e-08)
                    return false;

                // Multiplikator
                double mul = 1;

                // angepasste Groessen
                width = (width / 2) * mul;
                height = height * mul;
                length = length * mul;

                double y = 0;

                // If length equals tiefe and height is zero, the direction for Atan2 is undefined,
                // so the body is refused.
                if (Math.Abs(length - tiefe) < 1e-08 && Math.Abs(height) < 1e-05)
                    return false;

                // angle is the slope of the scarf face, with the height over the length left after
                // the depth.
                double angle = Math.Atan2(height, (length - tiefe));

                if (Math.Abs(Math.Abs(angle) - Math.PI / 2) > 1e-05)
                {
                    // y and z are half of tiefe projected onto the face normal; the two middle
                    // points sit this far either side of the centre.
                    y = 0.5 * tiefe * Math.Cos(angle) * Math.Sin(angle);
                }

                double z = 0;

                if (Math.Abs(Math.Abs(angle) - Math.PI / 2) > 1e-05)
                {
                    z = 0.5 * tiefe * Math.Sin(angle) * Math.Sin(angle);
                }

                // Polygon
                // Zinkenbreite

                double newHeight = width;

                Poly3 poly1 = new Poly3();

                // Fußpunkte Zinkenform
                poly1.Points.Add(new Vector3(-width, height, -newHeight));
                poly1.Points.Add(new Vector3(-width, height, tiefe));
                poly1.Points.Add(new Vector3(-width, 0.5 * height + y, 0.5 * length + z));
                poly1.Points.Add(new Vector3(-width, 0.5 * height - y, 0.5 * length - z));
                poly1.Points.Add(new Vector3(-width, 0, length - tiefe));

                poly1.Points.Add(new Vector3(-width, 0, newHeight));
                poly1.Points.Add(new Vector3(-width, -newHeight, newHeight));
                poly1.Points.Add(new Vector3(-width, -newHeight, -newHeight));

                // Richtung des Sweep
                Vector3 dir1 = new Vector3(2 * width, 0, 0);

                // Festkoerper erzeugen
                Solid solid = new Solid();

                // The sweep runs in +X by the full width, so the body spans -width/2 to +width/2.
                solid.Sweep(poly1, dir1, MaterialID, MaterialID, MaterialID);

                // Festkoerper transformieren
                solid.Transform(new Matrix4(globMatrix));

                mSolid = new SolidObj(globMatrix, this, solid, null);

                return true;
            }
            catch
            {
                return false;
            }
        }  // CreateSolid
    }  // class SolidScarfJoint

    #endregion
}
/// @}
