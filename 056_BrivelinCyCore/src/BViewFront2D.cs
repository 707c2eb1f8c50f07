using System;
using System.Runtime.Serialization;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The foil of a front (elevation) view: the objects shown there
	/// (<see cref="V2D.IFrontViewRepresentable"/>) name it as their <c>ViewFoil</c>.
	/// </summary>
	[Serializable]
	public class BViewFront2D : BView2D
	{
		public BViewFront2D(IView view, Document doc, string name, WorkingPlane workingPlane)
			: base(view, doc, name, workingPlane)
		{
		}

		public BViewFront2D(BViewFront2D source)
			: base(source)
		{
		}

		protected BViewFront2D(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}
	}
}
