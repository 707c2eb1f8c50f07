using Torvolio.CyCore.Tools;
using Torvolio.CyMath;

namespace Torvolio.CyCore.Sections
{
	/// <summary>
	/// Draws a straight section (<see cref="BSection"/>): the two ends of the section line, which
	/// looks to its left side; the section takes the registered section properties. The tool then
	/// takes the next section line.
	/// </summary>
	public class ToolSection : ToolTwoPoints
	{
		public ToolSection(Document doc, BFoil foil)
			: base(doc, foil, ResourceHelper.GetString("Section"), null, ExclusiveMode.Exclusive)
		{
			Tool.EnsureVisibiliy(Application.ActiveView, typeof(BSection));
		}

		protected override Result TransferPoint(Vector3 point)
		{
			Result result = base.TransferPoint(point);
			if (result == Result.Done)
			{
				Vector3 p1 = new Vector3(this.points[0]);
				Vector3 p2 = new Vector3(this.points[1]);
				p2.z = p1.z;
				if (!p1.NearEqual(p2))
				{
					SectionProperties props = Application.BaseProps != null ?
						Application.BaseProps.FindBaseProperties(typeof(BSection), 0) as SectionProperties : null;
					this.document.Insert(new BSection(this.document, p1, p2, props), this.foil, this.undoText);
					this.UpdateAllViews(ViewUpdateReason.InvalidateView);
				}
				this.points.Clear();
				this.count = 0;
				result = Result.GoOn;
			}
			return result;
		}
	}
}
