/*
 * Dialog page for a U-value section, laid out as seven rows of one group box: lettering, inner and
 * outer surface resistances, a free U-value switch with its value, a length and a temperature
 * factor. ExchangeData copies each of them between the controls and UValueSectionProperties.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyGUI.Controls;

namespace Brivelin.PlugIns.PsiTherm.Elements.Pages
{
	/// <summary>
	/// Dialog page of a U-value section: lettering, surface resistances, U-value, length and temperature factor.
	/// </summary>
	public class UValueSectionPage : PsiDialogPage
	{
		private TextBox ctl0;
		private NumericEditor ctl1;
		private NumericEditor ctl2;
		private CheckBox ctl3;
		private NumericEditor ctl4;
		private NumericEditor ctl5;
		private NumericEditor ctl6;

		public UValueSectionPage()
		{
			InitializeComponent();
		}

		protected override bool ExchangeData(bool updateDialogData)
		{
			UValueSectionProperties props = Data as UValueSectionProperties;
			if (props == null)
			{
				return false;
			}

			if (!updateDialogData)
			{
				ctl0.Text = props.Lettering;
				ctl1.Value = props.Rsi;
				ctl2.Value = props.Rse;
				ctl3.Checked = props.IsFreeUValue;
				ctl4.Value = props.UValue;
				ctl5.Value = props.UValueLenght;
				ctl6.Value = props.FxValue;
			}
			else
			{
				props.Lettering = ctl0.Text;
				props.Rsi = ctl1.Value;
				props.Rse = ctl2.Value;
				props.IsFreeUValue = ctl3.Checked;
				props.UValue = ctl4.Value;
				props.UValueLenght = ctl5.Value;
				props.FxValue = ctl6.Value;
			}
			return true;
		}

		/// <summary>
		/// Each AddRow call puts its row 30 pixels below the last, starting at y 30, so the seventh
		/// row sits at y 210 inside the 250-pixel group.
		/// </summary>
		private void InitializeComponent()
		{
			this.SuspendLayout();

			AddGroupBox("U-Wert-Schnitt", 14, 250);
			this.ctl0 = AddRow("Beschriftung", new TextBox());
			this.ctl1 = AddRow("Rsi [m²K/W]", CreateEditor(0, 10, 2, NumericValueType.Common));
			this.ctl2 = AddRow("Rse [m²K/W]", CreateEditor(0, 10, 2, NumericValueType.Common));
			this.ctl3 = AddRow("Freier U-Wert", new CheckBox());
			this.ctl4 = AddRow("U-Wert [W/(m²K)]", CreateEditor(0, 100, 3, NumericValueType.Common));
			this.ctl5 = AddRow("Länge", CreateEditor(0, 1000, 3, NumericValueType.Length));
			this.ctl6 = AddRow("Temperaturfaktor Fx", CreateEditor(0, 10, 2, NumericValueType.Common));

			EndLayout("UValueSectionPage", 280);
		}
	}
}
