/*
 * Camera defined by a position, a look-at target and an up vector, plus field of view, an ortho
 * flag and a scale factor. The viewing direction is never stored: Direction derives it from target
 * minus position, and the Direction setter, SetPhiPsi and MoveTo all work by moving one point
 * relative to the other. Position and target setters drop values that would put the two points
 * within 0.001 of each other, and every rejected input is ignored silently rather than raising an
 * error. Phi and Psi express orientation as angles in degrees and write back through SetPhiPsi.
 */
using Torvolio.CyMath;
using Torvolio.CyVisu.Geometry;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo;
using System;


namespace SceneFactories {
	[Serializable]
	class CameraNode : SceneNode, Torvolio.CyVisu.Public.ICameraNode {
		#region Properties

		/// <summary>
		/// Values outside 0.045 to 3.125 are ignored, leaving the old value in place without any
		/// error.
		/// </summary>
		public virtual double FieldOfView {
			get {
				return this.fieldOfView;
			}
			set {
				if( value < 0.045 || value > 3.125 ) {
					return;
				}

				this.fieldOfView = value;
			}
		}


		/// <summary>
		/// A position closer than 0.001 to the target is dropped, which keeps the Direction getter
		/// from normalizing a near-zero vector; an accepted value is written into the existing
		/// position vector.
		/// </summary>
		public virtual Vector3 Position {
			get {
				return this.position;
			}
			set {
				if( this.target.GetDistanceTo( value ) < 0.001 ) {
					return;
				}

				this.position.CopyValuesFrom( value );
			}
		}


		public virtual double PositionX {
			get {
				return this.position.x;
			}
			set {
				// The check compares the new position with the target, so moves closer than
				// 0.001 to the target are dropped.
				if( new Vector3( value, this.position.y, this.position.z ).GetDistanceTo( this.target ) < 0.001 ) {
					return;
				}
				this.position.x = value;
			}
		}


		public virtual double PositionY {
			get {
				return this.position.y;
			}
			set {
				if( new Vector3( this.position.x, value, this.position.z ).GetDistanceTo( this.target ) < 0.001 ) {
					return;
				}
				this.position.y = value;
			}
		}


		public virtual double PositionZ {
			get {
				return this.position.z;
			}
			set {
				if( new Vector3( this.position.x, this.position.y, value ).GetDistanceTo( this.target ) < 0.001 ) {
					return;
				}
				this.position.z = value;
			}
		}


		/// <summary>
		/// Mirrors Position: a target within 0.001 of the position is dropped.
		/// </summary>
		public virtual Vector3 Target {
			get {
				return this.target;
			}
			set {
				if( this.position.GetDistanceTo( value ) < 0.001 ) {
					return;
				}
				this.target.CopyValuesFrom( value );
			}
		}


		public virtual double TargetX {
			get {
				return this.target.x;
			}
			set {
				// The candidate is built first so the distance check sees the changed component
				// before anything is stored.
				Vector3 toValue = new Vector3( value, this.target.y, this.target.z );

				if( this.position.GetDistanceTo( toValue ) < 0.001 ) {
					return;
				}
				this.target.x = value;
			}
		}


		public virtual double TargetY {
			get {
				return this.target.y;
			}
			set {
				Vector3 toValue = new Vector3( this.target.x, value, this.target.z );

				if( this.position.GetDistanceTo( toValue ) < 0.001 ) {
					return;
				}
				this.target.y = value;
			}
		}


		public virtual double TargetZ {
			get {
				return this.target.z;
			}
			set {
				Vector3 toValue = new Vector3( this.target.x, this.target.y, value );

				if( this.position.GetDistanceTo( toValue ) < 0.001 ) {
					return;
				}
				this.target.z = value;
			}
		}


		public virtual Vector3 Direction {
			get {
				// Unit vector from position toward target; the default camera at (0, 6, 0) looking
				// at the origin gives (0, -1, 0).
				Vector3 ret = this.target - this.position;
				ret.Normalize( );

				return ret;
			}
			set {
				Vector3 newDir = new Vector3( value );
				// Normalize's return value is treated as the input length, so a zero-length
				// request is ignored.
				double direction = newDir.Normalize( );
				if( direction < double.Epsilon ) {
					return;
				}

				// The camera-to-target distance is kept and only the target moves: with position
				// (0, 6, 0), target at the origin and new direction (1, 0, 0), the target becomes
				// (6, 6, 0).
				double dist = this.position.GetDistanceTo( this.target );
				Vector3 newTarget = this.position + newDir * dist;

				this.target = newTarget;
			}
		}


