/*
 * Builds a dormer variant whose shed front can narrow toward the top and whose sides are sloped
 * trapezoidal wings, and turns it into three dormer sections for the parent roof. CreateSections
 * sets the template values. CopyValuesToCyRoof measures where the front meets the parent roof and
 * derives the wing pitches and base line from that geometry. It then adds the front, left and
 * right sections in that order and restores part of the side creases. The wall edge overrides give
 * side edges only for capped wings and stretch the front edge by the wing widths.
 */
using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;

//##Symbol ignore Torvolio.CyAEC.Roof.MyMath;
namespace ae
{
	class RoofDormerPropertiesMu : DormerBaseCreator
	{
		public RoofDormerPropertiesMu( DormerBaseProperties parent ) : base(parent ) {}
		/// <summary>
		/// The sides are 45 degree trapezoidal wings with no overhang and a height of 1 plus
		/// roofOffset. After SetInfPurlinSuppHeight their jamb purlin width is zeroed, their ridge
		/// purlin is turned off, and their rafters get a horizontal cut at the first end only.
		/// </summary>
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
			tempSecLeft.Type = RoofSectionType.Hipped;
			tempSecLeft.RoofCreases[ 0 ].Typ = eCreaseTyp.WingTrapezoidal;
			tempSecLeft.RoofCreases[ 0 ].Pitch = Util.DegreesToRadians( 45 );
			tempSecLeft.RoofCreases[ 0 ].Overhang = 0;
			tempSecLeft.RoofCreases[ 0 ].Height = 1 + roofOffset;
			tempSecLeft.RoofCreases[ 0 ].Purlins.Clear();

			tempSecRight = new RoofSection( new Line3( mParent.Width, 0, 0, mParent.Width, 1, 0 ) );
			tempSecRight.Type = RoofSectionType.Hipped;
			tempSecRight.RoofCreases[ 0 ].Typ = eCreaseTyp.WingTrapezoidal;
			tempSecRight.RoofCreases[ 0 ].Pitch = Util.DegreesToRadians( 45 );
			tempSecRight.RoofCreases[ 0 ].Overhang = 0;
			tempSecRight.RoofCreases[ 0 ].Height = 1 + roofOffset;
			tempSecRight.RoofCreases[ 0 ].Purlins.Clear();

			this.SetInfPurlinSuppHeight();
			tempSecLeft.JampPurlProps.Purlin.Size.x = 0;
			tempSecLeft.RidgePurlin.ToCreate = false;

			tempSecLeft.RoofCreases[ 0 ].Rafter.CutType1 = eRafterCutType.eHorizontal;
			tempSecLeft.RoofCreases[ 0 ].Rafter.CutType2 = eRafterCutType.eNothing;
			
			tempSecRight.JampPurlProps.Purlin.Size.x = 0;
			tempSecRight.RidgePurlin.ToCreate = false;

			tempSecRight.RoofCreases[ 0 ].Rafter.CutType1 = eRafterCutType.eHorizontal;
			tempSecRight.RoofCreases[ 0 ].Rafter.CutType2 = eRafterCutType.eNothing;
		}

