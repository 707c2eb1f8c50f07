/*
 * Defines a dormer variant with a gable-end front and triangular 45 degree wing sides that have no
 * walls and no wall edges. Before the base copy, CopyValuesToCyRoof sets the wing heights and
 * overhangs from the parent roof at the dormer front. _moveDormerZ gives no vertical offset.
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
	class RoofDormerPropertiesNu : DormerBaseCreator
	{
		public RoofDormerPropertiesNu( DormerBaseProperties parent ) : base(parent ) {}
		public override void CreateSections( double roofOffset )
		{
			tempSecFront = new RoofSection( new Line3( 0, 0, 0, mParent.Width, 0, 0 ) );
			tempSecFront.Type = RoofSectionType.GableEnd;
			tempSecFront.RoofCreases[ 0 ].Overhang = defaultOverhang;

			tempSecLeft = new RoofSection( new Line3( 0, 1, 0, 0, 0, 0 ) );
			tempSecLeft.Type = RoofSectionType.Hipped;
			tempSecLeft.RoofCreases[ 0 ].Typ = eCreaseTyp.WingTriangle;
			tempSecLeft.RoofCreases[ 0 ].Pitch = Util.DegreesToRadians( 45 );
			tempSecLeft.RoofCreases[ 0 ].Overhang = 0;
			tempSecLeft.RoofCreases[ 0 ].Height = 1 + roofOffset;
			tempSecLeft.RoofCreases[ 0 ].Purlins.Clear();

			tempSecRight = new RoofSection( new Line3( mParent.Width, 0, 0, mParent.Width, 1, 0 ) );
			tempSecRight.Type = RoofSectionType.Hipped;
			tempSecRight.RoofCreases[ 0 ].Typ = eCreaseTyp.WingTriangle;
			tempSecRight.RoofCreases[ 0 ].Pitch = Util.DegreesToRadians( 45 );
			tempSecRight.RoofCreases[ 0 ].Overhang = 0;
			tempSecRight.RoofCreases[ 0 ].Height = 1 + roofOffset;
			tempSecRight.RoofCreases[ 0 ].Purlins.Clear();

			this.SetInfPurlinSuppHeight();

			// Done after SetInfPurlinSuppHeight: zeroes the wings' jamb purlin width and cuts
			// their rafters horizontally at the first end only.
			tempSecLeft.JampPurlProps.Purlin.Size.x = 0;
			tempSecLeft.RoofCreases[ 0 ].Rafter.CutType1 = eRafterCutType.eHorizontal;
			tempSecLeft.RoofCreases[ 0 ].Rafter.CutType2 = eRafterCutType.eNothing;
			
			tempSecRight.JampPurlProps.Purlin.Size.x = 0;
			tempSecRight.RoofCreases[ 0 ].Rafter.CutType1 = eRafterCutType.eHorizontal;
			tempSecRight.RoofCreases[ 0 ].Rafter.CutType2 = eRafterCutType.eNothing;
		}
		public override void CopyValuesToCyRoof( CyRoofSection dormerParentSection, CyRoofStyle destination, int dormerIndex )
		{
			Vector3 p1 = mParent.SecFront.ReferenceEdge.p1;
			// The parent roof height at the dormer front's distance from the parent base line
			// becomes the height of both wings.
			double wPos = dormerParentSection.BaseLine.GetDistanceTo( new Vector2( p1 ) );

			DoubleObject h = new DoubleObject();
			dormerParentSection.ComputeHeightInDistance( wPos, h );

			RoofCrease creaseFront = mParent.SecFront.RoofCreases[ 0 ];
			RoofCrease creaseLeft = mParent.SecLeft.RoofCreases[ 0 ];
			RoofCrease creaseRight = mParent.SecRight.RoofCreases[ 0 ];

			creaseLeft.Height = h.Value;
			creaseRight.Height = h.Value;

			// extLeft is the rise of the parent roof over the front overhang. Each wing overhang
			// is the horizontal run that gives that rise at the wing's pitch; for example,
			// overhang 0.5 under a 45 degree parent with 45 degree wings gives 0.5.
			double extLeft = creaseFront.Overhang * Util.Tan( dormerParentSection.GetCrease(0).Pitch );

			creaseLeft.Overhang = extLeft / Util.Tan( creaseLeft.Pitch  );
			creaseRight.Overhang = extLeft / Util.Tan( creaseRight.Pitch );

			
			// Runs last so the base copy picks up the heights and overhangs set above.
			base.CopyValuesToCyRoof( dormerParentSection, destination, dormerIndex );
		}

		
		/// <summary>
		/// Returns 0 whatever g is.
		/// </summary>
		internal override double _moveDormerZ(double g)
		{ return 0.0d;}


		
		/// <summary>
		/// Side walls are switched off only after the base has set up the wall infos.
		/// </summary>
		public override void InitWallInfos()
		{
			base.InitWallInfos();
			tempSecLeft.WallInfo.Create = false;
			tempSecRight.WallInfo.Create = false;
		}
		public override Torvolio.CyMath.Geo3D.Line3 CreateWallEdgeLeft( PlanePN backPlane )
		{
			return null;
		}
		public override Torvolio.CyMath.Geo3D.Line3 CreateWallEdgeRight( PlanePN backPlane )
		{
			return null;
		}
	}
}
