using System;
using System.Runtime.Serialization;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// The properties of a 2D image (<see cref="BaseImage"/>): a filled shape whose fill holds the
	/// picture (FillProps.Image) and whose outline frames it.
	/// </summary>
	[Serializable]
	public class Image2DProperties : Filled2DProperties
	{
		public Image2DProperties(Type baseObjectType, int subType, Filled2DType filled2DType)
			: base(baseObjectType, subType, filled2DType)
		{
		}

		public Image2DProperties(Image2DProperties source)
			: base(source)
		{
		}

		protected Image2DProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		public override object Clone()
		{
			return new Image2DProperties(this);
		}
	}
}
