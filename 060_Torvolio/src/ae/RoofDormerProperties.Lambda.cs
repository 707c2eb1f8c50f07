/*
 * Defines a dormer variant with a single shed front between two gable-end sides. The front is
 * pitched at 15 degrees and has no collar beam and no purlins. After the base copy, the front
 * crease width is fitted to where the front meets the parent roof.
 */
using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyRoof;

//##Symbol ignore Torvolio.CyAEC.Roof.MyMath;
namespace ae
{
	class RoofDormerPropertiesLambda : DormerBaseCreator
	{
		public RoofDormerPropertiesLambda( DormerBaseProperties parent ) : base(parent ) {}
		public override void CreateSections( double roofOffset )
		{
			tempSecFront = new RoofSection( new Line3( 0, 0, 0, mParent.Width, 0, 0 ) );
			tempSecFront.Type = RoofSectionType.Hipped;
			tempSecFront.RoofCreases[ 0 ].Typ = eCreaseTyp.Shed;
			tempSecFront.RoofCreases[ 0 ].Pitch = Util.DegreesToRadians( 15 );
			tempSecFront.RoofCreases[ 0 ].Overhang = defaultOverhang;
			tempSecFront.RoofCreases[ 0 ].Height = defaultHeightLarge + roofOffset;
			tempSecFront.RoofCreases[ 0 ].SetComponentUsed( RoofComponentType.CollarBeam, false );
			tempSecFront.RoofCreases[ 0 ].Purlins.Clear();

			tempSecLeft = new RoofSection( new Line3( 0, 1, 0, 0, 0, 0 ) );
			tempSecLeft.Type = RoofSectionType.GableEnd;
			tempSecLeft.RoofCreases[ 0 ].Overhang = defaultOverhang;

			tempSecRight = new RoofSection( new Line3( mParent.Width, 0, 0, mParent.Width, 1, 0 ) );
			tempSecRight.Type = RoofSectionType.GableEnd;
			tempSecRight.RoofCreases[ 0 ].Overhang = defaultOverhang;

			this.SetInfPurlinSuppHeight();
		}
		public override void CopyValuesToCyRoof( CyRoofSection dormerParentSection, CyRoofStyle destination, int dormerIndex )
		{
			// Taken before the base call, so GetSection(n) addresses the first section past those
			// already present.
			int n = destination.GetSectionCount();
			base.CopyValuesToCyRoof( dormerParentSection, destination, dormerIndex );
			CyRoofSection s = destination.GetSection( n );

			// Get the modified width of the crease.
			double dist = dormerParentSection.BaseLine.GetDistanceTo( s.BaseLine.p1 );
			Line2 creaseLine = s.GetCrease(0).GetRafterLine();
			// Shifts the rafter line into the parent section's frame by the dormer front's
			// distance from the parent base line. For example, dist 2 and an intersection at x 5
			// give a width of 3; with no intersection the width stays as copied.
			creaseLine.p1.x += dist;
			creaseLine.p2.x += dist;
			Vector2 p = new Vector2();
			if ( dormerParentSection.GetIntersectionPoint( creaseLine, p ) != null )
			{
				double width = p.x - dist;
				s.GetCrease( 0 ).Width = width;
			}
		}
	}
}
