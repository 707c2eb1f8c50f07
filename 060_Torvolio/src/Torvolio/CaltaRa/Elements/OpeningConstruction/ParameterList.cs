using System;
using System.Runtime.Serialization;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;


namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
	#region ParameterList

	/// <summary>
	/// Collection class that represents a list of parameters.
	/// </summary>
	[Serializable()]
	public class ParameterList : BaseList<Parameter>
	{
		#region constructors

		/// <summary>
		/// Initializes a new instance of the ParameterList class.
		/// </summary>
		public ParameterList() :
			  base()
		{
		}

		/// <summary>
		/// Initializes a new instance of the ParameterList class that is empty and has the specified initial capacity.
		/// </summary>
		/// <param name="capacity">The number of elements that the new list can initially store.</param>
		public ParameterList(int capacity) :
			  base(capacity)
		{
		}

		/// <summary>
		/// Initializes a new instance of the ParameterList class as an copy of the specified source instance.
		/// </summary>
		/// <param name="source">Source instance that is used to intialize the new instance of the ParameterList class.</param>
		public ParameterList(ParameterList source) :
			  base(source)
		{
		}

		#endregion

		#region ISerializable implmentation

		/// <summary>
		/// Initializes a new instance of the ParameterList class using deserialized data.
		/// </summary>
		/// <param name="info">A SerializationInfo object containing the information required to serialize the new ParameterList object.</param>
		/// <param name="context">A StreamingContext structure containing the source and destination of the serialized stream associated with the new ParameterList object.</param>
		protected ParameterList(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}

		#endregion

		#region ICloneable implementation

		/// <summary>
		/// Creates new clone of the object.
		/// </summary>
		/// <returns>A new instance of <c>ParameterList</c>.</returns>
		public override object Clone()
		{
			return new ParameterList(this);
		}

		#endregion

		#region ICopyable implmentation

		/// <summary>
		/// Copy instance.
		/// </summary>
		public override object Copy()
		{
			ParameterList result = new ParameterList(this.Count);
			// Copy performs a deep copy into a new list sized to the current count, while Clone
			// uses the copy constructor.
			DeepCopyFieldsTo(result);
			return result;
		}

		#endregion

		#region ResetHandledStates

		/// <summary>
		/// Resets the handled states of all parameters to the value <b>false</b>.
		/// </summary>
		/// <see cref="Parameter.Handled"/>
		public void ResetHandledStates()
		{
			foreach (Parameter param in this)
			{
				// Called before transferring parameter data to casements, so each pass starts with
				// every parameter unhandled.
				param.Handled = false;
			}
		}

		#endregion

		#region ContainsUnhandledRasterParameters

		/// <summary>
		/// Returns whether this list contains unhandled raster parameters or not.
		/// </summary>
		/// <see cref="Parameter.Handled"/>
		public bool ContainsUnhandledRasterParameters()
		{
			foreach (Parameter param in this)
			{
				// Only ParameterRaster items count, and subclasses of it count as well.
				if (param is ParameterRaster && !param.Handled)
					return true;
			}
			return false;
		}

		#endregion

		#region ContainsUnhandledFrameParameters

		/// <summary>
		/// Returns whether this list contains unhandled frame parameters or not.
		/// </summary>
		/// <see cref="Parameter.Handled"/>
		public bool ContainsUnhandledFrameParameters()
		{
			foreach (Parameter param in this)
			{
				// Only ParameterFrame items count here, and raster parameters are ignored.
				if (param is ParameterFrame && !param.Handled)
					return true;
			}
			return false;
		}

		#endregion
	}

	#endregion
}
