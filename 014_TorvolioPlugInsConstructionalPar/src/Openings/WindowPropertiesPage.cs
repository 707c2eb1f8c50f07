/*
 * Edits a window's properties in a dialog page: opening width and height, parapet height, element
 * width and height, hinge side and model file. It keeps two size pairs in step. The opening size
 * is the element size minus the rabbets, and the opening height also gains the shutter height.
 * Each pair is recomputed whenever the other pair, the opening page, the additional elements page
 * or a newly chosen model changes. UpdateDialogData moves values between the editors and the
 * BaseWindowProperties data object. The updatingDialogData flag is raised around programmatic
 * editor writes; while it is set, UpdateDialogData returns NoChange.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Openings;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;

using Torvolio.CyMath;

using Torvolio.PrilaZo.IO;

using Torvolio.CyVisu.Public;

using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;

namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
    public class WindowPropertiesPage : CyUserDialogPage
    {
        #region WindowPropertiesPage Members

        private GroupBox grpDimensions;
        private Label lblWidth;
        /// <summary>
        /// Opening size editors; they are derived from the element size editors and the related
        /// pages' properties.
        /// </summary>
        private NumericEditor edtWidth;
        private NumericEditor edtHeight;
        private Label lblHeight;
        private NumericEditor edtParapetHeight;
        private Label lblParapetHeight;

        private GroupBox grpElement;
        private Label lblFile;
        private CatalogFileSelector catalogFileSelector;
        private UltraOptionSet optHinge;
        /// <summary>
        /// Element size editors; only these, not the opening editors, are written to the data
        /// object's Width and Height.
        /// </summary>
        private NumericEditor numElementHeight;
        private NumericEditor numElementWidth;
        private Label lblElementHeight;
        private Label lblElementWidth;

        public WindowPropertiesPage()
            : this(false) { }

        /// <summary>
        /// With preInitialize set, only the page size and title are read from resources and no
        /// controls are built. PostInitialize builds the controls later. Otherwise the controls are
        /// built right away.
        /// </summary>
        public WindowPropertiesPage(bool preInitialize)
        {
            if (preInitialize)
            {
                preInitialized = true;
                // Get default size and name)
                ResourceManager resources = new ResourceManager(typeof(WindowPropertiesPage));

                // Cache size and name
                preInitSize = ((Size)(resources.GetObject("$this.Size")));
                preInitText = resources.GetString("$this.Text");
            }
            else
                InitializeComponent();
        }

        public override void PostInitialize()
        {
            base.PostInitialize();
            InitializeComponent();
        }

        /// <summary>
        /// Every other page in the container that is an OpeningPropertiesPage or an
        /// AdditionalOpeningElementsPage gets OnWidthHeightChanged attached. Rabbet or shutter
        /// changes there then recompute this page's opening sizes. OnFinishedDialogPage detaches
        /// these handlers.
        /// </summary>
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            // subscribe to width and height changes of opening property page
            foreach (CyPageNode pageNode in PageNode.DialogPageContainer.PageNodes)
                if (pageNode.DialogPage != this)
                {
                    OpeningPropertiesPage openPropPage = pageNode.DialogPage as OpeningPropertiesPage;
                    if (openPropPage != null)
                        openPropPage.OpeningPropertiesChanged += OnWidthHeightChanged;
                    else
                    {
                        AdditionalOpeningElementsPage addElemPropPage = pageNode.DialogPage as AdditionalOpeningElementsPage;
                        if (addElemPropPage != null)
                            addElemPropPage.ShutterSupportPropertiesChanged += OnWidthHeightChanged;
                    }
                }
            base.OnInitDialogPage(sender, e);
        }

        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Returning early stops a data exchange from running while this page is itself writing
            // editor values.
            if (updatingDialogData)
                return UpdateDialogDataResult.NoChange;

            BaseWindowProperties bwp = Data as BaseWindowProperties;
            if (bwp == null)
                return UpdateDialogDataResult.InvalidDataObject;

            updatingDialogData = true;
            UpdateDialogDataResult result;
            // Apply direction: the element editors, not the opening editors, become the stored
            // width and height. Hinge index 0 means a left hinge.
            if (updateDialogData)
            {
                // Overwrite data object with dialog values
                bwp.Width = numElementWidth.Value;
                bwp.Height = numElementHeight.Value;
                bwp.ParapetHeight = edtParapetHeight.Value;
                bwp.LeftHinge = optHinge.CheckedIndex == 0;
                bwp.ObjectFile = catalogFileSelector.File;
                result = UpdateDialogDataResult.Apply;
            }
            else
            {
                // Synchronize dialog values with data object
                numElementWidth.Value = bwp.Width;
                numElementHeight.Value = bwp.Height;
                edtParapetHeight.Value = bwp.ParapetHeight;
                BaseOpeningProperties baseOpeningDialogProps = GetBaseOpeningDialogProperties();

                if (baseOpeningDialogProps != null)
                {
                    SetDialogWidth(baseOpeningDialogProps);
                    SetDialogHeight(baseOpeningDialogProps);
                }
                optHinge.CheckedIndex = bwp.LeftHinge ? 0 : 1;
                catalogFileSelector.File = bwp.ObjectFile;

                // Re-evaluates whether the hinge choice is enabled for the newly loaded data.
                OnDialogDataChanged(bwp);
                result = UpdateDialogDataResult.Synchronized;
            }
            // The flag is cleared only after both branches finish, so editor events raised above
            // see the page as updating.
            updatingDialogData = false;
            return result;
        }

        /// <summary>
        /// Removes the opening properties page and shutter support page subscriptions made in
        /// OnInitDialogPage.
        /// </summary>
        protected override void OnFinishedDialogPage(object sender, CyFinishDialogEventArgs e)
        {
            base.OnFinishedDialogPage(sender, e);

            // unsubscribe from width and height change event of OpeningPropertiesPage
            OpeningPropertiesPage openPropPage = GetBaseOpeningDialogPage() as OpeningPropertiesPage;
            if (openPropPage != null)
                openPropPage.OpeningPropertiesChanged -= OnWidthHeightChanged;

            foreach (CyPageNode pageNode in PageNode.DialogPageContainer.PageNodes)
            {
                AdditionalOpeningElementsPage addElemPropPage = pageNode.DialogPage as AdditionalOpeningElementsPage;
                if (addElemPropPage != null)
                    addElemPropPage.ShutterSupportPropertiesChanged -= OnWidthHeightChanged;
            }
        }

        protected override void OnDialogPageChanged(object sender, EventArgs e)
        {
            base.OnDialogPageChanged(sender, e);

            BaseWindowProperties bpw = Data as BaseWindowProperties;
            OnDialogDataChanged(bpw);
        }

        /// <summary>
        /// Shared handler for this page's size editors and for the other pages' change events. The
        /// sender decides the direction. An opening editor change recomputes the element value; an
        /// element editor change recomputes the opening value. A lift event adds the reported
        /// differences. Any other sender recomputes both opening values. The visual change notice
        /// at the end is raised even when no opening properties are found.
        /// </summary>
        public void OnWidthHeightChanged(object sender, EventArgs e)
        {
            BaseOpeningProperties baseOpeningProperties = GetBaseOpeningDialogProperties();
            if (baseOpeningProperties != null)
            {
                if (sender == edtWidth)
                {
                    // The previous flag value is saved and restored rather than cleared, so this
                    // handler does not end an update that an outer caller started.
                    bool updateOld = updatingDialogData;
                    updatingDialogData = true;
                    if (baseOpeningProperties.RabbetType != RabbetType.None)
                        numElementWidth.Value = edtWidth.Value + baseOpeningProperties.RabbetLeft + baseOpeningProperties.RabbetRight;
                    else
                        numElementWidth.Value = edtWidth.Value;
                    updatingDialogData = updateOld;
                }
                else if (sender == edtHeight)
                {
                    bool updateOld = updatingDialogData;
                    updatingDialogData = true;
                    // With ignoreLift true, a slewing shutter's height is always subtracted. For
                    // example, an opening of 1.50 with 0.05 top rabbet, 0 bottom rabbet and a 0.30
                    // shutter gives an element height of 1.25.
                    double shutterHeight = GetShutterHeight(true);
                    if (baseOpeningProperties.RabbetType != RabbetType.None)
                        numElementHeight.Value = edtHeight.Value + baseOpeningProperties.RabbetTop + baseOpeningProperties.RabbetBottom - shutterHeight;
                    else
                        numElementHeight.Value = edtHeight.Value - shutterHeight;
                    updatingDialogData = updateOld;
                }
                else if (sender == numElementWidth)
                    SetDialogWidth(baseOpeningProperties);
                else if (sender == numElementHeight)
                    SetDialogHeight(baseOpeningProperties);
                else if (e is BaseOpeningPropertyChangedEventArgs)
                {
                    // The height of the window changed (lifting the window)
                    BaseOpeningPropertyChangedEventArgs args = (BaseOpeningPropertyChangedEventArgs)e;
                    // A lift shifts both height editors by their own reported differences instead
                    // of recomputing one from the other.
                    edtHeight.Value = edtHeight.Value + args.HeightDifference;
                    numElementHeight.Value += args.ElementHeightDifference;
                }
                else
                {
                    SetDialogWidth(baseOpeningProperties);
                    SetDialogHeight(baseOpeningProperties);
                }
            }
            OnVisualMediumSubParamChanged(this, e);
        }

        private void catalogFileSelector_FileChanged(object sender, FileChangedEventArgs e)
        {
            // When the chosen file asks for its object size, the model is loaded and its world
            // extents fill the element size. Extents x give the width and z the height, both
            // passed through Util.Round with 4. The opening sizes are then recomputed from them.
            if (e.UseObjectSize)
            {
                ISceneNode node = SceneManager.LoadSceneNode(e.FileName);
                if (node != null)
                {
                    Vector3 extends = node.GetWorldExtends();
                    if (extends != null)
                    {
                        numElementWidth.Value = Util.Round(extends.x, 4);
                        numElementHeight.Value = Util.Round(extends.z, 4);
                        BaseOpeningProperties o = GetBaseOpeningDialogProperties();
                        if (o != null)
                        {
                            SetDialogWidth(o);
                            SetDialogHeight(o);
                        }
                    }
                }
            }
            // Runs even when no size was taken, so the hinge availability is refreshed for every
            // file change.
            OnDialogPageChanged(this, null);
        }

        private void InitializeComponent()
        {
            InitializePropertyPanelUIComponents();

            initiallyFocusedControl = edtWidth;

            catalogFileSelector.FileTypeCategory = IOManager.IOCategories[AECCategoryType.GenericWindow];

            edtWidth.ValueChanged += OnWidthHeightChanged;
            edtHeight.ValueChanged += OnWidthHeightChanged;
            edtParapetHeight.ValueChanged += OnNonVisualParamChanged;
            numElementWidth.ValueChanged += OnWidthHeightChanged;
            numElementHeight.ValueChanged += OnWidthHeightChanged;
            edtWidth.ValueChanging += OnDialogPageChanging;
            edtHeight.ValueChanging += OnDialogPageChanging;
            edtParapetHeight.ValueChanging += OnDialogPageChanging;
            numElementWidth.ValueChanging += OnDialogPageChanging;
            numElementHeight.ValueChanging += OnDialogPageChanging;
            optHinge.ValueChanged += OnVisualSubParamChanged;
        }

        private void OnDialogDataChanged(BaseWindowProperties windowProps)
        {
            if (windowProps == null)
                return;

            // The hinge choice can be changed only when the window allows a choosable hinge.
            optHinge.Enabled = windowProps.ChoosableHinge;
        }

        /// <summary>
        /// Returns the first other page whose data object is BaseOpeningProperties, or null if
        /// there is none.
        /// </summary>
        private CyDialogPage GetBaseOpeningDialogPage()
        {
            foreach (CyPageNode pageNode in PageNode.DialogPageContainer.PageNodes)
                if (pageNode.DialogPage != this && pageNode.DataObject is BaseOpeningProperties)
                    return pageNode.DialogPage;
            return null;
        }

        /// <summary>
        /// Returns the first BaseOpeningProperties among the page's dialog data objects, or null. A
        /// failed cast leaves props null, so the result is null when no object matches.
        /// </summary>
        private BaseOpeningProperties GetBaseOpeningDialogProperties()
        {
            BaseOpeningProperties props = null;
            foreach (CyDialogData obj in Data.DialogDataObjects)
            {
                props = obj as BaseOpeningProperties;
                if (props != null)
                    break;
            }
            return props;
        }

        private void SetDialogWidth(BaseOpeningProperties baseOpeningProperties)
        {
            bool updateOld = updatingDialogData;
            updatingDialogData = true;
            // Reverse of the edtWidth branch in OnWidthHeightChanged: opening width = element
            // width − left and right rabbets, so 1.10 with 0.05 on each side gives 1.00.
            if (baseOpeningProperties.RabbetType != RabbetType.None)
                edtWidth.Value = numElementWidth.Value - baseOpeningProperties.RabbetLeft - baseOpeningProperties.RabbetRight;
            else
                edtWidth.Value = numElementWidth.Value;
            updatingDialogData = updateOld;
        }

        private void SetDialogHeight(BaseOpeningProperties baseOpeningProperties)
        {
            bool updateOld = updatingDialogData;
            // Unlike the edtHeight path, this passes false, so the shutter height is added back
            // only when LeaveHeight is set on the additional elements. A lifted window therefore
            // does not get the shutter added.
            double shutterHeight = GetShutterHeight(false);  // The shutter height although the wnidow is lifted
            updatingDialogData = true;
            if (baseOpeningProperties.RabbetType != RabbetType.None)
                edtHeight.Value = numElementHeight.Value - baseOpeningProperties.RabbetTop - baseOpeningProperties.RabbetBottom + shutterHeight;
            else
                edtHeight.Value = numElementHeight.Value + shutterHeight;
            updatingDialogData = updateOld;
        }

        /// <summary>
        /// Returns 0 for any shutter type except Slewing. For Slewing, it returns the shutter
        /// Height when ignoreLift is true or LeaveHeight is set, and 0 otherwise.
        /// </summary>
        private double GetShutterHeight(bool ignoreLift)
        {
            AdditionalElementsProperties elemProps = GetAdditionalOpeningElementsProperties();
            if (elemProps.ShutterType == ShutterType.Slewing)
            {
                if (ignoreLift && !elemProps.LeaveHeight)
                    return elemProps.Height;
                else if (elemProps.LeaveHeight)
                    return elemProps.Height;
                else
                    return 0.0;
            }
            else
                return 0.0;
        }

        /// <summary>
        /// Returns the first AdditionalElementsProperties among the page's dialog data objects, or
        /// null, in the same way as GetBaseOpeningDialogProperties.
        /// </summary>
        private AdditionalElementsProperties GetAdditionalOpeningElementsProperties()
        {
            AdditionalElementsProperties props = null;
            foreach (CyDialogData obj in Data.DialogDataObjects)
            {
                props = obj as AdditionalElementsProperties;
                if (props != null)
                    break;
            }
            return props;
        }

        /// <summary>
        /// Builds the controls in designer style. Layout is suspended and ISupportInitialize is
        /// begun on the editors and the page before any properties are set. The matching EndInit
        /// and ResumeLayout calls come at the end, so layout runs once after everything is applied.
        /// </summary>
        private void InitializePropertyPanelUIComponents()
        {
            var resources = new ComponentResourceManager(typeof(WindowPropertiesPage));
            var valueListItem1 = new ValueListItem();
            var valueListItem2 = new ValueListItem();

            grpDimensions = new GroupBox();
            edtParapetHeight = new NumericEditor();
            edtHeight = new NumericEditor();
            edtWidth = new NumericEditor();
            lblParapetHeight = new Label();
            lblHeight = new Label();
            lblWidth = new Label();

            grpElement = new GroupBox();
            numElementHeight = new NumericEditor();
            numElementWidth = new NumericEditor();
            lblElementHeight = new Label();
            lblElementWidth = new Label();
            optHinge = new UltraOptionSet();
            catalogFileSelector = new CatalogFileSelector();
            lblFile = new Label();

            grpDimensions.SuspendLayout();
            ((ISupportInitialize)(edtParapetHeight)).BeginInit();
            ((ISupportInitialize)(edtHeight)).BeginInit();
            ((ISupportInitialize)(edtWidth)).BeginInit();
            grpElement.SuspendLayout();
            ((ISupportInitialize)(numElementHeight)).BeginInit();
            ((ISupportInitialize)(numElementWidth)).BeginInit();
            ((ISupportInitialize)(optHinge)).BeginInit();
            ((ISupportInitialize)(this)).BeginInit();
            SuspendLayout();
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
            edtParapetHeight.BackColor = Color.Transparent;
            edtParapetHeight.LabelWidth = 24;
            resources.ApplyResources(edtParapetHeight, "edtParapetHeight");
            edtParapetHeight.Name = "edtParapetHeight";
            edtParapetHeight.Value = 1;
            edtParapetHeight.ValueType = NumericValueType.Length;
            // 
            // edtHeight
            // 
            edtHeight.BackColor = Color.Transparent;
            edtHeight.LabelWidth = 24;
            resources.ApplyResources(edtHeight, "edtHeight");
            edtHeight.MinValue = 0.01;
            edtHeight.Name = "edtHeight";
            edtHeight.Value = 1;
            edtHeight.ValueType = NumericValueType.Length;
            // 
            // edtWidth
            // 
            edtWidth.BackColor = Color.Transparent;
            edtWidth.LabelWidth = 24;
            resources.ApplyResources(edtWidth, "edtWidth");
            edtWidth.MinValue = 0.01;
            edtWidth.Name = "edtWidth";
            edtWidth.Value = 1;
            edtWidth.ValueType = NumericValueType.Length;
            // 
            // lblParapetHeight
            // 
            resources.ApplyResources(lblParapetHeight, "lblParapetHeight");
            lblParapetHeight.Name = "lblParapetHeight";
            // 
            // lblHeight
            // 
            resources.ApplyResources(lblHeight, "lblHeight");
            lblHeight.Name = "lblHeight";
            // 
            // lblWidth
            // 
            resources.ApplyResources(lblWidth, "lblWidth");
            lblWidth.Name = "lblWidth";
            // 
            // grpElement
            // 
            grpElement.Controls.Add(numElementHeight);
            grpElement.Controls.Add(numElementWidth);
            grpElement.Controls.Add(lblElementHeight);
            grpElement.Controls.Add(lblElementWidth);
            grpElement.Controls.Add(optHinge);
            grpElement.Controls.Add(catalogFileSelector);
            grpElement.Controls.Add(lblFile);
            resources.ApplyResources(grpElement, "grpElement");
            grpElement.Name = "grpElement";
            grpElement.TabStop = false;
            // 
            // numElementHeight
            // 
            numElementHeight.BackColor = Color.Transparent;
            numElementHeight.LabelWidth = 24;
            resources.ApplyResources(numElementHeight, "numElementHeight");
            numElementHeight.MinValue = 0.01;
            numElementHeight.Name = "numElementHeight";
            numElementHeight.Value = 1;
            numElementHeight.ValueType = NumericValueType.Length;
            // 
            // numElementWidth
            // 
            numElementWidth.BackColor = Color.Transparent;
            numElementWidth.LabelWidth = 24;
            resources.ApplyResources(numElementWidth, "numElementWidth");
            numElementWidth.MinValue = 0.01;
            numElementWidth.Name = "numElementWidth";
            numElementWidth.Value = 1;
            numElementWidth.ValueType = NumericValueType.Length;
            // 
            // lblElementHeight
            // 
            resources.ApplyResources(lblElementHeight, "lblElementHeight");
            lblElementHeight.Name = "lblElementHeight";
            // 
            // lblElementWidth
            // 
            resources.ApplyResources(lblElementWidth, "lblElementWidth");
            lblElementWidth.Name = "lblElementWidth";
            // 
            // optHinge
            // 
            optHinge.BackColor = Color.Transparent;
            optHinge.BackColorInternal = Color.Transparent;
            optHinge.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            // Items are added in this order, so CheckedIndex 0 selects the first item;
            // UpdateDialogData reads index 0 as a left hinge.
            valueListItem1.DataValue = 0;
            resources.ApplyResources(valueListItem1, "valueListItem1");
            valueListItem2.DataValue = 1;
            resources.ApplyResources(valueListItem2, "valueListItem2");
            optHinge.Items.AddRange(new ValueListItem[] { valueListItem1, valueListItem2 });
            optHinge.ItemSpacingVertical = 2;
            resources.ApplyResources(optHinge, "optHinge");
            optHinge.Name = "optHinge";
            optHinge.TextIndentation = 2;
            // 
            // catalogFileSelector
            // 
            catalogFileSelector.Category = CatalogCategoryType.Model;
            resources.ApplyResources(catalogFileSelector, "catalogFileSelector");
            catalogFileSelector.Name = "catalogFileSelector";
            catalogFileSelector.SplitButton = false;
            // The file selector's change handler is attached here, separately from the editor
            // events wired in InitializeComponent.
            catalogFileSelector.FileChanged += catalogFileSelector_FileChanged;
            // 
            // lblFile
            // 
            resources.ApplyResources(lblFile, "lblFile");
            lblFile.Name = "lblFile";
            // 
            // WindowPropertiesPage
            // 
            Controls.Add(grpElement);
            Controls.Add(grpDimensions);
            Name = "WindowPropertiesPage";
            // Page size, title and other localized settings are applied from the resources after
            // the child controls are added.
            resources.ApplyResources(this, "$this");
            grpDimensions.ResumeLayout(false);
            grpDimensions.PerformLayout();
            ((ISupportInitialize)(edtParapetHeight)).EndInit();
            ((ISupportInitialize)(edtHeight)).EndInit();
            ((ISupportInitialize)(edtWidth)).EndInit();
            grpElement.ResumeLayout(false);
            grpElement.PerformLayout();
            ((ISupportInitialize)(numElementHeight)).EndInit();
            ((ISupportInitialize)(numElementWidth)).EndInit();
            ((ISupportInitialize)(optHinge)).EndInit();
            ((ISupportInitialize)(this)).EndInit();
            ResumeLayout(false);
        }

        #endregion
    }
}
