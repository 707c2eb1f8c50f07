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
		/// Creates the page's controls: each in its group (texts, places and sizes from the page's
		/// resources), and wires their events.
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
			this.SuspendLayout();
			this.groupBoxDisplay.Name = "groupBoxDisplay";
			resources.ApplyResources(this.groupBoxDisplay, "groupBoxDisplay");
			this.fillPropertiesPreview.Name = "fillPropertiesPreview";
			resources.ApplyResources(this.fillPropertiesPreview, "fillPropertiesPreview");
			this.labelFill.Name = "labelFill";
			resources.ApplyResources(this.labelFill, "labelFill");
			this.labelFill.AutoSize = true;
			this.labelLine.Name = "labelLine";
			resources.ApplyResources(this.labelLine, "labelLine");
			this.labelLine.AutoSize = true;
			this.linePropertiesPreview.Name = "linePropertiesPreview";
			resources.ApplyResources(this.linePropertiesPreview, "linePropertiesPreview");
			this.labelMaterialTop.Name = "labelMaterialTop";
			resources.ApplyResources(this.labelMaterialTop, "labelMaterialTop");
			this.labelMaterialTop.AutoSize = true;
			this.textureTransformSelectorTop.Name = "textureTransformSelectorTop";
			resources.ApplyResources(this.textureTransformSelectorTop, "textureTransformSelectorTop");
			this.materialSelectorTop.Name = "materialSelectorTop";
			resources.ApplyResources(this.materialSelectorTop, "materialSelectorTop");
			this.groupBoxGeneral.Name = "groupBoxGeneral";
			resources.ApplyResources(this.groupBoxGeneral, "groupBoxGeneral");
			this.textBoxName.Name = "textBoxName";
			resources.ApplyResources(this.textBoxName, "textBoxName");
			this.labelName.Name = "labelName";
			resources.ApplyResources(this.labelName, "labelName");
			this.labelName.AutoSize = true;
			this.labelArea.Name = "labelArea";
			resources.ApplyResources(this.labelArea, "labelArea");
			this.labelArea.AutoSize = true;
			this.numericEditorArea.Name = "numericEditorArea";
			resources.ApplyResources(this.numericEditorArea, "numericEditorArea");
			this.numericEditorArea.MaxValue = 500000000D;
			this.numericEditorArea.ValueType = NumericValueType.Area;
			this.labelMaterialGround.Name = "labelMaterialGround";
			resources.ApplyResources(this.labelMaterialGround, "labelMaterialGround");
			this.labelMaterialGround.AutoSize = true;
			this.textureTransformSelectorGround.Name = "textureTransformSelectorGround";
			resources.ApplyResources(this.textureTransformSelectorGround, "textureTransformSelectorGround");
			this.materialSelectorGround.Name = "materialSelectorGround";
			resources.ApplyResources(this.materialSelectorGround, "materialSelectorGround");
			this.labelPerimeter.Name = "labelPerimeter";
			resources.ApplyResources(this.labelPerimeter, "labelPerimeter");
			this.labelPerimeter.AutoSize = true;
			this.numericEditorPerimeter.Name = "numericEditorPerimeter";
			resources.ApplyResources(this.numericEditorPerimeter, "numericEditorPerimeter");
			this.numericEditorPerimeter.MaxValue = 500000000D;
			this.labelSegmentLength.Name = "labelSegmentLength";
			resources.ApplyResources(this.labelSegmentLength, "labelSegmentLength");
			this.labelSegmentLength.AutoSize = true;
			this.numericEditorSegmentLength.Name = "numericEditorSegmentLength";
			resources.ApplyResources(this.numericEditorSegmentLength, "numericEditorSegmentLength");
			this.groupBoxGeneral.Controls.Add(this.labelName);
			this.groupBoxGeneral.Controls.Add(this.textBoxName);
			this.groupBoxGeneral.Controls.Add(this.labelArea);
			this.groupBoxGeneral.Controls.Add(this.numericEditorArea);
			this.groupBoxGeneral.Controls.Add(this.labelPerimeter);
			this.groupBoxGeneral.Controls.Add(this.numericEditorPerimeter);
			this.groupBoxGeneral.Controls.Add(this.labelSegmentLength);
			this.groupBoxGeneral.Controls.Add(this.numericEditorSegmentLength);
			this.groupBoxGeneral.Controls.Add(this.labelMaterialGround);
			this.groupBoxGeneral.Controls.Add(this.materialSelectorGround);
			this.groupBoxGeneral.Controls.Add(this.textureTransformSelectorGround);
			this.groupBoxDisplay.Controls.Add(this.labelLine);
			this.groupBoxDisplay.Controls.Add(this.linePropertiesPreview);
			this.groupBoxDisplay.Controls.Add(this.labelFill);
			this.groupBoxDisplay.Controls.Add(this.fillPropertiesPreview);
			this.groupBoxDisplay.Controls.Add(this.labelMaterialTop);
			this.groupBoxDisplay.Controls.Add(this.materialSelectorTop);
			this.groupBoxDisplay.Controls.Add(this.textureTransformSelectorTop);
			this.Controls.Add(this.groupBoxGeneral);
			this.Controls.Add(this.groupBoxDisplay);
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
