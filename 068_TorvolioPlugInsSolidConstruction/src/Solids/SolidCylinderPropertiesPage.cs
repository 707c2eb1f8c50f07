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
    /// This dialog page is for showing and editing the properties of a CSG cylinder primitive.
    /// </summary>
    public partial class SolidCylinderPropertiesPage : CsgNodeDialogPage
    {
        #region Public members and methods

        /// <summary>
        /// Creates a new 'SolidCylinderPropertiesPage' object.
        /// </summary>
        public SolidCylinderPropertiesPage()
            : this(false)
        {
        }

        /// <summary>
        /// Creates a new 'SolidCylinderPropertiesPage' object.
        /// </summary>
        /// <param name="preInitialize">
        /// This parameter must be true to create a 'pre-initialized' instance.
        /// </param>
        public SolidCylinderPropertiesPage(bool preInitialize)
        {
            // A pre-initialized page skips InitializeComponent here and gets its controls later in
            // PostInitialize, so only the size and caption are read now.
            if (preInitialize)
            {
                preInitialized = true;

                // The size and caption come from the same resource file the designer uses, so a
                // pre-initialized page reports the same size and title as a fully built one.
                System.Resources.ResourceManager resources = new System.Resources.ResourceManager(
                    typeof(SolidCylinderPropertiesPage));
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
        /// This method copies properties between UI widgets and the cylinder node.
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

            CsgNodeCylinder cylNode = treeNode as CsgNodeCylinder;
            // The page has no data before OnInitDialogPage has run, and has no node before
            // TreeNode is set; in either case nothing is copied.
            if (solidProps == null || cylNode == null)
            {
                return UpdateDialogDataResult.NoAction;
            }

            updatingDialogData = true;
            try
            {
                if (!updateDialogData)
                {
                    txtName.Text = cylNode.Name;
                    cboMaterial.SelectedIndex = cylNode.MaterialIndex;
                    cboMaterialTop.SelectedIndex = cylNode.TopMatIndex;
                    cboMaterialBottom.SelectedIndex = cylNode.BottomMatIndex;
                    // The node's matrix is handed to the selector, but storing copies the values
                    // into the node's existing matrix, so the node keeps its own matrix instance.
                    transformSelector.TransformationMatrix = cylNode.Transformation;

                    numRadius.Value = cylNode.Radius;
                    numHeight.Value = cylNode.Height;
                    numSegments.Value = cylNode.Segments;

                    return UpdateDialogDataResult.LoadDataToUI;
                }

                cylNode.Name = txtName.Text;
                // The page caption follows the new name.
                PageNode.Text = txtName.Text;
                cylNode.MaterialIndex = cboMaterial.SelectedIndex;
                cylNode.TopMatIndex = cboMaterialTop.SelectedIndex;
                cylNode.BottomMatIndex = cboMaterialBottom.SelectedIndex;
                cylNode.Transformation.CopyValuesFrom(transformSelector.TransformationMatrix);

                cylNode.Radius = numRadius.Value;
                cylNode.Height = numHeight.Value;
                // The editor allows no decimal places, so this cast only drops a fractional part
                // the editor cannot show.
                cylNode.Segments = (int)numSegments.Value;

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
        /// The node shown by this page; it must be a 'CsgNodeCylinder' node.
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
                if (!(treeNode is CsgNodeCylinder))
                {
                    throw new BaseInvalidOperationException(
                        "This page needs a node of type 'CsgNodeCylinder'!");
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
        /// Refills the three material lists from the solid properties and selects the node's
        /// indices, or the first entry when there is no cylinder node yet.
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
                CsgNodeCylinder cylNode = treeNode as CsgNodeCylinder;

                solidProps.PopulateMaterialComboBox(cboMaterial);
                if (cylNode != null)
                {
                    cboMaterial.SelectedIndex = cylNode.MaterialIndex;
                }
                else
                {
                    cboMaterial.SelectedIndex = 0;
                }

                solidProps.PopulateMaterialComboBox(cboMaterialTop);
                if (cylNode != null)
                {
                    cboMaterialTop.SelectedIndex = cylNode.TopMatIndex;
                }
                else
                {
                    cboMaterialTop.SelectedIndex = 0;
                }

                solidProps.PopulateMaterialComboBox(cboMaterialBottom);
                if (cylNode != null)
                {
                    cboMaterialBottom.SelectedIndex = cylNode.BottomMatIndex;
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
