using System;
using System.Runtime.Serialization;
using System.Security.Permissions;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;

namespace FenviVan.MiviLio.NcStruct.Solids
{
    /// <summary>
    /// \addtogroup BatiTorvolio
    /// @{
    /// </summary>

    #region Klasse SolidLine

    [Serializable]
    public class SolidLine : NcBaseSolid
    {
        /// <summary>
        /// Konstruktor
        /// </summary>
        public SolidLine(NcBaseNode parent)
            : base(parent)
        {
        }  // SolidLine

        /// <summary>
        /// Konstruktor
        /// </summary>
        public SolidLine(NcBaseNode parent, string name, string lenX)
            : base(parent)
        {
            // Name setzen
            Name = name;

            // Parameter hinzufuegen
            // Parameter(0) -> Laenge in X-Richtung

			// Parameter
			Parameter.SetCapacity(1);

			// The only parameter is the total length; GetLine uses half of it in each direction
			// along local Z.
			Parameter.Add(new NcPara("LX", 0.0, lenX));
		}  // SolidLine

		/// <summary>
		/// Konstruktor zur Deserialisierung.
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
        protected SolidLine(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }  // SolidLine

		/// <summary>
        /// Kopiert die Parameter des angegebenen Objekts in dieses Objekt.
        /// </summary>
        /// <param name="parentObj"></param>
        /// <returns></returns>
        public override NcBaseObj Clone(object parentObj)
        {
            // neues Objekt
            SolidLine newNode = new SolidLine(parentObj as NcBaseNode);

            // Inhalt kopieren
            newNode.Copy(this);

            return newNode;
        }  // Clone

        /// <summary>
        /// Ermittelt die Linie eines Objekts
        /// </summary>
        /// <returns></returns>
        public Line3 GetLine()
        {
			try
			{
				int level;

				// GetLine works out its own global matrix and does not use the one passed to
				// CreateSolid.
				Matrix34 matrix = ComputeGlobalMatrix( out level );

				// Laenge
				double lenZ = Parameter[0].mVal.dVal / 2;

				// negative LenZ
				Vector3 dir1 = new Vector3( 0, 0, -lenZ );

				// obere LenZ
				Vector3 dir2 = new Vector3( 0, 0, lenZ );

				// The line is the local Z segment from -L/2 to +L/2, placed in global coordinates;
				// any exception returns null instead.
				return new Line3( matrix.MultPoint( dir1 ), matrix.MultPoint( dir2 ) );
			
			}
			catch
			{
				return null;
			}
		}  // GetLine

        /// <summary>
        /// Erzeugt einen Festkörper
        /// </summary>
        /// <param name="globMatrix">Matrix</param>
        /// <returns>true -> alles OK</returns>
		public override bool CreateSolid(Matrix34 globMatrix)
		{
			// CreateSolid never builds a body for this class and always returns false.
			try
			{
				// Tulpe ist noch nicht fertig implementiert.
				return false;
			}
			catch
			{
				return false;
			}
		}  // CreateSolid

    }  // class SolidLine

    #endregion
}
/// @}
