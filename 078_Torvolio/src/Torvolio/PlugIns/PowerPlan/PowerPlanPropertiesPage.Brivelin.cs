/*
 * Designer layout for the power-plan property page: a "Symbole" group with a line-colour selector
 * and a "Positionen" group with four length editors and a checkbox. The controls only get their
 * default values here and no event handlers are wired.
 */
using Torvolio.CyGUI.Controls;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.PlugIns.PowerPlan
{
	partial class PowerPlanPropertiesPage
	{
		private System.Windows.Forms.GroupBox groupPosSettings;
		private CheckBox chkShowSuggestions;
		private Label lblDistanceSwitchDoor;
		private NumericEditor numDistanceSwitchsDoor;
		private Label lblDistanceSocketWall;
		private NumericEditor numDistanceSocketsEdge;
		private Label label4;
		private NumericEditor numericEditor2;
		private Label lblSwitchHeight;
		private NumericEditor numHeightSwitchs;
		private GroupBox groupBox1;
		private Label label1;
		private Torvolio.CyGUI.Controls.ColorSelection.ColorSelector colorSelector1;

		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Disposes the designer container only on explicit disposal, then lets the base class
		/// clean up.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			groupPosSettings = new System.Windows.Forms.GroupBox();
			chkShowSuggestions = new System.Windows.Forms.CheckBox();
			lblDistanceSwitchDoor = new System.Windows.Forms.Label();
			numDistanceSwitchsDoor = new Torvolio.CyGUI.Controls.NumericEditor();
			lblDistanceSocketWall = new System.Windows.Forms.Label();
			numDistanceSocketsEdge = new Torvolio.CyGUI.Controls.NumericEditor();
			label4 = new System.Windows.Forms.Label();
			numericEditor2 = new Torvolio.CyGUI.Controls.NumericEditor();
			lblSwitchHeight = new System.Windows.Forms.Label();
			numHeightSwitchs = new Torvolio.CyGUI.Controls.NumericEditor();
			groupBox1 = new System.Windows.Forms.GroupBox();
			label1 = new System.Windows.Forms.Label();
			colorSelector1 = new Torvolio.CyGUI.Controls.ColorSelection.ColorSelector();
			groupPosSettings.SuspendLayout();
			((System.ComponentModel.ISupportInitialize) (numDistanceSwitchsDoor)).BeginInit();
			((System.ComponentModel.ISupportInitialize) (numDistanceSocketsEdge)).BeginInit();
			((System.ComponentModel.ISupportInitialize) (numericEditor2)).BeginInit();
			((System.ComponentModel.ISupportInitialize) (numHeightSwitchs)).BeginInit();
			groupBox1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize) (this)).BeginInit();
			SuspendLayout();
			// 
			// groupPosSettings
			// 
			groupPosSettings.Controls.Add(chkShowSuggestions);
			groupPosSettings.Controls.Add(lblDistanceSwitchDoor);
			groupPosSettings.Controls.Add(numDistanceSwitchsDoor);
			groupPosSettings.Controls.Add(lblDistanceSocketWall);
			groupPosSettings.Controls.Add(numDistanceSocketsEdge);
			groupPosSettings.Controls.Add(label4);
			groupPosSettings.Controls.Add(numericEditor2);
			groupPosSettings.Controls.Add(lblSwitchHeight);
			groupPosSettings.Controls.Add(numHeightSwitchs);
			groupPosSettings.Location = new System.Drawing.Point(8, 110);
			groupPosSettings.Name = "groupPosSettings";
			groupPosSettings.Size = new System.Drawing.Size(370, 210);
			groupPosSettings.TabIndex = 7;
			groupPosSettings.TabStop = false;
			groupPosSettings.Text = "Positionen";
			// 
			// chkShowSuggestions
			// 
			chkShowSuggestions.AutoSize = true;
			chkShowSuggestions.Location = new System.Drawing.Point(19, 122);
			chkShowSuggestions.Name = "chkShowSuggestions";
			chkShowSuggestions.Size = new System.Drawing.Size(179, 17);
			chkShowSuggestions.TabIndex = 6;
			chkShowSuggestions.Text = "Installationsvorschläge anzeigen";
			chkShowSuggestions.UseVisualStyleBackColor = true;
			// 
			// lblDistanceSwitchDoor
			// 
			lblDistanceSwitchDoor.AutoSize = true;
			lblDistanceSwitchDoor.Location = new System.Drawing.Point(16, 94);
			lblDistanceSwitchDoor.Name = "lblDistanceSwitchDoor";
			lblDistanceSwitchDoor.Size = new System.Drawing.Size(107, 13);
			lblDistanceSwitchDoor.TabIndex = 10;
			lblDistanceSwitchDoor.Text = "Abstand Schalter Tür";
			// 
			// numDistanceSwitchsDoor
			// 
			numDistanceSwitchsDoor.BackColor = System.Drawing.Color.Transparent;
			numDistanceSwitchsDoor.DecimalPlaces = 2;
			numDistanceSwitchsDoor.Location = new System.Drawing.Point(207, 90);
			numDistanceSwitchsDoor.MaxValue = 10000D;
			numDistanceSwitchsDoor.Name = "numDistanceSwitchsDoor";
			numDistanceSwitchsDoor.Size = new System.Drawing.Size(85, 21);
			numDistanceSwitchsDoor.TabIndex = 9;
			numDistanceSwitchsDoor.Value = 0.3D;
			numDistanceSwitchsDoor.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// lblDistanceSocketWall
			// 
			lblDistanceSocketWall.AutoSize = true;
			lblDistanceSocketWall.Location = new System.Drawing.Point(16, 69);
			lblDistanceSocketWall.Name = "lblDistanceSocketWall";
			lblDistanceSocketWall.Size = new System.Drawing.Size(132, 13);
			lblDistanceSocketWall.TabIndex = 8;
			lblDistanceSocketWall.Text = "Abstand Steckdose Wand";
			// 
			// numDistanceSocketsEdge
			// 
			numDistanceSocketsEdge.BackColor = System.Drawing.Color.Transparent;
			numDistanceSocketsEdge.DecimalPlaces = 2;
			numDistanceSocketsEdge.Location = new System.Drawing.Point(207, 65);
			numDistanceSocketsEdge.MaxValue = 10000D;
			numDistanceSocketsEdge.Name = "numDistanceSocketsEdge";
			numDistanceSocketsEdge.Size = new System.Drawing.Size(85, 21);
			numDistanceSocketsEdge.TabIndex = 7;
			numDistanceSocketsEdge.Value = 0.3D;
			numDistanceSocketsEdge.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// label4
			// 
			label4.AutoSize = true;
			label4.Location = new System.Drawing.Point(16, 44);
			label4.Name = "label4";
			label4.Size = new System.Drawing.Size(110, 13);
			label4.TabIndex = 6;
			label4.Text = "Basishöhe Steckdose";
			// 
			// numericEditor2
			// 
			numericEditor2.BackColor = System.Drawing.Color.Transparent;
			numericEditor2.DecimalPlaces = 2;
			numericEditor2.Location = new System.Drawing.Point(207, 40);
			numericEditor2.MaxValue = 10000D;
			numericEditor2.Name = "numericEditor2";
			numericEditor2.Size = new System.Drawing.Size(85, 21);
			numericEditor2.TabIndex = 5;
			numericEditor2.Value = 0.3D;
			numericEditor2.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// lblSwitchHeight
			// 
			lblSwitchHeight.AutoSize = true;
			lblSwitchHeight.Location = new System.Drawing.Point(16, 20);
			lblSwitchHeight.Name = "lblSwitchHeight";
			lblSwitchHeight.Size = new System.Drawing.Size(98, 13);
			lblSwitchHeight.TabIndex = 4;
			lblSwitchHeight.Text = "Basishöhe Schalter";
			// 
			// numHeightSwitchs
			// 
			numHeightSwitchs.BackColor = System.Drawing.Color.Transparent;
			numHeightSwitchs.DecimalPlaces = 2;
			numHeightSwitchs.Location = new System.Drawing.Point(207, 16);
			numHeightSwitchs.MaxValue = 10000D;
			numHeightSwitchs.Name = "numHeightSwitchs";
			numHeightSwitchs.Size = new System.Drawing.Size(85, 21);
			numHeightSwitchs.TabIndex = 3;
			numHeightSwitchs.Value = 1.05D;
			numHeightSwitchs.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// groupBox1
			// 
			groupBox1.Controls.Add(label1);
			groupBox1.Controls.Add(colorSelector1);
			groupBox1.Location = new System.Drawing.Point(8, 4);
			groupBox1.Name = "groupBox1";
			groupBox1.Size = new System.Drawing.Size(370, 100);
			groupBox1.TabIndex = 8;
			groupBox1.TabStop = false;
			groupBox1.Text = "Symbole";
			// 
			// label1
			// 
			label1.AutoSize = true;
			label1.Location = new System.Drawing.Point(16, 24);
			label1.Name = "label1";
			label1.Size = new System.Drawing.Size(59, 13);
			label1.TabIndex = 11;
			label1.Text = "Linienfarbe";
			// 
			// colorSelector1
			// 
			colorSelector1.Color = System.Drawing.Color.White;
			colorSelector1.Location = new System.Drawing.Point(103, 19);
			colorSelector1.Name = "colorSelector1";
			colorSelector1.Size = new System.Drawing.Size(144, 24);
			colorSelector1.TabIndex = 0;
			// 
			// PowerPlanPropertiesPage
			// 
			AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			Controls.Add(groupBox1);
			Controls.Add(groupPosSettings);
			Name = "PowerPlanPropertiesPage";
			Size = new System.Drawing.Size(459, 450);
			groupPosSettings.ResumeLayout(false);
			groupPosSettings.PerformLayout();
			((System.ComponentModel.ISupportInitialize) (numDistanceSwitchsDoor)).EndInit();
			((System.ComponentModel.ISupportInitialize) (numDistanceSocketsEdge)).EndInit();
			((System.ComponentModel.ISupportInitialize) (numericEditor2)).EndInit();
			((System.ComponentModel.ISupportInitialize) (numHeightSwitchs)).EndInit();
			groupBox1.ResumeLayout(false);
			groupBox1.PerformLayout();
			((System.ComponentModel.ISupportInitialize) (this)).EndInit();
			ResumeLayout(false);
		}
	}
}
