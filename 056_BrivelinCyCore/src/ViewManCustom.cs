using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;

namespace Torvolio.CyCore
{
	/// <summary>
	/// A 2D view manager of a view that shows single objects in their own coordinates (e.g. a
	/// preview of an element): the objects draw themselves without their placement, like in the
	/// top view, and the view transformation is the one its creator gives.
	/// </summary>
	[Serializable]
	public class ViewManCustom : ViewMan2D
	{
		public ViewManCustom(Document doc, Matrix4 viewTrans)
			: base(doc, viewTrans)
		{
		}

		public ViewManCustom(ViewManCustom source)
			: base(source)
		{
		}

		protected ViewManCustom(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		public override object Clone()
		{
			ViewManCustom dup = new ViewManCustom(this);
			dup.viewManGuid = Guid.NewGuid();
			return dup;
		}
	}
}
