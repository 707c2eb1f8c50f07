using System;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Geometry;
using Torvolio.CyVisu.Public;

namespace SceneFactories
{
	/// <summary>
	/// Implements a torus using triangles
	/// </summary>
	sealed class TorusNode : ParametricNode
	{
		private const double Tau = 2.0 * System.Math.PI;

		/// <summary>
		/// The defaults give a tube radius of 0.175 around a centre circle of radius 0.5, so the
		/// outer extent is 0.675 and the hole radius is 0.325.
		/// </summary>
		private double ringRadius = 0.175;
		private double outerRadius = 0.5;
		private int sides = 16;
		private int rings = 32;

		/// <summary>
		/// Gets/sets the ring radius (ie. the smaller/inner radius of the torus)
		/// </summary>
		public double RingRadius
		{
			get { return ringRadius; }
			set
			{
				ringRadius = value;
				SetDirty(true);
			}
		}

		/// <summary>
		/// Gets/sets the outer radius (ie. the larger radius of the torus)
		/// </summary>
		public double OuterRadius
		{
			get { return outerRadius; }
			set
			{
				outerRadius = value;
				SetDirty(true);
			}
		}

		/// <summary>
		/// Gets/sets the number of sides on the torus
		/// </summary>
		public int Sides
		{
			get { return sides; }
			set
			{
				// No check is made here. UpdateGeometry divides Tau by this value, so zero gives
				// an infinite step.
				sides = value;
				SetDirty(true);
			}
		}

		/// <summary>
		/// Gets/sets the number of points on the ring
		/// </summary>
		public int Rings
		{
			get { return rings; }
			set
			{
				rings = value;
				SetDirty(true);
			}
		}

		/// <summary>
		/// Makes this node a copy of the given source node.
		/// </summary>
		public override void CopyFrom(ISceneNode sourceNode, bool cloneMaterials, bool cloneTextures)
		{
			if (!(sourceNode is TorusNode))
				throw new BaseInvalidOperationException("sourceNode");
			base.CopyFrom(sourceNode, cloneMaterials, cloneTextures);

			this.ringRadius = ((TorusNode)sourceNode).RingRadius;
			this.outerRadius = ((TorusNode)sourceNode).OuterRadius;
			this.sides = ((TorusNode)sourceNode).Sides;
			this.rings = ((TorusNode)sourceNode).Rings;
			SetDirty(true);
		}

		/// <summary>
		/// Initializes a new instance of the TorusNode class using the specified node factory.
		/// </summary>
		public TorusNode(ISceneNodeFactory creator)
			: base(creator)
		{
			// Builds the geometry right away, as SphereNode does.
			Tesselate();
		}

		/// <summary>
		/// Updates the geometry (as it was marked dirty).
		/// </summary>
		protected override void UpdateGeometry()
		{
			base.UpdateGeometry();

			double phiStep = Tau / sides;
			// With the defaults, each side spans Tau/16, about 0.393 radians, and each ring spans
			// Tau/32, about 0.196 radians.
			double thetaStep = Tau / rings;

			double du = 1.0 / rings;
			double dv = 1.0 / sides;

			double theta1 = 0.0;
			double cosTheta1 = 1.0;
			double sinTheta1 = 0.0;
			double u1 = 0.0;
			for (int ring = 0; ring < rings; ring++)
			{
				double theta2 = theta1 + thetaStep;
				double cosTheta2 = System.Math.Cos(theta2);
				double sinTheta2 = System.Math.Sin(theta2);
				double u2 = u1 + du;

				double phi1 = 0.0;
				double cosPhi1 = System.Math.Cos(phi1);
				double sinPhi1 = System.Math.Sin(phi1);
				// rho is the distance from the Z axis: outer radius plus the tube offset at this
				// phi. With the defaults it is 0.675 at phi=0 and 0.325 at phi=PI.
				double rho1 = outerRadius + ringRadius * cosPhi1;
				double v1 = 0.0;
				for (int side = 0; side < sides; side++)
				{
					double phi2 = phi1 + phiStep;
					double cosPhi2 = System.Math.Cos(phi2);
					double sinPhi2 = System.Math.Sin(phi2);
					double rho2 = outerRadius + ringRadius * cosPhi2;
					double v2 = v1 + dv;

					// Y is negated (-sin theta), so rings advance clockwise when viewed from +Z.
					// Together with the corner order, this sets the face winding.
					AddVertex(cosTheta2 * rho1, -sinTheta2 * rho1, ringRadius * sinPhi1,
						cosTheta2 * cosPhi1, -sinTheta2 * cosPhi1, sinPhi1,
						u2, v1);
					AddVertex(cosTheta1 * rho1, -sinTheta1 * rho1, ringRadius * sinPhi1,
						cosTheta1 * cosPhi1, -sinTheta1 * cosPhi1, sinPhi1,
						u1, v1);
					AddVertex(cosTheta1 * rho2, -sinTheta1 * rho2, ringRadius * sinPhi2,
						cosTheta1 * cosPhi2, -sinTheta1 * cosPhi2, sinPhi2,
						u1, v2);
					AddVertex(cosTheta2 * rho2, -sinTheta2 * rho2, ringRadius * sinPhi2,
						cosTheta2 * cosPhi2, -sinTheta2 * cosPhi2, sinPhi2,
						u2, v2);
					AddFace();

					// Angles and texture coordinates are carried over from the previous step
					// rather than recomputed, so the closing edge lands on Tau by summation and
					// may differ slightly from the starting edge.
					phi1 = phi2;
					cosPhi1 = cosPhi2;
					sinPhi1 = sinPhi2;
					rho1 = rho2;
					v1 = v2;
				}// side

				theta1 = theta2;
				cosTheta1 = cosTheta2;
				sinTheta1 = sinTheta2;
				u1 = u2;
			}// ring
		}// UpdateGeometry

	}
}// end of namespace SceneFactories
