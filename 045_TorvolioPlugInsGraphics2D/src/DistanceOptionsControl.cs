/*
 * Lets the user set the offset distance of a parallel line or polygon tool and save it as that
 * tool's default. The editor is loaded from the parent tool when the control is built, each edit
 * is pushed straight back to the tool, and the button writes the current value into the tool's
 * options category and persists it.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyGUI.Controls;
using Torvolio.CyCore.Tools;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.PlugIns.Graphics2D
{
	public class DistanceOptionsControl : ToolOptionsControl
	{
		private NumericEditor numDistance;
		private Label lblDistance;
		private Button btnDefault;
		/// <summary>
		/// Set while UpdateDialogData copies the tool's value into the editor, so change events
		/// raised by that assignment are ignored instead of being written back into the tool.
		/// </summary>
		private bool updatingData;

		public DistanceOptionsControl()
			: this(null)
		{ }

		public DistanceOptionsControl(Tool parentTool)
			: base(parentTool)
		{
			InitializeComponent();
			UpdateDialogData();
		}

		#region Tool Handling
		private LineToolParallel LineToolParallel
		{
			get { return ParentTool as LineToolParallel; }
		}

		private PolyToolParallel PolyToolParallel
		{
			get { return ParentTool as PolyToolParallel; }
		}
		#endregion

		#region UserControl Data
		/// <summary>
		/// If ParentTool is neither parallel tool type, as with the parameterless constructor, both
		/// casts yield null and the editor keeps its designer value.
		/// </summary>
		private void UpdateDialogData()
		{
			updatingData = true;
			LineToolParallel lineTool = LineToolParallel;
			if (lineTool != null)
			{
				numDistance.Value = lineTool.Distance;
			}
			PolyToolParallel polyTool = PolyToolParallel;
			if (polyTool != null)
			{
				numDistance.Value = polyTool.Distance;
			}
			updatingData = false;
		}

		private void UpdateData()
		{
			LineToolParallel lineTool = LineToolParallel;
			if (lineTool != null)
			{
				lineTool.Distance = numDistance.Value;
			}
			PolyToolParallel polyTool = PolyToolParallel;
			if (polyTool != null)
			{
				polyTool.Distance = numDistance.Value;
			}
		}
		#endregion

		#region Events
		/// <summary>
		/// Handling both events keeps the tool's distance in step while the value is still being
		/// edited, not only once it is committed.
		/// </summary>
		private void numDistance_ValueChanging(object sender, EventArgs e)
		{
			if (updatingData) return;
			UpdateData();
		}

		private void numDistance_ValueChanged(object sender, EventArgs e)
		{
			if (updatingData) return;
			UpdateData();
		}

		private void btnDefault_Click(object sender, EventArgs e)
		{
			// The value is stored as the Distance option of this tool's options category; nothing
			// is written without a category, and persisting still runs when only the option is
			// missing.
			string toolOptCat = GlobalConfig.GetCategoryName(CyConfigCategoryType.ToolOptions, ParentTool);
			CyConfigCategory cat = GlobalConfig.Categories[toolOptCat, true];
			if (cat != null)
			{
				CyConfigOption optDist = cat.Options["Distance", true];
				if (optDist != null)
				{
					optDist.Value = numDistance.Value;
				}
				cat.Configuration.PersistChanges();
			}
		}
		#endregion

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DistanceOptionsControl));
			this.btnDefault = new System.Windows.Forms.Button();
			this.lblDistance = new System.Windows.Forms.Label();
			this.numDistance = new NumericEditor();
			this.numDistance.BeginInit();
			this.SuspendLayout();
			// 
			// btnDefault
			// 
			resources.ApplyResources(this.btnDefault, "btnDefault");
			this.btnDefault.Name = "btnDefault";
			this.btnDefault.Click += btnDefault_Click;
			// 
			// lblDistance
			// 
			resources.ApplyResources(this.lblDistance, "lblDistance");
			this.lblDistance.Name = "lblDistance";
			// 
			// numDistance
			// 
			this.numDistance.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numDistance, "numDistance");
			this.numDistance.MinValue = -100;
			this.numDistance.Name = "numDistance";
			this.numDistance.ValueType = NumericValueType.Length;
			this.numDistance.ValueChanging += numDistance_ValueChanging;
			this.numDistance.ValueChanged += numDistance_ValueChanged;
			// 
			// DistanceOptionsControl
			// 
			this.Controls.Add(this.lblDistance);
			this.Controls.Add(this.numDistance);
			this.Controls.Add(this.btnDefault);
			this.Name = "DistanceOptionsControl";
			resources.ApplyResources(this, "$this");
			this.numDistance.EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion Windows Form Designer generated code


	}
}