		public virtual Vector3 Up {
			get {
				return this.up;
			}
			set {
				// The normalized input is stored; a zero-length input leaves up unchanged.
				Vector3 newUp = new Vector3( value );
				double size = newUp.Normalize( );
				if( size < double.Epsilon ) {
					return;
				}

				this.up.CopyValuesFrom( newUp );
			}
		}


		public virtual double UpX {
			get {
				return this.up.x;
			}
			set {
				// The candidate is normalized only to reject a zero vector; just the changed
				// component of the normalized candidate is stored.
				Vector3 newUp = new Vector3( value, this.up.y, this.up.z );
				double size = newUp.Normalize( );
				if( size < double.Epsilon ) {
					return;
				}

				this.up.x = newUp.x;
			}
		}


		public virtual double UpY {
			get {
				return this.up.y;
			}
			set {
				Vector3 newUp = new Vector3( this.up.x, value, this.up.z );
				double size = newUp.Normalize( );
				if( size < double.Epsilon ) {
					return;
				}

				this.up.y = newUp.y;
			}
		}


		public virtual double UpZ {
			get {
				return this.up.z;
			}
			set {
				Vector3 newUp = new Vector3( this.up.x, this.up.y, value );
				double size = newUp.Normalize( );
				if( size < double.Epsilon ) {
					return;
				}

				this.up.z = newUp.z;
			}
		}


		public virtual bool Ortho {
			get {
				return this.m_ortho;
			}
			set {
				this.m_ortho = value;
			}
		}


		public virtual double Phi {
			get {
				double newPhi;

				// get the normal on the plane defined by the direction and the up vector
				Vector3 normal = Vector3.CrossProduct( this.Direction, this.up );
				normal.Normalize( );

				// The sign of normal.y picks the half turn for acos. Default camera: Direction (0,
				// -1, 0) and up (0, 0, 1) give normal (-1, 0, 0); y is not negative, so Phi is 2π
				// minus π, returned as 180 degrees.
				if( normal.y < 0 ) {
					newPhi = Math.Acos( normal.x );
				} else {
					newPhi = 2 * Math.PI - Math.Acos( normal.x );
				}

				// Wraps into 0 to 2π before the degree conversion; both ends themselves are kept.
				while( newPhi < 0 ) {
					newPhi += 2 * Math.PI;
				}
				while( newPhi > 2 * Math.PI ) {
					newPhi -= 2 * Math.PI;
				}

				return newPhi * Util.DegreesPerRadian;
			}
			set {
				// The current Psi is read before anything changes, so only the horizontal angle is
				// altered.
				this.SetPhiPsi( value, this.Psi );
			}
		}


		public virtual double Psi {
			get {
				double newPsi;
				Vector3 dir = this.Direction;

				// Elevation is asin of the direction's z, mirrored to π minus that when up.z is
				// not positive; the default camera has dir.z 0 and up.z 1, giving Psi 0.
				if( this.up.z > 0 ) {
					newPsi = Math.Asin( dir.z );
				} else {
					newPsi = Math.PI - Math.Asin( dir.z );
				}

				while( newPsi < 0 ) {
					newPsi += 2 * Math.PI;
				}
				while( newPsi > 2 * Math.PI ) {
					newPsi -= 2 * Math.PI;
				}

				return newPsi * Util.DegreesPerRadian;
			}
			set {
				// The current Phi is read first, so only the elevation angle changes.
				this.SetPhiPsi( this.Phi, value );
			}
		}


		public double ScaleF {
			get {
				return this.m_scaleF;
			}
			set {
				this.m_scaleF = value;
			}
		}

		#endregion

		#region Operations

