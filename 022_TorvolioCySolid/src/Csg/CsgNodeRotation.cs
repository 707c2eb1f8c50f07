using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyVisu.Public;

namespace Torvolio.CySolid.Csg
{
	/// <summary>
	/// CSG tree node containing a rotated solid primitive.
	/// </summary>
	[Serializable]
	public class CsgNodeRotation : CsgNodeSolid
	{
		/// <summary>
		/// Polygon in XY plane positioned on Y axis.
		/// </summary>
		private readonly Poly2 poly;
		/// <summary>
		/// Count of rotation segments.
		/// </summary>
		private int segments;
		/// <summary>
		/// Angle of rotation.
		/// </summary>
		private double angle;


		// default param values

		private const int defaultSegments = 16;
		private const double defaultAngle = 2 * Math.PI;
		private const double defaultHeight = 1.0;

		#region Constructors

		/// <summary>
		/// Create new CSG tree node containing a rotation.
		/// </summary>
		/// <param name="parentNode">Parent node. It is optional and can be null.</param>
		public CsgNodeRotation(CsgTreeNode parentNode)
			: base(parentNode)
		{
			this.textureModeParams = new TextureModeParams(TextureMode.PerPlanarFace);

			this.name = ResourceHelper.GetString("strRotation");
			// The default profile is a 1 by 0.5 rectangle shifted up by 1, so it spans y 1..1.5
			// and stays off the X axis.
			this.poly = Poly2.CreateShapeRectangular(0, 0, 1, 0.5);
			this.poly.Winding = Util.WindingRule.NonZero;
			this.poly.Translate(0, 1);
			this.segments = defaultSegments;
			this.angle = defaultAngle;
		}

		/// <summary>
		/// Create copy of CSG tree node containing a rotation.
		/// </summary>
		/// <param name="source">Source node.</param>
		public CsgNodeRotation(CsgNodeRotation source)
			: base(source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source");

			this.poly = new Poly2(source.poly);
			this.segments = source.segments;
			this.angle = source.angle;
		}

		#endregion

		#region Serialization

