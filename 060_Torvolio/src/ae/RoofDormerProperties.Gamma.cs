/*
 * Sets up the three temporary sections of a dormer variant whose front and sides are all hipped.
 * The front runs along x over the parent's width, the left runs from (0,1,0) back to the origin,
 * and the right runs up y at x equal to Width.
 */
using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;
using Torvolio.CyNcStruct.Lib3D;
//##Symbol ignore Torvolio.CyAEC.Roof.MyMath;
namespace ae
{
	class RoofDormerPropertiesGamma : DormerBaseCreator
	{
		public RoofDormerPropertiesGamma( DormerBaseProperties parent ) : base(parent ) {}
		public override void CreateSections( double roofOffset )
		{
			// The front gets the default overhang and a height raised by roofOffset but keeps its
			// default pitch, while both sides are set to 30 degrees.
			this.tempSecFront = new RoofSection( new Line3( 0, 0, 0, mParent.Width, 0, 0 ) );
			tempSecFront.Type = RoofSectionType.Hipped;
			tempSecFront.RoofCreases[ 0 ].Overhang = defaultOverhang;
			tempSecFront.RoofCreases[ 0 ].Height = defaultHeightLarge + roofOffset;

			this.tempSecLeft = new RoofSection( new Line3( 0, 1, 0, 0, 0, 0 ) );
			tempSecLeft.Type = RoofSectionType.Hipped;
			tempSecLeft.RoofCreases[ 0 ].Pitch = Util.DegreesToRadians( 30 );
			tempSecLeft.RoofCreases[ 0 ].Overhang = defaultOverhang;
			tempSecLeft.RoofCreases[ 0 ].Height = defaultHeightLarge + roofOffset;

			this.tempSecRight = new RoofSection( new Line3( mParent.Width, 0, 0, mParent.Width, 1, 0 ) );
			tempSecRight.Type = RoofSectionType.Hipped;
			tempSecRight.RoofCreases[ 0 ].Pitch = Util.DegreesToRadians( 30 );
			tempSecRight.RoofCreases[ 0 ].Overhang = defaultOverhang;
			tempSecRight.RoofCreases[ 0 ].Height = defaultHeightLarge + roofOffset;
			this.SetInfPurlinSuppHeight();
		}
	}
}
