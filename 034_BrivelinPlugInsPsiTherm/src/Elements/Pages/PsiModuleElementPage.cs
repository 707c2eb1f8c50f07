/*
 * Dialog page for a window module, built as six rows of one group box. ExchangeData maps two text
 * boxes, a length editor, two enum drop-downs and a check box to PsiModuleProperties; the
 * drop-downs list the enum names, so a selected index is cast straight to the enum value and back.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyGUI.Controls;

namespace Brivelin.PlugIns.PsiTherm.Elements.Pages
{
	/// <summary>
	/// Dialog page of a window module: name, description, distance L_x, calculation type, reference type and attachment. Outside the module mode the module values are shown but not edited.
	/// </summary>
	public class PsiModuleElementPage : PsiDialogPage
	{
		private TextBox ctl0;
		private TextBox ctl1;
		private NumericEditor ctl2;
		private ComboBox ctl3;
		private ComboBox ctl4;
		private CheckBox ctl5;

		/// <summary>
		/// With isModule false, everything but name and description is shown disabled; ExchangeData
		/// still writes all six values back.
		/// </summary>
		public PsiModuleElementPage(bool isModule)
		{
			InitializeComponent();
			ctl2.Enabled = isModule;
			ctl3.Enabled = isModule;
			ctl4.Enabled = isModule;
			ctl5.Enabled = isModule;
		}

		protected override bool ExchangeData(bool updateDialogData)
		{
			PsiModuleProperties props = Data as PsiModuleProperties;
			if (props == null)
			{
				return false;
			}

			if (!updateDialogData)
			{
				ctl0.Text = props.Name;
				ctl1.Text = props.Description;
				ctl2.Value = props.L_x;
				ctl3.SelectedIndex = (int)props.ModuleCalcType;
				ctl4.SelectedIndex = (int)props.BB2Typ;
				ctl5.Checked = props.IsAttachment;
			}
			else
			{
				props.Name = ctl0.Text;
				props.Description = ctl1.Text;
				props.L_x = ctl2.Value;
				props.ModuleCalcType = (ePsiThermModuleCalcType)ctl3.SelectedIndex;
				props.BB2Typ = (eModuleReferencTyp)ctl4.SelectedIndex;
				props.IsAttachment = ctl5.Checked;
			}
			return true;
		}

		private void InitializeComponent()
		{
			this.SuspendLayout();

			AddGroupBox("Modul", 14, 220);
			this.ctl0 = AddRow("Name", new TextBox());
			this.ctl1 = AddRow("Beschreibung", new TextBox());
			this.ctl2 = AddRow("Abstand L_x", CreateEditor(0, 100, 3, NumericValueType.Length));
			this.ctl3 = AddRow("Berechnungsart", CreateEnumComboBox(typeof(ePsiThermModuleCalcType)));
			this.ctl4 = AddRow("Bezug", CreateEnumComboBox(typeof(eModuleReferencTyp)));
			this.ctl5 = AddRow("Anbauteil", new CheckBox());

			EndLayout("PsiModuleElementPage", 250);
		}
	}
}
