/*
 * Dialog page for a heat source's temperature, placed as the only row of one group box;
 * ExchangeData copies it between HeatSourceProperties and a numeric editor limited to -100 to
 * 1000.
 */
using System;
using Torvolio.CyGUI.Controls;
using Brivelin.PlugIns.PsiTherm.Elements.SuperElements;

namespace Brivelin.PlugIns.PsiTherm.Elements.Pages
{
	/// <summary>
	/// Dialog page of a heat source: its temperature.
	/// </summary>
	public class HeatSourceElementPage : PsiDialogPage
	{
		private NumericEditor ctl0;

		public HeatSourceElementPage()
		{
			InitializeComponent();
		}

		protected override bool ExchangeData(bool updateDialogData)
		{
			HeatSourceProperties props = Data as HeatSourceProperties;
			if (props == null)
			{
				return false;
			}

			// False fills the editor from the properties; true writes the edited value back.
			if (!updateDialogData)
			{
				ctl0.Value = props.Temperature;
			}
			else
			{
				props.Temperature = ctl0.Value;
			}
			return true;
		}

		private void InitializeComponent()
		{
			this.SuspendLayout();

			AddGroupBox("Wärmequelle", 14, 70);
			this.ctl0 = AddRow("Temperatur [°C]", CreateEditor(-100, 1000, 1, NumericValueType.Common));

			EndLayout("HeatSourceElementPage", 100);
		}
	}
}
