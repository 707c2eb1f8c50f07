/*
 * Edits a cut-out's width, depth, height, parapet height and automatic-height flag, and moves
 * these values between the editors and the BaseCutOutProperties held in Data. UpdateDialogData
 * writes the editors into the properties when its argument is true, and loads the properties into
 * the editors otherwise. The updatingDialogData flag makes any nested call return NoOperation
 * while a transfer runs. Width, depth, height and the checkbox report visual changes, while
 * parapet height reports a non-visual one. Checking automatic height disables the height and
 * parapet height editors.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;

namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
	/// <summary>
	/// Dialog page of a cut-out's sizes; Data must be a BaseCutOutProperties. With automatic
	/// height the height and parapet height are not edited.
	/// </summary>
	public class CutOutPropertiesPage : CyUserDialogPage
	{
		private NumericEditor numWidth;
		private NumericEditor numDepth;
		private NumericEditor numHeight;
		private NumericEditor numParapetHeight;
		private CheckBox chkAutoHeight;

		public CutOutPropertiesPage()
		{
			InitializeComponent();
			numWidth.ValueChanged += OnVisualParamChanged;
			numDepth.ValueChanged += OnVisualParamChanged;
			numHeight.ValueChanged += OnVisualParamChanged;
			numParapetHeight.ValueChanged += OnNonVisualParamChanged;
			chkAutoHeight.CheckedChanged += OnAutoHeightChanged;
		}

		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			if (updatingDialogData)
			{
				return UpdateDialogDataResult.NoOperation;
			}
			BaseCutOutProperties props = Data as BaseCutOutProperties;
			if (props == null)
			{
				return UpdateDialogDataResult.DataInvalid;
			}
			updatingDialogData = true;
			UpdateDialogDataResult result;
			if (updateDialogData)
			{
				props.Width = numWidth.Value;
				props.Depth = numDepth.Value;
				props.AutoHeight = chkAutoHeight.Checked;
				props.Height = numHeight.Value;
				props.ParapetHeight = numParapetHeight.Value;
				result = UpdateDialogDataResult.DataValidated;
			}
			else
			{
				numWidth.Value = props.Width;
				numDepth.Value = props.Depth;
				chkAutoHeight.Checked = props.AutoHeight;
				numHeight.Value = props.Height;
				numParapetHeight.Value = props.ParapetHeight;
				result = UpdateDialogDataResult.DialogUpdated;
			}
			// This runs after either transfer direction, so the editors' enabled state always
			// follows the checkbox.
			numHeight.Enabled = !chkAutoHeight.Checked;
			numParapetHeight.Enabled = !chkAutoHeight.Checked;
			updatingDialogData = false;
			return result;
		}

		private void OnAutoHeightChanged(object sender, EventArgs e)
		{
			numHeight.Enabled = !chkAutoHeight.Checked;
			numParapetHeight.Enabled = !chkAutoHeight.Checked;
			// Besides switching the editors, toggling the flag counts as a visual change, like the
			// size editors.
			OnVisualParamChanged(sender, e);
		}

		/// <summary>
		/// Adds a label and a length editor on one row.
		/// </summary>
		private NumericEditor AddLengthRow(string name, string labelKey, int top)
		{
			Label label = new Label();
			// Drops the three-character prefix, so "numWidth" gives "lblWidth". The name must have
			// at least three characters.
			label.Name = "lbl" + name.Substring(3);
			label.Text = ResourceHelper.GetString(labelKey);
			// The label sits 3 pixels below the editor's top. Rows are placed 26 pixels apart: 8,
			// 34, 60, 86, 112.
			label.Location = new Point(8, top + 3);
			label.Size = new Size(140, 18);
			NumericEditor editor = new NumericEditor();
			((System.ComponentModel.ISupportInitialize)editor).BeginInit();
			editor.BackColor = Color.Transparent;
			editor.Name = name;
			editor.Location = new Point(150, top);
			editor.Size = new Size(120, 21);
			editor.MinValue = 0d;
			editor.ValueType = NumericValueType.Length;
			((System.ComponentModel.ISupportInitialize)editor).EndInit();
			Controls.Add(label);
			Controls.Add(editor);
			return editor;
		}

		private void InitializeComponent()
		{
			SuspendLayout();
			numWidth = AddLengthRow("numWidth", "strWidth", 8);
			numDepth = AddLengthRow("numDepth", "strDepth", 34);
			chkAutoHeight = new CheckBox();
			chkAutoHeight.Name = "chkAutoHeight";
			chkAutoHeight.Text = ResourceHelper.GetString("strAutoHeight");
			chkAutoHeight.Location = new Point(8, 60);
			chkAutoHeight.Size = new Size(220, 21);
			numHeight = AddLengthRow("numHeight", "strHeight", 86);
			numParapetHeight = AddLengthRow("numParapetHeight", "strParapetHeight", 112);
			Controls.Add(chkAutoHeight);
			Name = "CutOutPropertiesPage";
			Size = new Size(360, 150);
			Text = ResourceHelper.GetString("strCutOutPropertiesPage");
			ResumeLayout(false);
		}
	}
}
