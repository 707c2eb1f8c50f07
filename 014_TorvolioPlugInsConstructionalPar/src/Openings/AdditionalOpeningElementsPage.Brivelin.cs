/*
 * Builds the page's controls: a tab control with shutter, fold, fittings and blinds pages, plus a
 * separate group holding the main 3D preview. Every control is created and laid out from the
 * resource file first, then its events are wired to handlers in the other half of the class.
 * Shutter dimension editors raise OnChangedSettings on both ValueChanging and ValueChanged, so the
 * page reports a change while a value is still being edited. Both material selectors go to
 * OnChangedGeometry, which redraws the preview directly. Casement, fitting, profile and rotation
 * controls have their own handlers.
 */
namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using Torvolio.CyGUI.Base;
    using Torvolio.CyGUI.Controls;
    using Torvolio.CyGUI.Sketches;
    using Torvolio.CyGUI;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo2D;
    using Torvolio.CyMath.Geo3D;
    using Torvolio.PrilaZo;
    using Torvolio.PrilaZo.IO;
    using Torvolio.CaltaRa;
    using Torvolio.CaltaRa.Elements;
    using Torvolio.CaltaRa.Elements.Openings;
    using Torvolio.CaltaRa.Elements.OpeningConstruction;
    using Torvolio.CaltaRa.Elements.Profile;
    using Torvolio.CaltaRa.Materials;
    using Torvolio.CyCore;
    using Torvolio.CyCore.Graphics3D;
    using Torvolio.CyVisu.Public;
    using Torvolio.CyVisu.Collections;
    using Torvolio.CySolid.Collections;
    using Torvolio.CySolid;
    using Torvolio.Preview;
    using Torvolio.PlugIns.ConstructionalParts;

    partial class AdditionalOpeningElementsPage
    {
        /// <summary>
        /// Allgmeine Designervariable.
        /// </summary>
        private IContainer components = null;

        #region Vom Komponenten-Designer generierter Code

        /// <summary>
        /// Erforderliche Methode fr die Designeruntersttzung. 
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor gendert werden.
        /// </summary>
        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AdditionalOpeningElementsPage));
            Infragistics.Win.ValueListItem valueListItem1 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem2 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem3 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem4 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem9 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem10 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem11 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem12 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem13 = new Infragistics.Win.ValueListItem();
            this.tabElements = new System.Windows.Forms.TabControl();
            this.tabPageShutter = new System.Windows.Forms.TabPage();
            this.grpMaterialInside = new Infragistics.Win.Misc.UltraGroupBox();
            this.fileSelShutters = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.chkScaleObject = new System.Windows.Forms.CheckBox();
            this.lblMaterial = new System.Windows.Forms.Label();
            this.aecMaterialSelector = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
            this.textureTransformSelector = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
            this.lbl3DObject = new System.Windows.Forms.Label();
            this.pick3DObject = new Torvolio.WelneRel.Controls.FilePicker();
            this.grpDimensions = new System.Windows.Forms.GroupBox();
            this.numOffsetDepth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblOffsetDepth = new System.Windows.Forms.Label();
            this.lblHeight = new System.Windows.Forms.Label();
            this.numOverlapRight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblOverlapLeft = new System.Windows.Forms.Label();
            this.lblOverlapRight = new System.Windows.Forms.Label();
            this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numOverlap = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numDepth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblDepth = new System.Windows.Forms.Label();
            this.grpShutterTypes = new System.Windows.Forms.GroupBox();
            this.optShutterType = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            this.chkLeaveHeight = new System.Windows.Forms.CheckBox();
            this.tabFold = new System.Windows.Forms.TabPage();
            this.chkBuildFold = new System.Windows.Forms.CheckBox();
            this.grpProfile = new System.Windows.Forms.GroupBox();
            this.label1 = new System.Windows.Forms.Label();
            this.aecMaterialSelectorFold = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
            this.textureTransformSelectorFold = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
            this.chkFoldRotary = new System.Windows.Forms.CheckBox();
            this.lblWidthHeight = new System.Windows.Forms.Label();
            this.numericEditor1 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblOrigin = new System.Windows.Forms.Label();
            this.lblRotate = new System.Windows.Forms.Label();
            this.numOriginY = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numOriginX = new Torvolio.CyGUI.Controls.NumericEditor();
            this.btnRotRight45 = new System.Windows.Forms.Button();
            this.btnRotRight30 = new System.Windows.Forms.Button();
            this.btnRotLeft45 = new System.Windows.Forms.Button();
            this.btnRotRight90 = new System.Windows.Forms.Button();
            this.btnRotLeft30 = new System.Windows.Forms.Button();
            this.btnRotLeft90 = new System.Windows.Forms.Button();
            this.sketchProfile = new Torvolio.CyGUI.Sketches.SketchProfile();
            this.lblFileSelector = new System.Windows.Forms.Label();
            this.catalogFileSelector = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.grpFoldDimensions = new System.Windows.Forms.GroupBox();
            this.label2 = new System.Windows.Forms.Label();
            this.lblOverlap = new System.Windows.Forms.Label();
            this.numFoldWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numFoldOverlap = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numFoldDepth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.label5 = new System.Windows.Forms.Label();
            this.tabFittings = new System.Windows.Forms.TabPage();
            this.grpSettings = new System.Windows.Forms.GroupBox();
            this.label3 = new System.Windows.Forms.Label();
            this.optFittingPos = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            this.lblCasement = new System.Windows.Forms.Label();
            this.cboCasement = new System.Windows.Forms.ComboBox();
            this.chkUseFittings = new System.Windows.Forms.CheckBox();
            this.previewFittings = new Torvolio.Preview.TorvolioPreview();
            this.lbl3DFitting = new System.Windows.Forms.Label();
            this.fileSelFittings = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.lblFittingDistancveBottom = new System.Windows.Forms.Label();
            this.numFittingOffset = new Torvolio.CyGUI.Controls.NumericEditor();
            this.tabBlinds = new System.Windows.Forms.TabPage();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.lblDistanceTop = new System.Windows.Forms.Label();
            this.numericEditor7 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblBlindWidth = new System.Windows.Forms.Label();
            this.numericEditor6 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.optBlindPositions = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            this.TorvolioPreview2 = new Torvolio.Preview.TorvolioPreview();
            this.lbl3DBLind = new System.Windows.Forms.Label();
            this.fileSelBlinds = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.lblDistanceBottom = new System.Windows.Forms.Label();
            this.numOverlapTop = new Torvolio.CyGUI.Controls.NumericEditor();
            this.grpPreview = new System.Windows.Forms.GroupBox();
            this.preview = new Torvolio.Preview.TorvolioPreview();
            this.tabElements.SuspendLayout();
            this.tabPageShutter.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grpMaterialInside)).BeginInit();
            this.grpMaterialInside.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelector)).BeginInit();
            this.grpDimensions.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numOffsetDepth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numOverlapRight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numOverlap)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDepth)).BeginInit();
            this.grpShutterTypes.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.optShutterType)).BeginInit();
            this.tabFold.SuspendLayout();
            this.grpProfile.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelectorFold)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numOriginY)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numOriginX)).BeginInit();
            this.grpFoldDimensions.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numFoldWidth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFoldOverlap)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFoldDepth)).BeginInit();
            this.tabFittings.SuspendLayout();
            this.grpSettings.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.optFittingPos)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFittingOffset)).BeginInit();
            this.tabBlinds.SuspendLayout();
            this.groupBox3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor7)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor6)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.optBlindPositions)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numOverlapTop)).BeginInit();
            this.grpPreview.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // tabElements
            // 
            this.tabElements.Controls.Add(this.tabPageShutter);
            this.tabElements.Controls.Add(this.tabFold);
            this.tabElements.Controls.Add(this.tabFittings);
            this.tabElements.Controls.Add(this.tabBlinds);
            resources.ApplyResources(this.tabElements, "tabElements");
            this.tabElements.Name = "tabElements";
            this.tabElements.SelectedIndex = 0;
            // 
            // tabPageShutter
            // 
            this.tabPageShutter.Controls.Add(this.grpMaterialInside);
            this.tabPageShutter.Controls.Add(this.grpDimensions);
            this.tabPageShutter.Controls.Add(this.grpShutterTypes);
            resources.ApplyResources(this.tabPageShutter, "tabPageShutter");
            this.tabPageShutter.Name = "tabPageShutter";
            this.tabPageShutter.UseVisualStyleBackColor = true;
            // 
            // grpMaterialInside
            // 
            this.grpMaterialInside.Controls.Add(this.fileSelShutters);
            this.grpMaterialInside.Controls.Add(this.chkScaleObject);
            this.grpMaterialInside.Controls.Add(this.lblMaterial);
            this.grpMaterialInside.Controls.Add(this.aecMaterialSelector);
            this.grpMaterialInside.Controls.Add(this.textureTransformSelector);
            this.grpMaterialInside.Controls.Add(this.lbl3DObject);
            this.grpMaterialInside.Controls.Add(this.pick3DObject);
            resources.ApplyResources(this.grpMaterialInside, "grpMaterialInside");
            this.grpMaterialInside.Name = "grpMaterialInside";
            // 
            // fileSelShutters
            // 
            this.fileSelShutters.DisplayFilter = null;
            resources.ApplyResources(this.fileSelShutters, "fileSelShutters");
            this.fileSelShutters.Name = "fileSelShutters";
            this.fileSelShutters.SplitButton = false;
            this.fileSelShutters.UseVisualStyleBackColor = true;
            this.fileSelShutters.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.OnShutterFileChanged);
            // 
            // chkScaleObject
            // 
            resources.ApplyResources(this.chkScaleObject, "chkScaleObject");
            this.chkScaleObject.Name = "chkScaleObject";
            this.chkScaleObject.UseVisualStyleBackColor = true;
            this.chkScaleObject.CheckedChanged += new System.EventHandler(this.OnChangedSettings);
            // 
            // lblMaterial
            // 
            resources.ApplyResources(this.lblMaterial, "lblMaterial");
            this.lblMaterial.Name = "lblMaterial";
            // 
            // aecMaterialSelector
            // 
            this.aecMaterialSelector.DynamicList = false;
            resources.ApplyResources(this.aecMaterialSelector, "aecMaterialSelector");
            this.aecMaterialSelector.Name = "aecMaterialSelector";
            this.aecMaterialSelector.MaterialChanged += new System.EventHandler(this.OnChangedGeometry);
            // 
            // textureTransformSelector
            // 
            resources.ApplyResources(this.textureTransformSelector, "textureTransformSelector");
            this.textureTransformSelector.Name = "textureTransformSelector";
            this.textureTransformSelector.TextureTransform = null;
            this.textureTransformSelector.TextureTransformed += new System.EventHandler(this.OnChangedSettings);
            // 
            // lbl3DObject
            // 
            resources.ApplyResources(this.lbl3DObject, "lbl3DObject");
            this.lbl3DObject.Name = "lbl3DObject";
            // 
            // pick3DObject
            // 
            this.pick3DObject.FileType = Torvolio.PrilaZo.IO.CyFileType.Export;
            resources.ApplyResources(this.pick3DObject, "pick3DObject");
            this.pick3DObject.Name = "pick3DObject";
            this.pick3DObject.Path = "*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*\\*";
            this.pick3DObject.PathChanged += new System.EventHandler(this.OnChangedSettings);
            // 
            // grpDimensions
            // 
            this.grpDimensions.Controls.Add(this.numOffsetDepth);
            this.grpDimensions.Controls.Add(this.lblOffsetDepth);
            this.grpDimensions.Controls.Add(this.lblHeight);
            this.grpDimensions.Controls.Add(this.numOverlapRight);
            this.grpDimensions.Controls.Add(this.lblOverlapLeft);
            this.grpDimensions.Controls.Add(this.lblOverlapRight);
            this.grpDimensions.Controls.Add(this.numHeight);
            this.grpDimensions.Controls.Add(this.numOverlap);
            this.grpDimensions.Controls.Add(this.numDepth);
            this.grpDimensions.Controls.Add(this.lblDepth);
            resources.ApplyResources(this.grpDimensions, "grpDimensions");
            this.grpDimensions.Name = "grpDimensions";
            this.grpDimensions.TabStop = false;
            // 
            // numOffsetDepth
            // 
            this.numOffsetDepth.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numOffsetDepth, "numOffsetDepth");
            this.numOffsetDepth.MinValue = -100D;
            this.numOffsetDepth.Name = "numOffsetDepth";
            this.numOffsetDepth.Value = 0D;
            this.numOffsetDepth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numOffsetDepth.ValueChanging += new System.EventHandler(this.OnChangedSettings);
            this.numOffsetDepth.ValueChanged += new System.EventHandler(this.OnChangedSettings);
            // 
            // lblOffsetDepth
            // 
            resources.ApplyResources(this.lblOffsetDepth, "lblOffsetDepth");
            this.lblOffsetDepth.Name = "lblOffsetDepth";
            // 
            // lblHeight
            // 
            resources.ApplyResources(this.lblHeight, "lblHeight");
            this.lblHeight.Name = "lblHeight";
            // 
            // numOverlapRight
            // 
            this.numOverlapRight.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numOverlapRight, "numOverlapRight");
            this.numOverlapRight.MinValue = -100D;
            this.numOverlapRight.Name = "numOverlapRight";
            this.numOverlapRight.Value = 0D;
            this.numOverlapRight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numOverlapRight.ValueChanging += new System.EventHandler(this.OnChangedSettings);
            this.numOverlapRight.ValueChanged += new System.EventHandler(this.OnChangedSettings);
            // 
            // lblOverlapLeft
            // 
            resources.ApplyResources(this.lblOverlapLeft, "lblOverlapLeft");
            this.lblOverlapLeft.Name = "lblOverlapLeft";
            // 
            // lblOverlapRight
            // 
            resources.ApplyResources(this.lblOverlapRight, "lblOverlapRight");
            this.lblOverlapRight.Name = "lblOverlapRight";
            // 
            // numHeight
            // 
            this.numHeight.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numHeight, "numHeight");
            this.numHeight.MinValue = 0.0001D;
            this.numHeight.Name = "numHeight";
            this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numHeight.ValueChanging += new System.EventHandler(this.OnChangedSettings);
            this.numHeight.ValueChanged += new System.EventHandler(this.OnChangedSettings);
            // 
            // numOverlap
            // 
            this.numOverlap.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numOverlap, "numOverlap");
            this.numOverlap.MinValue = -100D;
            this.numOverlap.Name = "numOverlap";
            this.numOverlap.Value = 0D;
            this.numOverlap.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numOverlap.ValueChanging += new System.EventHandler(this.OnChangedSettings);
            this.numOverlap.ValueChanged += new System.EventHandler(this.OnChangedSettings);
            // 
            // numDepth
            // 
            this.numDepth.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numDepth, "numDepth");
            this.numDepth.MinValue = 0.0001D;
            this.numDepth.Name = "numDepth";
            this.numDepth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numDepth.ValueChanging += new System.EventHandler(this.OnChangedSettings);
            this.numDepth.ValueChanged += new System.EventHandler(this.OnChangedSettings);
            // 
            // lblDepth
            // 
            resources.ApplyResources(this.lblDepth, "lblDepth");
            this.lblDepth.Name = "lblDepth";
            // 
            // grpShutterTypes
            // 
            this.grpShutterTypes.Controls.Add(this.optShutterType);
            this.grpShutterTypes.Controls.Add(this.chkLeaveHeight);
            resources.ApplyResources(this.grpShutterTypes, "grpShutterTypes");
            this.grpShutterTypes.Name = "grpShutterTypes";
            this.grpShutterTypes.TabStop = false;
            // 
            // optShutterType
            // 
            this.optShutterType.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            valueListItem1.DataValue = "ValueListItem1";
            resources.ApplyResources(valueListItem1, "valueListItem8");
            valueListItem1.ForceApplyResources = "";
            valueListItem2.DataValue = "ValueListItem2";
            resources.ApplyResources(valueListItem2, "valueListItem9");
            valueListItem2.ForceApplyResources = "";
            valueListItem3.DataValue = "ValueListItem3";
            resources.ApplyResources(valueListItem3, "valueListItem10");
            valueListItem3.ForceApplyResources = "";
            valueListItem4.DataValue = "Default Item";
            resources.ApplyResources(valueListItem4, "valueListItem11");
            valueListItem4.ForceApplyResources = "";
            this.optShutterType.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem1,
            valueListItem2,
            valueListItem3,
            valueListItem4});
            this.optShutterType.ItemSpacingHorizontal = 40;
            resources.ApplyResources(this.optShutterType, "optShutterType");
            this.optShutterType.Name = "optShutterType";
            this.optShutterType.ValueChanged += new System.EventHandler(this.OnChangedSettings);
            // 
            // chkLeaveHeight
            // 
            resources.ApplyResources(this.chkLeaveHeight, "chkLeaveHeight");
            this.chkLeaveHeight.Name = "chkLeaveHeight";
            this.chkLeaveHeight.UseVisualStyleBackColor = true;
            this.chkLeaveHeight.CheckedChanged += new System.EventHandler(this.OnShutterTypeChanged);
            // 
            // tabFold
            // 
            this.tabFold.Controls.Add(this.chkBuildFold);
            this.tabFold.Controls.Add(this.grpProfile);
            this.tabFold.Controls.Add(this.grpFoldDimensions);
            resources.ApplyResources(this.tabFold, "tabFold");
            this.tabFold.Name = "tabFold";
            this.tabFold.UseVisualStyleBackColor = true;
            // 
            // chkBuildFold
            // 
            resources.ApplyResources(this.chkBuildFold, "chkBuildFold");
            this.chkBuildFold.Name = "chkBuildFold";
            this.chkBuildFold.UseVisualStyleBackColor = true;
            this.chkBuildFold.CheckedChanged += new System.EventHandler(this.OnChangedSettings);
            // 
            // grpProfile
            // 
            this.grpProfile.Controls.Add(this.label1);
            this.grpProfile.Controls.Add(this.aecMaterialSelectorFold);
            this.grpProfile.Controls.Add(this.textureTransformSelectorFold);
            this.grpProfile.Controls.Add(this.chkFoldRotary);
            this.grpProfile.Controls.Add(this.lblWidthHeight);
            this.grpProfile.Controls.Add(this.numericEditor1);
            this.grpProfile.Controls.Add(this.numWidth);
            this.grpProfile.Controls.Add(this.lblOrigin);
            this.grpProfile.Controls.Add(this.lblRotate);
            this.grpProfile.Controls.Add(this.numOriginY);
            this.grpProfile.Controls.Add(this.numOriginX);
            this.grpProfile.Controls.Add(this.btnRotRight45);
            this.grpProfile.Controls.Add(this.btnRotRight30);
            this.grpProfile.Controls.Add(this.btnRotLeft45);
            this.grpProfile.Controls.Add(this.btnRotRight90);
            this.grpProfile.Controls.Add(this.btnRotLeft30);
            this.grpProfile.Controls.Add(this.btnRotLeft90);
            this.grpProfile.Controls.Add(this.sketchProfile);
            this.grpProfile.Controls.Add(this.lblFileSelector);
            this.grpProfile.Controls.Add(this.catalogFileSelector);
            resources.ApplyResources(this.grpProfile, "grpProfile");
            this.grpProfile.Name = "grpProfile";
            this.grpProfile.TabStop = false;
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // aecMaterialSelectorFold
            // 
            this.aecMaterialSelectorFold.DynamicList = false;
            resources.ApplyResources(this.aecMaterialSelectorFold, "aecMaterialSelectorFold");
            this.aecMaterialSelectorFold.Name = "aecMaterialSelectorFold";
            this.aecMaterialSelectorFold.MaterialChanged += new System.EventHandler(this.OnChangedGeometry);
            // 
            // textureTransformSelectorFold
            // 
            resources.ApplyResources(this.textureTransformSelectorFold, "textureTransformSelectorFold");
            this.textureTransformSelectorFold.Name = "textureTransformSelectorFold";
            this.textureTransformSelectorFold.TextureTransform = null;
            this.textureTransformSelectorFold.TextureTransformed += new System.EventHandler(this.OnChangedSettings);
            // 
            // chkFoldRotary
            // 
            resources.ApplyResources(this.chkFoldRotary, "chkFoldRotary");
            this.chkFoldRotary.Name = "chkFoldRotary";
            this.chkFoldRotary.UseVisualStyleBackColor = true;
            this.chkFoldRotary.CheckedChanged += new System.EventHandler(this.OnChangedSettings);
            // 
            // lblWidthHeight
            // 
            resources.ApplyResources(this.lblWidthHeight, "lblWidthHeight");
            this.lblWidthHeight.Name = "lblWidthHeight";
            // 
            // numericEditor1
            // 
            this.numericEditor1.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numericEditor1, "numericEditor1");
            this.numericEditor1.MinValue = 0.001D;
            this.numericEditor1.Name = "numericEditor1";
            this.numericEditor1.ShowNumericDropDown = false;
            this.numericEditor1.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // numWidth
            // 
            this.numWidth.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numWidth, "numWidth");
            this.numWidth.MinValue = 0.001D;
            this.numWidth.Name = "numWidth";
            this.numWidth.ShowNumericDropDown = false;
            this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // lblOrigin
            // 
            resources.ApplyResources(this.lblOrigin, "lblOrigin");
            this.lblOrigin.Name = "lblOrigin";
            // 
            // lblRotate
            // 
            resources.ApplyResources(this.lblRotate, "lblRotate");
            this.lblRotate.Name = "lblRotate";
            // 
            // numOriginY
            // 
            this.numOriginY.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numOriginY, "numOriginY");
            this.numOriginY.MinValue = -100D;
            this.numOriginY.Name = "numOriginY";
            this.numOriginY.ShowNumericDropDown = false;
            this.numOriginY.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // numOriginX
            // 
            this.numOriginX.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numOriginX, "numOriginX");
            this.numOriginX.MinValue = -100D;
            this.numOriginX.Name = "numOriginX";
            this.numOriginX.ShowNumericDropDown = false;
            this.numOriginX.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // btnRotRight45
            // 
            resources.ApplyResources(this.btnRotRight45, "btnRotRight45");
            this.btnRotRight45.Name = "btnRotRight45";
            this.btnRotRight45.UseVisualStyleBackColor = true;
            this.btnRotRight45.Click += new System.EventHandler(this.OnRotate);
            // 
            // btnRotRight30
            // 
            resources.ApplyResources(this.btnRotRight30, "btnRotRight30");
            this.btnRotRight30.Name = "btnRotRight30";
            this.btnRotRight30.UseVisualStyleBackColor = true;
            this.btnRotRight30.Click += new System.EventHandler(this.OnRotate);
            // 
            // btnRotLeft45
            // 
            resources.ApplyResources(this.btnRotLeft45, "btnRotLeft45");
            this.btnRotLeft45.Name = "btnRotLeft45";
            this.btnRotLeft45.UseVisualStyleBackColor = true;
            this.btnRotLeft45.Click += new System.EventHandler(this.OnRotate);
            // 
            // btnRotRight90
            // 
            resources.ApplyResources(this.btnRotRight90, "btnRotRight90");
            this.btnRotRight90.Name = "btnRotRight90";
            this.btnRotRight90.UseVisualStyleBackColor = true;
            this.btnRotRight90.Click += new System.EventHandler(this.OnRotate);
            // 
            // btnRotLeft30
            // 
            resources.ApplyResources(this.btnRotLeft30, "btnRotLeft30");
            this.btnRotLeft30.Name = "btnRotLeft30";
            this.btnRotLeft30.UseVisualStyleBackColor = true;
            this.btnRotLeft30.Click += new System.EventHandler(this.OnRotate);
            // 
            // btnRotLeft90
            // 
            resources.ApplyResources(this.btnRotLeft90, "btnRotLeft90");
            this.btnRotLeft90.Name = "btnRotLeft90";
            this.btnRotLeft90.UseVisualStyleBackColor = true;
            this.btnRotLeft90.Click += new System.EventHandler(this.OnRotate);
            // 
            // sketchProfile
            // 
            resources.ApplyResources(this.sketchProfile, "sketchProfile");
            this.sketchProfile.BackColor = System.Drawing.Color.White;
            this.sketchProfile.DecimalPlaces = 0;
            this.sketchProfile.Name = "sketchProfile";
            this.sketchProfile.VirtualSize = new System.Drawing.Size(122, 107);
            // 
            // lblFileSelector
            // 
            resources.ApplyResources(this.lblFileSelector, "lblFileSelector");
            this.lblFileSelector.Name = "lblFileSelector";
            // 
            // catalogFileSelector
            // 
            this.catalogFileSelector.DisplayFilter = null;
            resources.ApplyResources(this.catalogFileSelector, "catalogFileSelector");
            this.catalogFileSelector.Name = "catalogFileSelector";
            this.catalogFileSelector.SplitButton = false;
            this.catalogFileSelector.UseVisualStyleBackColor = true;
            this.catalogFileSelector.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.OnProfileChanged);
            // 
            // grpFoldDimensions
            // 
            this.grpFoldDimensions.Controls.Add(this.label2);
            this.grpFoldDimensions.Controls.Add(this.lblOverlap);
            this.grpFoldDimensions.Controls.Add(this.numFoldWidth);
            this.grpFoldDimensions.Controls.Add(this.numFoldOverlap);
            this.grpFoldDimensions.Controls.Add(this.numFoldDepth);
            this.grpFoldDimensions.Controls.Add(this.label5);
            resources.ApplyResources(this.grpFoldDimensions, "grpFoldDimensions");
            this.grpFoldDimensions.Name = "grpFoldDimensions";
            this.grpFoldDimensions.TabStop = false;
            this.grpFoldDimensions.Enter += new System.EventHandler(this.OnFoldChangedSettings);
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // lblOverlap
            // 
            resources.ApplyResources(this.lblOverlap, "lblOverlap");
            this.lblOverlap.Name = "lblOverlap";
            // 
            // numFoldWidth
            // 
            this.numFoldWidth.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numFoldWidth, "numFoldWidth");
            this.numFoldWidth.MaxValue = 1D;
            this.numFoldWidth.MinValue = -1D;
            this.numFoldWidth.Name = "numFoldWidth";
            this.numFoldWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numFoldWidth.ValueChanging += new System.EventHandler(this.OnChangedSettings);
            this.numFoldWidth.ValueChanged += new System.EventHandler(this.OnChangedSettings);
            // 
            // numFoldOverlap
            // 
            this.numFoldOverlap.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numFoldOverlap, "numFoldOverlap");
            this.numFoldOverlap.MaxValue = 1D;
            this.numFoldOverlap.Name = "numFoldOverlap";
            this.numFoldOverlap.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numFoldOverlap.ValueChanging += new System.EventHandler(this.OnChangedSettings);
            this.numFoldOverlap.ValueChanged += new System.EventHandler(this.OnChangedSettings);
            // 
            // numFoldDepth
            // 
            this.numFoldDepth.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numFoldDepth, "numFoldDepth");
            this.numFoldDepth.MaxValue = 1D;
            this.numFoldDepth.MinValue = -1D;
            this.numFoldDepth.Name = "numFoldDepth";
            this.numFoldDepth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numFoldDepth.ValueChanging += new System.EventHandler(this.OnChangedSettings);
            this.numFoldDepth.ValueChanged += new System.EventHandler(this.OnChangedSettings);
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            // 
            // tabFittings
            // 
            this.tabFittings.Controls.Add(this.grpSettings);
            resources.ApplyResources(this.tabFittings, "tabFittings");
            this.tabFittings.Name = "tabFittings";
            this.tabFittings.UseVisualStyleBackColor = true;
            // 
            // grpSettings
            // 
            this.grpSettings.Controls.Add(this.label3);
            this.grpSettings.Controls.Add(this.optFittingPos);
            this.grpSettings.Controls.Add(this.lblCasement);
            this.grpSettings.Controls.Add(this.cboCasement);
            this.grpSettings.Controls.Add(this.chkUseFittings);
            this.grpSettings.Controls.Add(this.previewFittings);
            this.grpSettings.Controls.Add(this.lbl3DFitting);
            this.grpSettings.Controls.Add(this.fileSelFittings);
            this.grpSettings.Controls.Add(this.lblFittingDistancveBottom);
            this.grpSettings.Controls.Add(this.numFittingOffset);
            resources.ApplyResources(this.grpSettings, "grpSettings");
            this.grpSettings.Name = "grpSettings";
            this.grpSettings.TabStop = false;
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // optFittingPos
            // 
            this.optFittingPos.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            valueListItem9.DataValue = "ValueListItem1";
            resources.ApplyResources(valueListItem9, "valueListItem1");
            valueListItem9.ForceApplyResources = "";
            valueListItem10.DataValue = "ValueListItem2";
            resources.ApplyResources(valueListItem10, "valueListItem2");
            valueListItem10.ForceApplyResources = "";
            this.optFittingPos.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem9,
            valueListItem10});
            this.optFittingPos.ItemSpacingHorizontal = 40;
            resources.ApplyResources(this.optFittingPos, "optFittingPos");
            this.optFittingPos.Name = "optFittingPos";
            this.optFittingPos.ValueChanged += new System.EventHandler(this.OnCasementChanged);
            // 
            // lblCasement
            // 
            resources.ApplyResources(this.lblCasement, "lblCasement");
            this.lblCasement.Name = "lblCasement";
            // 
            // cboCasement
            // 
            this.cboCasement.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCasement.FormattingEnabled = true;
            resources.ApplyResources(this.cboCasement, "cboCasement");
            this.cboCasement.Name = "cboCasement";
            this.cboCasement.SelectedIndexChanged += new System.EventHandler(this.OnCasementIndexChanged);
            // 
            // chkUseFittings
            // 
            resources.ApplyResources(this.chkUseFittings, "chkUseFittings");
            this.chkUseFittings.Name = "chkUseFittings";
            this.chkUseFittings.UseVisualStyleBackColor = true;
            this.chkUseFittings.CheckedChanged += new System.EventHandler(this.OnUseFittingsChanged);
            // 
            // previewFittings
            // 
            this.previewFittings.AllowTorvolioTransfer = false;
            this.previewFittings.AllowDrop = true;
            this.previewFittings.BackgroundBottomColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(127)))), ((int)(((byte)(255)))), ((int)(((byte)(127)))));
            this.previewFittings.BackgroundColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            this.previewFittings.BackgroundHighColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(127)))), ((int)(((byte)(127)))), ((int)(((byte)(255)))));
            this.previewFittings.BackgroundLowColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(102)))), ((int)(((byte)(0)))));
            this.previewFittings.BackgroundMode = Torvolio.CyVisu.Public.BackgroundMode.Color;
            this.previewFittings.BackgroundTopColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(102)))));
            this.previewFittings.BackpicURL = "";
            this.previewFittings.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.previewFittings.CurrentObject = null;
            this.previewFittings.DisplayMode = Torvolio.CyVisu.Public.DisplayMode.Smooth;
            this.previewFittings.DrawSnapGhost = true;
            this.previewFittings.FixedLineColor = System.Drawing.Color.Black;
            this.previewFittings.FixedLines = false;
            this.previewFittings.InternalLightsOn = true;
            resources.ApplyResources(this.previewFittings, "previewFittings");
            this.previewFittings.MaterialBasePath = "";
            this.previewFittings.MeasurementFactor = 1D;
            this.previewFittings.MeasurementLabel = "m";
            this.previewFittings.MeasurementsVisible = true;
            this.previewFittings.MenuEnabled = true;
            this.previewFittings.Name = "previewFittings";
            this.previewFittings.ObjectBasePath = "";
            this.previewFittings.ObjectsLightsOn = false;
            this.previewFittings.ObjectURL = "";
            this.previewFittings.Ortho = false;
            this.previewFittings.PhiPsiLocked = false;
            this.previewFittings.PickRadius = 7.5D;
            this.previewFittings.RayAntialias = Torvolio.Preview.AntialiasMode.Light;
            this.previewFittings.ShowFaceNormals = false;
            this.previewFittings.ShowVertexNormals = false;
            this.previewFittings.SnapEditing = false;
            this.previewFittings.SnapEnabled = true;
            this.previewFittings.SnapPointColor = System.Drawing.Color.FromArgb(((int)(((byte)(127)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.previewFittings.SnapPointHighlightColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(0)))));
            this.previewFittings.SnapPointRadius = 16;
            this.previewFittings.SnapPointsVisible = false;
            this.previewFittings.SnapPointTransparency = 0.25D;
            this.previewFittings.SnapRadius = 0.3D;
            this.previewFittings.SnapsOn = ((Torvolio.CyVisu.Public.SnapFlags)(((Torvolio.CyVisu.Public.SnapFlags.SnapToPoint | Torvolio.CyVisu.Public.SnapFlags.SnapToLine) 
            | Torvolio.CyVisu.Public.SnapFlags.SnapToFace)));
            this.previewFittings.TextureBasePath = "";
            this.previewFittings.UIEnabled = true;
            this.previewFittings.ViewLocked = false;
            this.previewFittings.Zoom = 100D;
            // 
            // lbl3DFitting
            // 
            resources.ApplyResources(this.lbl3DFitting, "lbl3DFitting");
            this.lbl3DFitting.Name = "lbl3DFitting";
            this.lbl3DFitting.Click += new System.EventHandler(this.OnChangedSettings);
            // 
            // fileSelFittings
            // 
            this.fileSelFittings.DisplayFilter = null;
            resources.ApplyResources(this.fileSelFittings, "fileSelFittings");
            this.fileSelFittings.Name = "fileSelFittings";
            this.fileSelFittings.SplitButton = false;
            this.fileSelFittings.UseVisualStyleBackColor = true;
            this.fileSelFittings.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.OnFittingevChanged);
            // 
            // lblFittingDistancveBottom
            // 
            resources.ApplyResources(this.lblFittingDistancveBottom, "lblFittingDistancveBottom");
            this.lblFittingDistancveBottom.Name = "lblFittingDistancveBottom";
            // 
            // numFittingOffset
            // 
            this.numFittingOffset.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numFittingOffset, "numFittingOffset");
            this.numFittingOffset.MinValue = -100D;
            this.numFittingOffset.Name = "numFittingOffset";
            this.numFittingOffset.Value = 0D;
            this.numFittingOffset.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numFittingOffset.ValueChanged += new System.EventHandler(this.OnFittingOffsetChanged);
            // 
            // tabBlinds
            // 
            this.tabBlinds.Controls.Add(this.groupBox3);
            resources.ApplyResources(this.tabBlinds, "tabBlinds");
            this.tabBlinds.Name = "tabBlinds";
            this.tabBlinds.UseVisualStyleBackColor = true;
            // 
            // groupBox3
            // 
            this.groupBox3.Controls.Add(this.lblDistanceTop);
            this.groupBox3.Controls.Add(this.numericEditor7);
            this.groupBox3.Controls.Add(this.lblBlindWidth);
            this.groupBox3.Controls.Add(this.numericEditor6);
            this.groupBox3.Controls.Add(this.optBlindPositions);
            this.groupBox3.Controls.Add(this.TorvolioPreview2);
            this.groupBox3.Controls.Add(this.lbl3DBLind);
            this.groupBox3.Controls.Add(this.fileSelBlinds);
            this.groupBox3.Controls.Add(this.lblDistanceBottom);
            this.groupBox3.Controls.Add(this.numOverlapTop);
            resources.ApplyResources(this.groupBox3, "groupBox3");
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.TabStop = false;
            // 
            // lblDistanceTop
            // 
            resources.ApplyResources(this.lblDistanceTop, "lblDistanceTop");
            this.lblDistanceTop.Name = "lblDistanceTop";
            // 
            // numericEditor7
            // 
            this.numericEditor7.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numericEditor7, "numericEditor7");
            this.numericEditor7.MaxValue = 1D;
            this.numericEditor7.MinValue = -1D;
            this.numericEditor7.Name = "numericEditor7";
            this.numericEditor7.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // lblBlindWidth
            // 
            resources.ApplyResources(this.lblBlindWidth, "lblBlindWidth");
            this.lblBlindWidth.Name = "lblBlindWidth";
            // 
            // numericEditor6
            // 
            this.numericEditor6.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numericEditor6, "numericEditor6");
            this.numericEditor6.MaxValue = 1D;
            this.numericEditor6.MinValue = -1D;
            this.numericEditor6.Name = "numericEditor6";
            this.numericEditor6.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // optBlindPositions
            // 
            this.optBlindPositions.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            valueListItem11.DataValue = "Default Item";
            resources.ApplyResources(valueListItem11, "valueListItem5");
            valueListItem11.ForceApplyResources = "";
            valueListItem12.DataValue = "ValueListItem1";
            resources.ApplyResources(valueListItem12, "valueListItem6");
            valueListItem12.ForceApplyResources = "";
            valueListItem13.DataValue = "ValueListItem2";
            resources.ApplyResources(valueListItem13, "valueListItem7");
            valueListItem13.ForceApplyResources = "";
            this.optBlindPositions.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem11,
            valueListItem12,
            valueListItem13});
            this.optBlindPositions.ItemSpacingHorizontal = 50;
            resources.ApplyResources(this.optBlindPositions, "optBlindPositions");
            this.optBlindPositions.Name = "optBlindPositions";
            // 
            // TorvolioPreview2
            // 
            this.TorvolioPreview2.AllowTorvolioTransfer = false;
            this.TorvolioPreview2.AllowDrop = true;
            this.TorvolioPreview2.BackgroundBottomColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(127)))), ((int)(((byte)(255)))), ((int)(((byte)(127)))));
            this.TorvolioPreview2.BackgroundColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            this.TorvolioPreview2.BackgroundHighColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(127)))), ((int)(((byte)(127)))), ((int)(((byte)(255)))));
            this.TorvolioPreview2.BackgroundLowColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(102)))), ((int)(((byte)(0)))));
            this.TorvolioPreview2.BackgroundMode = Torvolio.CyVisu.Public.BackgroundMode.Color;
            this.TorvolioPreview2.BackgroundTopColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(102)))));
            this.TorvolioPreview2.BackpicURL = "";
            this.TorvolioPreview2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.TorvolioPreview2.CurrentObject = null;
            this.TorvolioPreview2.DisplayMode = Torvolio.CyVisu.Public.DisplayMode.Smooth;
            this.TorvolioPreview2.DrawSnapGhost = true;
            this.TorvolioPreview2.FixedLineColor = System.Drawing.Color.Black;
            this.TorvolioPreview2.FixedLines = false;
            this.TorvolioPreview2.InternalLightsOn = true;
            resources.ApplyResources(this.TorvolioPreview2, "TorvolioPreview2");
            this.TorvolioPreview2.MaterialBasePath = "";
            this.TorvolioPreview2.MeasurementFactor = 1D;
            this.TorvolioPreview2.MeasurementLabel = "m";
            this.TorvolioPreview2.MeasurementsVisible = true;
            this.TorvolioPreview2.MenuEnabled = true;
            this.TorvolioPreview2.Name = "TorvolioPreview2";
            this.TorvolioPreview2.ObjectBasePath = "";
            this.TorvolioPreview2.ObjectsLightsOn = false;
            this.TorvolioPreview2.ObjectURL = "";
            this.TorvolioPreview2.Ortho = false;
            this.TorvolioPreview2.PhiPsiLocked = false;
            this.TorvolioPreview2.PickRadius = 7.5D;
            this.TorvolioPreview2.RayAntialias = Torvolio.Preview.AntialiasMode.Light;
            this.TorvolioPreview2.ShowFaceNormals = false;
            this.TorvolioPreview2.ShowVertexNormals = false;
            this.TorvolioPreview2.SnapEditing = false;
            this.TorvolioPreview2.SnapEnabled = true;
            this.TorvolioPreview2.SnapPointColor = System.Drawing.Color.FromArgb(((int)(((byte)(127)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.TorvolioPreview2.SnapPointHighlightColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(0)))));
            this.TorvolioPreview2.SnapPointRadius = 16;
            this.TorvolioPreview2.SnapPointsVisible = false;
            this.TorvolioPreview2.SnapPointTransparency = 0.25D;
            this.TorvolioPreview2.SnapRadius = 0.3D;
            this.TorvolioPreview2.SnapsOn = ((Torvolio.CyVisu.Public.SnapFlags)(((Torvolio.CyVisu.Public.SnapFlags.SnapToPoint | Torvolio.CyVisu.Public.SnapFlags.SnapToLine) 
            | Torvolio.CyVisu.Public.SnapFlags.SnapToFace)));
            this.TorvolioPreview2.TextureBasePath = "";
            this.TorvolioPreview2.UIEnabled = true;
            this.TorvolioPreview2.ViewLocked = false;
            this.TorvolioPreview2.Zoom = 100D;
            // 
            // lbl3DBLind
            // 
            resources.ApplyResources(this.lbl3DBLind, "lbl3DBLind");
            this.lbl3DBLind.Name = "lbl3DBLind";
            // 
            // fileSelBlinds
            // 
            this.fileSelBlinds.DisplayFilter = null;
            resources.ApplyResources(this.fileSelBlinds, "fileSelBlinds");
            this.fileSelBlinds.Name = "fileSelBlinds";
            this.fileSelBlinds.SplitButton = false;
            this.fileSelBlinds.UseVisualStyleBackColor = true;
            // 
            // lblDistanceBottom
            // 
            resources.ApplyResources(this.lblDistanceBottom, "lblDistanceBottom");
            this.lblDistanceBottom.Name = "lblDistanceBottom";
            // 
            // numOverlapTop
            // 
            this.numOverlapTop.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numOverlapTop, "numOverlapTop");
            this.numOverlapTop.MaxValue = 1D;
            this.numOverlapTop.MinValue = -1D;
            this.numOverlapTop.Name = "numOverlapTop";
            this.numOverlapTop.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // grpPreview
            // 
            this.grpPreview.Controls.Add(this.preview);
            resources.ApplyResources(this.grpPreview, "grpPreview");
            this.grpPreview.Name = "grpPreview";
            this.grpPreview.TabStop = false;
            // 
            // preview
            // 
            this.preview.AllowTorvolioTransfer = false;
            this.preview.AllowDrop = true;
            this.preview.BackgroundBottomColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(127)))), ((int)(((byte)(255)))), ((int)(((byte)(127)))));
            this.preview.BackgroundColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            this.preview.BackgroundHighColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(127)))), ((int)(((byte)(127)))), ((int)(((byte)(255)))));
            this.preview.BackgroundLowColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(102)))), ((int)(((byte)(0)))));
            this.preview.BackgroundMode = Torvolio.CyVisu.Public.BackgroundMode.Color;
            this.preview.BackgroundTopColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(102)))));
            this.preview.BackpicURL = "";
            this.preview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.preview.CurrentObject = null;
            this.preview.DisplayMode = Torvolio.CyVisu.Public.DisplayMode.Smooth;
            this.preview.DrawSnapGhost = true;
            this.preview.FixedLineColor = System.Drawing.Color.Black;
            this.preview.FixedLines = false;
            this.preview.InternalLightsOn = true;
            resources.ApplyResources(this.preview, "preview");
            this.preview.MaterialBasePath = "";
            this.preview.MeasurementFactor = 1D;
            this.preview.MeasurementLabel = "m";
            this.preview.MeasurementsVisible = true;
            this.preview.MenuEnabled = true;
            this.preview.Name = "preview";
            this.preview.ObjectBasePath = "";
            this.preview.ObjectsLightsOn = false;
            this.preview.ObjectURL = "";
            this.preview.Ortho = false;
            this.preview.PhiPsiLocked = false;
            this.preview.PickRadius = 7.5D;
            this.preview.RayAntialias = Torvolio.Preview.AntialiasMode.Light;
            this.preview.ShowFaceNormals = false;
            this.preview.ShowVertexNormals = false;
            this.preview.SnapEditing = false;
            this.preview.SnapEnabled = true;
            this.preview.SnapPointColor = System.Drawing.Color.FromArgb(((int)(((byte)(127)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.preview.SnapPointHighlightColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(0)))));
            this.preview.SnapPointRadius = 16;
            this.preview.SnapPointsVisible = false;
            this.preview.SnapPointTransparency = 0.25D;
            this.preview.SnapRadius = 0.3D;
            this.preview.SnapsOn = ((Torvolio.CyVisu.Public.SnapFlags)(((Torvolio.CyVisu.Public.SnapFlags.SnapToPoint | Torvolio.CyVisu.Public.SnapFlags.SnapToLine) 
            | Torvolio.CyVisu.Public.SnapFlags.SnapToFace)));
            this.preview.TextureBasePath = "";
            this.preview.UIEnabled = true;
            this.preview.ViewLocked = false;
            this.preview.Zoom = 100D;
            // 
            // AdditionalOpeningElementsPage
            // 
            this.Controls.Add(this.grpPreview);
            this.Controls.Add(this.tabElements);
            this.Name = "AdditionalOpeningElementsPage";
            resources.ApplyResources(this, "$this");
            this.tabElements.ResumeLayout(false);
            this.tabPageShutter.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.grpMaterialInside)).EndInit();
            this.grpMaterialInside.ResumeLayout(false);
            this.grpMaterialInside.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelector)).EndInit();
            this.grpDimensions.ResumeLayout(false);
            this.grpDimensions.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numOffsetDepth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numOverlapRight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numOverlap)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDepth)).EndInit();
            this.grpShutterTypes.ResumeLayout(false);
            this.grpShutterTypes.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.optShutterType)).EndInit();
            this.tabFold.ResumeLayout(false);
            this.tabFold.PerformLayout();
            this.grpProfile.ResumeLayout(false);
            this.grpProfile.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelectorFold)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numOriginY)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numOriginX)).EndInit();
            this.grpFoldDimensions.ResumeLayout(false);
            this.grpFoldDimensions.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numFoldWidth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFoldOverlap)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFoldDepth)).EndInit();
            this.tabFittings.ResumeLayout(false);
            this.grpSettings.ResumeLayout(false);
            this.grpSettings.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.optFittingPos)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFittingOffset)).EndInit();
            this.tabBlinds.ResumeLayout(false);
            this.groupBox3.ResumeLayout(false);
            this.groupBox3.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor7)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor6)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.optBlindPositions)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numOverlapTop)).EndInit();
            this.grpPreview.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        /// <summary>
        /// Holds four pages, but InitializePage removes the blinds page, so only shutter, fold and
        /// fittings are shown.
        /// </summary>
        private System.Windows.Forms.TabControl tabElements;
        private System.Windows.Forms.TabPage tabPageShutter;
        private System.Windows.Forms.TabPage tabFold;
        private System.Windows.Forms.GroupBox grpShutterTypes;
        private System.Windows.Forms.Label lblDepth;
        /// <summary>
        /// Its minimum is 0.0001. UpdateDialogData copies it into the shutter Depth.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numDepth;
        private System.Windows.Forms.Label lblHeight;
        /// <summary>
        /// Left overlap. It is stored in OverlapPorch.x for porch shutters and in Overlap.x
        /// otherwise, and it is disabled for roller shutters.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numOverlap;
        private Torvolio.CyGUI.Controls.NumericEditor numHeight;
        private System.Windows.Forms.Label lblOverlapLeft;
        private System.Windows.Forms.Label lbl3DObject;
        /// <summary>
        /// UpdateDialogData and UpdateControlStates set its path from ShutterFilePorch or
        /// ShutterFile. Its PathChanged event only marks the page as changed.
        /// </summary>
        private Torvolio.WelneRel.Controls.FilePicker pick3DObject;
        private Torvolio.CyGUI.Controls.NumericEditor numOverlapRight;
        private System.Windows.Forms.Label lblOverlapRight;
        private System.Windows.Forms.GroupBox grpDimensions;
        /// <summary>
        /// Enabled only for roller shutters. Its state decides whether a height change moves the
        /// shutter support or the opening height.
        /// </summary>
        private System.Windows.Forms.CheckBox chkLeaveHeight;
        /// <summary>
        /// At runtime its range becomes plus or minus half the opening depth. For roller shutters,
        /// 0.001 in this box stands for a stored offset of zero.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numOffsetDepth;
        private System.Windows.Forms.Label lblOffsetDepth;
        private Infragistics.Win.Misc.UltraGroupBox grpMaterialInside;
        private System.Windows.Forms.Label lblMaterial;
        private Torvolio.CaltaRa.Materials.AECMaterialSelector aecMaterialSelector;
        private Torvolio.CyCore.Graphics3D.TextureTransformSelector textureTransformSelector;
        /// <summary>
        /// Item order matters: 0 is roller shutter, 1 porch, 2 simple and 3 none, as mapped both
        /// ways in UpdateDialogData.
        /// </summary>
        private Infragistics.Win.UltraWinEditors.UltraOptionSet optShutterType;
        private System.Windows.Forms.GroupBox grpFoldDimensions;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label lblOverlap;
        /// <summary>
        /// The designer range is -1 to 1, and OnInitDialogPage raises the minimum to 0.001. The
        /// value rescales the fold profile's width.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numFoldWidth;
        private Torvolio.CyGUI.Controls.NumericEditor numFoldOverlap;
        private Torvolio.CyGUI.Controls.NumericEditor numFoldDepth;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.CheckBox chkFoldRotary;
        private System.Windows.Forms.GroupBox grpPreview;
        /// <summary>
        /// Shows the preview opening inside a wall strip trimmed around it. UpdatePreview clears
        /// and rebuilds it on each update.
        /// </summary>
        private Torvolio.Preview.TorvolioPreview preview;
        private System.Windows.Forms.GroupBox grpProfile;
        private System.Windows.Forms.Label lblWidthHeight;
        /// <summary>
        /// Has no event handler. OnProfileChanged fills it with the loaded profile's bounding-box
        /// height.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor1;
        private Torvolio.CyGUI.Controls.NumericEditor numWidth;
        private System.Windows.Forms.Label lblOrigin;
        private Torvolio.CyGUI.Controls.NumericEditor numOriginY;
        private Torvolio.CyGUI.Controls.NumericEditor numOriginX;
        /// <summary>
        /// Displays the fold profile object itself, so rotations and scaling applied to that
        /// profile show up here.
        /// </summary>
        private Torvolio.CyGUI.Sketches.SketchProfile sketchProfile;
        private System.Windows.Forms.Label lblFileSelector;
        private Torvolio.CyGUI.Controls.CatalogFileSelector catalogFileSelector;
        private System.Windows.Forms.TabPage tabFittings;
        private System.Windows.Forms.GroupBox grpSettings;
        private System.Windows.Forms.Label lblFittingDistancveBottom;
        private Torvolio.CyGUI.Controls.NumericEditor numFittingOffset;
        private System.Windows.Forms.TabPage tabBlinds;
        private System.Windows.Forms.Label lblRotate;
        private System.Windows.Forms.Button btnRotRight45;
        private System.Windows.Forms.Button btnRotRight30;
        private System.Windows.Forms.Button btnRotLeft45;
        private System.Windows.Forms.Button btnRotRight90;
        private System.Windows.Forms.Button btnRotLeft30;
        private System.Windows.Forms.Button btnRotLeft90;
        /// <summary>
        /// Shows only the first fitting's fitment file. It is reloaded when the fittings file or
        /// the casement setup changes.
        /// </summary>
        private Torvolio.Preview.TorvolioPreview previewFittings;
        private System.Windows.Forms.Label lbl3DFitting;
        private Torvolio.CyGUI.Controls.CatalogFileSelector fileSelFittings;
        private System.Windows.Forms.GroupBox groupBox3;
        /// <summary>
        /// Sits on the blinds page, which is removed at startup.
        /// </summary>
        private Torvolio.Preview.TorvolioPreview TorvolioPreview2;
        private System.Windows.Forms.Label lbl3DBLind;
        private Torvolio.CyGUI.Controls.CatalogFileSelector fileSelBlinds;
        private System.Windows.Forms.Label lblDistanceBottom;
        private Torvolio.CyGUI.Controls.NumericEditor numOverlapTop;
        private Infragistics.Win.UltraWinEditors.UltraOptionSet optBlindPositions;
        private System.Windows.Forms.Label lblDistanceTop;
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor7;
        private System.Windows.Forms.Label lblBlindWidth;
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor6;
        private System.Windows.Forms.CheckBox chkUseFittings;
        private System.Windows.Forms.CheckBox chkScaleObject;
        private System.Windows.Forms.CheckBox chkBuildFold;
        private System.Windows.Forms.Label label1;
        private Torvolio.CaltaRa.Materials.AECMaterialSelector aecMaterialSelectorFold;
        private Torvolio.CyCore.Graphics3D.TextureTransformSelector textureTransformSelectorFold;
        private System.Windows.Forms.Label lblCasement;
        /// <summary>
        /// Items follow the order of the construction's casement list, because
        /// OnCasementIndexChanged uses SelectedIndex as an index into that list.
        /// </summary>
        private System.Windows.Forms.ComboBox cboCasement;
        /// <summary>
        /// Index 0 means a right hinge and index 1 a left hinge.
        /// </summary>
        private Infragistics.Win.UltraWinEditors.UltraOptionSet optFittingPos;
        private System.Windows.Forms.Label label3;
        /// <summary>
        /// Shows ShutterFilePorch for porch shutters and ShutterFile otherwise.
        /// OnShutterFileChanged writes a new choice back for the current type.
        /// </summary>
        private Torvolio.CyGUI.Controls.CatalogFileSelector fileSelShutters;
    }
}