		/// <summary>
		/// Deserialization constructor.
		/// </summary>
		/// <param name="info">Serialization info.</param>
		/// <param name="context">Streaming context.</param>
		protected CsgNodeRotation(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.textureModeParams = new TextureModeParams(TextureMode.PerPlanarFace);

			this.poly = (Poly2)info.GetValue("poly", typeof(Poly2));
			this.segments = info.GetInt32("segments");
			// The angle defaults to a full turn when the stream has no more than 7 members.
			this.angle = defaultAngle;

			try
			{
				if (info.MemberCount > 7)
					this.angle = info.GetDouble("angle");
			}
			catch (System.Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		/// <summary>
		/// Create copy of this object.
		/// </summary>
		/// <returns>Cloned object.</returns>
		override public object Clone()
		{
			return new CsgNodeRotation(this);
		}

		/// <summary>
		/// Populates a <see cref="SerializationInfo" /> with the data needed to serialize the target object.
		/// </summary>
		/// <param name="info">The <see cref="SerializationInfo" /> to populate with data.</param>
		/// <param name="context">The destination (<see cref="StreamingContext" />) for this serialization.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			info.AddValue("poly", poly);
			info.AddValue("segments", segments);
			info.AddValue("angle", angle);
		}

		#endregion

		#region Public properties

		/// <summary>
		/// Polygon in XY plane positioned on Y axis.
		/// </summary>
		public Poly2 Poly
		{
			get { return poly; }
		}

		/// <summary>
		/// Count of rotation segments.
		/// </summary>
		public int Segments
		{
			get { return segments; }
			set { segments = value; }
		}

		/// <summary>
		/// Angle of rotation.
		/// </summary>
		public double Angle
		{
			get { return angle; }
			set { angle = value; }
		}

		#endregion

		#region Public methods

		/// <summary>
		/// Create and return solid corresponding to this node.
		/// </summary>
		/// <param name="texTransformList">Texture Transform List. It contains texture transformations for PerPlanarFace mode.</param>
		/// <returns>Created solid.</returns>
		public override Solid ComputeSolid(Transform3DList texTransformList)
		{
			Solid solid = new Solid();
			
			// A full revolution is built first. When the angle is not a full turn, a wedge is
			// subtracted from it.
			solid.Rotation(new Poly3(poly, 0), segments, matIndex);

			if (!Util.NearEqual(angle, 2 * Math.PI))
			{
				Solid difSolid = CreateDifferenceSolid();

				solid.Difference(difSolid);

				// The cutting solid is only needed for the Difference call and is disposed right
				// after.
				difSolid.Dispose();
			}

			this.solidInfo = new CsgSolidInfo(solid, this);

			this.solidInfo.RecalcNormals();
			this.solidInfo.RecalcTexcoords();
			this.solidInfo.TransformToFinal();
			this.solidInfo.RecalcNormals();
			solid.Transform(transformation);

			return solid;
		}

		/// <summary>
		/// Copy node parameters to another node.
		/// </summary>
		/// <param name="destNode">Destination node.</param>
		public override void CopyNodeParams(CsgNodeSolid destNode)
		{
			if (destNode == null || this == destNode)
				return;

			CsgNodeRotation rotation = destNode as CsgNodeRotation;

			if (rotation == null)
				return;

			destNode.Name = this.name;
			destNode.MaterialIndex = this.matIndex;
			rotation.poly.CopyValuesFrom(this.poly);
			rotation.segments = this.segments;
			rotation.angle = this.angle;
		}

		/// <summary>
		/// Read default values of the node from configuration files.
		/// </summary>
		/// <param name="configCategory">Config category.</param>
		public override void ReadDefaults(CyConfigCategory configCategory)
		{
			if (configCategory == null)
				return;

			this.name = configCategory.GetValue<string>("Name", ResourceHelper.GetString("strRotation"));
			// Defaults cover the name, segments and angle. The profile is not stored.
			this.segments = configCategory.GetValue<int>("Segments", defaultSegments);
			this.angle = configCategory.GetValue<double>("Angle", defaultAngle);
		}

		/// <summary>
		/// Write default values of the node to configuration files.
		/// </summary>
		/// <param name="configCategory">Config category.</param>
		public override void WriteDefaults(CyConfigCategory configCategory)
		{
			if (configCategory == null)
				return;

			configCategory.SetValue("Name", this.name);
			configCategory.SetValue("Segments", this.segments);
			configCategory.SetValue("Angle", this.angle);
		}

		/// <summary>
		/// Depending solid width.
		/// </summary>
		public override double SolidWidth
		{
			get { return poly.GetBBox().Width; }
			set { }
		}

		/// <summary>
		/// Depending solid depth.
		/// </summary>
		public override double SolidDepth
		{
			get { return poly.GetBBox().Height; }
			set { }
		}

		/// <summary>
		/// Depending solid height.
		/// </summary>
		public override double SolidHeight
		{
			// Height reports the bounding box height, the same as depth. All three setters ignore
			// the value.
			get { return poly.GetBBox().Height; }
			set { }
		}

		#endregion

		#region Private methods

		private Solid CreateDifferenceSolid()
		{
			BBox2 polyBBox = poly.GetBBox();
			// r is twice the larger of the bounding box sides and the farthest y distance from the
			// axis, so the wedge reaches past the revolved body. For example, a 1 by 0.5 box
			// spanning y 1..1.5 gives r = 3. The x range is padded by 1 on each side.
			double r = 2 * Util.Max(Util.Max(polyBBox.Width, polyBBox.Height),
				Util.Max(Math.Abs(polyBBox.min.y), Math.Abs(polyBBox.max.y)));

			double xmin = polyBBox.min.x - 1;
			double xmax = polyBBox.max.x + 1;

			Poly3 rotPoly = new Poly3(8, true);

			// The wedge outline lies in the YZ plane at xmin. It starts on the +Y axis and adds
			// corner points by angle range. It ends on the boundary ray found with Tan.
			rotPoly.Points.Add(new Vector3(xmin, 0, 0));
			rotPoly.Points.Add(new Vector3(xmin, r, 0));
			if (angle > 5.497787143782138 || Util.NearEqual(angle, 5.497787143782138))
				rotPoly.Points.Add(new Vector3(xmin, r, -r * Util.Tan(2 * Math.PI - angle)));
			else
			{
				rotPoly.Points.Add(new Vector3(xmin, r, -r));
				if (angle > 3.9269908169872414 || Util.NearEqual(angle, 3.9269908169872414))
					rotPoly.Points.Add(new Vector3(xmin, r * Util.Tan(angle - 4.71238898038469), -r));
				else
				{
					rotPoly.Points.Add(new Vector3(xmin, -r, -r));
					if (angle > 2.356194490192345 || Util.NearEqual(angle, 2.356194490192345))
						rotPoly.Points.Add(new Vector3(xmin, -r, -r * Util.Tan(angle - Math.PI)));
					else
					{
						rotPoly.Points.Add(new Vector3(xmin, -r, r));
						if (angle > 0.7853981633974483 || Util.NearEqual(angle, 0.7853981633974483))
							rotPoly.Points.Add(new Vector3(xmin, -r * Util.Tan(angle - Math.PI / 2), r));
						else
						{
							rotPoly.Points.Add(new Vector3(xmin, r, r));
							if (angle < 0.7853981633974483)
								rotPoly.Points.Add(new Vector3(xmin, r, r * Util.Tan(angle)));
						}
					}
				}
			}



			Solid difSolid = new Solid();

			Vector3 direction = new Vector3(xmax - xmin, 0, 0);

			// The outline is swept along +X across the padded width, so it cuts the whole profile.
			difSolid.Sweep(rotPoly, direction, matIndex, matIndex, matIndex);

			difSolid.Revert();


			return difSolid;
		}
		#endregion
	}
}
