using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyVisu.Geometry
{
	/// <summary>
	/// Implements a sphere using triangles
	/// </summary>
	public class SphereNode : ParametricNode
	{
		/// <summary>
		/// One full revolution in radians, about 6.2832.
		/// </summary>
		private const double Tau = 2.0 * System.Math.PI;

		private double width = 1.0;
		private double height = 1.0;
		private double depth = 1.0;
		/// <summary>
		/// The default sweep is a full revolution, which gives a closed ellipsoid with no cut
		/// faces.
		/// </summary>
		private double thetaMax = Tau;
		/// <summary>
		/// This is the segment count around the sweep. Rows from pole to pole are half of it, so 32
		/// gives 16 rows.
		/// </summary>
		private int rotationSteps = 32;

		/// <summary>
		/// Gets/sets the width (X direction) of this sphere node in local units
		/// </summary>
		public double Width
		{
			get { return width; }
			set
			{
				width = value;
				SetDirty(true);
			}
		}

		/// <summary>
		/// Gets/sets the height (Z direction) of this sphere node in local units
		/// </summary>
		public double Height
		{
			get { return height; }
			set
			{
				height = value;
				SetDirty(true);
			}
		}

		/// <summary>
		/// Gets/sets the depth (Y direction) of this sphere node
		/// </summary>
		public double Depth
		{
			get { return depth; }
			set
			{
				depth = value;
				SetDirty(true);
			}
		}

		/// <summary>
		/// Gets/sets the maximum theta for drawing this node geometry
		/// </summary>
		public double ThetaMax
		{
			get { return thetaMax; }
			set
			{
				thetaMax = value;
				// Wraps the value into the range 0 to Tau. For example, -1 becomes about 5.283 and
				// 7 becomes about 0.717. A value that is an exact multiple of Tau stays at Tau.
				while (thetaMax < 0.0)
					thetaMax += Tau;
				while (thetaMax > Tau)
					thetaMax -= Tau;
				SetDirty(true);
			}
		}

		/// <summary>
		/// Gets/sets the number of segments to use while tesselating. 
		/// </summary>
		public int RotationSteps
		{
			get { return rotationSteps; }
			set
			{
				// No range check is made here. UpdateGeometry divides by this value and by half of
				// it, so values below 2 give divisions by zero.
				rotationSteps = value;
				SetDirty(true);
			}
		}

		/// <summary>
		/// Makes this node a copy of the given source node.
		/// </summary>
		public override void CopyFrom(ISceneNode sourceNode, bool cloneMaterials, bool cloneTextures)
		{
			if (!(sourceNode is SphereNode))
				throw new BaseInvalidOperationException("sourceNode");
			base.CopyFrom(sourceNode, cloneMaterials, cloneTextures);

			// Fields are assigned directly, bypassing the setters, so ThetaMax is not normalized
			// again and only one SetDirty call is made.
			this.width = ((SphereNode)sourceNode).Width;
			this.height = ((SphereNode)sourceNode).Height;
			this.depth = ((SphereNode)sourceNode).Depth;
			this.thetaMax = ((SphereNode)sourceNode).ThetaMax;
			this.rotationSteps = ((SphereNode)sourceNode).RotationSteps;
			SetDirty(true);
		}

		/// <summary>
		/// Initializes a new instance of the SphereNode class using the specified node factory
		/// and the given tesselation factor per full revolution
		/// </summary>
		public SphereNode(ISceneNodeFactory creator, int segmentsCount = 32)
			: base(creator)
		{
			rotationSteps = segmentsCount;
			// Builds the geometry right away, so a new node is drawable without first being marked
			// dirty.
			Tesselate();
		}

		/// <summary>
		/// <inheritdoc />
		/// </summary>
		protected override void UpdateGeometry()
		{
			base.UpdateGeometry();

			// Each row spans PI/steps2 of latitude, so steps2 rows cover the half turn from pole
			// to pole. With 32 steps there are 16 rows, each about 0.196 radians.
			int steps2 = rotationSteps / 2;
			double deltaS = 1.0 / rotationSteps;
			double deltaT = 1.0 / steps2;
			double halfWidth = width / 2.0;
			double halfHeight = height / 2.0;
			double halfDepth = depth / 2.0;
			// Tessellation uses a clamped copy of the sweep so that the stored ThetaMax stays as
			// it was set.
			double thetaUsed = thetaMax;

			//make sure we don't divide by zero
			if (thetaUsed < 0.1)
				thetaUsed = 0.1;
			if (thetaUsed > Tau)
				thetaUsed = Tau;

			Vector3 p = new Vector3();
			Vector3 n = new Vector3();
			Vector2 t = new Vector2();
			for (int i = 0; i < steps2; i++)
			{
				// Latitude starts at -PI/2, so row 0 touches one pole and the last row touches the
				// other.
				double theta1 = ((i * System.Math.PI) / steps2) - (System.Math.PI / 2.0);
				double cosTheta1 = System.Math.Cos(theta1);
				double sinTheta1 = System.Math.Sin(theta1);

				double theta2 = (((i + 1) * System.Math.PI) / steps2) - (System.Math.PI / 2.0);
				double cosTheta2 = System.Math.Cos(theta2);
				double sinTheta2 = System.Math.Sin(theta2);

				for (int j = 0; j < rotationSteps; j++)
				{
					// Longitude is spread over the sweep angle only, so every segment is
					// thetaUsed/rotationSteps wide.
					double phi1 = (j * thetaUsed) / rotationSteps; /* Left Edge   */
					double cosPhi1 = System.Math.Cos(phi1);
					double sinPhi1 = System.Math.Sin(phi1);

					double phi2 = ((j + 1) * thetaUsed) / rotationSteps; /* Right Edge   */
					double cosPhi2 = System.Math.Cos(phi2);
					double sinPhi2 = System.Math.Sin(phi2);

					// In row 0 the theta1 edge collapses to a single pole point. Skipping this
					// corner leaves a triangle instead of a quad with two coincident vertices.
					if (i > 0) /* Don't draw a triangle at top pole!   */
					{
						n.x = cosTheta1 * cosPhi2;
						n.y = cosTheta1 * sinPhi2;
						n.z = sinTheta1;
						p.x = n.x * halfWidth;
						p.y = n.y * halfDepth;
						p.z = n.z * halfHeight;
						// U runs over 0 to 1 across the segments whatever the sweep, and V runs
						// from 1 to 0 between the poles.
						t.x = (j + 1) * deltaS;
						t.y = 1.0 - (i * deltaT);
						AddVertex(p, n, t);
					}
					if (i < steps2 - 1) /* Don't draw a triangle at bottom pole!   */
					{
						n.x = cosTheta2 * cosPhi2;
						n.y = cosTheta2 * sinPhi2;
						n.z = sinTheta2;
						p.x = n.x * halfWidth;
						p.y = n.y * halfDepth;
						p.z = n.z * halfHeight;
						t.x = (j + 1) * deltaS;
						t.y = 1.0 - ((i + 1) * deltaT);
						AddVertex(p, n, t);
					}

					// Each face gets three or four vertices. The corners are always added in the
					// order (phi2,theta1), (phi2,theta2), (phi1,theta2), (phi1,theta1), which
					// keeps the winding the same on every face.
					n.x = cosTheta2 * cosPhi1;
					n.y = cosTheta2 * sinPhi1;
					n.z = sinTheta2;
					p.x = n.x * halfWidth;
					p.y = n.y * halfDepth;
					p.z = n.z * halfHeight;
					t.x = j * deltaS;
					t.y = 1.0 - ((i + 1) * deltaT);
					AddVertex(p, n, t);

					n.x = cosTheta1 * cosPhi1;
					n.y = cosTheta1 * sinPhi1;
					n.z = sinTheta1;
					p.x = n.x * halfWidth;
					p.y = n.y * halfDepth;
					p.z = n.z * halfHeight;
					t.x = j * deltaS;
					t.y = 1.0 - (i * deltaT);
					AddVertex(p, n, t);

					AddFace();
				}

				// close section if not entire revolution
				if (thetaUsed < (Tau - 1e-5))
				{
					double cosPhi = System.Math.Cos(0.0);
					double sinPhi = System.Math.Sin(0.0);

					// first closure triangle
					p.x = 0.0; p.y = 0.0; p.z = 0.0;
					n.x = 0.0; n.y = -1.0; n.z = 0.0;
					t.x = 0.5; t.y = 0.5;
					AddVertex(p, n, t);

					p.x = cosTheta1 * halfWidth; p.y = 0.0; p.z = sinTheta1 * halfHeight;
					n.x = 0.0; n.y = -1.0; n.z = 0.0;
					// Maps the profile point onto a disc in texture space, centred at 0.5,0.5 with
					// radius 0.5.
					t.x = 0.5 + cosTheta1 / 2.0; t.y = 1.0 - (0.5 + sinTheta1 / 2.0);
					AddVertex(p, n, t);

					p.x = cosTheta2 * halfWidth; p.y = 0.0; p.z = sinTheta2 * halfHeight;
					n.x = 0.0; n.y = -1.0; n.z = 0.0;
					t.x = 0.5 + cosTheta2 / 2.0; t.y = 1.0 - (0.5 + sinTheta2 / 2.0);
					AddVertex(p, n, t);

					AddFace();

					// second closure triangle
					cosPhi = System.Math.Cos(thetaUsed);
					sinPhi = System.Math.Sin(thetaUsed);

					p.x = 0.0; p.y = 0.0; p.z = 0.0;
					// This is the in-plane normal of the end cut, (-sin, cos, 0) at angle
					// thetaUsed. At a sweep of PI it is (0,-1,0), the same as the first closure.
					n.x = -sinPhi; n.y = cosPhi; n.z = 0.0;
					t.x = 0.5; t.y = 0.5;
					AddVertex(p, n, t);

					p.x = cosTheta2 * cosPhi * halfWidth; p.y = cosTheta2 * sinPhi * halfDepth; p.z = sinTheta2 * halfHeight;
					n.x = -sinPhi; n.y = cosPhi; n.z = 0.0;
					// U is mirrored around 0.5 relative to the first closure, so the texture on
					// the second cut faces the opposite way.
					t.x = 0.5 - cosTheta2 / 2.0; t.y = 1.0 - (0.5 + sinTheta2 / 2.0);
					AddVertex(p, n, t);

					p.x = cosTheta1 * cosPhi * halfWidth; p.y = cosTheta1 * sinPhi * halfDepth; p.z = sinTheta1 * halfHeight;
					n.x = -sinPhi; n.y = cosPhi; n.z = 0.0;
					t.x = 0.5 - cosTheta1 / 2.0; t.y = 1.0 - (0.5 + sinTheta1 / 2.0);
					AddVertex(p, n, t);

					AddFace();
				}
			}// for i
		}// UpdateGeometry
	}
} // end of namespace Torvolio.CyVisu.Geometry
