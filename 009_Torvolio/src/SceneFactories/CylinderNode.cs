/*
 * Builds a cylinder, cone or truncated cone around the z axis, centred on the origin and
 * optionally swept through less than a full turn. Setters and CopyFrom only store values and mark
 * the node dirty; UpdateGeometry turns them into rows of quads from bottom to top, then a triangle
 * fan cap at each end whose radius exceeds 1e-5. For a partial sweep each row also gets two flat
 * quads closing the cut between the axis and the hull.
 */
using Torvolio.CyVisu.Geometry;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using System;


namespace SceneFactories {
	[Serializable]
	sealed class CylinderNode : ParametricNode {
		#region Properties

		public double BottomRadius {
			get {
				return this.bottomRadius;
			}
			set {
				this.bottomRadius = value;
				this.SetDirty( true );
			}
		}


		public double TopRadius {
			get {
				return this.topRadius;
			}
			set {
				this.topRadius = value;
				this.SetDirty( true );
			}
		}


		public double Height {
			get {
				return this.height;
			}
			set {
				this.height = value;
				this.SetDirty( true );
			}
		}


		/// <summary>
		/// Segments around the circle; with zero, the divisions below give infinities in doubles
		/// and no hull segments or cap triangles are emitted.
		/// </summary>
		public int RotationSteps {
			get {
				return this.rotationSteps;
			}
			set {
				this.rotationSteps = value;
				this.SetDirty( true );
			}
		}


		/// <summary>
		/// Rows stacked along the height; radius and z change linearly from row to row.
		/// </summary>
		public int ExtrusionSteps {
			get {
				return this.extrusionSteps;
			}
			set {
				this.extrusionSteps = value;
				this.SetDirty( true );
			}
		}


		/// <summary>
		/// Angle in radians swept by the hull, wrapped into 0 to 2π with 2π itself kept, so 7
		/// becomes about 0.717 and -1 about 5.283.
		/// </summary>
		public double ThetaMax {
			get {
				return this.thetaMax;
			}
			set {
				this.thetaMax = value;
				while( this.thetaMax < 0 ) {
					this.thetaMax += 2 * Math.PI;
				}
				while( this.thetaMax > 2 * Math.PI ) {
					this.thetaMax -= 2 * Math.PI;
				}
				this.SetDirty( true );

			}
		}

		#endregion

		public override void CopyFrom( ISceneNode sourceNode, bool cloneMaterials, bool cloneTextures ) {
			if( !( sourceNode is CylinderNode ) ) {
				throw new BaseInvalidOperationException( "sourceNode" );
			}

			base.CopyFrom( sourceNode , cloneMaterials, cloneTextures );

			// Fields are set directly and SetDirty is called once afterwards.
			this.bottomRadius = ( (CylinderNode)sourceNode ).BottomRadius;
			this.topRadius = ( (CylinderNode)sourceNode ).TopRadius;
			this.height = ( (CylinderNode)sourceNode ).Height;
			this.rotationSteps = ( (CylinderNode)sourceNode ).RotationSteps;
			this.extrusionSteps = ( (CylinderNode)sourceNode ).ExtrusionSteps;
			this.thetaMax = ( (CylinderNode)sourceNode ).ThetaMax;

			this.SetDirty( true );
		}

		#region Attributes

		double bottomRadius = 0.5;
		double topRadius = 0.5;
		double height = 1;
		int rotationSteps = 32;
		int extrusionSteps = 4;
		double thetaMax = 2.0 * Math.PI;

		#endregion

		/// <summary>
		/// Initializers have run, so the first Tesselate uses radius 0.5, height 1 and 32 by 4
		/// steps.
		/// </summary>
		public CylinderNode( ISceneNodeFactory creator ) : base( creator ) {
			this.Tesselate( );
		}

