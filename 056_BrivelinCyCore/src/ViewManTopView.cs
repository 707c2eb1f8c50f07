using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyMath;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The view manager of the top (plan) view: a 2D view manager looking down the z axis. Its
	/// objects are drawn with the fills the view gives them (<see cref="GetFillProperties"/>).
	/// </summary>
	[Serializable]
	public class ViewManTopView : ViewMan2D
	{
		public ViewManTopView(Document doc, Matrix4 viewTrans)
			: base(doc, viewTrans)
		{
		}

		public ViewManTopView(ViewManTopView source)
			: base(source)
		{
		}

		protected ViewManTopView(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		/// <summary>
		/// The fill this view gives the object's areas; null for the object's own fill.
		/// </summary>
		public virtual HatchFillProperties GetFillProperties(BaseObject baseObject)
		{
			return null;
		}

		public override object Clone()
		{
			ViewManTopView dup = new ViewManTopView(this);
			dup.viewManGuid = Guid.NewGuid();
			return dup;
		}
	}
}