		/// <summary>
		/// Angles arrive in degrees. The target stays fixed and the camera is placed on a sphere
		/// around it at the current distance, so this orbits the camera rather than turning it.
		/// </summary>
		public virtual void SetPhiPsi( double newPhi, double newPsi ) {
			double phi = newPhi * Util.RadiansPerDegree;
			double psi = newPsi * Util.RadiansPerDegree;
			while( phi < 0 ) {
				phi += 2 * Math.PI;
			}
			while( phi > 2 * Math.PI ) {
				phi -= 2 * Math.PI;
			}
			while( psi < 0 ) {
				psi += 2 * Math.PI;
			}
			while( psi > 2 * Math.PI ) {
				psi -= 2 * Math.PI;
			}

			// Psi within 0.01 radians of 90 or 270 degrees is nudged by 0.01, so the cosine used
			// below never becomes exactly zero.
			if( Math.Abs( psi - 0.5 * Math.PI ) < 0.01 || Math.Abs( psi - 1.5 * Math.PI ) < 0.01 ) {
				psi += 0.01f;
			}

			// Up keeps the magnitudes of its current components; only their signs change, all
			// negative for psi between 90 and 270 degrees and all positive otherwise.
			Vector3 newUp = new Vector3( );
			// Make sure that the z-coordinate of the up vector ( in sphere coord ) has the right sign
			if( psi < 1.5 * Math.PI && psi > 0.5 * Math.PI ) {
				newUp.x = -Math.Abs( this.up.x );
				newUp.y = -Math.Abs( this.up.y );
				newUp.z = -Math.Abs( this.up.z );
			} else {
				newUp.x = Math.Abs( this.up.x );
				newUp.y = Math.Abs( this.up.y );
				newUp.z = Math.Abs( this.up.z );
			}

			double dirX, dirY, dirZ;

			double rSin = Math.Sin( phi );
			double rCos = Math.Cos( phi );
			double zSin = Math.Sin( psi );
			double zCos = Math.Cos( psi );

			// The offset toward the target has this length: with the target at the origin,
			// distance 6, phi 0 and psi 0 it is (0, 6, 0), and the camera moves to (0, -6, 0).
			double distTargetToCam = this.position.GetDistanceTo( this.target );

			dirX = rSin * zCos * distTargetToCam;
			dirY = rCos * zCos * distTargetToCam;
			dirZ = zSin * distTargetToCam;

			// Despite its name, newTarget becomes the position; the target is left where it is.
			Vector3 newTarget = this.target - new Vector3( dirX, dirY, dirZ );

			this.up = newUp;
			this.position = newTarget;
		}


		/// <summary>
		/// Shifts the target by the same offset as the position, so direction and distance are
		/// kept: moving from (0, 6, 0) to (1, 6, 0) with the target at the origin puts the target
		/// at (1, 0, 0). No 0.001 check is applied here.
		/// </summary>
		public virtual void MoveTo( double posX, double posY, double posZ ) {
			Vector3 diff = new Vector3( );
			diff.x = posX - this.position.x;
			diff.y = posY - this.position.y;
			diff.z = posZ - this.position.z;

			this.position.x = posX;
			this.position.y = posY;
			this.position.z = posZ;

			this.target = this.target + diff;
		}


		public override void CopyFrom( ISceneNode sourceNode, bool cloneMaterials, bool cloneTextures ) {
			// Any ICameraNode is accepted, not only CameraNode, since only interface members are
			// read below.
			if( !( sourceNode is ICameraNode ) ) {
				throw new BaseInvalidOperationException( "sourceNode" );
			}

			base.CopyFrom( sourceNode, cloneMaterials, cloneTextures );

			this.fieldOfView = ( (ICameraNode)sourceNode ).FieldOfView;
			// Clones of the source's vectors are stored, not the source's own instances.
			this.position = (Vector3)( (ICameraNode)sourceNode ).Position.Clone( );
			this.target = (Vector3)( (ICameraNode)sourceNode ).Target.Clone( );
			this.up = (Vector3)( (ICameraNode)sourceNode ).Up.Clone( );
			this.m_ortho = ( (ICameraNode)sourceNode ).Ortho;
		}

		#endregion

		#region Attributes

		/// <summary>
		/// The default lies inside the range the FieldOfView setter accepts.
		/// </summary>
		double fieldOfView = 0.785;

		Vector3 position = new Vector3( );
		Vector3 target = new Vector3( );
		Vector3 up = new Vector3( );
		bool m_ortho = false;
		double m_scaleF = 1.0;

		#endregion

		public CameraNode( ISceneNodeFactory creator ) : base( creator ) {
			// Default camera: six units along y from the origin it looks at, with z as up.
			this.position.SetValues( 0, 6, 0 );
			this.target.SetValues( 0, 0, 0 );
			this.up.SetValues( 0, 0, 1 );
		}
	}
}
