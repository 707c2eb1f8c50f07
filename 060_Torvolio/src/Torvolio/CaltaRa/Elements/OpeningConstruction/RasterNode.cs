using System;
using System.Runtime.Serialization;
using Torvolio.PrilaZo;
using Torvolio.CyMath;

namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
	#region RasterNode

	/// <summary>
	/// Represents a node of a construction raster.
	/// </summary>
	[Serializable()]
	public class RasterNode : ICloneable, ISerializable
	{
		#region constructors

		/// <summary>
		/// Initializes a new instance of the RasterNode class.
		/// </summary>
		/// <param name="parentRaster">The raster object to which the instance belongs to.</param>
		public RasterNode(Raster parentRaster) :
			  this(parentRaster, 0, 0)
		{
		}

		/// <summary>
		/// Initializes a new instance of the RasterNode class using the specified initialization elements.
		/// </summary>
		/// <param name="parentRaster">The raster object to which the instance belongs to.</param>
		/// <param name="rasterNodeX">Position of the node in raster coordinates</param>
		/// <param name="rasterNodeY">Position of the node in raster coordinates</param>
		public RasterNode(Raster parentRaster, int rasterNodeX, int rasterNodeY)
		{
			this.parentRaster = parentRaster;
			this.rasterNodeX = rasterNodeX;
			this.rasterNodeY = rasterNodeY;
		}

		/// <summary>
		/// Initializes a new instance of the RasterNode class as an copy of the specified source instance.
		/// </summary>
		/// <param name="srcNode">Source node that is used to intialize the new instance of the RasterNode class.</param>
		/// <exception cref="BaseArgumentNullException"><paramref name="srcNode"/> is <b>null</b>.</exception>
		public RasterNode(RasterNode srcNode)
		{
			if (srcNode == null)
			{
				throw new BaseArgumentNullException("srcNode");

			}

			// The copy shares the source's parent raster reference.
			srcNode.CopyFieldsTo(this);

		}

		#endregion

		#region ISerializable implementation

		/// <summary>
		/// Initializes a new instance of the RasterNode class using deserialized data.
		/// </summary>
		/// <param name="info">A SerializationInfo object containing the information required to serialize the new RasterNode object.</param>
		/// <param name="context">A StreamingContext structure containing the source and destination of the serialized stream associated with the new RasterNode object.</param>
		protected RasterNode(SerializationInfo info, StreamingContext context)
		{
			// The parent raster is not serialized; ReconstructReferences sets it again.
			this.rasterNodeX = info.GetInt32("nodeX");
			this.rasterNodeY = info.GetInt32("nodeY");
		}

		#endregion

		#region methods

		/// <summary>
		/// Gets serialization data.
		/// </summary>
		/// <param name="info">A SerializationInfo object containing the information required to serialize the RasterNode object.</param>
		/// <param name="context">A StreamingContext structure containing the source and destination of the serialized stream associated with the new RasterNode object.</param>
		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("nodeX", this.rasterNodeX);
			info.AddValue("nodeY", this.rasterNodeY);
		}

		#endregion

		#region implementation of ICloneable

		/// <summary>
		/// Creates new clone of the object.
		/// </summary>
		/// <returns>A new instance of <c>RasterNode</c>.</returns>
		public virtual object Clone()
		{
			return new RasterNode(this);
		}

		#endregion

		#region overridden operator ==, !=

		/// <summary>
		/// Checks whether two instances are equal.
		/// </summary>
		/// <param name="node1">First instance to check</param>
		/// <param name="node2">Second instance to check</param>
		/// <returns>Returns whether <paramref name="node1"/> and <paramref name="node2"/> are equal or not.</returns>
		public static bool operator == (RasterNode node1, RasterNode node2)
		{
			// Casting to object avoids recursing into this operator when checking identity and
			// null.
			if ((object)node1 == (object)node2)
				return true;

			if ((object)node1 == null || (object)node2 == null)
				return false;

			return node1.Equals(node2);

		}

		/// <summary>
		/// Checks whether two instances are not equal.
		/// </summary>
		/// <param name="node1">First instance to check</param>
		/// <param name="node2">Second instance to check</param>
		/// <returns>Returns whether <paramref name="node1"/> and <paramref name="node2"/> are not equal or not.</returns>
		public static bool operator != (RasterNode node1, RasterNode node2)
		{
			return (!(node1 == node2));
		}

		#endregion

		#region overridden Object methods (Equals, GetHashCode, ToString)

		/// <summary>
		/// Determine whether the specified object is equal to the current object or not.
		/// </summary>
		/// <param name="obj">The object to compare with the current object.</param>
		/// <returns>Returns a value indicating whether the specified object is equal to the current object or not.</returns>
		public override bool Equals (object obj)
		{
			if (obj == this)
				return true;

			if (obj == null)
				return false;

			RasterNode node = obj as RasterNode;

			// Equality is judged by the node numbers alone; two nodes from different rasters with
			// the same numbers count as equal.
			return ((object)node != null && 
					this.rasterNodeX == node.rasterNodeX && 
					this.rasterNodeY == node.rasterNodeY);
		}

		/// <summary>
		/// Gets the hash value for the current object.
		/// </summary>
		public override int GetHashCode()
		{
			// The XOR of the coordinates means swapped coordinates, such as (2,3) and (3,2), share
			// a hash. Since equality uses the same fields, the hash stays consistent with Equals.
			return this.rasterNodeX.GetHashCode() ^ this.rasterNodeY.GetHashCode();
		}

		/// <summary>
		/// Converts the value of the current object to its equivalent string representation.
		/// </summary>
		public override string ToString()
		{
			return String.Format("RasterNode({0}, {1})", this.rasterNodeX, this.rasterNodeY);
		}

		#endregion

		#region properties

		/// <summary>
		/// Gets or sets the x-number of the node. 
		/// </summary>
		public int NodeX {
			get { return this.rasterNodeX; }
			set { this.rasterNodeX = value; }
		}

		/// <summary>
		/// Gets or sets the y-number of the node.
		/// </summary>
		public int NodeY {
			get { return this.rasterNodeY; }
			set { this.rasterNodeY = value; }
		}

		#endregion

		#region CopyValuesTo/CopyValuesFrom

		/// <summary>
		/// Copies all property values from this instance to the destination instance.
		/// </summary>
		/// <param name="destination">Target of copy operation.</param>
		/// <exception cref="BaseArgumentNullException"><paramref name="destination"/> is <b>null</b>.</exception>
		public virtual void CopyValuesTo(RasterNode destination)
		{
			if ((object)destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}
			if ((object)destination == (object)this)
				return;

			destination.CopyValuesFrom(this);
		}

		/// <summary>
		/// Copies all property values from the source instance to this instance.
		/// </summary>
		/// <param name="source">Source of copy operation.</param>
		/// <exception cref="BaseArgumentNullException"><paramref name="source"/> is <b>null</b>.</exception>
		public virtual void CopyValuesFrom(RasterNode source)
		{
			if ((object)source == null)
			{
				throw new BaseArgumentNullException("source");
			}
			if ((object)source == (object)this)
				return;

			source.CopyFieldsTo(this);
		}

		#endregion

		#region implementation of IConstructionElement (partial)

		/// <summary>
		/// Reconstructs all publicly inaccessible references.
		/// This recursive method is called after deserialization of an object.
		/// </summary>
		/// <param name="parentConstruction">Parent construction.</param>
		internal void ReconstructReferences(Construction parentConstruction)
		{
			// Throws if parentConstruction is null.
			this.parentRaster = parentConstruction.Raster;
		}

		#endregion

		#region helper for copy operations

		private void CopyFieldsTo(RasterNode destination)
		{
			destination.parentRaster = this.parentRaster;
			destination.rasterNodeX = this.rasterNodeX;
			destination.rasterNodeY = this.rasterNodeY;
		}

		#endregion

		#region variables

		/// <summary>The parent raster of the raster node.</summary>
		private Raster parentRaster;

		/// <summary>The x-number of the node.</summary>
		private int rasterNodeX;

		/// <summary>The y-number of the node.</summary>
		private int rasterNodeY;

		#endregion
	}

	#endregion
}
