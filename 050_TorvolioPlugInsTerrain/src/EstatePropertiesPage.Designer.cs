using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;
using Infragistics.Win.Misc;
using System;
using System.ComponentModel;
using System.Windows.Forms;
namespace Torvolio.Plugins.Terrain
{
	partial class EstatePropertiesPage
	{
		/// <summary>
		/// Creates the page's controls: the tab pages in their tab controls, every other control in
		/// one flow panel (texts and size from the page's resources), and wires their events.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(EstatePropertiesPage));
			this.components = new System.ComponentModel.Container();
			this.groupBoxDisplay = new UltraGroupBox();
			this.fillPropertiesPreview = new Torvolio.CyCore.Graphics2D.FillPropertiesPreview();
			this.labelFill = new Label();
			this.labelLine = new Label();
			this.linePropertiesPreview = new LinePropertiesPreview();
			this.labelMaterialTop = new Label();
			this.textureTransformSelectorTop = new TextureTransformSelector();
			this.materialSelectorTop = new AECMaterialSelector();
			this.groupBoxGeneral = new UltraGroupBox();
			this.textBoxName = new TextBox();
			this.labelName = new Label();
			this.labelArea = new Label();
			this.numericEditorArea = new NumericEditor();
			this.labelMaterialGround = new Label();
			this.textureTransformSelectorGround = new TextureTransformSelector();
			this.materialSelectorGround = new AECMaterialSelector();
			this.labelPerimeter = new Label();
			this.numericEditorPerimeter = new NumericEditor();
			this.labelSegmentLength = new Label();
			this.numericEditorSegmentLength = new NumericEditor();
			System.Windows.Forms.FlowLayoutPanel flowPanel = new System.Windows.Forms.FlowLayoutPanel();
			this.SuspendLayout();
			this.groupBoxDisplay.Name = "groupBoxDisplay";
			resources.ApplyResources(this.groupBoxDisplay, "groupBoxDisplay");
			this.fillPropertiesPreview.Name = "fillPropertiesPreview";
			this.labelFill.Name = "labelFill";
			resources.ApplyResources(this.labelFill, "labelFill");
			this.labelFill.AutoSize = true;
			this.labelLine.Name = "labelLine";
			resources.ApplyResources(this.labelLine, "labelLine");
			this.labelLine.AutoSize = true;
			this.linePropertiesPreview.Name = "linePropertiesPreview";
			this.labelMaterialTop.Name = "labelMaterialTop";
			resources.ApplyResources(this.labelMaterialTop, "labelMaterialTop");
			this.labelMaterialTop.AutoSize = true;
			this.textureTransformSelectorTop.Name = "textureTransformSelectorTop";
			this.materialSelectorTop.Name = "materialSelectorTop";
			this.groupBoxGeneral.Name = "groupBoxGeneral";
			resources.ApplyResources(this.groupBoxGeneral, "groupBoxGeneral");
			this.textBoxName.Name = "textBoxName";
			this.labelName.Name = "labelName";
			resources.ApplyResources(this.labelName, "labelName");
			this.labelName.AutoSize = true;
			this.labelArea.Name = "labelArea";
			resources.ApplyResources(this.labelArea, "labelArea");
			this.labelArea.AutoSize = true;
			this.numericEditorArea.Name = "numericEditorArea";
			this.numericEditorArea.MaxValue = 500000000D;
			this.numericEditorArea.ValueType = NumericValueType.Area;
			this.labelMaterialGround.Name = "labelMaterialGround";
			resources.ApplyResources(this.labelMaterialGround, "labelMaterialGround");
			this.labelMaterialGround.AutoSize = true;
			this.textureTransformSelectorGround.Name = "textureTransformSelectorGround";
			this.materialSelectorGround.Name = "materialSelectorGround";
			this.labelPerimeter.Name = "labelPerimeter";
			resources.ApplyResources(this.labelPerimeter, "labelPerimeter");
			this.labelPerimeter.AutoSize = true;
			this.numericEditorPerimeter.Name = "numericEditorPerimeter";
			this.numericEditorPerimeter.MaxValue = 500000000D;
			this.labelSegmentLength.Name = "labelSegmentLength";
			resources.ApplyResources(this.labelSegmentLength, "labelSegmentLength");
			this.labelSegmentLength.AutoSize = true;
			this.numericEditorSegmentLength.Name = "numericEditorSegmentLength";
			flowPanel.Dock = System.Windows.Forms.DockStyle.Fill;
			flowPanel.AutoScroll = true;
			flowPanel.Controls.Add(this.groupBoxDisplay);
			flowPanel.Controls.Add(this.fillPropertiesPreview);
			flowPanel.Controls.Add(this.labelFill);
			flowPanel.Controls.Add(this.labelLine);
			flowPanel.Controls.Add(this.linePropertiesPreview);
			flowPanel.Controls.Add(this.labelMaterialTop);
			flowPanel.Controls.Add(this.textureTransformSelectorTop);
			flowPanel.Controls.Add(this.materialSelectorTop);
			flowPanel.Controls.Add(this.groupBoxGeneral);
			flowPanel.Controls.Add(this.textBoxName);
			flowPanel.Controls.Add(this.labelName);
			flowPanel.Controls.Add(this.labelArea);
			flowPanel.Controls.Add(this.numericEditorArea);
			flowPanel.Controls.Add(this.labelMaterialGround);
			flowPanel.Controls.Add(this.textureTransformSelectorGround);
			flowPanel.Controls.Add(this.materialSelectorGround);
			flowPanel.Controls.Add(this.labelPerimeter);
			flowPanel.Controls.Add(this.numericEditorPerimeter);
			flowPanel.Controls.Add(this.labelSegmentLength);
			flowPanel.Controls.Add(this.numericEditorSegmentLength);
			this.Controls.Add(flowPanel);
			resources.ApplyResources(this, "$this");
			this.ResumeLayout(false);
		}

		/// <summary>
		/// Hands the controls' changes to the page's handlers (a value change to OnDialogPageChanged).
		/// </summary>
		private void InitializeAdditionalComponent()
		{
			this.linePropertiesPreview.PropertiesChanged += this.OnLinePropsChanged;
			this.fillPropertiesPreview.PropertiesChanged += this.OnFillPropsChanged;
			this.textureTransformSelectorTop.TextureTransformed += this.OnDialogPageChanged;
			this.materialSelectorTop.MaterialChanged += this.OnDialogPageChanged;
			this.textBoxName.TextChanged += this.OnDialogPageChanged;
			this.numericEditorArea.ValueChanged += this.OnDialogPageChanged;
			this.textureTransformSelectorGround.TextureTransformed += this.OnDialogPageChanged;
			this.materialSelectorGround.MaterialChanged += this.OnDialogPageChanged;
			this.numericEditorPerimeter.ValueChanged += this.OnDialogPageChanged;
			this.numericEditorSegmentLength.ValueChanged += this.OnDialogPageChanged;
		}
	}
}
