/*
 * Tool for placing one ellipsoidal support from a single point. Its constructor reuses the base
 * properties registered for that support type, or creates new ones when none are found. It then
 * sets their height from the foil and builds the cursor last.
 */
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Support;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;

namespace Torvolio.PlugIns.ConstructionalParts.Support
{
	public class SupportEllipticalToolOnePoint : SupportToolOnePoint
	{
		public SupportEllipticalToolOnePoint(Document doc, BFoil foil, string undoText, Cursor cursor, Tool.ExclusiveMode exclusiveMode)
			: base(doc, foil, undoText, cursor, exclusiveMode)
		{
			props = (BaseSupportProperties)Application.BaseProps.FindBaseProperties(
				typeof (BaseSupport), (int) SupportType.Ellipsoidal);
			if (props == null)
			{
				props = new BaseSupportProperties(SupportType.Ellipsoidal, true);
			}

			props.Height = AECManager.GetHeightFromFoil(document, this.foil);
			CreateCursor();
		}
	}
}
