using System;
using System.Runtime.Serialization;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Surfaces;

namespace Torvolio.PlugIns.SurfaceEditor
{
	/// <summary>
	/// The properties of a BaseSurface: size, offset, contours and material of the shared surface settings.
	/// </summary>
	[Serializable]
	public class SurfaceProperties : BaseSurfaceProperties
	{
		/// <summary>
		/// Initializes a new instance for BaseSurface objects with the program's default material.
		/// </summary>
		public SurfaceProperties()
			: base(typeof(BaseSurface), 0, AECManager.MaterialDatabase.GetDefaultMaterialName("CyMaterial"))
		{
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		public SurfaceProperties(SurfaceProperties source)
			: base(source)
		{
		}

		/// <summary>
		/// Serialization constructor.
		/// </summary>
		protected SurfaceProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		public override object Clone()
		{
			return new SurfaceProperties(this);
		}
	}
}
