using System;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.PathConstruction;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinEditors;
namespace Torvolio.PlugIns.Terrain.PathConstruction
{
	partial class SegmentPropertiesPage
	{
		/// <summary>
		/// Creates the page's controls: the tab pages in their tab controls, every other control in
		/// one flow panel (texts and size from the page's resources), and wires their events.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SegmentPropertiesPage));
			this.components = new System.ComponentModel.Container();
			this.gbCoordinates = new UltraGroupBox();
			this.Label2 = new Label();
			this.ucName = new UltraTextEditor();
			this.lblModel = new Label();
			this.Label3 = new Label();
			this.numLength = new NumericEditor();
			this.numHeading = new NumericEditor();
			this.Label1 = new Label();
			this.numPitch = new NumericEditor();
			System.Windows.Forms.FlowLayoutPanel flowPanel = new System.Windows.Forms.FlowLayoutPanel();
			this.SuspendLayout();
			this.gbCoordinates.Name = "gbCoordinates";
			resources.ApplyResources(this.gbCoordinates, "gbCoordinates");
			this.Label2.Name = "Label2";
			resources.ApplyResources(this.Label2, "Label2");
			this.Label2.AutoSize = true;
			this.ucName.Name = "ucName";
			this.lblModel.Name = "lblModel";
			resources.ApplyResources(this.lblModel, "lblModel");
			this.lblModel.AutoSize = true;
			this.Label3.Name = "Label3";
			resources.ApplyResources(this.Label3, "Label3");
			this.Label3.AutoSize = true;
			this.numLength.Name = "numLength";
			this.numHeading.Name = "numHeading";
			this.Label1.Name = "Label1";
			resources.ApplyResources(this.Label1, "Label1");
			this.Label1.AutoSize = true;
			this.numPitch.Name = "numPitch";
			flowPanel.Dock = System.Windows.Forms.DockStyle.Fill;
			flowPanel.AutoScroll = true;
			flowPanel.Controls.Add(this.gbCoordinates);
			flowPanel.Controls.Add(this.Label2);
			flowPanel.Controls.Add(this.ucName);
			flowPanel.Controls.Add(this.lblModel);
			flowPanel.Controls.Add(this.Label3);
			flowPanel.Controls.Add(this.numLength);
			flowPanel.Controls.Add(this.numHeading);
			flowPanel.Controls.Add(this.Label1);
			flowPanel.Controls.Add(this.numPitch);
			this.Controls.Add(flowPanel);
			resources.ApplyResources(this, "$this");
			this.WireEvents();
			this.ResumeLayout(false);
		}

		/// <summary>
		/// Hands the controls' changes to the page's handlers (a value change to OnDialogPageChanged).
		/// </summary>
		private void WireEvents()
		{
			this.ucName.ValueChanged += this.OnDialogPageChanged;
			this.numLength.ValueChanged += this.OnDialogPageChanged;
			this.numHeading.ValueChanged += this.OnDialogPageChanged;
			this.numPitch.ValueChanged += this.OnDialogPageChanged;
		}
	}
}
