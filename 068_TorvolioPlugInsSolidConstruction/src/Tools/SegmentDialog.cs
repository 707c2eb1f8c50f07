/*
 * Modal dialog that asks whether to use a fixed segment length and whether to keep these values
 * for all later inputs. After it closes, callers read the result from its properties.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using System.ComponentModel;
using Torvolio.CyGUI.Controls;

namespace Torvolio.PlugIns.SolidConstruction.Tools
{
	/// <summary>
	/// Zusammenfassung für SegmentDialog.
	/// </summary>
	public class SegmentDialog : CyBaseDialog
	{
		/// <summary>
		/// Erforderliche Designervariable.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.GroupBox grpSegments;
		private System.Windows.Forms.CheckBox chkSegments;
		private NumericEditor numSegmentlength;
		private System.Windows.Forms.CheckBox chkDisplayAgain;
		private System.Windows.Forms.Button button1;
	
		/// <summary>
		/// Dieser Dialog fragt eine optionale feste Segmentlänge ab
		/// </summary>
		public SegmentDialog()
		{
			//
			// Erforderlich für die Windows Form-Designerunterstützung
			//
			InitializeComponent();
		}

		public bool WithSegments
		{
			get
			{
				return chkSegments.Checked;
			}
		}

		public double SegmentLength
		{
			get
			{
				// The value is in meters; the editor limits it to 0.01–360 and starts at 0.5.
				return this.numSegmentlength.Value;
			}
		}


		public bool ShowAgain
		{
			get
			{
				// This is the inverse of the checkbox: checking "apply for all inputs" makes
				// ShowAgain false.
				return !chkDisplayAgain.Checked;
			}
		}

		private void button1_Click(object sender, System.EventArgs e)
		{
			// Finish becomes true only through this button; closing the dialog any other way
			// leaves it at its default of false.
			Finish = true;
			this.Close();
		}

		public bool Finish
		{
			get;set;
		}

		/// <summary>
		/// Die verwendeten Ressourcen bereinigen.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Vom Windows Form-Designer generierter Code
		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung. 
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
			this.grpSegments = new System.Windows.Forms.GroupBox();
			this.chkSegments = new System.Windows.Forms.CheckBox();
			this.numSegmentlength = new Torvolio.CyGUI.Controls.NumericEditor();
			this.chkDisplayAgain = new System.Windows.Forms.CheckBox();
			this.button1 = new System.Windows.Forms.Button();
			this.grpSegments.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numSegmentlength)).BeginInit();
			this.SuspendLayout();
			// 
			// grpSegments
			// 
			this.grpSegments.Controls.Add(this.chkSegments);
			this.grpSegments.Controls.Add(this.numSegmentlength);
			this.grpSegments.Location = new System.Drawing.Point(13, 12);
			this.grpSegments.Name = "grpSegments";
			this.grpSegments.Size = new System.Drawing.Size(335, 59);
			this.grpSegments.TabIndex = 17;
			this.grpSegments.TabStop = false;
			this.grpSegments.Text = @"Segmentierung";
			// 
			// chkSegments
			// 
			this.chkSegments.AutoSize = true;
			this.chkSegments.Location = new System.Drawing.Point(27, 25);
			this.chkSegments.Name = "chkSegments";
			this.chkSegments.Size = new System.Drawing.Size(126, 17);
			this.chkSegments.TabIndex = 24;
			this.chkSegments.Text = @"Feste Segmentlänge:";
			this.chkSegments.UseVisualStyleBackColor = true;
			// 
			// numSegmentlength
			// 
			this.numSegmentlength.BackColor = System.Drawing.Color.Transparent;
			this.numSegmentlength.Location = new System.Drawing.Point(260, 23);
			this.numSegmentlength.MaxValue = 360D;
			this.numSegmentlength.MinValue = 0.01D;
			this.numSegmentlength.Name = "numSegmentlength";
			this.numSegmentlength.Size = new System.Drawing.Size(87, 22);
			this.numSegmentlength.TabIndex = 23;
			this.numSegmentlength.Value = 0.5D;
			this.numSegmentlength.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Meter;
			// 
			// chkDisplayAgain
			// 
			this.chkDisplayAgain.AutoSize = true;
			this.chkDisplayAgain.Location = new System.Drawing.Point(143, 77);
			this.chkDisplayAgain.Name = "chkDisplayAgain";
			this.chkDisplayAgain.Size = new System.Drawing.Size(199, 17);
			this.chkDisplayAgain.TabIndex = 25;
			this.chkDisplayAgain.Text = @"Werte für alle Eingaben übernehmen";
			this.chkDisplayAgain.UseVisualStyleBackColor = true;
			// 
			// button1
			// 
			this.button1.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.button1.Location = new System.Drawing.Point(143, 100);
			this.button1.Name = "button1";
			this.button1.Size = new System.Drawing.Size(205, 23);
			this.button1.TabIndex = 26;
			this.button1.Text = "Eingabe abschließen";
			this.button1.UseVisualStyleBackColor = true;
			this.button1.Click += new System.EventHandler(this.button1_Click);
			// 
			// SegmentDialog
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(390, 126);
			this.Controls.Add(this.button1);
			this.Controls.Add(this.chkDisplayAgain);
			this.Controls.Add(this.grpSegments);
			this.Name = "SegmentDialog";
			this.Text = @"Segmentierung";
			this.Controls.SetChildIndex(this.grpSegments, 0);
			this.Controls.SetChildIndex(this.chkDisplayAgain, 0);
			this.Controls.SetChildIndex(this.button1, 0);
			this.grpSegments.ResumeLayout(false);
			this.grpSegments.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numSegmentlength)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
	}
}
