/*
 * Holds the pair of cut planes for a dormer edge, both set once in the constructor.
 */
using Torvolio.CyMath;

//##Symbol ignore Torvolio.CyAEC.Roof.MyMath;
namespace ae
{
	class DormerCutPlaneInfo
	{
		public PlanePN mPlane1;
		public PlanePN mPlane2;

		public DormerCutPlaneInfo( PlanePN plane1, PlanePN plane2 )
		{
			this.mPlane1 = plane1;
			this.mPlane2 = plane2;
		}
	}
}
