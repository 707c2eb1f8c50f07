using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;

namespace Torvolio.CyCore.Views
{
	/// <summary>
	/// The properties of a 3D view (<see cref="BView3D"/>) as such: the name the user gave it. The
	/// visualisation, sun, raytrace and walkthrough settings are kept beside it in the foil's
	/// properties list.
	/// </summary>
	[Serializable]
	public class View3DProperties : BaseProperties
	{
		public View3DProperties()
			: base(typeof(BView3D), 0)
		{
		}

		public View3DProperties(View3DProperties source)
			: base(source)
		{
		}

		protected View3DProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		public override object Clone()
		{
			return new View3DProperties(this);
		}
	}
}
