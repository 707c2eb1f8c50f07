/*
 * Dialog page for a heat boundary. Nine controls are laid out in rows by InitializeComponent, and
 * ExchangeData copies values between them and a BoundaryPropertries object. The name and the two
 * temperature/surface-resistance pairs, labelled Psi and fRsi, go into the properties' Data
 * record; the room number, factor flag, factor and lettering flag are direct properties.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyGUI.Controls;
using Brivelin.PlugIns.PsiTherm.Elements.Boundarys;

namespace Brivelin.PlugIns.PsiTherm.Elements.Pages
{
	/// <summary>
	/// Dialog page of a heat boundary: name, temperatures and surface resistances of its boundary condition, room number, temperature factor and lettering.
	/// </summary>
	public class BoundaryElementPage : PsiDialogPage
	{
		/// <summary>
		/// The fields ctl0 to ctl8 match the rows added in InitializeComponent, in the same order.
		/// </summary>
		private TextBox ctl0;
		private NumericEditor ctl1;
		private NumericEditor ctl2;
		private NumericEditor ctl3;
		private NumericEditor ctl4;
		private NumericEditor ctl5;
		private CheckBox ctl6;
		private NumericEditor ctl7;
		private CheckBox ctl8;

		public BoundaryElementPage()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Returns false unless the page data is BoundaryPropertries. The flag selects the
		/// direction, as on the other Psi dialog pages.
		/// </summary>
		protected override bool ExchangeData(bool updateDialogData)
		{
			BoundaryPropertries props = Data as BoundaryPropertries;
			if (props == null)
			{
				return false;
			}

			if (!updateDialogData)
			{
				ctl0.Text = props.Data.name;
				ctl1.Value = props.Data.psiTemp;
				ctl2.Value = props.Data.psiRs;
				ctl3.Value = props.Data.fTemp;
				ctl4.Value = props.Data.fRs;
				ctl5.Value = props.RoomNumber;
				ctl6.Checked = props.TakeFx;
				ctl7.Value = props.FactorFx;
				ctl8.Checked = props.WithCustomizeLettering;
			}
			else
			{
				props.Data.name = ctl0.Text;
				props.Data.psiTemp = ctl1.Value;
				props.Data.psiRs = ctl2.Value;
				props.Data.fTemp = ctl3.Value;
				props.Data.fRs = ctl4.Value;
				// The room number editor allows 0 to 1000 with no decimals, and the value is
				// rounded to the int property.
				props.RoomNumber = (int)Math.Round(ctl5.Value);
				props.TakeFx = ctl6.Checked;
				props.FactorFx = ctl7.Value;
				props.WithCustomizeLettering = ctl8.Checked;
			}
			return true;
		}

		private void InitializeComponent()
		{
			this.SuspendLayout();

			AddGroupBox("Randbedingung", 14, 310);
			this.ctl0 = AddRow("Bezeichnung", new TextBox());
			this.ctl1 = AddRow("Temperatur Psi [°C]", CreateEditor(-100, 100, 1, NumericValueType.Common));
			this.ctl2 = AddRow("Rs Psi [m²K/W]", CreateEditor(0, 10, 2, NumericValueType.Common));
			this.ctl3 = AddRow("Temperatur fRsi [°C]", CreateEditor(-100, 100, 1, NumericValueType.Common));
			this.ctl4 = AddRow("Rs fRsi [m²K/W]", CreateEditor(0, 10, 2, NumericValueType.Common));
			this.ctl5 = AddRow("Raumnummer", CreateEditor(0, 1000, 0, NumericValueType.Common));
			this.ctl6 = AddRow("Temperaturfaktor übernehmen", new CheckBox());
			this.ctl7 = AddRow("Temperaturfaktor Fx", CreateEditor(0, 10, 2, NumericValueType.Common));
			this.ctl8 = AddRow("Ausführliche Beschriftung", new CheckBox());

			EndLayout("BoundaryElementPage", 340);
		}
	}
}
