/*
 * Dialog page for a thermal bridge detail, edited in three group boxes: position lettering and
 * length, calculation switches with the convergence limit, and drawing settings for isotherms,
 * heat flow lines and arrows. Unlike the other pages it places its controls itself, at fixed
 * coordinates, through its own helpers and not through the base class rows. ExchangeData copies
 * every control to or from PsiDetailProperties, in the direction its flag gives.
 */
using System;
using System.Windows.Forms;
using Infragistics.Win.Misc;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;

namespace Brivelin.PlugIns.PsiTherm.Elements.Pages
{
	/// <summary>
	/// Dialog page of a thermal bridge detail: its position lettering, the calculation settings
	/// and how the results are drawn.
	/// </summary>
	public class PsiDetailPage : PsiDialogPage
	{
		private UltraGroupBox groupPosition;
		private TextBox txtPosNum;
		private TextBox txtPosName;
		private NumericEditor numLength;

		private UltraGroupBox groupCalculation;
		private CheckBox chkMultiTemp;
		private CheckBox chkCheckConvergence;
		private CheckBox chkAutoRefine;
		private NumericEditor numLimitConvergence;
		private CheckBox chkTopologyOptimization;

		private UltraGroupBox groupDrawing;
		private NumericEditor numIsoStep;
		private CheckBox chkIsoLettering;
		private CheckBox chkFreeIso1;
		private NumericEditor numFreeIso1;
		private CheckBox chkFreeIso2;
		private NumericEditor numFreeIso2;
		private NumericEditor numHeatFlowSteps;
		private NumericEditor numArrowGridDist;
		private NumericEditor numArrowMaxLen;

		public PsiDetailPage()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Returns false and touches nothing when Data is not PsiDetailProperties; the base page
		/// then reports no operation.
		/// </summary>
		protected override bool ExchangeData(bool updateDialogData)
		{
			PsiDetailProperties props = Data as PsiDetailProperties;
			if (props == null)
			{
				return false;
			}

			if (!updateDialogData)
			{
				txtPosNum.Text = props.GenePosNum;
				txtPosName.Text = props.GenePosName1;
				numLength.Value = props.GeneLength;
				chkMultiTemp.Checked = props.CalcWithMultiTemp;
				chkCheckConvergence.Checked = props.CalcCheckConvergence;
				chkAutoRefine.Checked = props.CalcWithAutoRefine;
				numLimitConvergence.Value = props.CalcLimitConvergence;
				chkTopologyOptimization.Checked = props.CalcAdaptiveTopologyOptimization;
				numIsoStep.Value = props.DrawIsoStepDistance;
				chkIsoLettering.Checked = props.DrawIsoWithLettering;
				// The two free isotherms are the first two entries of the paired DrawFreeIsoWith
				// and DrawFreeIsoTemp arrays; each check box goes to the same index as the
				// temperature editor beside it.
				chkFreeIso1.Checked = props.DrawFreeIsoWith[0];
				numFreeIso1.Value = props.DrawFreeIsoTemp[0];
				chkFreeIso2.Checked = props.DrawFreeIsoWith[1];
				numFreeIso2.Value = props.DrawFreeIsoTemp[1];
				numHeatFlowSteps.Value = props.DrawHeatFlowIsoStepCount;
				numArrowGridDist.Value = props.DrawHeatFlowArrowGridDist;
				numArrowMaxLen.Value = props.DrawHeatFlowArrowMaxLen;
			}
			else
			{
				props.GenePosNum = txtPosNum.Text;
				props.GenePosName1 = txtPosName.Text;
				props.GeneLength = numLength.Value;
				props.CalcWithMultiTemp = chkMultiTemp.Checked;
				props.CalcCheckConvergence = chkCheckConvergence.Checked;
				props.CalcWithAutoRefine = chkAutoRefine.Checked;
				props.CalcLimitConvergence = numLimitConvergence.Value;
				props.CalcAdaptiveTopologyOptimization = chkTopologyOptimization.Checked;
				props.DrawIsoStepDistance = numIsoStep.Value;
				props.DrawIsoWithLettering = chkIsoLettering.Checked;
				props.DrawFreeIsoWith[0] = chkFreeIso1.Checked;
				props.DrawFreeIsoTemp[0] = numFreeIso1.Value;
				props.DrawFreeIsoWith[1] = chkFreeIso2.Checked;
				props.DrawFreeIsoTemp[1] = numFreeIso2.Value;
				// The editor holds a double, so the count is rounded to an integer, e.g. 12.6
				// becomes 13; Math.Round sends halves to the even neighbour, so 12.5 becomes 12.
				props.DrawHeatFlowIsoStepCount = (int)Math.Round(numHeatFlowSteps.Value);
				props.DrawHeatFlowArrowGridDist = numArrowGridDist.Value;
				props.DrawHeatFlowArrowMaxLen = numArrowMaxLen.Value;
			}
			return true;
		}

		/// <summary>
		/// Puts a 120-pixel editor at x 203 in the given parent, the column right of the labels
		/// made by CreateLabel, and limits it to min..max with the given decimals. It overloads the
		/// base class helper, which leaves position and parent to AddRow.
		/// </summary>
		private static NumericEditor CreateEditor(Control parent, int y, double min, double max, int decimals, NumericValueType type)
		{
			NumericEditor editor = new NumericEditor();
			editor.Location = new System.Drawing.Point(203, y);
			editor.Size = new System.Drawing.Size(120, 22);
			editor.MinValue = min;
			editor.MaxValue = max;
			editor.DecimalPlaces = decimals;
			editor.ValueType = type;
			parent.Controls.Add(editor);
			return editor;
		}

