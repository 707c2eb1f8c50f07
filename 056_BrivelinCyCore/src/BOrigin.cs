using System;
using System.Drawing;
using System.Runtime.Serialization;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The origin of the world coordinates of a document (kept in its internal foil): shown in the
	/// 2D views as the x axis (red) and y axis (green), one unit long, and snapped to.
	/// </summary>
	[Serializable]
	public class BOrigin : BaseObject
	{
		public BOrigin(Document doc)
			: base(doc)
		{
		}

		public BOrigin(BOrigin source)
			: base(source)
		{
		}

		protected BOrigin(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			if (viewMan == null)
			{
				return;
			}
			V2DObjectBehaviorFlags flags = V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Snapable;
			Vector3 origin = new Vector3(0.0, 0.0, 0.0);

			LineProperties xAxis = new LineProperties();
			xAxis.LineColor = Color.Red;
			viewMan.InsertLineSegment(this, origin, new Vector3(1.0, 0.0, 0.0), xAxis, flags);

			LineProperties yAxis = new LineProperties();
			yAxis.LineColor = Color.Green;
			viewMan.InsertLineSegment(this, origin, new Vector3(0.0, 1.0, 0.0), yAxis, flags);
		}

		/// <summary>
		/// The origin stays where it is.
		/// </summary>
		public override bool IsMutableBy(Modifications modification)
		{
			return false;
		}

		public override Vector3 GetMutationOrigin(Modifications modification)
		{
			return new Vector3(0.0, 0.0, 0.0);
		}

		public override string GetTypeName(TypeNameCase nameCase)
		{
			return ResourceHelper.GetString("Origin");
		}
	}
}