		protected override void UpdateGeometry( ) {
			base.UpdateGeometry( );

			// Per-segment angle in ThetaMax's units: the default 2π over 32 steps gives π/16. Zero
			// steps or zero height yield infinite or NaN values rather than an exception.
			double stepDeg = this.thetaMax / this.rotationSteps;
			double rStep = ( this.topRadius - this.bottomRadius ) / this.extrusionSteps;
			double lStep = this.height / this.extrusionSteps;
			// Used as the z part of every hull normal, unnormalized with the x and y parts; it is
			// 0 for equal radii and positive when the shape narrows upward.
			double zColor = ( this.bottomRadius - this.topRadius ) / this.height;
			// Hull texture coordinates start at 0 and decrease, reaching -1 after a full ring or
			// full height.
			double xColorStep = 1.0 / this.rotationSteps;
			double yColorStep = 1.0 / this.extrusionSteps;
			double yColor = 0.0;


			double currentZ = -( this.height / 2 );
			double currentRadius = this.bottomRadius;

			for( int y = 0; y < this.extrusionSteps; ++y ) {
				double xColor = 0.0;

				for( int x = 0; x < this.rotationSteps; ++x ) {
					double s1, c1, s2, c2;

					// x uses sin and y uses cos, so angle 0 lies on +y and the sweep turns toward
					// +x.
					s1 = Math.Sin( x * stepDeg );
					c1 = Math.Cos( x * stepDeg );
					s2 = Math.Sin( ( x + 1 ) * stepDeg );
					c2 = Math.Cos( ( x + 1 ) * stepDeg );

					// On a full turn the last segment ends exactly at angle 0, so its edge matches
					// the first segment's start instead of a rounded sin and cos of 2π.
					if( ( x == this.rotationSteps - 1 ) && ( this.thetaMax >= 2 * Math.PI - 1e-5 ) ){
						s2 = Math.Sin( 0 );
						c2 = Math.Cos( 0 );
					}


					// Quad corners: current ring, next ring up, next ring at the next angle, then
					// current ring at the next angle.
					this.AddVertex( s1 * currentRadius, c1 * currentRadius, currentZ, s1, c1, zColor, xColor, yColor );

					this.AddVertex( s1 * ( currentRadius + rStep ), c1 * ( currentRadius + rStep ), currentZ + lStep, s1, c1, zColor, xColor, yColor - yColorStep );

					this.AddVertex( s2 * ( currentRadius + rStep ), c2 * ( currentRadius + rStep ), currentZ + lStep, s2, c2, zColor, xColor - xColorStep, yColor - yColorStep );


					this.AddVertex( s2 * currentRadius, c2 * currentRadius, currentZ, s2, c2, zColor, xColor - xColorStep, yColor );

					this.AddFace( );
					xColor -= xColorStep;
				}

				// hull closure
				if( this.thetaMax < 2 * Math.PI - 1e-5 ) {
					double s1, c1, s2, c2;

					s1 = Math.Sin( 0 );
					c1 = Math.Cos( 0 );
					s2 = Math.Sin( this.thetaMax );
					c2 = Math.Cos( this.thetaMax );

					double z1, z2;
					z1 = currentZ;
					z2 = z1 + lStep;


					this.AddVertex( s1 * currentRadius, c1 * currentRadius, z1, -c1, -s1, 0, currentRadius, z1 );

					this.AddVertex( 0, 0, z1, -c1, -s1, 0, 0, z1 );

					this.AddVertex( 0, 0, z2, -c1, -s1, 0, 0, z2 );

					this.AddVertex( s1 * ( currentRadius + rStep ), c1 * ( currentRadius + rStep ), currentZ + lStep, -c1, -s1, 0, currentRadius + rStep, z2 );

					this.AddFace( );


					this.AddVertex( s2 * ( currentRadius + rStep ), c2 * ( currentRadius + rStep ), currentZ + lStep, -c2, -s2, 0, currentRadius + rStep, z2 );

					this.AddVertex( 0, 0, z2, -c2, -s2, 0, 0, z2 );

					this.AddVertex( 0, 0, z1, -c2, -s2, 0, 0, z1 );

					this.AddVertex( s2 * currentRadius, c2 * currentRadius, z1, -c2, -s2, 0, currentRadius, z1 );

					this.AddFace( );
				}

				// After the last row z reaches height / 2 and the radius reaches the top radius.
				currentRadius += rStep;
				yColor -= yColorStep;
				currentZ += lStep;
			}

			// top face
			if( this.topRadius > 1e-5 ) {
				currentZ = this.height / 2;
				currentRadius = this.topRadius;
				for( int x = 0; x < this.rotationSteps; ++x ) {
					double s2, c2, s4, c4;

					s2 = Math.Sin( x * stepDeg );
					s4 = Math.Sin( ( x + 1 ) * stepDeg );
					c2 = Math.Cos( x * stepDeg );
					c4 = Math.Cos( ( x + 1 ) * stepDeg );


					if( ( x == this.rotationSteps - 1 ) && ( this.thetaMax >= 2 * Math.PI - 1e-5 ) ){
						s4 = Math.Sin( 0 );
						c4 = Math.Cos( 0 );
					}

					// Centre, next rim point, then current rim point: the reverse turn of the
					// bottom cap's order.
					this.AddVertex( 0, 0, currentZ, 0, 0, 1, 0, 0 );

					this.AddVertex( s4 * currentRadius, c4 * currentRadius, currentZ, 0, 0, 1, s4 * currentRadius, -c4 * currentRadius );

					this.AddVertex( s2 * currentRadius, c2 * currentRadius, currentZ, 0, 0, 1, s2 * currentRadius, -c2 * currentRadius );

					this.AddFace( );
				}
			}



			// bottom face
			if( this.bottomRadius > 1e-5 ) {
				// Skipped, like the top cap, for a radius of 1e-5 or less; this cap sits at z =
				// -height / 2 with normal -z and negated rim coordinates as texture coordinates.
				currentRadius = this.bottomRadius;
				currentZ = -this.height / 2;
				for( int x = 0; x < this.rotationSteps; ++x ) {
					double s1, c1, s2, c2;

					s1 = Math.Sin( x * stepDeg );
					s2 = Math.Sin( ( x + 1 ) * stepDeg );
					c1 = Math.Cos( x * stepDeg );
					c2 = Math.Cos( ( x + 1 ) * stepDeg );

					// This seam check uses the same 1e-5 tolerance as the hull and top cap.
					if( ( x == this.rotationSteps - 1 ) && ( this.thetaMax >= 2 * Math.PI - 1e-5 ) ){
						s2 = Math.Sin( 0 );
						c2 = Math.Cos( 0 );
					}

					this.AddVertex( s1 * currentRadius, c1 * currentRadius, currentZ, 0, 0, -1, -s1 * currentRadius, -c1 * currentRadius );

					this.AddVertex( s2 * currentRadius, c2 * currentRadius, currentZ, 0, 0, -1, -s2 * currentRadius, -c2 * currentRadius );

					this.AddVertex( 0, 0, currentZ, 0, 0, -1, 0, 0 );

					this.AddFace( );
				}
			}
		}
	}
}
