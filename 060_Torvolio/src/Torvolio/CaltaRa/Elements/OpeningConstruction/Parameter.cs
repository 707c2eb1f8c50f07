using System;
using System.Runtime.Serialization;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;


namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
	#region Parameter

	/// <summary>
	/// Serves as base class for all parameter types supported by class <c>Construction</c>.
	/// </summary>
	[Serializable()]
	public abstract class Parameter : ICloneable, ICopyable<Parameter>, ISerializable
	{
		#region constructors

		/// <summary>
		/// Initializes a new instance of the Parameter class using the specified initialization data.
		/// </summary>
		/// <param name="parentConstruction">Parent <c>Construction</c></param>
		/// <param name="name">Name of the parameter</param>
		/// <param name="node0x">Node number of first point</param>
		/// <param name="node0y">Node number of first point</param>
		/// <param name="node1x">Node number of second point</param>
		/// <param name="node1y">Node number of second point</param>
		/// <param name="length">Value for calculating the width of the casement</param>
		/// <param name="distance">Parameter to translate the calculated line into user drawed line</param>
		public Parameter(Construction parentConstruction, string name, int node0x, int node0y, int node1x, int node1y, double length, double distance) :
			this(parentConstruction, name, node0x, node0y, node1x, node1y, -1, -1, length, distance)
		{
		}

		/// <summary>
		/// Initializes a new instance of the Parameter class using the specified initialization data.
		/// </summary>
		/// <param name="parentConstruction">Parent <c>Construction</c></param>
		/// <param name="name">Name of the parameter</param>
		/// <param name="node0x">Node number of first point</param>
		/// <param name="node0y">Node number of first point</param>
		/// <param name="node1x">Node number of second point</param>
		/// <param name="node1y">Node number of second point</param>
		/// <param name="node2x">Node number of third point. Value -1 denotes that no parameter value is assigned to the parameter </param>
		/// <param name="node2y">Node number of third point. Value -1 denotes that no parameter value is assigned to the parameter </param>
		/// <param name="length">Value for calculating the width of the casement</param>
		/// <param name="distance">Parameter to translate the calculated line into user drawed line</param>
		public Parameter(Construction parentConstruction, string name, int node0x, int node0y, int node1x, int node1y, int node2x, int node2y, double length, double distance)
		{
			if (parentConstruction == null)
			{
				throw new BaseArgumentNullException("parentConstruction");
			}

			this.parent = parentConstruction;
			this.name = name;
			this.node0 = new RasterNode(parentConstruction.Raster, node0x, node0y);
			this.node1 = new RasterNode(parentConstruction.Raster, node1x, node1y);
			// A negative value in either coordinate means there is no third node.
			if (node2x < 0 || node2y < 0)
			{
				this.node2 = null;
			}
			else
			{
				this.node2 = new RasterNode(parentConstruction.Raster, node2x, node2y);

				// Normalize order of parameter nodes
				if ((node1y == node2y && node1x > node2x) ||
					(node1x == node2x && node1y > node2y))
				{
					// The swap copies values through a temporary node because the fields are
					// readonly and cannot be reassigned.
					RasterNode tNode = new RasterNode(node2);
					node2.CopyValuesFrom(node1);
					node1.CopyValuesFrom(tNode);
				}
			}
			this.length = length;
			this.distance = distance;
			this.fixedLengthsOnly = false;
			this.fixedLengths = null;
		}

		/// <summary>
		/// Initializes a new instance of the Parameter class.
		/// </summary>
		/// <param name="srcParam">Source instance to be copied to the new instance.</param>
		/// <exception cref="BaseArgumentNullException"><paramref name="srcParam"/> is <b>null</b>.</exception>
		public Parameter(Parameter srcParam)
		{
			if (srcParam == null)
			{
				throw new BaseArgumentNullException("srcParam");
			}

			// The nodes are created before CopyFieldsTo runs, because the copy helper updates
			// existing nodes in place and would fail on null node0 or node1.
			this.node0 = new RasterNode(srcParam.node0);
			this.node1 = new RasterNode(srcParam.node1);
			this.node2 = (srcParam.node2 != null) ? new RasterNode(srcParam.node2) : null;

			srcParam.CopyFieldsTo(this);
		}

		#endregion

		#region ISerializable implementation

		/// <summary>
		/// Initializes a new instance of the Parameter class using deserialized data.
		/// </summary>
		/// <param name="info">A SerializationInfo object containing the information required to serialize the new Parameter object.</param>
		/// <param name="context">A StreamingContext structure containing the source and destination of the serialized stream associated with the new Parameter object.</param>
		protected Parameter(SerializationInfo info, StreamingContext context)
		{
			this.name = info.GetString("name");
			this.node0 = (RasterNode)info.GetValue("node0", typeof(RasterNode));
			this.node1 = (RasterNode)info.GetValue("node1", typeof(RasterNode));
			// node2 may come back null, matching a parameter that has no third node.
			this.node2 = (RasterNode)info.GetValue("node2", typeof(RasterNode));
			this.length = info.GetDouble("length");
			this.distance = info.GetDouble("distance");
			this.fixedLengthsOnly = info.GetBoolean("fixedLengthsOnly");
			// The parent is not serialized; ReconstructReferences sets it again.
			this.fixedLengths = (BaseList<Double>)info.GetValue("fixedLengths", typeof(BaseList<Double>));
		}

		#endregion

		#region methods

		/// <summary>
		/// Copies all property values from this instance to the destination instance.
		/// </summary>
		/// <param name="destination">Target of copy operation.</param>
		/// <exception cref="CyUtil.BaseArgumentNullException"><paramref name="destination"/> is <b>null</b>.</exception>
		public virtual void CopyValuesTo(Parameter destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}
			if (destination == this)
				return;

			destination.CopyValuesFrom(this);
		}

		/// <summary>
		/// Copies all property values from the source instance to this instance.
		/// </summary>
		/// <param name="source">Source of copy operation.</param>
		/// <exception cref="CyUtil.BaseArgumentNullException"><paramref name="source"/> is <b>null</b>.</exception>
		public virtual void CopyValuesFrom(Parameter source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}
			if (source == this)
				return;

			source.CopyFieldsTo(this);
		}

		/// <summary>
		/// Gets serialization data.
		/// </summary>
		/// <param name="info">A SerializationInfo object containing the information required to serialize the Parameter object.</param>
		/// <param name="context">A StreamingContext structure containing the source and destination of the serialized stream associated with the new Parameter object.</param>
		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("name", this.name);
			info.AddValue("node0", this.node0);
			info.AddValue("node1", this.node1);
			info.AddValue("node2", this.node2);
			info.AddValue("length", this.length);
			info.AddValue("distance", this.distance);
			info.AddValue("fixedLengthsOnly", this.fixedLengthsOnly);
			info.AddValue("fixedLengths", this.fixedLengths);
		}

		#endregion

		#region implementation of ICloneable

		/// <summary>
		/// Creates new clone of the object.
		/// </summary>
		/// <returns>A new instance of the specific parameter type.</returns>
		public abstract object Clone();

		#endregion

		#region properties

		/// <summary>
		/// Gets or sets or sets the name of the parameter.
		/// </summary>
		/// <value>The parameter name.</value>
		public string Name {
			get { return this.name; }
			set { name = value; }
		}

		/// <summary>
		/// Gets the first rasterized parameter node.
		/// </summary>
		/// <value>The rasterized parameter node 0.</value>
		/// <seealso cref="Construction.Raster"/>
		public RasterNode Node0 {
			get { return this.node0; }
		}

		/// <summary>
		/// Gets the second rasterized parameter node.
		/// </summary>
		/// <value>The rasterized parameter node 1.</value>
		/// <seealso cref="Construction.Raster"/>
		public RasterNode Node1 {
			get { return this.node1; }
		}

		/// <summary>
		/// Gets the third rasterized parameter node.
		/// </summary>
		/// <value>The rasterized parameter node 2.</value>
		/// <seealso cref="Construction.Raster"/>
		public RasterNode Node2 {
			get { return this.node2; }
		}

		/// <summary>
		/// Gets or sets the length of the parameter.
		/// </summary>
		public double Length {
			get { return this.length; }
			set { this.length = value; }
		}

		/// <summary>
		/// Gets or sets the distance for translating the parameter.
		/// </summary>
		public double Distance {
			get { return this.distance; }
			set { this.distance = value; }
		}

		/// <summary>
		/// Returns whether the parameter is limited to fixed lengths only or not.
		/// </summary>
		public bool FixedLengthsOnly {
			get { return this.fixedLengthsOnly; }
			set { fixedLengthsOnly = value; }
		}

		/// <summary>
		/// Gets the available fixed lengths.
		/// </summary>
		public BaseList<double> FixedLengths {
			get {
				// The list is created lazily, so callers always get a non-null list even when none
				// was deserialized or copied.
				if (this.fixedLengths == null)
					this.fixedLengths = new BaseList<double>();
				return this.fixedLengths;
			}
		}

		/// <summary>
		/// Returns whether the parameter is a horizontal one or not.
		/// </summary>
		public virtual bool IsHorizontal {
			get { return node0.NodeY == node1.NodeY; }
		}

		/// <summary>
		/// Returns whether the parameter is a vertical one or not.
		/// </summary>
		public virtual bool IsVertical {
			get { return node0.NodeX == node1.NodeX; }
		}

		/// <summary>
		/// Gets or sets a value whether the parameter has been handled during update of fitting values or not. 
		/// So handled means that the parameter data has been transferred to a casement.
		/// </summary>
		public bool Handled {
			get { return this.handled; }
			set { this.handled = value; }
		}

		/// <summary>
		/// Gets whether all parameter nodes are valid which means that
		/// the parameter represents a part of the containing bulding construction.
		/// </summary>
		public bool HasValidRasterNodes {
			get {
				Raster raster = (parent != null) ? parent.Raster : null;
				// With no parent or raster, the nodes cannot be checked and count as invalid.
				if (raster == null)
					return false;

				if (node0 != null)
				{
					// An index equal to the field count is allowed, because a raster with n fields
					// has n+1 node lines, numbered 0 to n.
					if (node0.NodeX < 0 || node0.NodeX > raster.FieldsX.Count)
						return false;
					if (node0.NodeY < 0 || node0.NodeY > raster.FieldsY.Count)
						return false;
				}

				if (node1 != null)
				{
					if (node1.NodeX < 0 || node1.NodeX > raster.FieldsX.Count)
						return false;
					if (node1.NodeY < 0 || node1.NodeY > raster.FieldsY.Count)
						return false;
				}

				if (node2 != null)
				{
					if (node2.NodeX < 0 || node2.NodeX > raster.FieldsX.Count)
						return false;
					if (node2.NodeY < 0 || node2.NodeY > raster.FieldsY.Count)
						return false;
				}

				return true;
			}
		}

		#endregion

		#region GetBBox

		/// <summary>
		/// Gets the axes aligned bounds of the parameter.
		/// </summary>
		public BBox2 GetBBox()
		{
			Line2 base_line = CreateBaseLine();

			// A zero-length base line gets a 0.2 by 0.2 box around its shifted point, because
			// there is no line to build parallels from.
			if (!Util.NearZero(base_line.Length))
			{
				// The return value of this call is ignored, and base_line is passed as an argument
				// to it.
				base_line.CreateParallel(this.distance, base_line);
				// The box covers a 0.2-wide band on both sides of the base line.
				Line2 line1 = base_line.CreateParallel(0.1);
				Line2 line2 = base_line.CreateParallel(-0.1);

				BBox2 bbox = line1.GetBBox();
				bbox.AddBounds(line2.GetBBox());

				return bbox;

			}
			else
			{
				// A degenerate line is shifted by distance along y when the parameter is
				// horizontal, otherwise along x.
				if (IsHorizontal)
				{
					base_line.Translate(0, this.distance);
				}
				else
				{
					base_line.Translate(this.distance, 0);
				}

				return new BBox2(base_line.p1.x - 0.1, base_line.p1.y - 0.1, base_line.p1.x + 0.1, base_line.p1.y + 0.1);
			}
		}

		#endregion

		#region CreateBaseLine

		/// <summary>
		/// Creates the base line of the parameter in model coordinates.
		/// </summary>
		public abstract Line2 CreateBaseLine();

		#endregion

		#region GetTypeName

		/// <summary>
		/// Gets the type name of the parameter. 
		/// This name is used to display the parameter in a GUI control.
		/// </summary>
		public abstract string GetTypeName();

		#endregion

		#region implementation of IConstructionElement (partial)

		/// <summary>
		/// Reconstructs all publicly inaccessible references.
		/// This recursive method is called after deserialization of an object.
		/// </summary>
		/// <param name="parentConstruction">Parent construction of this parameter.</param>
		public virtual void ReconstructReferences(Construction parentConstruction)
		{
			// Only the parent construction is set here; the raster nodes keep whatever parent
			// raster they had.
			this.parent = parentConstruction;
		}

		#endregion

		#region helper for copy operations

		private void CopyFieldsTo(Parameter destination)
		{
			destination.parent = this.parent;
			destination.name = this.name;

			// The nodes are readonly, so they are updated by value. The destination must already
			// own node0 and node1.
			destination.node0.CopyValuesFrom(this.node0);
			destination.node1.CopyValuesFrom(this.node1);
			// node2 is copied only when both sides have one. Otherwise the destination keeps its
			// own node2, or keeps none.
			if (destination.node2 != null && node2 != null)
			{
				destination.node2.CopyValuesFrom(this.node2);
			}
			destination.length = this.length;
			destination.distance = this.distance;
			destination.fixedLengthsOnly = this.fixedLengthsOnly;
			// The list is copied element by element, so the two parameters never share one
			// fixed-lengths list.
			if (this.fixedLengths != null)
			{
				if (destination.fixedLengths == null)
					destination.fixedLengths = new BaseList<double>(this.fixedLengths.Count);
				else
					destination.fixedLengths.Clear();
				destination.fixedLengths.AddRange(this.fixedLengths);
			}
			else
			{
				destination.fixedLengths = null;
			}
		}

		#endregion

		#region variables

		/// <summary>The parent construction of the parameter.</summary>
		protected Construction parent;

		/// <summary>The parameter name.</summary>
		/// <see cref="Name"/>
		protected string name;

		/// <summary>First rasterized parameter node.</summary>
		/// <see cref="Node0"/>
		protected readonly RasterNode node0;

		/// <summary>Second rasterized parameter node.</summary>
		/// <see cref="Node1"/>
		protected readonly RasterNode node1;

		/// <summary>Third rasterized parameter node.</summary>
		/// <see cref="Node2"/>
		protected readonly RasterNode node2;

		/// <summary>The length of the parameter.</summary>
		/// <see cref="Length"/>
		protected double length;

		/// <summary>The distance for translation of the parameter.</summary>
		/// <see cref="Distance"/>
		protected double distance;

		/// <summary>Whether to fix the lengths of parameter or not.</summary>
		/// <see cref="FixedLengthsOnly"/>
		protected bool fixedLengthsOnly;

		/// <summary>List of available fixed lengths.</summary>
		/// <see cref="FixedLengths"/>
		protected BaseList<double> fixedLengths;

		/// <summary>
		/// This is runtime state only: it is not serialized or copied, and each new instance starts
		/// unhandled.
		/// </summary>
		private bool handled = false;

		#endregion
	}

	#endregion

	#region ParameterFrame

	/// <summary>
	/// Represents parameters of the casement frames that surround the opening.
	/// </summary>
	[Serializable()]
	public class ParameterFrame : Parameter
	{
		#region constructors

		/// <summary>
		/// Initializes a new instance of the ParameterFrame class using the specified initialization data.
		/// </summary>
		/// <param name="parentConstruction">Parent <c>Construction</c></param>
		/// <param name="name">Name of the parameter.</param>
		/// <param name="node0x">Node number of first point.</param>
		/// <param name="node0y">Node number of first point.</param>
		/// <param name="node1x">Node number of second point.</param>
		/// <param name="node1y">Node number of second point.</param>
		/// <param name="length">Value for calculating the width of the casement.</param>
		/// <param name="distance">Parameter to translate the calculated line into user drawed line.</param>
		public ParameterFrame(Construction parentConstruction, string name, int node0x, int node0y, int node1x, int node1y, double length, double distance) :
			base(parentConstruction, name, node0x, node0y, node1x, node1y, length, distance)
		{
			framePos = new Vector2();
			refSize = new Vector2();
		}

		/// <summary>
		/// Initializes a new instance of the ParameterFrame class using the specified initialization data.
		/// </summary>
		/// <param name="parentConstruction">Parent <c>Construction</c>.</param>
		/// <param name="name">Name of the parameter.</param>
		/// <param name="node0x">Node number of first point.</param>
		/// <param name="node0y">Node number of first point.</param>
		/// <param name="node1x">Node number of second point.</param>
		/// <param name="node1y">Node number of second point.</param>
		/// <param name="node2x">Node number of third point. Value -1 denotes that no parameter value is assigned to the parameter.</param>
		/// <param name="node2y">Node number of third point. Value -1 denotes that no parameter value is assigned to the parameter.</param>
		/// <param name="length">Value for calculating the width of the casement.</param>
		/// <param name="distance">Parameter to translate the calculated line into user drawed line.</param>
		public ParameterFrame(Construction parentConstruction, string name, int node0x, int node0y, int node1x, int node1y, int node2x, int node2y, double length, double distance) :
			base(parentConstruction, name, node0x, node0y, node1x, node1y, node2x, node2y, length, distance)
		{
			framePos = new Vector2();
			refSize = new Vector2();
		}

		/// <summary>
		/// Initializes a new instance of the ParameterFrame class as an copy of the specified source instance.
		/// </summary>
		/// <param name="source">Source instance that is used to intialize the new instance of the ParameterFrame class.</param>
		/// <exception cref="BaseArgumentNullException"><paramref name="source"/> is <b>null</b>.</exception>
		public ParameterFrame(ParameterFrame source) :
			base(source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}

			// The vectors are cloned, so the copy does not share frame geometry with the source.
			this.framePos = new Vector2(source.framePos);
			this.refSize = new Vector2(source.refSize);
		}

		#endregion

		#region ISerializable implementation

		/// <summary>
		/// Initializes a new instance of the ParameterFrame class using deserialized data.
		/// </summary>
		/// <param name="info">A SerializationInfo object containing the information required to serialize the new ParameterFrame object.</param>
		/// <param name="context">A StreamingContext structure containing the source and destination of the serialized stream associated with the new Parameter object.</param>
		protected ParameterFrame(SerializationInfo info, StreamingContext context) :
			base(info, context)
		{
			framePos = (Vector2)info.GetValue("framePos", typeof(Vector2));

			try
			{
				// Older streams without refSize hold 9 members, which are the 8 base entries plus
				// framePos. In that case refSize starts at zero, and ReconstructReferences fills
				// it in later.
				if (info.MemberCount > 9)
				{
					this.refSize = (Vector2)info.GetValue("refSize", typeof(Vector2));
				}
				else
				{
					this.refSize = new Vector2();
				}
			}
			catch
			{
				// When reading fails, this copies the field as it currently stands.
				this.refSize = new Vector2(refSize);
			}
		}

		#endregion

		#region methods

		/// <summary>
		/// Copies all property values from the source instance to this instance.
		/// </summary>
		/// <param name="source">Source of copy operation.</param>
		/// <exception cref="CyUtil.BaseArgumentNullException"><paramref name="source"/> is <b>null</b>.</exception>
		public override void CopyValuesFrom(Parameter source)
		{
			// The base copy runs before the type check, so with a wrong source type the shared
			// fields are already overwritten when the exception is thrown.
			base.CopyValuesFrom(source);
			if (source == this)
				return;

			ParameterFrame frameSource = source as ParameterFrame;

			if (frameSource == null)
			{
				throw new BaseArgumentException("Parameter has not type 'ParameterFrame'.", "source");
			}

			// Both framePos and refSize are taken from the source.
			framePos.CopyValuesFrom(frameSource.framePos);
			refSize.CopyValuesFrom(frameSource.refSize);
		}

		/// <summary>
		/// Gets serialization data.
		/// </summary>
		/// <param name="info">A SerializationInfo object containing the information required to serialize the ParameterFrame object.</param>
		/// <param name="context">A StreamingContext structure containing the source and destination of the serialized stream associated with the new ParameterFrame object.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("framePos", this.framePos);
			info.AddValue("refSize", this.refSize);
		}

		#endregion

		#region implementation of Parameter

		/// <summary>
		/// Creates new clone of the object.
		/// </summary>
		/// <returns>A new instance of <c>ParameterFrame</c>.</returns>
		public override object Clone()
		{
			return new ParameterFrame(this);
		}

		#endregion

		#region properties

		/// <summary>
		/// Gets the frame position of the parameter which is used to determine the actual length of this parameter.
		/// </summary>
		/// <value>The frame position of the parameter in raster coordinates.</value>
		public Vector2 FramePos {
			get { return this.framePos; }
		}

		/// <summary>
		/// Gets the reference size of the parameter which is used to scale the frame position.
		/// </summary>
		/// <value>A <c>Vector2</c> which holds the size of the building outline that the construction was originally created with.</value>
		/// <remarks>The reference size exists because when the building outline is edited in the model view, 
		/// the graphical raster of the related parameter construction must be extended or contracted proportionally.</remarks>
		public Vector2 RefSize {
			get { return this.refSize; }
		}

		#endregion

		#region GetFramePosScaled

		/// <summary>
		/// Gets the frame position which is scaled to the current size of the building outline.
		/// </summary>
		/// <returns>A <c>Vector2</c> which holds the scaled frame position of the parameter in raster coordinates.</returns>
		public Vector2 GetFramePosScaled()
		{
			if (this.parent != null)
			{
				// This scales by the current raster size divided by the reference size. For
				// example, with framePos.x=50, refSize.x=100 and Raster.Width=200, the result is
				// x=100. A zero refSize component divides by zero.
				return new Vector2(framePos.x * (parent.Raster.Width / refSize.x), framePos.y * (parent.Raster.Height / refSize.y));
			}
			else
			{
				return new Vector2(framePos.x, framePos.y);
			}
		}

		#endregion

		#region GetFramePosChanged

		/// <summary>
		/// Gets the frame position which' relation to the a parameter node has changed due to user editing.
		/// </summary>
		/// <returns>A <c>Vector2</c> which holds the changed framePos of the parameter.</returns>
		public Vector2 GetFramePosChanged()
		{
			// The frame end is placed at node0 plus or minus length along the parameter axis, with
			// the sign taken from which side of node0 the scaled framePos lies. With node0.x=10,
			// length=30 and framePos.x=5, the result is x=-20.
			if (this.parent != null)
			{
				Vector2 node0Pos = parent.Raster.GetRasterPoint(node0);
				Vector2 framePosScaled = GetFramePosScaled();

				if (this.IsHorizontal)
				{
					// This compares against the scaled framePos, as IsHorizontal does.
					if (framePosScaled.x < node0Pos.x)
						node0Pos.x -= this.length;
					else
						node0Pos.x += this.length;
				}
				else
				{
					if (framePosScaled.y < node0Pos.y)
						node0Pos.y -= this.length;
					else
						node0Pos.y += this.length;
				}
				return node0Pos;
			}
			else
				return new Vector2(framePos.x, framePos.y);

		}

		#endregion

		#region implementation of Parmaeter (partial)

		/// <summary>
		/// Creates the base line of the parameter in model coordinates.
		/// </summary>
		public override Line2 CreateBaseLine()
		{
			// A parent is required here, because a parentless frame parameter throws when its
			// raster is read.
			Vector2 p1 = parent.Raster.GetRasterPoint(node0);
			Vector2 p2 = GetFramePosChanged();
			return new Line2(p1, p2);
		}

		/// <summary>
		/// Gets the type name of the parameter. 
		/// This name is used to display the parameter in a GUI control.
		/// </summary>
		/// <returns>String representation of the type name as it is specified in the resource file assigned to the <c>ResourceHelper</c> class./></returns>
		public override string GetTypeName()
		{
			return ResourceHelper.GetString("strParameterFrame");
		}

		#endregion

		#region implementation of Parameter (overridden)

		/// <summary>
		/// Returns whether the parameter is a horizontal one or not.
		/// </summary>
		public override bool IsHorizontal {
			get {
				if (this.parent != null)
				{
					Vector2 node0Pos = parent.Raster.GetRasterPoint(node0);
					Vector2 framePosPos = GetFramePosScaled();

					// Horizontality is measured against the scaled frame position rather than
					// node1, because a frame parameter runs from node0 to its frame position.
					return Util.NearEqual(node0Pos.y, framePosPos.y);
				}
				else
					return false;
			}
		}

		/// <summary>
		/// Returns whether the parameter is a vertical one or not.
		/// </summary>
		public override bool IsVertical {
			get {
				if (this.parent != null)
				{
					Vector2 node0Pos = parent.Raster.GetRasterPoint(node0);
					Vector2 framePosPos = GetFramePosScaled();

					return Util.NearEqual(node0Pos.x, framePosPos.x);
				}
				else
					return true;
			}
		}

		#endregion

		#region implementation of Parameter (overridden)

		/// <summary>
		/// Reconstructs all publicly inaccessible references.
		/// This recursive method is called after deserialization of an object.
		/// </summary>
		/// <param name="parentConstruction">Parent construction of this parameter.</param>
		/// <remarks>In this method, the missing value of property <c>RefSize</c> will be set, 
		/// if the value was not serialized.</remarks>
		public override void ReconstructReferences(Construction parentConstruction)
		{
			base.ReconstructReferences (parentConstruction);

			// A zero reference size marks a stream that lacked it. The construction's current size
			// is then taken as the baseline, which makes scaling start at a factor of 1.
			if (refSize.NearEqual(Vector2.zeroVector) && parentConstruction != null)
			{
				refSize.x = parentConstruction.Width;
				refSize.y = parentConstruction.Height;
			}
		}

		#endregion

		#region variables

		/// <summary>The frame position.</summary>
		/// <see cref="FramePos"/>
		private readonly Vector2 framePos;

		/// <summary>Reference size of the outer frame.</summary>
		/// <see cref="RefSize"/>
		private readonly Vector2 refSize;

		#endregion
	}

		#endregion
}
