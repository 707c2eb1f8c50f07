using System;
using System.Runtime.Serialization;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;


namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
	#region ParameterRaster

	/// <summary>
	/// Represents parameters of the construction elements of building object.
	/// </summary>
	[Serializable()]
	public class ParameterRaster : Parameter
	{
		#region constructors

		/// <summary>
		/// Initializes a new instance of the ParameterRaster class using the specified initialization data.
		/// </summary>
		/// <param name="parentConstruction">Parent <c>Construction</c>.</param>
		/// <param name="name">Name of the parameter.</param>
		/// <param name="node0x">Node number of first point.</param>
		/// <param name="node0y">Node number of first point.</param>
		/// <param name="node1x">Node number of second point.</param>
		/// <param name="node1y">Node number of second point.</param>
		/// <param name="length">Value for calculating the width of the casement.</param>
		/// <param name="distance">Parameter to translate the calculated line into user drawed line.</param>
		public ParameterRaster(Construction parentConstruction, string name, int node0x, int node0y, int node1x, int node1y, double length, double distance) :
			base(parentConstruction, name, node0x, node0y, node1x, node1y, length, distance)
		{
		}

		/// <summary>
		/// Initializes a new instance of the ParameterRaster class using the specified initialization data.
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
		public ParameterRaster(Construction parentConstruction, string name, int node0x, int node0y, int node1x, int node1y, int node2x, int node2y, double length, double distance) :
			base(parentConstruction, name, node0x, node0y, node1x, node1y, node2x, node2y, length, distance)
		{
		}

		/// <summary>
		/// Initializes a new instance of the ParameterRaster class as an copy of the specified source instance.
		/// </summary>
		/// <param name="source">Source instance that is used to intialize the new instance of the ParameterRaster class.</param>
		/// <exception cref="BaseArgumentNullException"><paramref name="source"/> is <b>null</b>.</exception>
		public ParameterRaster(ParameterRaster source) :
			base(source)
		{
			// This check only runs after the base constructor, which already throws for a null
			// source.
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}
		}

		#endregion

		#region ISerializable implementation

		/// <summary>
		/// Initializes a new instance of the ParameterRaster class using deserialized data.
		/// </summary>
		/// <param name="info">A SerializationInfo object containing the information required to serialize the new ParameterRaster object.</param>
		/// <param name="context">A StreamingContext structure containing the source and destination of the serialized stream associated with the new ParameterRaster object.</param>
		protected ParameterRaster(SerializationInfo info, StreamingContext context) :
			base(info, context)
		{
		}

		#endregion

		#region implementation of Parameter

		/// <summary>
		/// Creates new clone of the object.
		/// </summary>
		/// <returns>A new instance of <c>ParameterRaster</c>.</returns>
		public override object Clone()
		{
			return new ParameterRaster(this);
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
			// The base copy runs before the type check, so a wrong source type has already
			// overwritten the shared fields when the exception is thrown.
			base.CopyValuesFrom(source);
			if (source == this)
				return;

			if (!(source is ParameterRaster))
			{
				throw new BaseArgumentException("Parameter has not type 'ParameterRaster'.", "source");
			}
		}

		#endregion

		#region implementation of Parameter

		/// <summary>
		/// Creates the base line of the parameter in model coordinates.
		/// </summary>
		public override Line2 CreateBaseLine()
		{
			Vector2 p1;
            Vector2 p2;

			// When a third node exists, the line runs from node1 to node2, which the constructor
			// sorted into ascending order. Otherwise it runs from node0 to node1.
			if (this.node2 != null)
			{
				p1 = parent.Raster.GetRasterPoint(node1);
				p2 = parent.Raster.GetRasterPoint(node2);
			}
			else
			{
                p1 = parent.Raster.GetRasterPoint(node0);
                p2 = parent.Raster.GetRasterPoint(node1);
			}

			return new Line2(p1, p2);
		}

		/// <summary>
		/// Gets the type name of the parameter. 
		/// This name is used to display the parameter in a GUI control.
		/// </summary>
		/// <returns>String representation of the type name as it is specified in the resource file assigned to the <c>ResourceHelper</c> class./></returns>
		public override string GetTypeName()
		{
			return ResourceHelper.GetString("strParameterRaster");
		}

		#endregion
	}

	#endregion
}