		/// <summary>
		/// Check boxes take their own x and width: a 400-pixel box fills the row with its text,
		/// while a 190-pixel one leaves room for an editor at x 203 in the same row.
		/// </summary>
		private static CheckBox CreateCheckBox(Control parent, int x, int y, int width, string text)
		{
			CheckBox box = new CheckBox();
			box.Location = new System.Drawing.Point(x, y);
			box.Size = new System.Drawing.Size(width, 22);
			box.Text = text;
			parent.Controls.Add(box);
			return box;
		}

		private static void CreateLabel(Control parent, int y, string text)
		{
			UltraLabel label = new UltraLabel();
			label.Location = new System.Drawing.Point(7, y);
			label.Size = new System.Drawing.Size(190, 22);
			label.Text = text;
			parent.Controls.Add(label);
		}

		private static TextBox CreateTextBox(Control parent, int y)
		{
			TextBox box = new TextBox();
			box.Location = new System.Drawing.Point(203, y);
			box.Size = new System.Drawing.Size(200, 22);
			parent.Controls.Add(box);
			return box;
		}

		/// <summary>
		/// The groups are stacked at y 14, 144 and 334, each 10 pixels below the end of the one
		/// before (14 + 120 + 10 = 144, 144 + 180 + 10 = 334). Rows inside a group are 30 pixels
		/// apart, starting at 28. The group boxes are added to the page only after they are filled.
		/// </summary>
		private void InitializeComponent()
		{
			this.SuspendLayout();

			this.groupPosition = new UltraGroupBox();
			this.groupPosition.Location = new System.Drawing.Point(14, 14);
			this.groupPosition.Size = new System.Drawing.Size(420, 120);
			this.groupPosition.Text = "Position";
			CreateLabel(this.groupPosition, 28, "Positionsnummer");
			this.txtPosNum = CreateTextBox(this.groupPosition, 28);
			CreateLabel(this.groupPosition, 58, "Bezeichnung");
			this.txtPosName = CreateTextBox(this.groupPosition, 58);
			CreateLabel(this.groupPosition, 88, "Länge");
			this.numLength = CreateEditor(this.groupPosition, 88, 0.0, 10000.0, 3, NumericValueType.Length);

			this.groupCalculation = new UltraGroupBox();
			this.groupCalculation.Location = new System.Drawing.Point(14, 144);
			this.groupCalculation.Size = new System.Drawing.Size(420, 180);
			this.groupCalculation.Text = "Berechnung";
			this.chkMultiTemp = CreateCheckBox(this.groupCalculation, 7, 28, 400, "Mehrere Temperaturen (Raummatrix)");
			this.chkCheckConvergence = CreateCheckBox(this.groupCalculation, 7, 58, 400, "Konvergenz prüfen");
			this.chkAutoRefine = CreateCheckBox(this.groupCalculation, 7, 88, 400, "Netz automatisch verfeinern");
			CreateLabel(this.groupCalculation, 118, "Konvergenzgrenze [%]");
			this.numLimitConvergence = CreateEditor(this.groupCalculation, 118, 0.0, 100.0, 2, NumericValueType.Common);
			this.chkTopologyOptimization = CreateCheckBox(this.groupCalculation, 7, 148, 400, "Netztopologie optimieren");

			this.groupDrawing = new UltraGroupBox();
			this.groupDrawing.Location = new System.Drawing.Point(14, 334);
			this.groupDrawing.Size = new System.Drawing.Size(420, 270);
			this.groupDrawing.Text = "Darstellung";
			CreateLabel(this.groupDrawing, 28, "Isothermenabstand [K]");
			this.numIsoStep = CreateEditor(this.groupDrawing, 28, 0.01, 100.0, 2, NumericValueType.Common);
			this.chkIsoLettering = CreateCheckBox(this.groupDrawing, 7, 58, 400, "Isothermen beschriften");
			this.chkFreeIso1 = CreateCheckBox(this.groupDrawing, 7, 88, 190, "Freie Isotherme 1 [°C]");
			this.numFreeIso1 = CreateEditor(this.groupDrawing, 88, -100.0, 100.0, 1, NumericValueType.Common);
			this.chkFreeIso2 = CreateCheckBox(this.groupDrawing, 7, 118, 190, "Freie Isotherme 2 [°C]");
			this.numFreeIso2 = CreateEditor(this.groupDrawing, 118, -100.0, 100.0, 1, NumericValueType.Common);
			CreateLabel(this.groupDrawing, 148, "Anzahl Wärmestromlinien");
			this.numHeatFlowSteps = CreateEditor(this.groupDrawing, 148, 2.0, 1000.0, 0, NumericValueType.Common);
			CreateLabel(this.groupDrawing, 178, "Pfeilraster");
			this.numArrowGridDist = CreateEditor(this.groupDrawing, 178, 0.001, 10.0, 3, NumericValueType.Length);
			CreateLabel(this.groupDrawing, 208, "Maximale Pfeillänge");
			this.numArrowMaxLen = CreateEditor(this.groupDrawing, 208, 0.001, 10.0, 3, NumericValueType.Length);

			this.Controls.Add(this.groupPosition);
			this.Controls.Add(this.groupCalculation);
			this.Controls.Add(this.groupDrawing);
			this.Name = "PsiDetailPage";
			this.Size = new System.Drawing.Size(450, 620);
			this.ResumeLayout(false);
		}
	}
}
