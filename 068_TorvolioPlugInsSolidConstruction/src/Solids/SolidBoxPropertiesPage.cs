using System.Drawing;
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Dialogs;
using Torvolio.CySolid.Csg;
using Torvolio.CaltaRa.Elements.SolidConstruction;

namespace Torvolio.PlugIns.SolidConstruction.Solids
{
    /// <summary>
    /// This dialog page is for showing and editing the properties of a CSG box primitive.
    /// </summary>
    public partial class SolidBoxPropertiesPage : CsgNodeDialogPage
    {
        #region Public members and methods

        /// <summary>
        /// Creates a new 'SolidBoxPropertiesPage' object.
        /// </summary>
        public SolidBoxPropertiesPage()
            : this(false)
        {
        }

        /// <summary>
        /// Creates a new 'SolidBoxPropertiesPage' object.
        /// </summary>
        /// <param name="preInitialize">
        /// This parameter must be true to create a 'pre-initialized' instance.
        /// </param>
        public SolidBoxPropertiesPage(bool preInitialize)
        {
            // A pre-initialized page skips InitializeComponent here and gets its controls later in
            // PostInitialize, so only the size and caption are read now.
            if (preInitialize)
            {
                preInitialized = true;

                // The size and caption come from the same resource file the designer uses, so a
                // pre-initialized page reports the same size and title as a fully built one.
                System.Resources.ResourceManager resources = new System.Resources.ResourceManager(
                    typeof(SolidBoxPropertiesPage));
                preInitSize = (Size)(resources.GetObject("$this.Size"));
                preInitText = resources.GetString("$this.Text");

                return;
            }

            InitializeComponent();
        }

        /// <summary>
        /// This method is called for pre-initialized items, because they don't call their 
        /// constructor and therefore don't perform designer initialization.
        /// </summary>
        public override void PostInitialize()
        {
            base.PostInitialize();

            // The base is called first, then the designer controls are created; before this call
            // every control field of a pre-initialized page is still null.
            InitializeComponent();
        }

        /// <summary>
        /// Initializes the page: takes the solid properties from the page data and fills
        /// the material lists.
        /// </summary>
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            // Throws a BaseInvalidOperationException if the page has wrong data.
            solidProps = Data as SolidProperties;
            if (solidProps == null)
            {
                throw new BaseInvalidOperationException(
                    "This page is intended for 'SolidConstructionProperties' only!");
            }

            // The material lists are filled before the base initialization runs, so loading the
            // node's indices into the combo boxes finds their items already there.
            UpdateMaterialCombos();

            // Call base class.
            base.OnInitDialogPage(sender, e);
        }

        /// <summary>
        /// This method copies properties between UI widgets and the box node.
        /// </summary>
        /// <param name="updateDialogData">
        /// If true, the values of the UI widgets are stored in the node. If false, the UI
        /// widgets are loaded from the node.
        /// </param>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // This flag is also set while the material lists are refilled, so a selection-change
            // event raised during a load, a store or a refill returns Failure and does not copy
            // half-set values back into the node.
            if (updatingDialogData)
            {
                return UpdateDialogDataResult.Failure;
            }

            CsgNodeBox boxNode = treeNode as CsgNodeBox;
            // The page has no data before OnInitDialogPage has run, and has no node before
            // TreeNode is set; in either case nothing is copied.
            if (solidProps == null || boxNode == null)
            {
                return UpdateDialogDataResult.NoAction;
            }

            updatingDialogData = true;
            try
            {
                if (!updateDialogData)
                {
                    txtName.Text = boxNode.Name;
                    cboMaterial.SelectedIndex = boxNode.MaterialIndex;
                    cboMaterialTop.SelectedIndex = boxNode.TopMatIndex;
                    cboMaterialBottom.SelectedIndex = boxNode.BottomMatIndex;
                    // The node's matrix is handed to the selector, but storing copies the values
                    // into the node's existing matrix, so the node keeps its own matrix instance.
                    transformSelector.TransformationMatrix = boxNode.Transformation;

                    numWidth.Value = boxNode.Width;
                    numDepth.Value = boxNode.Depth;
                    numHeight.Value = boxNode.Height;

                    return UpdateDialogDataResult.LoadDataToUI;
                }

                boxNode.Name = txtName.Text;
                // The page caption follows the new name.
                PageNode.Text = txtName.Text;
                boxNode.MaterialIndex = cboMaterial.SelectedIndex;
                boxNode.TopMatIndex = cboMaterialTop.SelectedIndex;
                boxNode.BottomMatIndex = cboMaterialBottom.SelectedIndex;
                boxNode.Transformation.CopyValuesFrom(transformSelector.TransformationMatrix);

                boxNode.Width = numWidth.Value;
                boxNode.Depth = numDepth.Value;
                boxNode.Height = numHeight.Value;

                return UpdateDialogDataResult.StoreDataFromUI;
            }
            finally
            {
                // The flag is reset even when a setter throws; otherwise every later update would
                // return Failure.
                updatingDialogData = false;
            }
        }

        /// <summary>
        /// The node shown by this page; it must be a 'CsgNodeBox' node.
        /// </summary>
        public override CsgTreeNode TreeNode
        {
            get
            {
                return treeNode;
            }
            set
            {
                // The base setter runs before the type check, so a node of the wrong type is
                // already stored in treeNode when the exception is thrown.
                base.TreeNode = value;
                if (!(treeNode is CsgNodeBox))
                {
                    throw new BaseInvalidOperationException(
                        "This page needs a node of type 'CsgNodeBox'!");
                }
            }
        }

        /// <summary>
        /// This property is satisfies the abstract base class.
        /// </summary>
        protected override BoundsSelector BoundsSelector
        {
            get
            {
                return boundsSelector;
            }
        }

        /// <summary>
        /// This property is satisfies the abstract base class.
        /// </summary>
        protected override TransformSelector TransformSelector
        {
            get
            {
                return transformSelector;
            }
        }

        /// <summary>
        /// Repopulates the material dropdown lists.
        /// </summary>
        public override void UpdateMaterialCombos()
        {
            if (solidProps == null)
            {
                return;
            }

            // The flag stops the selection changes made while refilling from calling
            // UpdateDialogData.
            updatingDialogData = true;
            try
            {
                CsgNodeBox boxNode = treeNode as CsgNodeBox;

                solidProps.PopulateMaterialComboBox(cboMaterial);
                if (boxNode != null)
                {
                    cboMaterial.SelectedIndex = boxNode.MaterialIndex;
                }
                else
                {
                    // With no box node yet, each list starts on its first entry.
                    cboMaterial.SelectedIndex = 0;
                }

                solidProps.PopulateMaterialComboBox(cboMaterialTop);
                if (boxNode != null)
                {
                    cboMaterialTop.SelectedIndex = boxNode.TopMatIndex;
                }
                else
                {
                    cboMaterialTop.SelectedIndex = 0;
                }

                solidProps.PopulateMaterialComboBox(cboMaterialBottom);
                if (boxNode != null)
                {
                    cboMaterialBottom.SelectedIndex = boxNode.BottomMatIndex;
                }
                else
                {
                    cboMaterialBottom.SelectedIndex = 0;
                }
            }
            finally
            {
                updatingDialogData = false;
            }
        }

        #endregion
    }
}