		/// <summary>
		/// Overwrites both endpoints of the given line in place with their images under transform,
		/// treating them as points at z 0.
		/// </summary>
		private static void CreateWallEdgeLeft_TransformLine2( Torvolio.CyMath.Geo2D.Line2 line, Torvolio.CyMath.Matrix34 transform )
		{
			line.p1 = transform.MultPointUV( line.p1.x, line.p1.y, 0 );
			line.p2 = transform.MultPointUV( line.p2.x, line.p2.y, 0 );
		} 
		

		
		public override void CopyValuesToCyRoof( CyRoofSection dormerParentSection, CyRoofStyle destination, int dormerIndex )
		{


			// The front section copies every front template value; its base line and width are
			// overwritten further down.
			CyDormerSection sec1 = new CyDormerSection( mParent.SecFront.ReferenceEdge, dormerParentSection, dormerIndex );
			RoofSection.CopyValuesTo( mParent.SecFront, sec1 );

			Line3 referenceEdge = mParent.SecFront.ReferenceEdge;
			// Returns before any section is added to destination.
			if ( referenceEdge.Length < 0.0001 )
				return;
			
			RoofCrease creaseFront = mParent.SecFront.RoofCreases[ 0 ];
			RoofCrease creaseLeft = mParent.SecLeft.RoofCreases[ 0 ];
			RoofCrease creaseRight = mParent.SecRight.RoofCreases[ 0 ];

			// This distance moves section-local x values into the parent's frame.
			double distToStart = dormerParentSection.BaseLine.GetDistanceTo( new Vector2( referenceEdge.p1 ) );
			double width = 1;
			double offset = 0;
			
			Line2 creaseLine = sec1.GetCrease(0).GetRafterLine();
			creaseLine.p1.x += distToStart;
			creaseLine.p2.x += distToStart;
			Vector2 p = new Vector2();
			// width is the horizontal run from the dormer front to where the front rafter meets
			// the parent roof, and it stays 1 when they don't meet. With a narrower top, offset is
			// half the narrowing; for example, Width 3 and WidthTop 2 give 0.5 on each side.
			if ( dormerParentSection.GetIntersectionPoint( creaseLine, p ) != null )
			{
				width = p.x - distToStart;
				if ( mParent.WithWidthTop && mParent.WidthTop < mParent.Width )
				{
					offset = ( mParent.Width -  mParent.WidthTop ) * 0.5;
					Util.Atan2( offset, width );
				}
			}

			// These are the directions from the left and right front corners up to the corners of
			// the narrowed top, rising heightFront over the run width.
			double heightFront = width * Util.Tan( creaseFront.Pitch );
			Vector3 nFront = Vector3.Normalize( new Vector3( offset, width, heightFront ) );
			Vector3 nFrontRight = Vector3.Normalize( new Vector3( -offset, width, heightFront ) );

			// A vertical line at the front's distance finds the parent roof point below the front
			// and the crease it lies on. fieldHeight is how far that roof rises over the front
			// overhang, and height is the front crease height above that point.
			Vector2 pUnder = new Vector2();
			Line2 line = new Line2( distToStart, - 100, distToStart, 100 );
			CyRoofCreaseBase crease = dormerParentSection.GetIntersectionPoint( line, pUnder );
			double fieldHeight = creaseFront.Overhang * Util.Tan( crease.Pitch  );
			double height = creaseFront.Height - pUnder.y;

			double widthLeft = creaseLeft.FixWidth;
			double widthRight = creaseRight.FixWidth;
			double pitchLeft = creaseLeft.Pitch;
			double pitchRight = creaseRight.Pitch;

			double pitchLeft_Deg = Util.RadiansToDegrees( creaseLeft.Pitch );
			// For pitches strictly between 1 and 89 degrees, the wing width follows from height
			// and pitch; for example, height 1.2 at 45 degrees gives 1.2. Near flat or vertical,
			// the fixed width is kept.
			if ( pitchLeft_Deg > 1 && pitchLeft_Deg < 89 )
				widthLeft = height / Util.Tan( creaseLeft.Pitch );
			
			double pitchRight_Deg = Util.RadiansToDegrees( creaseRight.Pitch );
			if ( pitchRight_Deg > 1 && pitchRight_Deg < 89 )
				widthRight = height / Util.Tan( creaseRight.Pitch );
			
			Vector3 nLeft = Vector3.Normalize( new Vector3( widthLeft, 0, height ) );
			Vector3 nRight = Vector3.Normalize( new Vector3( -widthRight, 0, height ) );

			// Crossing each side slope with the matching front direction gives a vector
			// perpendicular to both. Its angle from vertical becomes the wing pitch, and its
			// horizontal part turned a quarter turn gives the direction of the wing's reference
			// line.
			Vector3 dirLeft = Vector3.CrossProduct(nLeft, nFront);
			Vector3 dirRight = Vector3.CrossProduct(nFrontRight, nRight);

			Vector2 dirLeft2 = new Vector2( dirLeft.x, dirLeft.y );
			double angleLeft = Util.Atan2( dirLeft2.Length, dirLeft.z );
			Vector2 normalLeft = new Vector2( dirLeft2.y, - dirLeft2.x );
			normalLeft.Normalize();

			Vector2 dirRight2 = new Vector2( dirRight.x, dirRight.y );
			double angleRight = Util.Atan2( dirRight2.Length, dirRight.z );
			Vector2 normalRight = new Vector2( -dirRight2.y, dirRight2.x );
			normalRight.Normalize();


			// The base line spans both wings at y 0. Each crease line is one unit long and touches
			// one base line end: the left line runs toward its base point and the right line runs
			// away from it.
			Line2 baseLine = new Line2( -widthLeft, 0, mParent.Width + widthRight, 0 );
			Line2 CreaseLeftLine = new Line2( baseLine.p1.x + normalLeft.x*1, baseLine.p1.y + normalLeft.y*1, baseLine.p1.x, baseLine.p1.y );
			Line2 CreaseRightLine = new Line2( baseLine.p2.x, baseLine.p2.y, baseLine.p2.x + normalRight.x*1, baseLine.p2.y + normalRight.y*1 );

			// Shifts each wing along x by the run needed to drop fieldHeight along its side slope.
			// For example, fieldHeight 0.3 with height and widthLeft both 1.2 gives slope 1 and
			// moves the left side 0.3 outward; the negative x of nRight moves the right side
			// outward too.
			double m = nLeft.z / nLeft.x;
			double move = -fieldHeight / m ;
			Matrix34 m34 = Matrix34.Translation( move, 0, 0 );
			CreateWallEdgeLeft_TransformLine2( CreaseLeftLine, m34 );
			baseLine.p1.x += move;

			m = nRight.z / nRight.x;
			move = -fieldHeight / m;
			m34 = Matrix34.Translation( move, 0, 0 );
			CreateWallEdgeLeft_TransformLine2( CreaseRightLine, m34 );
			baseLine.p2.x += move;

			// Wing widths are measured from the narrowed top corners to the shifted crease lines,
			// in section-local coordinates before the transform.
			Vector2 leftOverhang = new Vector2( offset, width );
			Vector2 rightOverhang = new Vector2( mParent.Width - offset, width );
			double overhangLength1 = CreaseLeftLine.GetDistanceTo( leftOverhang );
			double overhangLength2 = CreaseRightLine.GetDistanceTo( rightOverhang );

			// Create a transoform to transform the lines in the section coord sys
			Matrix34 transform = Matrix34.FromTwoPoints( referenceEdge.p1, referenceEdge.p2 );
			CreateWallEdgeLeft_TransformLine2( baseLine, transform );
			CreateWallEdgeLeft_TransformLine2( CreaseLeftLine, transform );
			CreateWallEdgeLeft_TransformLine2( CreaseRightLine, transform );

			sec1.BaseLine.p1 = baseLine.p1;
			sec1.BaseLine.p2 = baseLine.p2;
			sec1.GetCrease(0).Width = width;


			Line3 referenceEdgeLeft = new Line3( new Vector3( CreaseLeftLine.p1 ), new Vector3( CreaseLeftLine.p2 ) );
			
			// The side templates are changed only for the copies below. FixWidth and Pitch are put
			// back at the end, but the type, the zero overhang and the height stay set. The
			// restored FixWidth is the computed width whenever the pitch test replaced it.
			creaseLeft.Typ = eCreaseTyp.WingTrapezoidal;
			creaseLeft.Overhang = 0;
			creaseLeft.Height = pUnder.y - fieldHeight;
			creaseLeft.Pitch = angleLeft;
			creaseLeft.FixWidth = overhangLength1;
			
			// Create the left section
			CyDormerSection cySecLeft = new CyDormerSection( referenceEdgeLeft, dormerParentSection, dormerIndex );
			RoofSection.CopyValuesTo( mParent.SecLeft, cySecLeft );
			cySecLeft.GetCrease(0).WingSupported = mParent.CappedWing;
			
			Line3 referenceEdgeRight = new Line3( CreaseRightLine );
			
			creaseRight.Typ = eCreaseTyp.WingTrapezoidal;
			creaseRight.Overhang = 0;
			creaseRight.Height = pUnder.y - fieldHeight;
			creaseRight.Pitch = angleRight;
			creaseRight.FixWidth = overhangLength2;
			
			// Create the right section
			CyDormerSection cySecRight = new CyDormerSection( referenceEdgeRight, dormerParentSection, dormerIndex );
			RoofSection.CopyValuesTo( mParent.SecRight, cySecRight );
			cySecRight.GetCrease(0).WingSupported = mParent.CappedWing;
			

			// Wall indices 0, 1 and 2 pair with the front, left and right sections.
			this.CopyThicknessOfWalls( mParent.SecFront, sec1, 0 );
			this.CopyThicknessOfWalls( mParent.SecLeft, cySecLeft, 1 );
			this.CopyThicknessOfWalls( mParent.SecRight, cySecRight, 2 );

			destination.AddSection( sec1 );
			destination.AddSection( cySecLeft );
			destination.AddSection( cySecRight );

			// Restore the original values
			creaseLeft.FixWidth = widthLeft;
			creaseRight.FixWidth = widthRight;
			creaseLeft.Pitch = pitchLeft;
			creaseRight.Pitch = pitchRight;
		} // CopyValuesToCyRoof

