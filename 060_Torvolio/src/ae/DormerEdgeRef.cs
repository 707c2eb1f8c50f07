/*
 * Recovers the DormerEdgeRef attached to a 3D library node, which is stored two levels deep: the
 * node's Tag holds a RayXYZ axis, and that axis's Tag holds the edge pair.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyRoof;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath;
using Torvolio.CaltaRa.Elements.Roof.RoofStructures;
using Torvolio.PrilaZo;


//##Symbol ignore Torvolio.CyMath.Geo2D.Line2;
//##Symbol ignore Torvolio.CyMath.Geo3D.Line3;


namespace ae
{
	// connect a node of the 3d lib with thes plane infos (->DormerCutPlaneInfo)
	class DormerEdgeRef
	{
		public CyRoofEdge mEdgeOnBegin;
		public CyRoofEdge mEdgeOnEnd;
		
		public DormerEdgeRef( CyRoofEdge eBegin, CyRoofEdge eEnd )
		{
			this.mEdgeOnBegin = eBegin;
			this.mEdgeOnEnd = eEnd;
		}

		/// <summary>
		/// Returns null when either Tag is missing or of another type; exceptions are logged and
		/// also give null.
		/// </summary>
		public static DormerEdgeRef FromNode( Torvolio.CyNcStruct.NcNode n )
		{
			try
			{
				Torvolio.CyNcStruct.Lib3D.RayXYZ axis = n.Tag as Torvolio.CyNcStruct.Lib3D.RayXYZ;
				if( axis != null )
					return axis.Tag as DormerEdgeRef;
			}
			catch( Exception ex )
			{
                Logging.Log(n, ex);
			}

			return null;
		}

		/// <summary>
		/// Does the same lookup but also hands back the axis; it returns true only when an edge
		/// pair was found, and axis may be set even when it returns false.
		/// </summary>
		public static bool FromNode( Torvolio.CyNcStruct.NcNode n, out Torvolio.CyNcStruct.Lib3D.RayXYZ axis, out DormerEdgeRef edRef )
		{
			axis = null;
			edRef = null;
			
			try
			{
				axis = n.Tag as Torvolio.CyNcStruct.Lib3D.RayXYZ;
				if( axis != null )
					edRef = axis.Tag as DormerEdgeRef;

				return edRef != null;
			}
			catch( Exception ex )
			{
                Logging.Log(n, ex);
				return false;
			}
		} // FromNode
	}
}
