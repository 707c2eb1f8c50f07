/*
 * Dialog page for a heat area's mesh density, hole and window flags and drawing priority, laid out
 * as four rows of one group box; ExchangeData copies them to and from SuperElementBaseProperties.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyGUI.Controls;
using Brivelin.PlugIns.PsiTherm.Elements.SuperElements;

namespace Brivelin.PlugIns.PsiTherm.Elements.Pages
{
	/// <summary>
	/// Dialog page of a heat area (super element): mesh density, hole, window and drawing priority.
	/// </summary>
	public class SuperElementPage : PsiDialogPage
	{
		private ComboBox ctl0;
		private CheckBox ctl1;
		private CheckBox ctl2;
		private NumericEditor ctl3;

		public SuperElementPage()
		{
			InitializeComponent();
		}

		protected override bool ExchangeData(bool updateDialogData)
		{
			SuperElementBaseProperties props = Data as SuperElementBaseProperties;
			if (props == null)
			{
				return false;
			}

			if (!updateDialogData)
			{
				// The enum value cast to int selects the matching entry of the list of enum names.
				ctl0.SelectedIndex = (int)props.MeshDensity;
				ctl1.Checked = props.IsHole;
				ctl2.Checked = props.IsWindow4108;
				ctl3.Value = props.DrawingPriority;
			}
			else
			{
				props.MeshDensity = (eSuperEleMeshDensity)ctl0.SelectedIndex;
				props.IsHole = ctl1.Checked;
				props.IsWindow4108 = ctl2.Checked;
				// The editor keeps a double with no decimals in the range -1000 to 1000; rounding
				// turns it into the integer priority.
				props.DrawingPriority = (int)Math.Round(ctl3.Value);
			}
			return true;
		}

		private void InitializeComponent()
		{
			this.SuspendLayout();

			AddGroupBox("Wärmebereich", 14, 160);
			this.ctl0 = AddRow("Netzdichte", CreateEnumComboBox(typeof(eSuperEleMeshDensity)));
			this.ctl1 = AddRow("Aussparung", new CheckBox());
			this.ctl2 = AddRow("Fenster (DIN 4108)", new CheckBox());
			this.ctl3 = AddRow("Zeichenreihenfolge", CreateEditor(-1000, 1000, 0, NumericValueType.Common));

			EndLayout("SuperElementPage", 190);
		}
	}
}