		/// <summary>
		/// Left and right wall edges exist only for capped wings; otherwise these return null.
		/// </summary>
		public override Torvolio.CyMath.Geo3D.Line3 CreateWallEdgeLeft( PlanePN backPlane )
		{
			if ( ! mParent.CappedWing )
				return null;

			return base.CreateWallEdgeLeft( backPlane );
		}

		public override Torvolio.CyMath.Geo3D.Line3 CreateWallEdgeRight( PlanePN backPlane )
		{
			if ( ! mParent.CappedWing )
				return null;

			return base.CreateWallEdgeRight( backPlane );
		}

		/// <summary>
		/// Returns a copy of the front reference edge, extended past each end along its own
		/// direction by the left and right wing widths; failures are logged and give null.
		/// </summary>
		public override Torvolio.CyMath.Geo3D.Line3 CreateWallEdgeFront( PlanePN backPlane )
		{
			try
			{
				Line3 line = mParent.SecFront.ReferenceEdge.Clone() as Line3;
				if( line == null )
					return null;

				Vector3 axis = Vector3.Normalize( line.p2 - line.p1 );
				double widthLeft = mParent.SecLeft.RoofCreases[ 0 ].FixWidth;
				double widthRight = mParent.SecRight.RoofCreases[ 0 ].FixWidth;

				line.p1 = line.p1 - axis * widthLeft;
				line.p2 = line.p2 + axis * widthRight;
				return line;
			}
			catch( Exception ex )
			{
				Logging.Log( this, ex );
				return null;
			}
		}
	}
}
