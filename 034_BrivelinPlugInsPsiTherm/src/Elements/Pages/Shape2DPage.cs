/*
 * Dialog page for a shape's outline: ExchangeData copies line colour and width between the
 * LineProps of Shape2DProperties and a colour selector and numeric editor, each a row of one group
 * box.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Controls.ColorSelection;

namespace Brivelin.PlugIns.PsiTherm.Elements.Pages
{
	/// <summary>
	/// Dialog page of the outline of a PsiTherm shape: line colour and width.
	/// </summary>
	public class Shape2DPage : PsiDialogPage
	{
		private ColorSelector ctl0;
		private NumericEditor ctl1;

		public Shape2DPage()
		{
			InitializeComponent();
		}

		protected override bool ExchangeData(bool updateDialogData)
		{
			Shape2DProperties props = Data as Shape2DProperties;
			if (props == null)
			{
				return false;
			}

			if (!updateDialogData)
			{
				ctl0.Color = props.LineProps.LineColor;
				ctl1.Value = props.LineProps.Width;
			}
			else
			{
				props.LineProps.LineColor = ctl0.Color;
				// LineProps keeps the width as float, so the editor's double is narrowed.
				props.LineProps.Width = (float)ctl1.Value;
			}
			return true;
		}

		private void InitializeComponent()
		{
			this.SuspendLayout();

			AddGroupBox("Umriss", 14, 100);
			this.ctl0 = AddRow("Linienfarbe", new ColorSelector());
			this.ctl1 = AddRow("Linienbreite", CreateEditor(0, 10, 2, NumericValueType.Common));

			EndLayout("Shape2DPage", 130);
		}
	}
}
