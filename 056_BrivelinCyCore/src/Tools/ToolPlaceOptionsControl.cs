/*
 * Edits the start angle and the angle step of a ToolPlaceObject and writes each change into the
 * tool as it is typed. The Store button saves both current values into the tool's configuration
 * category and persists that category. Without a ToolPlaceObject parent the editors only hold
 * their values.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyGUI.Controls;
using Torvolio.CyCore.Collections;
using Torvolio.PrilaZo.Configuration;
using System.Resources;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// Summary description for ToolPlaceOptionsControl.
	/// </summary>
	public class ToolPlaceOptionsControl : ToolOptionsControl
	{
        private NumericEditor CtlAngle;
        private NumericEditor CtlAngleStep;
        private Label LblAngle;
		private Label LblAngleStep;
        private Button ButtonStore;
		private ToolTip toolTip1;
        private System.ComponentModel.IContainer components;
        private Label LblStdExtrusion;

		public ToolPlaceOptionsControl()
			: this(null)
		{
		}
		
		/// <summary>
		/// The constructor reads ParentToolPO at once when a ToolPlaceObject parent is given;
		/// without one the editors keep their designer values.
		/// </summary>
		public ToolPlaceOptionsControl(ToolPlaceObject parentTool)
			: base(parentTool, true)
		{
			InitializeComponent();
			
			if (this.ParentToolPO != null)
			{
				this.CtlAngle.Value = this.ParentToolPO.Angle;
				this.CtlAngleStep.Value = this.ParentToolPO.AngleStep;
			}
		}

		#region Control value handling
	
		public double CurrentAngle
		{
			set { this.CtlAngle.Value = value; }
		}

		public double CurrentAngleStep
		{
			set { this.CtlAngleStep.Value = value; }
		}

        private ToolPlaceObject ParentToolPO
        {
            get { return this.ParentTool as ToolPlaceObject; }
        }

		/// <summary>
		/// Both events of each editor go to doAngleSet; the flag picks Angle (true) or AngleStep
		/// (false).
		/// </summary>
		private void CtlAngle_ValueChanging(object sender, System.EventArgs e)
		{
			this.doAngleSet(true, this.CtlAngle.Value);
		}

		private void CtlAngle_ValueChanged(object sender, System.EventArgs e)
		{
            this.doAngleSet(true, this.CtlAngle.Value);
		}

		private void CtlAngleStep_ValueChanging(object sender, System.EventArgs e)
		{
			this.doAngleSet(false, this.CtlAngleStep.Value);
		}

		private void CtlAngleStep_ValueChanged(object sender, System.EventArgs e)
		{
            this.doAngleSet(false, this.CtlAngleStep.Value);
		}

		private void CmdStore_Click(object sender, EventArgs e)
		{
			ToolPlaceObject parentTool = this.ParentToolPO;

			if (parentTool != null)
			{
				string section = GlobalConfig.GetCategoryName(CyConfigCategoryType.Tool, parentTool);
				CyConfigCategory category = GlobalConfig.Categories[section, true];

				if (category != null)
				{
					// A missing option is skipped, and the category is persisted even when neither
					// option was found; the result of PersistChanges is not checked.
					CyConfigOption option = category.Options[A.PP.L(22698), true];

					if (option != null)
						option.Value = this.CtlAngle.Value;

					option = category.Options[A.PP.L(37113), true];

					if (option != null)
						option.Value = this.CtlAngleStep.Value;

					bool b = category.Configuration.PersistChanges();
				}
				
			}
		}

        /// <summary>
        /// Set the start angle or the angle step.
        /// </summary>
        private void doAngleSet(bool start, double value)
        {
            ToolPlaceObject nTool = this.ParentToolPO;

            // No-op when the parent is not a ToolPlaceObject.
            if (nTool != null)
            {
				if (start)
				{
					this.ParentToolPO.Angle = value;
				}
				else
				{
					this.ParentToolPO.AngleStep = value;
				}
            }
        }

        #endregion

		#region Designer-Code

		/// <summary>
		/// Both editors are limited to -2π..2π (about ±6.283) and start at 1, until the constructor
		/// overwrites them from the tool.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(ToolPlaceOptionsControl));
            this.CtlAngle = new Torvolio.CyGUI.Controls.NumericEditor();
            this.CtlAngleStep = new Torvolio.CyGUI.Controls.NumericEditor();
            this.LblAngle = new Label();
            this.LblAngleStep = new Label();
            this.ButtonStore = new Button();
            this.LblStdExtrusion = new Label();
			this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.CtlAngle)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.CtlAngleStep)).BeginInit();
            this.SuspendLayout();

            // 
            // CtlAngle
            // 
            this.CtlAngle.BackColor = Color.Transparent;
            this.CtlAngle.LabelWidth = 24;

            resources.ApplyResources(this.CtlAngle, A.PP.L(10311));
            this.CtlAngle.MaxValue = 2 * System.Math.PI;
            this.CtlAngle.MinValue = -2 * System.Math.PI;
            this.CtlAngle.Name = A.PP.L(10311);
            this.CtlAngle.Value = 1;
            this.CtlAngle.ValueType = NumericValueType.Angle;
            this.CtlAngle.ValueChanging += new EventHandler(this.CtlAngle_ValueChanging);
            this.CtlAngle.ValueChanged += new EventHandler(this.CtlAngle_ValueChanged);

            // 
            // CtlAngleStep
            // 
            this.CtlAngleStep.BackColor = Color.Transparent;
            this.CtlAngleStep.LabelWidth = 24;
            resources.ApplyResources(this.CtlAngleStep, A.PP.L(37132));
            this.CtlAngleStep.MaxValue = 2 * System.Math.PI;
            this.CtlAngleStep.MinValue = -2 * System.Math.PI;
            this.CtlAngleStep.Name = A.PP.L(37132);
            this.CtlAngleStep.Value = 1;
            this.CtlAngleStep.ValueType = NumericValueType.Angle;
            this.CtlAngleStep.ValueChanging += new EventHandler(this.CtlAngleStep_ValueChanging);
            this.CtlAngleStep.ValueChanged += new EventHandler(this.CtlAngleStep_ValueChanged);

            // 
            // LblAngle
            // 
            resources.ApplyResources(LblAngle, A.PP.L(23588));
            LblAngle.Name = A.PP.L(23588);

            // 
            // LblAngleStep
            // 
            resources.ApplyResources(LblAngleStep, A.PP.L(37157));
            LblAngleStep.Name = A.PP.L(37157);

            // 
            // ButtonStore
            // 
            resources.ApplyResources(ButtonStore, A.PP.L(37182));
            ButtonStore.Name = A.PP.L(37182);
			this.toolTip1.SetToolTip(this.ButtonStore, resources.GetString(A.PP.L(37203)));
            ButtonStore.Click += new EventHandler(this.CmdStore_Click);
            
            //
            // LblStdExtrusion
            //
            resources.ApplyResources(LblStdExtrusion, A.PP.L(37240));
            LblStdExtrusion.Name = A.PP.L(37240);
            
			// 
			// ToolPlaceOptionsControl
			//

            this.Controls.Add(this.LblStdExtrusion);
            this.Controls.Add(this.ButtonStore);
            this.Controls.Add(this.LblAngleStep);
            this.Controls.Add(this.LblAngle);
            this.Controls.Add(this.CtlAngleStep);
            this.Controls.Add(this.CtlAngle);
			this.Name = A.PP.L(37255);
            resources.ApplyResources(this, A.PP.L(8086));
            ((System.ComponentModel.ISupportInitialize)(this.CtlAngle)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.CtlAngleStep)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion
	}
}
