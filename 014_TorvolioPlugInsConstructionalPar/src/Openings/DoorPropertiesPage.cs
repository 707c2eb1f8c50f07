/*
 * A dialog page for a door's settings: the opening size, the size of the door element, parapet
 * height, hinge side, catalog object file, rebate, overlap and the frame with its material and
 * texture transform. UpdateDialogData copies the values between the controls and the
 * BaseDoorProperties in Data, in either direction. Opening width and height are kept in step with
 * element width and height through the rabbet sizes of the opening properties and a shutter offset
 * from the additional elements properties. Both of these are looked up among the same dialog's
 * data objects. Handlers are attached to the opening and additional elements pages when this page
 * is initialised and removed when it is finished.
 */
using System;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Public;
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;

namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
    public class DoorPropertiesPage : CyUserDialogPage
    {
        /// <summary>
        /// Opening width/height changes and element width/height changes share one handler, which
        /// works out the other pair. All five numeric editors also raise OnDialogPageChanging while
        /// their value changes. Parapet height only counts as a non-visual change. Hinge, rebate
        /// and overlap are visual sub-parameters, and frame type and sizes are visual medium
        /// sub-parameters.
        /// </summary>
        public DoorPropertiesPage()
        {
            InitializeComponent();
            initiallyFocusedControl = edtWidth;
            // Limits the catalog file picker to the parametric element import/export category of
            // the IO manager.
            catalogFileSelector.FileTypeCategory = IOManager.IOCategories[AECCategoryType.ParametricElementImportExport];
            edtHeight.ValueChanged += OnWidthHeightChanged;
            edtWidth.ValueChanged += OnWidthHeightChanged;
            edtParapetHeight.ValueChanged += OnNonVisualParamChanged;
            numElementWidth.ValueChanged += OnWidthHeightChanged;
            numElementHeight.ValueChanged += OnWidthHeightChanged;
            edtWidth.ValueChanging += OnDialogPageChanging;
            edtHeight.ValueChanging += OnDialogPageChanging;
            edtParapetHeight.ValueChanging += OnDialogPageChanging;
            numElementWidth.ValueChanging += OnDialogPageChanging;
            numElementHeight.ValueChanging += OnDialogPageChanging;
            optHinge.ValueChanged += OnVisualSubParamChanged;
            numDoorRebate.ValueChanged += OnVisualSubParamChanged;
            numDoorOverlap.ValueChanged += OnVisualSubParamChanged;
            transformSelector.TextureTransformed += OnTextureTransformed;
            materialSelector.MaterialChanged += OnMaterialChanged;
            optFrameType.ValueChanged += OnVisualMediumSubParamChanged;
            numRevealDepth.ValueChanged += OnVisualMediumSubParamChanged;
            numFrameDepth.ValueChanged += OnVisualMediumSubParamChanged;
            numFrameWidth.ValueChanged += OnVisualMediumSubParamChanged;
        }

        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            BaseDoorProperties baseDoorProperties = Data as BaseDoorProperties;
            if (baseDoorProperties != null)
            {
                // The material selector is only filled when the door carries at least one
                // material, and it starts on index 0.
                if (baseDoorProperties.Materials.Count > 0)
                {
                    materialSelector.InitializeSelection(baseDoorProperties.Materials, 0);
                }
                transformSelector.TextureTransform = baseDoorProperties.FrameTexTransform;
            }
            // Other pages of the same container notify this page when the opening or shutter
            // support changes, so the derived opening sizes here can be recomputed.
            foreach (CyPageNode current in base.PageNode.DialogPageContainer.PageNodes)
            {
                if (current.DialogPage != this)
                {
                    OpeningPropertiesPage openingPropertiesPage = current.DialogPage as OpeningPropertiesPage;
                    if (openingPropertiesPage != null)
                    {
                        openingPropertiesPage.OpeningPropertiesChanged += OnWidthHeightChanged;
                    }
                    else
                    {
                        AdditionalOpeningElementsPage additionalOpeningElementsPage = current.DialogPage as AdditionalOpeningElementsPage;
                        if (additionalOpeningElementsPage != null)
                        {
                            additionalOpeningElementsPage.ShutterSupportPropertiesChanged += OnWidthHeightChanged;
                        }
                    }
                }
            }
            base.OnInitDialogPage(sender, e);
        }

        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Guards against re-entry: setting control values below raises ValueChanged handlers
            // that may call back into this method while it is still running.
            if (updatingDialogData)
            {
                return UpdateDialogDataResult.NoChange;
            }
            BaseDoorProperties baseDoorProperties = Data as BaseDoorProperties;
            if (baseDoorProperties == null)
            {
                return UpdateDialogDataResult.Error;
            }
            updatingDialogData = true;
            UpdateDialogDataResult result;
            // True copies control values into the data, and false loads the controls from the
            // data.
            if (updateDialogData)
            {
                baseDoorProperties.Width = numElementWidth.Value;
                baseDoorProperties.Height = numElementHeight.Value;
                baseDoorProperties.ParapetHeight = edtParapetHeight.Value;
                // Hinge option index 0 stands for a left hinge and index 1 for a right hinge; this
                // is mirrored when loading below.
                baseDoorProperties.LeftHinge = (optHinge.CheckedIndex == 0);
                baseDoorProperties.ObjectFile = catalogFileSelector.File;
                baseDoorProperties.DoorOverlap = numDoorOverlap.Value;
                baseDoorProperties.DoorRebate = numDoorRebate.Value;
                // The frame type option index is cast straight to DoorFrameType, so the option
                // items must stay in enum order.
                baseDoorProperties.FrameType = (DoorFrameType)optFrameType.CheckedIndex;
                baseDoorProperties.FrameWidth = numFrameWidth.Value;
                baseDoorProperties.FrameDepth = numFrameDepth.Value;
                baseDoorProperties.RevealDepth = numRevealDepth.Value;
                result = UpdateDialogDataResult.DataUpdated;
            }
            else
            {
                numElementWidth.Value = baseDoorProperties.Width;
                numElementHeight.Value = baseDoorProperties.Height;
                edtParapetHeight.Value = baseDoorProperties.ParapetHeight;
                // Opening width and height are not stored in the door data. They are rebuilt from
                // the element sizes just loaded, and stay as they were when no opening properties
                // exist.
                BaseOpeningProperties openingProperties = this.GetOpeningProperties();
                if (openingProperties != null)
                {
                    this.SetWidthToParamDialog(openingProperties);
                    this.SetHeightToParamDialog(openingProperties);
                }
                optHinge.CheckedIndex = (baseDoorProperties.LeftHinge ? 0 : 1);
                catalogFileSelector.File = baseDoorProperties.ObjectFile;
                numDoorOverlap.Value = baseDoorProperties.DoorOverlap;
                numDoorRebate.Value = baseDoorProperties.DoorRebate;
                optFrameType.CheckedIndex = (int)baseDoorProperties.FrameType;
                numFrameWidth.Value = baseDoorProperties.FrameWidth;
                numFrameDepth.Value = baseDoorProperties.FrameDepth;
                numRevealDepth.Value = baseDoorProperties.RevealDepth;
                result = UpdateDialogDataResult.DialogUpdated;
            }
            // Runs in both directions so the frame labels and enabled states always match the
            // current frame type.
            this.UpdateFrameControls();
            updatingDialogData = false;
            return result;
        }

        /// <summary>
        /// Detaches the handlers from the opening page and the additional elements page so those
        /// pages no longer call into this finished page.
        /// </summary>
        protected override void OnFinishedDialogPage(object sender, CyFinishDialogEventArgs e)
        {
            base.OnFinishedDialogPage(sender, e);
            OpeningPropertiesPage openingPropertiesPage = this.FindOpeningPropertiesPage() as OpeningPropertiesPage;
            if (openingPropertiesPage != null)
            {
                openingPropertiesPage.OpeningPropertiesChanged -= OnWidthHeightChanged;
            }
            foreach (CyPageNode current in base.PageNode.DialogPageContainer.PageNodes)
            {
                AdditionalOpeningElementsPage additionalOpeningElementsPage = current.DialogPage as AdditionalOpeningElementsPage;
                if (additionalOpeningElementsPage != null)
                {
                    additionalOpeningElementsPage.ShutterSupportPropertiesChanged -= OnWidthHeightChanged;
                }
            }
        }

        /// <summary>
        /// Keeps the opening and element sizes consistent, whichever of them changed. Width:
        /// element = opening + RabbetLeft + RabbetRight when a rebate type is set, e.g. 0.9 + 0.05
        /// + 0.05 = 1.0. Height: element = opening + RabbetTop + RabbetBottom - shutter offset.
        /// Every path, including a missing opening properties object, ends by raising a visual
        /// medium change on the base page.
        /// </summary>
        public void OnWidthHeightChanged(object sender, EventArgs e)
        {
            BaseOpeningProperties openingProperties = this.GetOpeningProperties();
            if (openingProperties != null)
            {
                if (sender == edtWidth)
                {
                    // Saves the current guard value and restores it afterwards rather than
                    // clearing it, so a change made during UpdateDialogData keeps that call
                    // guarded.
                    bool flag = updatingDialogData;
                    updatingDialogData = true;
                    if (openingProperties.RabbetType != RabbetType.NoRebate)
                    {
                        numElementWidth.Value = edtWidth.Value + openingProperties.RabbetLeft + openingProperties.RabbetRight;
                    }
                    else
                    {
                        numElementWidth.Value = edtWidth.Value;
                    }
                    updatingDialogData = flag;
                }
                else if (sender == edtHeight)
                {
                    bool flag2 = updatingDialogData;
                    updatingDialogData = true;
                    // Passing true makes a blind shutter's height always count here, e.g. 2.1 +
                    // 0.03 + 0 - 0.2 = 1.93.
                    double shutterSupportOffset = this.GetShutterSupportOffset(true);
                    if (openingProperties.RabbetType != RabbetType.NoRebate)
                    {
                        numElementHeight.Value = edtHeight.Value + openingProperties.RabbetTop + openingProperties.RabbetBottom - shutterSupportOffset;
                    }
                    else
                    {
                        numElementHeight.Value = edtHeight.Value - shutterSupportOffset;
                    }
                    updatingDialogData = flag2;
                }
                else if (sender == numElementWidth)
                {
                    this.SetWidthToParamDialog(openingProperties);
                }
                else if (sender == numElementHeight)
                {
                    this.SetHeightToParamDialog(openingProperties);
                }
                else
                {
                    // Events from the other pages may carry height deltas, and these are added to
                    // both height editors as they stand. Without deltas both opening sizes are
                    // recomputed from the element sizes.
                    BaseOpeningPropertyChangedEventArgs baseOpeningPropertyChangedEventArgs = e as BaseOpeningPropertyChangedEventArgs;
                    if (baseOpeningPropertyChangedEventArgs != null)
                    {
                        edtHeight.Value += baseOpeningPropertyChangedEventArgs.HeightDifference;
                        numElementHeight.Value += baseOpeningPropertyChangedEventArgs.ElementHeightDifference;
                    }
                    else
                    {
                        this.SetWidthToParamDialog(openingProperties);
                        this.SetHeightToParamDialog(openingProperties);
                    }
                }
            }
            base.OnVisualMediumSubParamChanged(this, e);
        }

        private void OnCatalogFileChanged(object sender, FileChangedEventArgs e)
        {
            // Only when the file asks for its own size are the element sizes taken from the loaded
            // model's world extents. The x extent gives width and the z extent gives height, each
            // rounded to 4 decimals. The page is marked changed in every case.
            if (e.UseObjectSize)
            {
                ISceneNode sceneNode = SceneManager.LoadSceneNode(e.FileName);
                if (sceneNode != null)
                {
                    Torvolio.CyMath.Vector3 worldExtends = sceneNode.GetWorldExtends();
                    if (worldExtends != null)
                    {
                        numElementWidth.Value = Torvolio.CyMath.Util.Round(worldExtends.x, 4);
                        numElementHeight.Value = Torvolio.CyMath.Util.Round(worldExtends.z, 4);
                        BaseOpeningProperties openingProperties = this.GetOpeningProperties();
                        if (openingProperties != null)
                        {
                            this.SetWidthToParamDialog(openingProperties);
                            this.SetHeightToParamDialog(openingProperties);
                        }
                    }
                }
            }
            base.OnDialogPageChanged(this, null);
        }

        /// <summary>
        /// Frame type index 2 switches the labels to the enclosing frame texts and is the only type
        /// that enables reveal depth. Any index above 0 enables frame width and depth, and index 0
        /// disables all three.
        /// </summary>
        private void UpdateFrameControls()
        {
            if (optFrameType.CheckedIndex == 2)
            {
                lblFrameWidth.Text = ResourceHelper.GetString("strEnclosingFrameWidth");
                lblFrameDepth.Text = ResourceHelper.GetString("strEnclosingFrameDepth");
            }
            else
            {
                lblFrameWidth.Text = ResourceHelper.GetString("strBlockFrameWidth");
                lblFrameDepth.Text = ResourceHelper.GetString("strBlockFrameDepth");
            }
            lblFrameWidth.Enabled = (optFrameType.CheckedIndex > 0);
            numFrameWidth.Enabled = (optFrameType.CheckedIndex > 0);
            lblFrameDepth.Enabled = (optFrameType.CheckedIndex > 0);
            numFrameDepth.Enabled = (optFrameType.CheckedIndex > 0);
            lblRevealDepth.Enabled = (optFrameType.CheckedIndex == 2);
            numRevealDepth.Enabled = (optFrameType.CheckedIndex == 2);
        }

        /// <summary>
        /// Returns the first page other than this one whose data object is BaseOpeningProperties,
        /// or null when there is none.
        /// </summary>
        private CyDialogPage FindOpeningPropertiesPage()
        {
            foreach (CyPageNode current in base.PageNode.DialogPageContainer.PageNodes)
            {
                if (current.DialogPage != this && current.DataObject is BaseOpeningProperties)
                {
                    return current.DialogPage;
                }
            }
            return null;
        }

        /// <summary>
        /// Returns the first BaseOpeningProperties among the dialog's data objects, or null when
        /// there is none.
        /// </summary>
        private BaseOpeningProperties GetOpeningProperties()
        {
            BaseOpeningProperties result = null;
            foreach (CyDialogData dialogDataObject in base.Data.DialogDataObjects)
            {
                result = (dialogDataObject as BaseOpeningProperties);
                if (result != null)
                {
                    break;
                }
            }
            return result;
        }

        /// <summary>
        /// Inverse of the width rule: opening width = element width - RabbetLeft - RabbetRight,
        /// e.g. 1.0 - 0.05 - 0.05 = 0.9. The guard is held so that writing edtWidth is treated as
        /// an internal update.
        /// </summary>
        private void SetWidthToParamDialog(BaseOpeningProperties openingProperties)
        {
            bool flag = updatingDialogData;
            updatingDialogData = true;
            if (openingProperties.RabbetType != RabbetType.NoRebate)
            {
                edtWidth.Value = numElementWidth.Value - openingProperties.RabbetLeft - openingProperties.RabbetRight;
            }
            else
            {
                edtWidth.Value = numElementWidth.Value;
            }
            updatingDialogData = flag;
        }

        /// <summary>
        /// Opening height = element height - RabbetTop - RabbetBottom + offset. The offset is read
        /// with false, so a blind shutter's height is only added back when LeaveHeight is set.
        /// </summary>
        private void SetHeightToParamDialog(BaseOpeningProperties openingProperties)
        {
            bool flag = updatingDialogData;
            double y = this.GetShutterSupportOffset(false);
            updatingDialogData = true;
            if (openingProperties.RabbetType != RabbetType.NoRebate)
            {
                edtHeight.Value = numElementHeight.Value - openingProperties.RabbetTop - openingProperties.RabbetBottom + y;
            }
            else
            {
                edtHeight.Value = numElementHeight.Value + y;
            }
            updatingDialogData = flag;
        }

        /// <summary>
        /// Returns the blind shutter height or 0. With fromOpeningHeight true, a blind shutter
        /// always yields its height, because either branch returns it. With false it yields the
        /// height only when LeaveHeight is set. Any other shutter type gives 0.
        /// </summary>
        private double GetShutterSupportOffset(bool fromOpeningHeight)
        {
            AdditionalElementsProperties additionalElementsProperties = this.GetOpeningAdditionalElementsProperties();
            if (additionalElementsProperties.ShutterType == ShutterType.BlindShutter)
            {
                if (fromOpeningHeight && !additionalElementsProperties.LeaveHeight)
                {
                    return additionalElementsProperties.Height;
                }
                if (additionalElementsProperties.LeaveHeight)
                {
                    return additionalElementsProperties.Height;
                }
            }
            return 0.0;
        }

        /// <summary>
        /// Returns the first AdditionalElementsProperties among the dialog's data objects, or null
        /// when there is none.
        /// </summary>
        private AdditionalElementsProperties GetOpeningAdditionalElementsProperties()
        {
            AdditionalElementsProperties result = null;
            foreach (CyDialogData dialogDataObject in base.Data.DialogDataObjects)
            {
                result = (dialogDataObject as AdditionalElementsProperties);
                if (result != null)
                {
                    break;
                }
            }
            return result;
        }

        /// <summary>
        /// Builds the three group boxes and their controls. Control layout and texts come from the
        /// page's resources. Opening and element sizes have a 0.01 minimum, rebate is limited to
        /// -1..1, and frame and reveal sizes to 0.001..1. The hinge option set has two items with
        /// data values 0 and 1, and the frame type option set has three items with data values 0 to
        /// 2.
        /// </summary>
        private void InitializeComponent()
        {
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(Torvolio.PlugIns.ConstructionalParts.Openings.DoorPropertiesPage));
            var valueListItem = new Infragistics.Win.ValueListItem();
            var valueListItem2 = new Infragistics.Win.ValueListItem();
            var valueListItem3 = new Infragistics.Win.ValueListItem();
            var valueListItem4 = new Infragistics.Win.ValueListItem();
            var valueListItem5 = new Infragistics.Win.ValueListItem();

            grpDimensions = new System.Windows.Forms.GroupBox();
            
            edtParapetHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            edtHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            edtWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            lblParapetHeight = new System.Windows.Forms.Label();
            lblHeight = new System.Windows.Forms.Label();
            lblWidth = new System.Windows.Forms.Label();
            grpElement = new System.Windows.Forms.GroupBox();
            numElementHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            numElementWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            lblElementHeight = new System.Windows.Forms.Label();
            lblElementWidth = new System.Windows.Forms.Label();
            optHinge = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            lblDoorRebate = new System.Windows.Forms.Label();
            numDoorRebate = new Torvolio.CyGUI.Controls.NumericEditor();
            lblDoorOverlap = new System.Windows.Forms.Label();
            numDoorOverlap = new Torvolio.CyGUI.Controls.NumericEditor();
            catalogFileSelector = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            lblFile = new System.Windows.Forms.Label();
            grpFrame = new System.Windows.Forms.GroupBox();
            transformSelector = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
            materialSelector = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
            lblMaterial = new System.Windows.Forms.Label();
            lblFrameWidth = new System.Windows.Forms.Label();
            optFrameType = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            numRevealDepth = new Torvolio.CyGUI.Controls.NumericEditor();
            numFrameDepth = new Torvolio.CyGUI.Controls.NumericEditor();
            numFrameWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            lblRevealDepth = new System.Windows.Forms.Label();
            lblFrameDepth = new System.Windows.Forms.Label();
            grpDimensions.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)edtParapetHeight).BeginInit();
            ((System.ComponentModel.ISupportInitialize)edtHeight).BeginInit();
            ((System.ComponentModel.ISupportInitialize)edtWidth).BeginInit();
            grpElement.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)numElementHeight).BeginInit();
            ((System.ComponentModel.ISupportInitialize)numElementWidth).BeginInit();
            ((System.ComponentModel.ISupportInitialize)optHinge).BeginInit();
            ((System.ComponentModel.ISupportInitialize)numDoorRebate).BeginInit();
            ((System.ComponentModel.ISupportInitialize)numDoorOverlap).BeginInit();
            grpFrame.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)materialSelector).BeginInit();
            ((System.ComponentModel.ISupportInitialize)optFrameType).BeginInit();
            ((System.ComponentModel.ISupportInitialize)numRevealDepth).BeginInit();
            ((System.ComponentModel.ISupportInitialize)numFrameDepth).BeginInit();
            ((System.ComponentModel.ISupportInitialize)numFrameWidth).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this).BeginInit();
            this.SuspendLayout();
            
            // 
            // grpDimensions
            // 
            grpDimensions.Controls.Add(edtParapetHeight);
            grpDimensions.Controls.Add(edtHeight);
            grpDimensions.Controls.Add(edtWidth);
            grpDimensions.Controls.Add(lblParapetHeight);
            grpDimensions.Controls.Add(lblHeight);
            grpDimensions.Controls.Add(lblWidth);
            
            resources.ApplyResources(grpDimensions, "grpDimensions");
            grpDimensions.Name = "grpDimensions";
            grpDimensions.TabStop = false;
            // 
            // edtParapetHeight
            // 
            edtParapetHeight.BackColor = System.Drawing.Color.Transparent;
            edtParapetHeight.LabelWidth = 24;
            resources.ApplyResources(edtParapetHeight, "edtParapetHeight");
            edtParapetHeight.Name = "edtParapetHeight";
            edtParapetHeight.Value = (double)1;
            edtParapetHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.ModelDistance;
            // 
            // edtHeight
            // 
            edtHeight.BackColor = System.Drawing.Color.Transparent;
            edtHeight.LabelWidth = 24;
            resources.ApplyResources(edtHeight, "edtHeight");
            edtHeight.MinValue = (double)0.01;
            edtHeight.Name = "edtHeight";
            edtHeight.Value = (double)1;
            edtHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.ModelDistance;
            // 
            // edtWidth
            // 
            edtWidth.BackColor = System.Drawing.Color.Transparent;
            edtWidth.LabelWidth = 24;
            resources.ApplyResources(edtWidth, "edtWidth");
            edtWidth.MinValue = (double)0.01;
            edtWidth.Name = "edtWidth";
            edtWidth.Value = (double)1;
            edtWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.ModelDistance;
            resources.ApplyResources(lblParapetHeight, "lblParapetHeight");
            lblParapetHeight.Name = "lblParapetHeight";
            resources.ApplyResources(lblHeight, "lblHeight");
            lblHeight.Name = "lblHeight";
            resources.ApplyResources(lblWidth,"lblWidth");
            lblWidth.Name = "lblWidth";

            // 
            // grpElement
            // 
            grpElement.Controls.Add(numElementHeight);
            grpElement.Controls.Add(numElementWidth);
            grpElement.Controls.Add(lblElementHeight);
            grpElement.Controls.Add(lblElementWidth);
            grpElement.Controls.Add(optHinge);
            grpElement.Controls.Add(lblDoorRebate);
            grpElement.Controls.Add(numDoorRebate);
            grpElement.Controls.Add(lblDoorOverlap);
            grpElement.Controls.Add(numDoorOverlap);
            grpElement.Controls.Add(catalogFileSelector);
            grpElement.Controls.Add(lblFile);
            resources.ApplyResources(grpElement, "grpElement");
            grpElement.Name = "grpElement";
            grpElement.TabStop = false;
            // 
            // numElementHeight
            // 
            numElementHeight.BackColor = System.Drawing.Color.Transparent;
            numElementHeight.LabelWidth = 24;
            resources.ApplyResources(numElementHeight, "numElementHeight");
            numElementHeight.MinValue = (double)0.01;
            numElementHeight.Name = "numElementHeight";
            numElementHeight.Value = (double)1;
            numElementHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.ModelDistance;
            // 
            // numElementWidth
            // 
            numElementWidth.BackColor = System.Drawing.Color.Transparent;
            numElementWidth.LabelWidth = 24;
            resources.ApplyResources(numElementWidth, "numElementWidth");
            numElementWidth.MinValue = (double)0.01;
            numElementWidth.Name = "numElementWidth";
            numElementWidth.Value = (double)1;
            numElementWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.ModelDistance;
            // 
            // lblElementHeight
            // 
            resources.ApplyResources(lblElementHeight, "lblElementHeight");
            lblElementHeight.Name = "lblElementHeight";
            resources.ApplyResources(lblElementWidth,"lblElementWidth");
            lblElementWidth.Name = "lblElementWidth";
            // 
            // optHinge
            // 
            optHinge.BackColor = System.Drawing.Color.Transparent;
            optHinge.BackColorInternal = System.Drawing.Color.Transparent;
            optHinge.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            valueListItem.DataValue = 0;
            resources.ApplyResources(valueListItem, "valueListItem1");
            valueListItem2.DataValue = 1;
            resources.ApplyResources(valueListItem2, "valueListItem2");
            optHinge.Items.AddRange(new Infragistics.Win.ValueListItem[]
			{
				valueListItem,
				valueListItem2
			});
            optHinge.ItemSpacingVertical = 2;
            resources.ApplyResources(optHinge, "optHinge");
            optHinge.Name = "optHinge";
            optHinge.TextIndentation = 2;
            // 
            // lblDoorRebate
            // 
            resources.ApplyResources(lblDoorRebate, "lblDoorRebate");
            lblDoorRebate.Name = "lblDoorRebate";
            // 
            // numDoorRebate
            // 
            numDoorRebate.BackColor = System.Drawing.Color.Transparent;
            numDoorRebate.LabelWidth = 24;
            resources.ApplyResources(numDoorRebate, "numDoorRebate");
            numDoorRebate.MaxValue = 1.0;
            numDoorRebate.MinValue = -1.0;
            numDoorRebate.Name = "numDoorRebate";
            numDoorRebate.Value = 1.0;
            numDoorRebate.ValueType = Torvolio.CyGUI.Controls.NumericValueType.ModelDistance;
            // 
            // lblDoorOverlap
            // 
            resources.ApplyResources(lblDoorOverlap, "lblDoorOverlap");
            lblDoorOverlap.Name = "lblDoorOverlap";
            // 
            // numDoorOverlap
            // 
            numDoorOverlap.BackColor = System.Drawing.Color.Transparent;
            numDoorOverlap.LabelWidth = 24;
            resources.ApplyResources(numDoorOverlap, "numDoorOverlap");
            numDoorOverlap.MaxValue = 1.0;
            numDoorOverlap.Name = "numDoorOverlap";
            numDoorOverlap.Value = 1.0;
            numDoorOverlap.ValueType = Torvolio.CyGUI.Controls.NumericValueType.ModelDistance;
            // 
            // catalogFileSelector
            // 
            catalogFileSelector.Category = Torvolio.CyGUI.Controls.CatalogCategoryType.Furniture;
            resources.ApplyResources(catalogFileSelector, "catalogFileSelector");
            catalogFileSelector.Name = "catalogFileSelector";
            catalogFileSelector.SplitButton = false;
            catalogFileSelector.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(OnCatalogFileChanged);
            // 
            // lblFile
            // 
            resources.ApplyResources(lblFile, "lblFile");
            lblFile.Name = "lblFile";
            // 
            // grpFrame
            // 
            grpFrame.Controls.Add(transformSelector);
            grpFrame.Controls.Add(materialSelector);
            grpFrame.Controls.Add(lblMaterial);
            grpFrame.Controls.Add(lblFrameWidth);
            grpFrame.Controls.Add(optFrameType);
            grpFrame.Controls.Add(numRevealDepth);
            grpFrame.Controls.Add(numFrameDepth);
            grpFrame.Controls.Add(numFrameWidth);
            grpFrame.Controls.Add(lblRevealDepth);
            grpFrame.Controls.Add(lblFrameDepth);
            resources.ApplyResources(grpFrame, "grpFrame");
            grpFrame.Name = "grpFrame";
            grpFrame.TabStop = false;
            // 
            // transformSelector
            // 
            resources.ApplyResources(transformSelector, "transformSelector");
            transformSelector.Name = "transformSelector";
            transformSelector.TextureTransform = null;
            // 
            // materialSelector
            // 
            resources.ApplyResources(materialSelector, "materialSelector");
            materialSelector.Name = "materialSelector";
            // 
            // lblMaterial
            // 
            resources.ApplyResources(lblMaterial, "lblMaterial");
            lblMaterial.Name = "lblMaterial";
            resources.ApplyResources(lblFrameWidth,"lblFrameWidth");
            lblFrameWidth.Name = "lblFrameWidth";
            // 
            // optFrameType
            // 
            optFrameType.BackColor = System.Drawing.Color.Transparent;
            optFrameType.BackColorInternal = System.Drawing.Color.Transparent;
            optFrameType.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            valueListItem3.DataValue = 0;
            resources.ApplyResources(valueListItem3, "valueListItem3");
            valueListItem4.DataValue = 1;
            resources.ApplyResources(valueListItem4, "valueListItem4");
            valueListItem5.DataValue = 2;
            resources.ApplyResources(valueListItem5, "valueListItem5");
            optFrameType.Items.AddRange(new Infragistics.Win.ValueListItem[]
			{
				valueListItem3,
				valueListItem4,
				valueListItem5
			});
            optFrameType.ItemSpacingVertical = 2;
            resources.ApplyResources(optFrameType, "optFrameType");
            optFrameType.Name = "optFrameType";
            optFrameType.TextIndentation = 2;
            // 
            // numRevealDepth
            // 
            numRevealDepth.BackColor = System.Drawing.Color.Transparent;
            numRevealDepth.LabelWidth = 24;
            resources.ApplyResources(numRevealDepth, "numRevealDepth");
            numRevealDepth.MaxValue = 1.0;
            numRevealDepth.MinValue = 0.001;
            numRevealDepth.Name = "numRevealDepth";
            numRevealDepth.Value = 1.0;
            numRevealDepth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.ModelDistance;
            // 
            // numFrameDepth
            // 
            numFrameDepth.BackColor = System.Drawing.Color.Transparent;
            numFrameDepth.LabelWidth = 24;
            resources.ApplyResources(numFrameDepth, "numFrameDepth");
            numFrameDepth.MaxValue = 1.0;
            numFrameDepth.MinValue = 0.001;
            numFrameDepth.Name = "numFrameDepth";
            numFrameDepth.Value = 1.0;
            numFrameDepth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.ModelDistance;
            // 
            // numFrameWidth
            // 
            numFrameWidth.BackColor = System.Drawing.Color.Transparent;
            numFrameWidth.LabelWidth = 24;
            resources.ApplyResources(numFrameWidth, "numFrameWidth");
            numFrameWidth.MaxValue = 1.0;
            numFrameWidth.MinValue = 0.001;
            numFrameWidth.Name = "numFrameWidth";
            numFrameWidth.Value = 1.0;
            numFrameWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.ModelDistance;
            // 
            // lblRevealDepth
            // 
            resources.ApplyResources(lblRevealDepth,"lblRevealDepth");
            lblRevealDepth.Name = "lblRevealDepth";
            resources.ApplyResources(lblFrameDepth,"lblFrameDepth");
            lblFrameDepth.Name = "lblFrameDepth";
            // 
            // DoorPropertiesPage
            // 
            this.Controls.Add(grpFrame);
            this.Controls.Add(grpElement);
            this.Controls.Add(grpDimensions);
            this.Name = "DoorPropertiesPage";
            resources.ApplyResources(this, "$this");

            grpDimensions.ResumeLayout(false);
            grpDimensions.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)edtParapetHeight).EndInit();
            ((System.ComponentModel.ISupportInitialize)edtHeight).EndInit();
            ((System.ComponentModel.ISupportInitialize)edtWidth).EndInit();
            grpElement.ResumeLayout(false);
            grpElement.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)numElementHeight).EndInit();
            ((System.ComponentModel.ISupportInitialize)numElementWidth).EndInit();
            ((System.ComponentModel.ISupportInitialize)optHinge).EndInit();
            ((System.ComponentModel.ISupportInitialize)numDoorRebate).EndInit();
            ((System.ComponentModel.ISupportInitialize)numDoorOverlap).EndInit();
            grpFrame.ResumeLayout(false);
            grpFrame.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)materialSelector).EndInit();
            ((System.ComponentModel.ISupportInitialize)optFrameType).EndInit();
            ((System.ComponentModel.ISupportInitialize)numRevealDepth).EndInit();
            ((System.ComponentModel.ISupportInitialize)numFrameDepth).EndInit();
            ((System.ComponentModel.ISupportInitialize)numFrameWidth).EndInit();
            ((System.ComponentModel.ISupportInitialize)this).EndInit();
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.GroupBox grpDimensions;
        private System.Windows.Forms.Label lblWidth;
        /// <summary>
        /// Opening width, which excludes the rabbets. It is kept in step with numElementWidth
        /// through OnWidthHeightChanged and SetWidthToParamDialog.
        /// </summary>
        private NumericEditor edtWidth;
        private NumericEditor edtHeight;
        private System.Windows.Forms.Label lblHeight;
        private NumericEditor edtParapetHeight;
        private System.Windows.Forms.Label lblParapetHeight;
        private System.Windows.Forms.GroupBox grpElement;
        private System.Windows.Forms.Label lblFile;
        private CatalogFileSelector catalogFileSelector;
        private System.Windows.Forms.GroupBox grpFrame;
        private UltraOptionSet optFrameType;
        private NumericEditor numRevealDepth;
        private NumericEditor numFrameDepth;
        private NumericEditor numFrameWidth;
        private System.Windows.Forms.Label lblRevealDepth;
        private System.Windows.Forms.Label lblFrameDepth;
        private System.Windows.Forms.Label lblFrameWidth;
        private System.Windows.Forms.Label lblMaterial;
        private AECMaterialSelector materialSelector;
        private TextureTransformSelector transformSelector;
        private System.Windows.Forms.Label lblDoorOverlap;
        private NumericEditor numDoorOverlap;
        private NumericEditor numDoorRebate;
        private System.Windows.Forms.Label lblDoorRebate;
        private UltraOptionSet optHinge;
        /// <summary>
        /// Element height, which is the value stored as the door's Height. Opening height in
        /// edtHeight is derived from it using the rabbets and the shutter offset.
        /// </summary>
        private NumericEditor numElementHeight;
        private NumericEditor numElementWidth;
        private System.Windows.Forms.Label lblElementHeight;
        private System.Windows.Forms.Label lblElementWidth;
    }
}
