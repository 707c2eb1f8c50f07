/*
 * Derives a rafter axis along a roof edge and the cut planes of the two surfaces that meet at that
 * edge.
 */
using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyCore;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;

namespace ae
{
	class DormerRafterAxisBlock
	{
		public Vector2 mSize;
		public DormerRafterAxisBlock( Vector2 size )
		{
			this.mSize = size;
		}

		/// <summary>
		/// The axis is made to point upward; when the edge runs downward the axis is turned and the
		/// surface roles swap, so which surface feeds plane1 depends on the edge direction. Both
		/// planes start at the axis origin with the surface normals. The method returns true even
		/// when no piercing points are found; exceptions are logged and return false, and plane1
		/// and plane2 may then be null.
		/// </summary>
		public bool ComputeCutPlanes( CyRoofEdge edge, ref RayXYZ axis, ref PlanePN plane1, ref PlanePN plane2 )
		{
			try
			{
				plane1 = null;
				plane2 = null;

				CyRoofEdgeInfo info = edge.Info;
				axis = new RayXYZ( true, edge, edge.P2, edge );
				
				if( axis.Dir.z < 0 )
				{
					axis = RayXYZ.Turn180( axis );
					plane2 = new PlanePN( axis.Org, ((Poly3)info.ParentSurface ).GetPolygonPlane().Normal, null );
					plane1 = new PlanePN( axis.Org, ((Poly3)info.NeighbourSurface).GetPolygonPlane().Normal, null );
				}
				else
				{
					plane1 = new PlanePN( axis.Org, ((Poly3)info.ParentSurface ).GetPolygonPlane().Normal, null );
					plane2 = new PlanePN( axis.Org, ((Poly3)info.NeighbourSurface).GetPolygonPlane().Normal, null );
				}
				
				Vector3 middle = axis.Org + axis.Dir * 0.5;
				// This is a horizontal unit vector perpendicular to the axis, scaled to 0.01;
				// doubled below, it puts the test points 0.02 to either side of the point halfway
				// along Dir.
				Vector3 normal = Vector3.Normalize( new Vector3( -axis.Dir.y, axis.Dir.x, 0 ) ) * 0.01;
				Vector3 normal2 = normal * -1;
				Vector3 q1 = middle + normal * 2;
				Vector3 q2 = middle + normal2 * 2;
				
				Vector3 r1 = Vector3.PiercingVertialWidthPlane( q1, plane1.Point, plane1.Normal );
				Vector3 r2 = Vector3.PiercingVertialWidthPlane( q2, plane2.Point, plane2.Normal );
				if ( r1 != null && r2 != null )
				{
					// If the offset points miss the surfaces, the second attempt uses the offsets
					// on the opposite side of the edge.
					if( ((Poly3) info.ParentSurface ).IsPointInside( r1 ) && ((Poly3) info.NeighbourSurface) .IsPointInside( r2 ) )
					{
						plane1.Point = r1;
						plane2.Point = r2;
					}
					else
					{
						q1 = middle + normal2 * 2;
						q2 = middle + normal * 2;
						plane1.Point = Vector3.PiercingVertialWidthPlane( q1, plane1.Point, plane1.Normal );
						plane2.Point = Vector3.PiercingVertialWidthPlane( q2, plane2.Point, plane2.Normal );
					}
				}
				
				return true;
			}
			catch( Exception ex )
			{
				Logging.Log( edge, ex );
				return false;
			}
		}
	}
}
