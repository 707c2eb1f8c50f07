/*
 * Lets the user edit an opening construction held in an OpeningConstructionProperties object, with
 * a sketch preview beside five tab pages: casements, elements of the frame and casements,
 * parameters, profiles and materials. InitializeContent must run first. It stores the object,
 * fills every combobox from the construction's lists and selects the first entries. Each edit
 * handler writes the new value into the model and raises ConstructionChanged. UpdateSketch redraws
 * the preview and shows the construction's errors in a balloon. The shared updating flag makes
 * handlers return while the control itself changes items or editor values, so those changes are
 * neither written back nor reported.
 */
using Torvolio.CaltaRa.Elements.OpeningConstruction;
namespace Torvolio.PlugIns.ConstructionalParts.OpeningConstruction
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using Torvolio.CaltaRa.Controls.OpeningConstruction;
    using Torvolio.CaltaRa.Elements.OpeningConstruction;
    using Torvolio.CaltaRa.Materials;
    using Torvolio.CyCore.Graphics3D;
    using Torvolio.CyGUI.Controls;
    using Torvolio.CyMath;

    /// <summary>
    ///     Represents a control for editing opening structures and their parameters by using patterns
    ///     of profiles, parameters and structures.
    /// </summary>
    [DefaultEvent("ConstructionChanged")]
    [ToolboxItem(true)]
    public partial class ConstructionControl : UserControl
    {
        /// <summary>
        /// The model being edited. It is null until InitializeContent runs, and the current...
        /// getters check for that. Every handler changes objects reached through this reference
        /// rather than a copy held by the control.
        /// </summary>
        private OpeningConstructionProperties openingConstruction;
        /// <summary>
        /// Set while the control fills lists or loads values into its editors. Change handlers
        /// check it and return, so programmatic changes do not write the model's own values back or
        /// fire ConstructionChanged.
        /// </summary>
        private bool updating = false;

        private TabControl tabControl;
        private TabPage tabPageCasements;
        private Label lblDepthOffset;
        /// <summary>
        /// Overlap of the selected casement. InitializeComponent caps it at 1.
        /// </summary>
        private NumericEditor numCasementOverlap;
        /// <summary>
        /// Depth offset of the selected casement. InitializeComponent limits it to the range -1 to
        /// 1.
        /// </summary>
        private NumericEditor numCasementDepthOffset;
        private Label lblOverlap;
        private TabPage tabPageParameters;
        /// <summary>
        /// Backing field of the cboCasement property. Its item indexes match
        /// Construction.Casements.
        /// </summary>
        private ComboBox cboCasementField;
        private Label lblCasement;
        private Label lblCasementTypeValue;
        private Label lblCasementType;
        private CasementFillingEditor fillingEditor;
        private CasementTypeEditor typeEditor;
        private CasementParameterEditor parameterEditor;
        private Label lblCasementProfile;
        private ComboBox cboCasementProfile;
        private TabPage tabPageProfiles;
        private TabPage tabPageMaterials;
        private Label lblParameterTypeValue;
        private Label lblParameterType;
        private ComboBox cboParameterField;
        private Label lblParameter;
        private Label lblParameterLength;
        private NumericEditor numParameterDistance;
        private NumericEditor numParameterLength;
        private Label lblParameterDistance;
        private TextBox txtCasementName;
        private Label lblCasementName;
        private TabPage tabPageElements;
        private Label lblElementProfile;
        private ComboBox cboElementProfile;
        private Label lblElementTypeValue;
        private Label lblElementType;
        private ComboBox cboElementField;
        private Label lblElement;
        private TextBox txtParameterName;
        private Label lblParameterName;
        private TextBox txtProfileName;
        private Label lblProfileName;
        private ComboBox cboProfile;
        private Label lblProfile;
        private Label lblProfileWidth;
        private NumericEditor numProfileDepth;
        private NumericEditor numProfileWidth;
        private PictureBox picCasementField;
        /// <summary>
        /// Backing field of the sketchConstruction property. UpdateSketch hands it the whole
        /// properties object to draw.
        /// </summary>
        private SketchConstruction sketchConstructionField;
        private RadioButton optShowSketchField;
        private RadioButton optShowImage;
        private Button btnNewMaterial;
        private ComboBox cboMaterial;
        private Label lblMaterial;
        private TextureTransformSelector textureTransformSelector;
        private AECMaterialSelector aecMaterialSelector;
        private Button btnDelMaterial;
        private Label lblProfileDepth;
        private ComboBox cboMatOutside;
        private ComboBox cboMatInside;
        private Label lblMatOutside;
        private Label lblMatInside;
        /// <summary>
        /// Balloon tooltip that UpdateSketch uses to show the construction's error message over the
        /// sketch.
        /// </summary>
        private ToolTip toolTipErrors;
        private IContainer components;

        private const int BORDER = 2;

        /// <summary>
        ///     Constructor.
        /// </summary>
        public ConstructionControl()
        {
            // Creates the child controls and wires their events. All lists stay empty until
            // InitializeContent is called.
            InitializeComponent();
        }

        /// <summary>
        ///     Occurs when the user changed the construction or one of its parameters.
        /// </summary>
        [Description("Occurs when the user changed the construction or one of its parameters.")]
        public event ConstructionChangedEventHandler ConstructionChanged;

        /// <summary>
        ///     Initializes the control with values from the given <paramref name="constructionProperties" />.
        /// </summary>
        /// <param name="constructionProperties">
        ///     Construction properties type object containing construction, materials, textures
        ///     etc.
        /// </param>
        public void InitializeContent(OpeningConstructionProperties constructionProperties)
        {
            // Stored before anything else, because the selection handlers triggered below read it
            // through the current... getters.
            openingConstruction = constructionProperties;
            // Kept set for the whole fill, so selecting first entries below neither writes values
            // back nor raises ConstructionChanged. The finally block clears it even if filling a
            // list throws.
            updating = true;
            try
            {
                // The filling editor gets the whole properties object, not only the construction.
                fillingEditor.InitializeContent(constructionProperties);

                // Initialize profiles and materials.
                cboCasementProfile.Items.Clear();
                cboElementProfile.Items.Clear();
                cboProfile.Items.Clear();
                // All three profile lists receive the names in the order of Construction.Profiles.
                // A selected index in any of them is therefore also the profile's index in that
                // list, which SetProfile calls and UpdateProfileName rely on.
                foreach (var p in openingConstruction.Construction.Profiles)
                {
                    cboCasementProfile.Items.Add(p.Name);
                    cboElementProfile.Items.Add(p.Name);
                    cboProfile.Items.Add(p.Name);
                }

                // Fills the three material lists. It restores the flag it found instead of
                // clearing it, so the flag stays set for the rest of this method.
                UpdateMaterialsList();

                // Initialize casements.
                cboCasement.Items.Clear();
                // Casement names are added in list order, so currentCasement can use the combobox
                // index directly as an index into Construction.Casements.
                foreach (var c in openingConstruction.Construction.Casements)
                {
                    cboCasement.Items.Add(c.Name);
                }
                cboCasement.SelectedIndex = 0;

                cboElement.Items.Clear();
                // Element items hold the element objects themselves. Frame elements come first,
                // then each casement's elements in casement order. For example, a frame with 4
                // elements and two casements with 4 each gives indexes 0–3 for the frame, 4–7 for
                // the first casement and 8–11 for the second.
                foreach (var e in openingConstruction.Construction.Frame.Elements)
                {
                    cboElement.Items.Add(new ElementComboItem(e));
                }
                foreach (var c in openingConstruction.Construction.Casements)
                {
                    foreach (var e in c.Elements)
                    {
                        cboElement.Items.Add(new ElementComboItem(e));
                    }
                }
                // Only selected when there is at least one element, since index 0 does not exist
                // in an empty list.
                if (cboElement.Items.Count > 0)
                {
                    // Raises cboElementSelectedIndexChanged, which shows the first element's type
                    // and profile.
                    cboElement.SelectedIndex = 0;
                }

                // Initialize parameters.
                cboParameter.Items.Clear();
                // Parameter names are added in list order, so currentParameter maps the combobox
                // index straight into Construction.Parameters.
                foreach (var p in openingConstruction.Construction.Parameters)
                {
                    cboParameter.Items.Add(p.Name);
                }
                if (cboParameter.Items.Count > 0)
                {
                    cboParameter.SelectedIndex = 0;
                }

                // Selecting the first profile and the first material runs their selection
                // handlers, which load that profile's values and that material's selector and
                // texture transformation.
                cboProfile.SelectedIndex = 0;
                cboMaterial.SelectedIndex = 0;

                // Element and parameter controls are enabled only when their list has entries, so
                // an empty list leaves its editors greyed out.
                lblElement.Enabled = cboElement.Items.Count > 0;
                cboElement.Enabled = cboElement.Items.Count > 0;
                lblElementType.Enabled = cboElement.Items.Count > 0;
                lblElementTypeValue.Enabled = cboElement.Items.Count > 0;
                lblElementProfile.Enabled = cboElement.Items.Count > 0;
                cboElementProfile.Enabled = cboElement.Items.Count > 0;

                lblParameter.Enabled = cboParameter.Items.Count > 0;
                cboParameter.Enabled = cboParameter.Items.Count > 0;
                lblParameterType.Enabled = cboParameter.Items.Count > 0;
                lblParameterTypeValue.Enabled = cboParameter.Items.Count > 0;
                lblParameterName.Enabled = cboParameter.Items.Count > 0;
                txtParameterName.Enabled = cboParameter.Items.Count > 0;
                lblParameterLength.Enabled = cboParameter.Items.Count > 0;
                numParameterLength.Enabled = cboParameter.Items.Count > 0;
                lblParameterDistance.Enabled = cboParameter.Items.Count > 0;
                numParameterDistance.Enabled = cboParameter.Items.Count > 0;

                // Material 0 is selected above, and the first two materials can never be deleted,
                // so the delete button starts disabled.
                btnDelMaterial.Enabled = false;

                // The preview is drawn without invalidating the construction, since nothing has
                // been changed yet.
                UpdateSketch(false);
            }
            finally
            {
                updating = false;
            }
            // The chosen casement's name, type, profile and offsets are shown now: its handler returned early while the
            // lists were filled.
            cboCasementSelectedIndexChanged(cboCasement, EventArgs.Empty);
        }

        /// <summary>
        ///     Updates the preview sketch and shows the construction's errors, if any.
        /// </summary>
        public void UpdateSketch(bool invalidateConstruction)
        {
            // The construction is invalidated only when the caller passes true. With false, the
            // same properties are simply handed to the sketch again, as the focus handlers do.
            if (invalidateConstruction)
            {
                openingConstruction.Construction.Invalidate();
            }
            // Assigning the properties gives the sketch the current model to draw.
            sketchConstruction.ConstructionProps = openingConstruction;
            if (openingConstruction.Construction.HasErrors)
            {
                // The error message appears as a balloon at the sketch's top-left corner for 5000
                // milliseconds. When there are no errors, any balloon still showing is hidden.
                toolTipErrors.Show(openingConstruction.Construction.GetErrorMessage(), this, sketchConstruction.Left, sketchConstruction.Top, 5000);
            }
            else
            {
                toolTipErrors.Hide(this);
            }
        }

        /// <summary>
        ///     Edits the bars of the casement with the given index.
        /// </summary>
        /// <param name="casementIndex">
        ///     Index of the casement to edit.
        /// </param>
        public void EditBars(int casementIndex)
        {
            // Negative and too large indexes return without showing the dialog.
            if (casementIndex < 0 || casementIndex >= openingConstruction.Construction.Casements.Count)
            {
                return;
            }
            // The dialog edits a BarArrangementData built from the bar arrangement of the
            // casement's filling.
            BarArrangementData data = new BarArrangementData(openingConstruction.Construction.Casements[casementIndex].Filling.BarArrangement);
            // ParentForm becomes the dialog's owner. Only OK leads to further work; any other
            // result leaves the construction untouched and fires nothing.
            if (new BarEditorDialog().ShowDialog(ParentForm, data) == DialogResult.OK)
            {
                // References in the construction are rebuilt before the event is raised, so
                // listeners receive the construction after the rebuild.
                openingConstruction.Construction.ReconstructReferences();
                FireConstructionChanged(new ConstructionChangedEventArgs(openingConstruction.Construction, true));
            }
        }

        /// <summary>
        ///     Returns the index of the combobox entry that references the given
        ///     <paramref name="element" />. If the element does not exist in the lsit, the returned
        ///     value is -1.
        /// </summary>
        /// <param name="element">
        /// </param>
        /// <returns>
        ///     Index of the entry referencing the given element, or -1 if the element has no
        ///     corresponding entry.
        /// </returns>
        internal int GetElementIndex(ElementBase element)
        {
            // Linear search comparing element objects by reference. Items that are not
            // ElementComboItem are skipped, and -1 comes back when nothing matches or the list is
            // empty.
            for (int k = 0; k < cboElement.Items.Count; k++)
            {
                ElementComboItem item = cboElement.Items[k] as ElementComboItem;
                if (item != null && item.Element == element)
                {
                    return k;
                }
            }
            return -1;
        }

        /// <summary>
        ///     Occurs when the user changes the casement type.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void typeEditorTypeChanged(object sender, EventArgs e)
        {
            // Passes false as the second event argument. The filling and parameter editors below
            // pass true.
            if (updating)
            {
                return;
            }
            FireConstructionChanged(new ConstructionChangedEventArgs(openingConstruction.Construction, false));
        }

        /// <summary>
        ///     Occurs when a parameter for a casement changes.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void parameterEditorParameterChanged(object sender, EventArgs e)
        {
            // Changes coming from the parameter editor while the flag is set are ignored.
            if (updating)
            {
                return;
            }
            FireConstructionChanged(new ConstructionChangedEventArgs(openingConstruction.Construction, true));
        }

        /// <summary>
        ///     Occurs when a casement filling changes.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void fillingEditorFillingChanged(object sender, EventArgs e)
        {
            // Changes coming from the filling editor while the flag is set are ignored.
            if (updating)
            {
                return;
            }
            FireConstructionChanged(new ConstructionChangedEventArgs(openingConstruction.Construction, true));
        }

        /// <summary>
        ///     Occurs when the current element changes.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void cboElementSelectedIndexChanged(object sender, EventArgs e)
        {
            // The flag keeps the profile selection below from being taken as a user edit and
            // applied back to the element.
            updating = true;
            try
            {
                ElementBase element = currentElement;
                if (element != null)
                {
                    lblElementTypeValue.Text = element.GetTypeName();
                    // IndexOfReference finds the element's profile object in
                    // Construction.Profiles. Because cboElementProfile lists the profiles in that
                    // same order, the index selects the same profile.
                    cboElementProfile.SelectedIndex = openingConstruction.Construction.Profiles.IndexOfReference(element.Profile);
                }
            }
            finally
            {
                updating = false;
            }
        }

        /// <summary>
        ///     Occurs when the element's profile changed.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void cboElementProfileSelectedIndexChanged(object sender, EventArgs e)
        {
            // Returns while the element's current profile is being displayed, so the element is
            // not given its own profile again.
            if (updating)
            {
                return;
            }
            ElementBase element = currentElement;
            if (element != null)
            {
                // The combobox index is used directly in Construction.Profiles, relying on both
                // lists having the same order.
                element.SetProfile(openingConstruction.Construction.Profiles[cboElementProfile.SelectedIndex]);
                FireConstructionChanged(new ConstructionChangedEventArgs(openingConstruction.Construction, true));
            }
        }

        /// <summary>
        ///     Occurs when another casement is chosen: its name, type, profile and offsets are
        ///     shown, with the flag set so the editors' change events are not written back.
        /// </summary>
        private void cboCasementSelectedIndexChanged(object sender, EventArgs e)
        {
            // Returns while the flag is set, for example during InitializeContent, which calls
            // this method directly once its flag is cleared.
            if (updating)
            {
                return;
            }
            updating = true;
            try
            {
                // Loading values into the editors raises their change events. The flag makes those
                // handlers return, so the casement is not rewritten with its own values.
                Casement casement = currentCasement;
                if (casement != null)
                {
                    txtCasementName.Text = casement.Name;
                    lblCasementTypeValue.Text = casement.GetTypeName();
                    // Same parallel order as for elements: the profile's position in
                    // Construction.Profiles is its combobox index.
                    cboCasementProfile.SelectedIndex = openingConstruction.Construction.Profiles.IndexOfReference(casement.Profile);
                    numCasementOverlap.Value = casement.Overlap;
                    numCasementDepthOffset.Value = casement.DepthOffset;
                    // The three sub-editors are pointed at the selected casement. Their later
                    // changes reach this control through the TypeChanged, FillingChanged and
                    // ParameterChanged handlers.
                    typeEditor.Casement = casement;
                    fillingEditor.Casement = casement;
                    parameterEditor.Casement = casement;
                }
            }
            finally
            {
                updating = false;
            }
            // Redrawn after the flag is cleared and without invalidating, so the preview shows the
            // casement that is now selected.
            UpdateSketch(false);
        }

        /// <summary>
        ///     Occurs when the casement combobox gets the focus.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void cboCasementEnter(object sender, EventArgs e)
        {
            // Gaining focus only redraws the preview with the current model.
            UpdateSketch(false);
        }

        /// <summary>
        ///     Occurs when the casement combobox loses the focus.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void cboCasementLeave(object sender, EventArgs e)
        {
            // Losing focus also redraws the preview without invalidating the construction.
            UpdateSketch(false);
        }

        /// <summary>
        ///     Occurs when the profile of the current casement changes.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void cboCasementProfileSelectedIndexChanged(object sender, EventArgs e)
        {
            if (updating)
            {
                return;
            }
            Casement casement = currentCasement;
            if (casement != null)
            {
                // As with elements, the combobox index addresses Construction.Profiles directly.
                casement.SetProfile(openingConstruction.Construction.Profiles[cboCasementProfile.SelectedIndex]);
                FireConstructionChanged(new ConstructionChangedEventArgs(openingConstruction.Construction, true));
            }
        }

        /// <summary>
        ///     Occurs when the casement's name changes.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void txtCasementNameTextChanged(object sender, EventArgs e)
        {
            if (updating)
            {
                return;
            }
            Casement casement = currentCasement;
            if (casement != null)
            {
                // The model gets the name first. The combobox item is then replaced with it, with
                // the flag set so any selection event raised by the replacement is ignored.
                casement.Name = txtCasementName.Text;
                updating = true;
                cboCasement.Items[cboCasement.SelectedIndex] = casement.Name;
                updating = false;
                // A name change passes false as the second event argument.
                FireConstructionChanged(new ConstructionChangedEventArgs(openingConstruction.Construction, false));
            }
        }

        /// <summary>
        ///     Occurs when the depth offset for the casement changes.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void numCasementDepthOffsetValueChanged(object sender, EventArgs e)
        {
            if (updating)
            {
                return;
            }
            Casement casement = currentCasement;
            if (casement != null)
            {
                // The NumericEditor already limits the value to -1 through 1.
                casement.DepthOffset = numCasementDepthOffset.Value;
                FireConstructionChanged(new ConstructionChangedEventArgs(openingConstruction.Construction, true));
            }
        }

        /// <summary>
        ///     Occurs when the overlap for the casement changes.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void numCasementOverlapValueChanged(object sender, EventArgs e)
        {
            if (updating)
            {
                return;
            }
            Casement casement = currentCasement;
            if (casement != null)
            {
                // The NumericEditor caps the overlap at 1 before this value is stored.
                casement.Overlap = numCasementOverlap.Value;
                FireConstructionChanged(new ConstructionChangedEventArgs(openingConstruction.Construction, true));
            }
        }

        /// <summary>
        ///     Gets the sketch that previews the construction.
        /// </summary>
        internal SketchConstruction sketchConstruction
        {
            // Exposes the designer-created sketch under the name that the rest of the code uses.
            get { return sketchConstructionField; }
        }

        /// <summary>
        ///     Gets or sets the currently selected element.
        /// </summary>
        private ElementBase currentElement
        {
            get
            {
                // Null before InitializeContent or without a construction, so handlers skip their
                // write-back.
                if (openingConstruction == null || openingConstruction.Construction == null)
                {
                    return null;
                }
                if (cboElement.SelectedIndex < 0)
                {
                    return null;
                }
                // A direct cast, because InitializeContent adds only ElementComboItem objects to
                // this list.
                ElementComboItem item = (ElementComboItem)cboElement.SelectedItem;
                if (item != null)
                {
                    return item.Element;
                }
                return null;
            }
            set
            {
                // Selects the item whose element is the given object, compared by reference.
                // Without a construction, or for an element that is not listed, the selection
                // stays as it is. Setting the index raises cboElementSelectedIndexChanged.
                if (openingConstruction == null || openingConstruction.Construction == null)
                {
                    return;
                }
                for (int k = 0; k < cboElement.Items.Count; k++)
                {
                    ElementComboItem item = cboElement.Items[k] as ElementComboItem;
                    if (item != null && item.Element == value)
                    {
                        cboElement.SelectedIndex = k;
                        return;
                    }
                }
            }
        }

        /// <summary>
        ///     Gets the combobox that lists the casements of the construction.
        /// </summary>
        internal ComboBox cboCasement
        {
            // The casement combobox, exposed to other code through this property.
            get { return cboCasementField; }
        }

        /// <summary>
        ///     Gets the currently selected casement of the construction, or <c>null</c> if there is
        ///     currently no casement selected or if there construction'
        ///     <see cref="OpeningConstructionProperties.Construction" /> is <c>null</c>.
        /// </summary>
        private Casement currentCasement
        {
            get
            {
                if (openingConstruction == null || openingConstruction.Construction == null)
                {
                    return null;
                }
                // Both bounds are checked, so an index outside Construction.Casements gives null
                // rather than an exception.
                if (cboCasement.SelectedIndex < 0 || cboCasement.SelectedIndex >= openingConstruction.Construction.Casements.Count)
                {
                    return null;
                }
                return openingConstruction.Construction.Casements[cboCasement.SelectedIndex];
            }
        }

        /// <summary>
        ///     Gets the combobox that lists the elements of the frame and the casements.
        /// </summary>
        internal ComboBox cboElement
        {
            get { return cboElementField; }
        }

        /// <summary>
        ///     Gets the currently selected parameter of the construction, or <c>null</c> if there
        ///     is currently no parameter selected or if there construction'
        ///     <see cref="OpeningConstructionProperties.Construction" /> is <c>null</c>.
        /// </summary>
        private Parameter currentParameter
        {
            get
            {
                if (openingConstruction == null || openingConstruction.Construction == null)
                {
                    return null;
                }
                // Same bounds check against Construction.Parameters. A missing selection gives
                // null.
                if (cboParameter.SelectedIndex < 0 || cboParameter.SelectedIndex >= openingConstruction.Construction.Parameters.Count)
                {
                    return null;
                }
                return openingConstruction.Construction.Parameters[cboParameter.SelectedIndex];
            }
        }

        /// <summary>
        ///     Gets the combobox that lists the parameters of the construction.
        /// </summary>
        internal ComboBox cboParameter
        {
            get { return cboParameterField; }
        }

        /// <summary>
        ///     Gets the currently selected profile of the construction, or <c>null</c> if there is
        ///     currently no profile selected or if there construction'
        ///     <see cref="OpeningConstructionProperties.Construction" /> is <c>null</c>.
        /// </summary>
        private Profile currentProfile
        {
            get
            {
                if (openingConstruction == null || openingConstruction.Construction == null)
                {
                    return null;
                }
                // Same bounds check against Construction.Profiles. A missing selection gives null.
                if (cboProfile.SelectedIndex < 0 || cboProfile.SelectedIndex >= openingConstruction.Construction.Profiles.Count)
                {
                    return null;
                }
                return openingConstruction.Construction.Profiles[cboProfile.SelectedIndex];
            }
        }

        /// <summary>
        ///     Updates the name of the profile with the given index (all comboboxes that share the
        ///     list of profiles).
        /// </summary>
        /// <param name="index">
        ///     Index of the profile that should be updated.
        /// </param>
        private void UpdateProfileName(int index)
        {
            // All three profile lists share indexes with Construction.Profiles, so one index
            // renames the same profile everywhere. The flag keeps the item replacements from
            // triggering the profile and material write-back handlers.
            updating = true;
            cboCasementProfile.Items[index] = (openingConstruction.Construction.Profiles[index].Name);
            cboElementProfile.Items[index] = (openingConstruction.Construction.Profiles[index].Name);
            cboProfile.Items[index] = (openingConstruction.Construction.Profiles[index].Name);
            updating = false;
        }

        /// <summary>
        ///     Updates the name of the material with the given index (all comboboxes that share the
        ///     list of materials).
        /// </summary>
        /// <param name="index">
        ///     Index of the material that should be updated.
        /// </param>
        private void UpdateMaterialName(int index)
        {
            // The three material lists share indexes with openingConstruction.Materials, so the
            // same index renames the same material in each.
            updating = true;
            cboMaterial.Items[index] = (openingConstruction.Materials[index].Name);
            cboMatInside.Items[index] = (openingConstruction.Materials[index].Name);
            cboMatOutside.Items[index] = (openingConstruction.Materials[index].Name);
            updating = false;
        }

        /// <summary>
        ///     Adds the given material to all lists.
        /// </summary>
        /// <param name="name">
        ///     Material name.
        /// </param>
        /// <returns>
        ///     The position in the list where the new material was inserted.
        /// </returns>
        private int AddMaterial(string name)
        {
            // Returns the position from cboMaterial only. btnNewMaterialClick compares it with the
            // model's index to detect lists that are out of step.
            updating = true;
            int res = cboMaterial.Items.Add(name);
            cboMatInside.Items.Add(name);
            cboMatOutside.Items.Add(name);
            updating = false;
            return res;
        }

        /// <summary>
        ///     Removes the given material from all lists.
        /// </summary>
        /// <param name="index">
        ///     Index of the material to remove.
        /// </param>
        private void RemoveMaterial(int index)
        {
            // Removes the same index from each list, so they stay parallel with
            // openingConstruction.Materials after the model entry is gone.
            updating = true;
            cboMaterial.Items.RemoveAt(index);
            cboMatInside.Items.RemoveAt(index);
            cboMatOutside.Items.RemoveAt(index);
            updating = false;
        }

        /// <summary>
        ///     Updates the list of all lists of material names.
        /// </summary>
        private void UpdateMaterialsList()
        {
            // The previous flag is saved and restored rather than cleared, because
            // InitializeContent calls this while its own flag is set. Clearing it there would let
            // the later selections write back.
            bool oldUpdating = updating;
            updating = true;
            try
            {
                cboMaterial.Items.Clear();
                cboMatInside.Items.Clear();
                cboMatOutside.Items.Clear();
                foreach (var mat in openingConstruction.Materials)
                {
                    cboMaterial.Items.Add(mat.Name);
                    cboMatInside.Items.Add(mat.Name);
                    cboMatOutside.Items.Add(mat.Name);
                }
            }
            finally
            {
                updating = oldUpdating;
            }
        }

        /// <summary>
        ///     Occurs when the parameter combobox gets the focus.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void cboParameterEnter(object sender, EventArgs e)
        {
            // Gaining focus on the parameter list redraws the preview without invalidating.
            UpdateSketch(false);
        }

        /// <summary>
        ///     Occurs when the parameter combobox loses the focus.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void cboParameterLeave(object sender, EventArgs e)
        {
            // Losing focus on the parameter list redraws the preview the same way.
            UpdateSketch(false);
        }

        /// <summary>
        ///     Occurs when the user selects another parameter.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void cboParameterSelectedIndexChanged(object sender, EventArgs e)
        {
            // The flag keeps the editors below from writing the loaded values back into the
            // parameter.
            updating = true;
            try
            {
                Parameter parameter = currentParameter;
                // Loads the selected parameter's name, type name, length and distance into the
                // editors.
                txtParameterName.Text = parameter.Name;
                lblParameterTypeValue.Text = parameter.GetTypeName();
                numParameterLength.Value = parameter.Length;
                numParameterDistance.Value = parameter.Distance;
            }
            finally
            {
                updating = false;
            }
        }

        /// <summary>
        ///     Occurs when the user changes the name of the parameter.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void txtParameterNameTextChanged(object sender, EventArgs e)
        {
            if (updating)
            {
                return;
            }
            Parameter parameter = currentParameter;
            if (parameter != null)
            {
                // The name is stored in the model. Like the other name edits, it passes false as
                // the second event argument.
                parameter.Name = txtParameterName.Text;
                FireConstructionChanged(new ConstructionChangedEventArgs(openingConstruction.Construction, false));
            }
        }

        /// <summary>
        ///     Occurs when the user changes the length of the parameter.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void numParameterLengthValueChanged(object sender, EventArgs e)
        {
            if (updating)
            {
                return;
            }
            Parameter parameter = currentParameter;
            if (parameter != null)
            {
                // Length edits pass true, while the distance and name edits of a parameter pass
                // false. Both editors are limited to the range -10 to 10.
                parameter.Length = numParameterLength.Value;
                FireConstructionChanged(new ConstructionChangedEventArgs(openingConstruction.Construction, true));
            }
        }

        /// <summary>
        ///     Occurs when the user changes the distance of the parameter.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void numParameterDistanceValueChanged(object sender, EventArgs e)
        {
            if (updating)
            {
                return;
            }
            Parameter parameter = currentParameter;
            if (parameter != null)
            {
                parameter.Distance = numParameterDistance.Value;
                FireConstructionChanged(new ConstructionChangedEventArgs(openingConstruction.Construction, false));
            }
        }

        /// <summary>
        ///     Occurs when the user selects another profile.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void cboProfileSelectedIndexChanged(object sender, EventArgs e)
        {
            // The flag keeps the five assignments below from firing the profile and material
            // write-back handlers.
            updating = true;
            try
            {
                Profile profile = currentProfile;

                txtProfileName.Text = profile.Name;
                numProfileWidth.Value = profile.Width;
                numProfileDepth.Value = profile.Depth;
                // The profile's material indexes select items directly in cboMatInside and
                // cboMatOutside, because those lists mirror openingConstruction.Materials.
                cboMatInside.SelectedIndex = profile.MaterialIndexInside;
                cboMatOutside.SelectedIndex = profile.MaterialIndexOutside;
            }
            finally
            {
                updating = false;
            }
        }

        /// <summary>
        ///     Occurs when the user changes the name of the profile.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void txtProfileNameTextChanged(object sender, EventArgs e)
        {
            if (updating)
            {
                return;
            }
            Profile profile = currentProfile;
            if (profile != null)
            {
                profile.Name = txtProfileName.Text;
                // The edited name is copied into the item at this index in all three profile
                // lists.
                UpdateProfileName(cboProfile.SelectedIndex);
                FireConstructionChanged(new ConstructionChangedEventArgs(openingConstruction.Construction, false));
            }
        }

        /// <summary>
        ///     Occurs when the user changes the profile's width.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void numProfileWidthValueChanged(object sender, EventArgs e)
        {
            if (updating)
            {
                return;
            }
            Profile profile = currentProfile;
            if (profile != null)
            {
                // Width and depth editors only accept values from 0.001 to 1, as set up in
                // InitializeComponent.
                profile.Width = numProfileWidth.Value;
                FireConstructionChanged(new ConstructionChangedEventArgs(openingConstruction.Construction, true));
            }
        }

        /// <summary>
        ///     Occurs when the user changes the profile's depth.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void numProfileDepthValueChanged(object sender, EventArgs e)
        {
            if (updating)
            {
                return;
            }
            Profile profile = currentProfile;
            if (profile != null)
            {
                profile.Depth = numProfileDepth.Value;
                FireConstructionChanged(new ConstructionChangedEventArgs(openingConstruction.Construction, true));
            }
        }

        /// <summary>
        ///     Occurs when the user changes the profile's inside material.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void cboMatInsideSelectedIndexChanged(object sender, EventArgs e)
        {
            if (updating)
            {
                return;
            }
            Profile profile = currentProfile;
            if (profile != null)
            {
                // Stores the combobox index, which is also the index into
                // openingConstruction.Materials.
                profile.MaterialIndexInside = cboMatInside.SelectedIndex;
                FireConstructionChanged(new ConstructionChangedEventArgs(openingConstruction.Construction, true));
            }
        }

        /// <summary>
        ///     Occurs when the user changes the profile's outside material.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void cboMatOutsideSelectedIndexChanged(object sender, EventArgs e)
        {
            if (updating)
            {
                return;
            }
            Profile profile = currentProfile;
            if (profile != null)
            {
                // The outside material works like the inside one: the index is stored as chosen in
                // the mirrored list.
                profile.MaterialIndexOutside = cboMatOutside.SelectedIndex;
                FireConstructionChanged(new ConstructionChangedEventArgs(openingConstruction.Construction, true));
            }
        }

        /// <summary>
        ///     Occurs when the user selects another material to edit.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void cboMaterialSelectedIndexChanged(object sender, EventArgs e)
        {
            // The flag keeps the selector and transform assignments from being reported as user
            // edits.
            updating = true;
            try
            {
                int index = cboMaterial.SelectedIndex;
                aecMaterialSelector.InitializeSelection(openingConstruction.Materials, index);
                // Materials and TexTransformations are read at the same index, so both lists must
                // have equal length and order. Adding and deleting materials changes both together
                // to keep this true.
                textureTransformSelector.TextureTransform = openingConstruction.TexTransformations[index];

                // Deletion is offered only from index 2 upward, so materials 0 and 1 always
                // remain.
                btnDelMaterial.Enabled = index >= 2;
            }
            finally
            {
                updating = false;
            }
        }

        /// <summary>
        ///     Occurs when the user creates a new material.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void btnNewMaterialClick(object sender, EventArgs e)
        {
            // Nothing is added when no material is selected.
            int index = cboMaterial.SelectedIndex;
            if (index < 0)
            {
                return;
            }
            // The new material is a clone of the selected one, and its visual material is then
            // cloned separately.
            IAECMaterial newMaterial = (IAECMaterial)openingConstruction.Materials[index].Clone();
            newMaterial.CloneVisuMaterial();

            // The material and a clone of its texture transformation are appended together. For
            // example, with 3 materials and index 1 selected, the copy gets index 3, and
            // transformation 3 copies transformation 1.
            int newIndex = openingConstruction.Materials.Add(newMaterial);
            openingConstruction.TexTransformations.Add((Transform3D)openingConstruction.TexTransformations[index].Clone());
            // If cboMaterial places the new name at a position other than the model's index, all
            // three lists are rebuilt from the model.
            if (AddMaterial(newMaterial.Name) != newIndex)
            {
                UpdateMaterialsList();
            }
            // Selecting the copy loads it into the material selector and texture transform
            // selector through cboMaterialSelectedIndexChanged.
            cboMaterial.SelectedIndex = newIndex;
            // Raised with the MaterialCountChanged flag rather than a boolean.
            FireConstructionChanged(new ConstructionChangedEventArgs(openingConstruction.Construction, ConstructionChangedEventArgs.ConstructionChangedFlags.MaterialCountChanged));
        }

        /// <summary>
        ///     Occurs when the user deletes a material.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void btnDelMaterialClick(object sender, EventArgs e)
        {
            int index = cboMaterial.SelectedIndex;
            // Materials 0 and 1 are never removed, matching the button's enabled state.
            if (index < 2)
            {
                return;
            }
            // The visual material is disposed first. Then Materials and TexTransformations both
            // lose the same index.
            openingConstruction.Materials[index].DisposeVisuMaterial();
            openingConstruction.Materials.RemoveAt(index);
            openingConstruction.TexTransformations.RemoveAt(index);
            // Profiles that use a material behind the removed one move down with it.
            foreach (var profile in openingConstruction.Construction.Profiles)
            {
                // Example: deleting index 3 out of 6 materials turns a stored index 5 into 4 and 4
                // into 3. Indexes of 3 and below stay as they are.
                if (profile.MaterialIndexInside > index)
                {
                    profile.MaterialIndexInside--;
                }
                if (profile.MaterialIndexOutside > index)
                {
                    profile.MaterialIndexOutside--;
                }
            }
            // The combobox entries are removed after the model entries, at the same index.
            RemoveMaterial(index);

            // Material 0 is never deleted, so this selection exists. It reloads the selectors and
            // disables the delete button.
            cboMaterial.SelectedIndex = 0;
            FireConstructionChanged(new ConstructionChangedEventArgs(openingConstruction.Construction, ConstructionChangedEventArgs.ConstructionChangedFlags.MaterialCountChanged));
        }

        /// <summary>
        ///     Occurs when the user selects another material.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void aecMaterialSelectorMaterialChanged(object sender, EventArgs e)
        {
            if (updating)
            {
                return;
            }
            // The selected material's name is copied into all three lists, so a name changed in
            // the selector shows up in every list.
            UpdateMaterialName(cboMaterial.SelectedIndex);
            // The MaterialChanged flag reports an edited material, as opposed to a change in the
            // number of materials.
            FireConstructionChanged(new ConstructionChangedEventArgs(openingConstruction.Construction, ConstructionChangedEventArgs.ConstructionChangedFlags.MaterialChanged));
        }

        /// <summary>
        ///     Occurs when the texture transformation has changed.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void textureTransformSelectorTextureTransformed(object sender, EventArgs e)
        {
            if (updating)
            {
                return;
            }
            // Nothing is copied back here. The selector was given the Transform3D from
            // TexTransformations at the selected index.
            FireConstructionChanged(new ConstructionChangedEventArgs(openingConstruction.Construction, ConstructionChangedEventArgs.ConstructionChangedFlags.TextureTransformed));
        }

        /// <summary>
        ///     Occurs when the user chooses to show the sketch or the image.
        /// </summary>
        /// <param name="sender">
        /// </param>
        /// <param name="e">
        /// </param>
        private void optShowSketchCheckedChanged(object sender, EventArgs e)
        {
            // Only optShowSketch has a handler. As the two radio buttons share a parent, checking
            // either toggles this one, and the sketch and picture box are shown alternately.
            sketchConstructionField.Visible = optShowSketchField.Checked;
            picCasementField.Visible = !optShowSketchField.Checked;
        }

        /// <summary>
        ///     Raises the <see cref="ConstructionChanged" /> event.
        /// </summary>
        /// <param name="e">
        ///     Event argument.
        /// </param>
        protected virtual void FireConstructionChanged(ConstructionChangedEventArgs e)
        {
            // Without subscribers nothing happens. Otherwise every subscriber is called on the
            // calling thread before this method returns.
            if (ConstructionChanged != null)
            {
                ConstructionChanged(this, e);
            }
        }

        /// <summary>
        ///     Creates and lays out the child controls.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(ConstructionControl));
            this.tabControl = new TabControl();
            this.tabPageCasements = new TabPage();
            this.txtCasementName = new TextBox();
            this.lblCasementName = new Label();
            this.lblCasementProfile = new Label();
            this.cboCasementProfile = new ComboBox();
            this.fillingEditor = new CasementFillingEditor();
            this.typeEditor = new CasementTypeEditor();
            this.parameterEditor = new CasementParameterEditor();
            this.lblCasementTypeValue = new Label();
            this.lblCasementType = new Label();
            this.cboCasementField = new ComboBox();
            this.lblCasement = new Label();
            this.lblDepthOffset = new Label();
            this.numCasementOverlap = new NumericEditor();
            this.numCasementDepthOffset = new NumericEditor();
            this.lblOverlap = new Label();
            this.tabPageElements = new TabPage();
            this.lblElementProfile = new Label();
            this.cboElementProfile = new ComboBox();
            this.lblElementTypeValue = new Label();
            this.lblElementType = new Label();
            this.cboElementField = new ComboBox();
            this.lblElement = new Label();
            this.tabPageParameters = new TabPage();
            this.txtParameterName = new TextBox();
            this.lblParameterName = new Label();
            this.lblParameterTypeValue = new Label();
            this.lblParameterType = new Label();
            this.cboParameterField = new ComboBox();
            this.lblParameter = new Label();
            this.lblParameterLength = new Label();
            this.numParameterDistance = new NumericEditor();
            this.numParameterLength = new NumericEditor();
            this.lblParameterDistance = new Label();
            this.tabPageProfiles = new TabPage();
            this.cboMatOutside = new ComboBox();
            this.cboMatInside = new ComboBox();
            this.lblMatOutside = new Label();
            this.lblMatInside = new Label();
            this.txtProfileName = new TextBox();
            this.lblProfileName = new Label();
            this.cboProfile = new ComboBox();
            this.lblProfile = new Label();
            this.lblProfileWidth = new Label();
            this.numProfileDepth = new NumericEditor();
            this.numProfileWidth = new NumericEditor();
            this.lblProfileDepth = new Label();
            this.tabPageMaterials = new TabPage();
            this.textureTransformSelector = new TextureTransformSelector();
            this.aecMaterialSelector = new AECMaterialSelector();
            this.btnDelMaterial = new Button();
            this.btnNewMaterial = new Button();
            this.cboMaterial = new ComboBox();
            this.lblMaterial = new Label();
            this.picCasementField = new PictureBox();
            this.sketchConstructionField = new SketchConstruction();
            this.optShowSketchField = new RadioButton();
            this.optShowImage = new RadioButton();
            this.toolTipErrors = new ToolTip(this.components);
            this.tabControl.SuspendLayout();
            this.tabPageCasements.SuspendLayout();
            ((ISupportInitialize)this.numCasementOverlap).BeginInit();
            ((ISupportInitialize)this.numCasementDepthOffset).BeginInit();
            this.tabPageElements.SuspendLayout();
            this.tabPageParameters.SuspendLayout();
            ((ISupportInitialize)this.numParameterDistance).BeginInit();
            ((ISupportInitialize)this.numParameterLength).BeginInit();
            this.tabPageProfiles.SuspendLayout();
            ((ISupportInitialize)this.numProfileDepth).BeginInit();
            ((ISupportInitialize)this.numProfileWidth).BeginInit();
            this.tabPageMaterials.SuspendLayout();
            ((ISupportInitialize)this.aecMaterialSelector).BeginInit();
            ((ISupportInitialize)this.picCasementField).BeginInit();
            this.SuspendLayout();
            // 
            // tabControl
            // 
            this.tabControl.Controls.Add(this.tabPageCasements);
            this.tabControl.Controls.Add(this.tabPageElements);
            this.tabControl.Controls.Add(this.tabPageParameters);
            this.tabControl.Controls.Add(this.tabPageProfiles);
            this.tabControl.Controls.Add(this.tabPageMaterials);
            resources.ApplyResources(this.tabControl, "tabControl");
            this.tabControl.Name = "tabControl";
            this.tabControl.SelectedIndex = 0;
            // 
            // tabPageCasements
            // 
            this.tabPageCasements.BackColor = Color.Transparent;
            this.tabPageCasements.Controls.Add(this.txtCasementName);
            this.tabPageCasements.Controls.Add(this.lblCasementName);
            this.tabPageCasements.Controls.Add(this.lblCasementProfile);
            this.tabPageCasements.Controls.Add(this.cboCasementProfile);
            this.tabPageCasements.Controls.Add(this.fillingEditor);
            this.tabPageCasements.Controls.Add(this.typeEditor);
            this.tabPageCasements.Controls.Add(this.parameterEditor);
            this.tabPageCasements.Controls.Add(this.lblCasementTypeValue);
            this.tabPageCasements.Controls.Add(this.lblCasementType);
            this.tabPageCasements.Controls.Add(this.cboCasementField);
            this.tabPageCasements.Controls.Add(this.lblCasement);
            this.tabPageCasements.Controls.Add(this.lblDepthOffset);
            this.tabPageCasements.Controls.Add(this.numCasementOverlap);
            this.tabPageCasements.Controls.Add(this.numCasementDepthOffset);
            this.tabPageCasements.Controls.Add(this.lblOverlap);
            resources.ApplyResources(this.tabPageCasements, "tabPageCasements");
            this.tabPageCasements.Name = "tabPageCasements";
            this.tabPageCasements.UseVisualStyleBackColor = true;
            // 
            // txtCasementName
            // 
            resources.ApplyResources(this.txtCasementName, "txtCasementName");
            this.txtCasementName.Name = "txtCasementName";
            this.txtCasementName.TextChanged += new EventHandler(this.txtCasementNameTextChanged);
            // 
            // lblCasementName
            // 
            resources.ApplyResources(this.lblCasementName, "lblCasementName");
            this.lblCasementName.Name = "lblCasementName";
            // 
            // lblCasementProfile
            // 
            resources.ApplyResources(this.lblCasementProfile, "lblCasementProfile");
            this.lblCasementProfile.Name = "lblCasementProfile";
            // 
            // cboCasementProfile
            // 
            this.cboCasementProfile.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboCasementProfile.FormattingEnabled = true;
            resources.ApplyResources(this.cboCasementProfile, "cboCasementProfile");
            this.cboCasementProfile.Name = "cboCasementProfile";
            this.cboCasementProfile.SelectedIndexChanged += new EventHandler(this.cboCasementProfileSelectedIndexChanged);
            // 
            // fillingEditor
            // 
            resources.ApplyResources(this.fillingEditor, "fillingEditor");
            this.fillingEditor.Name = "fillingEditor";
            this.fillingEditor.FillingChanged += new EventHandler(this.fillingEditorFillingChanged);
            // 
            // typeEditor
            // 
            resources.ApplyResources(this.typeEditor, "typeEditor");
            this.typeEditor.Name = "typeEditor";
            this.typeEditor.TypeChanged += new EventHandler(this.typeEditorTypeChanged);
            // 
            // parameterEditor
            // 
            resources.ApplyResources(this.parameterEditor, "parameterEditor");
            this.parameterEditor.Name = "parameterEditor";
            this.parameterEditor.ParameterChanged += new EventHandler(this.parameterEditorParameterChanged);
            // 
            // lblCasementTypeValue
            // 
            resources.ApplyResources(this.lblCasementTypeValue, "lblCasementTypeValue");
            this.lblCasementTypeValue.Name = "lblCasementTypeValue";
            // 
            // lblCasementType
            // 
            resources.ApplyResources(this.lblCasementType, "lblCasementType");
            this.lblCasementType.Name = "lblCasementType";
            // 
            // cboCasement
            // 
            this.cboCasementField.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboCasementField.FormattingEnabled = true;
            resources.ApplyResources(this.cboCasementField, "cboCasement");
            this.cboCasementField.Name = "cboCasement";
            this.cboCasementField.SelectedIndexChanged += new EventHandler(this.cboCasementSelectedIndexChanged);
            this.cboCasementField.Leave += new EventHandler(this.cboCasementLeave);
            this.cboCasementField.Enter += new EventHandler(this.cboCasementEnter);
            // 
            // lblCasement
            // 
            resources.ApplyResources(this.lblCasement, "lblCasement");
            this.lblCasement.Name = "lblCasement";
            // 
            // lblDepthOffset
            // 
            resources.ApplyResources(this.lblDepthOffset, "lblDepthOffset");
            this.lblDepthOffset.Name = "lblDepthOffset";
            // 
            // numOverlap
            // 
            this.numCasementOverlap.BackColor = Color.Transparent;
            resources.ApplyResources(this.numCasementOverlap, "numOverlap");
            this.numCasementOverlap.MaxValue = 1d;
            this.numCasementOverlap.Name = "numOverlap";
            this.numCasementOverlap.Value = 1d;
            this.numCasementOverlap.ValueType = NumericValueType.Length;
            this.numCasementOverlap.ValueChanged += new EventHandler(this.numCasementOverlapValueChanged);
            // 
            // numDepthOffset
            // 
            this.numCasementDepthOffset.BackColor = Color.Transparent;
            resources.ApplyResources(this.numCasementDepthOffset, "numDepthOffset");
            this.numCasementDepthOffset.MaxValue = 1d;
            this.numCasementDepthOffset.MinValue = -1d;
            this.numCasementDepthOffset.Name = "numDepthOffset";
            this.numCasementDepthOffset.Value = 1d;
            this.numCasementDepthOffset.ValueType = NumericValueType.Length;
            this.numCasementDepthOffset.ValueChanged += new EventHandler(this.numCasementDepthOffsetValueChanged);
            // 
            // lblOverlap
            // 
            resources.ApplyResources(this.lblOverlap, "lblOverlap");
            this.lblOverlap.Name = "lblOverlap";
            // 
            // tabPageElements
            // 
            this.tabPageElements.Controls.Add(this.lblElementProfile);
            this.tabPageElements.Controls.Add(this.cboElementProfile);
            this.tabPageElements.Controls.Add(this.lblElementTypeValue);
            this.tabPageElements.Controls.Add(this.lblElementType);
            this.tabPageElements.Controls.Add(this.cboElementField);
            this.tabPageElements.Controls.Add(this.lblElement);
            resources.ApplyResources(this.tabPageElements, "tabPageElements");
            this.tabPageElements.Name = "tabPageElements";
            this.tabPageElements.UseVisualStyleBackColor = true;
            // 
            // lblElementProfile
            // 
            resources.ApplyResources(this.lblElementProfile, "lblElementProfile");
            this.lblElementProfile.Name = "lblElementProfile";
            // 
            // cboElementProfile
            // 
            this.cboElementProfile.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboElementProfile.FormattingEnabled = true;
            resources.ApplyResources(this.cboElementProfile, "cboElementProfile");
            this.cboElementProfile.Name = "cboElementProfile";
            this.cboElementProfile.SelectedIndexChanged += new EventHandler(this.cboElementProfileSelectedIndexChanged);
            // 
            // lblElementTypeValue
            // 
            resources.ApplyResources(this.lblElementTypeValue, "lblElementTypeValue");
            this.lblElementTypeValue.Name = "lblElementTypeValue";
            // 
            // lblElementType
            // 
            resources.ApplyResources(this.lblElementType, "lblElementType");
            this.lblElementType.Name = "lblElementType";
            // 
            // cboElements
            // 
            this.cboElementField.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboElementField.FormattingEnabled = true;
            resources.ApplyResources(this.cboElementField, "cboElements");
            this.cboElementField.Name = "cboElements";
            this.cboElementField.SelectedIndexChanged += new EventHandler(this.cboElementSelectedIndexChanged);
            // 
            // lblElement
            // 
            resources.ApplyResources(this.lblElement, "lblElement");
            this.lblElement.Name = "lblElement";
            // 
            // tabPageParameters
            // 
            this.tabPageParameters.BackColor = Color.Transparent;
            this.tabPageParameters.Controls.Add(this.txtParameterName);
            this.tabPageParameters.Controls.Add(this.lblParameterName);
            this.tabPageParameters.Controls.Add(this.lblParameterTypeValue);
            this.tabPageParameters.Controls.Add(this.lblParameterType);
            this.tabPageParameters.Controls.Add(this.cboParameterField);
            this.tabPageParameters.Controls.Add(this.lblParameter);
            this.tabPageParameters.Controls.Add(this.lblParameterLength);
            this.tabPageParameters.Controls.Add(this.numParameterDistance);
            this.tabPageParameters.Controls.Add(this.numParameterLength);
            this.tabPageParameters.Controls.Add(this.lblParameterDistance);
            resources.ApplyResources(this.tabPageParameters, "tabPageParameters");
            this.tabPageParameters.Name = "tabPageParameters";
            this.tabPageParameters.UseVisualStyleBackColor = true;
            // 
            // txtParameterName
            // 
            resources.ApplyResources(this.txtParameterName, "txtParameterName");
            this.txtParameterName.Name = "txtParameterName";
            this.txtParameterName.TextChanged += new EventHandler(this.txtParameterNameTextChanged);
            // 
            // lblParameterName
            // 
            resources.ApplyResources(this.lblParameterName, "lblParameterName");
            this.lblParameterName.Name = "lblParameterName";
            // 
            // lblParameterTypeValue
            // 
            resources.ApplyResources(this.lblParameterTypeValue, "lblParameterTypeValue");
            this.lblParameterTypeValue.Name = "lblParameterTypeValue";
            // 
            // lblParameterType
            // 
            resources.ApplyResources(this.lblParameterType, "lblParameterType");
            this.lblParameterType.Name = "lblParameterType";
            // 
            // cboParameter
            // 
            this.cboParameterField.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboParameterField.FormattingEnabled = true;
            resources.ApplyResources(this.cboParameterField, "cboParameter");
            this.cboParameterField.Name = "cboParameter";
            this.cboParameterField.SelectedIndexChanged += new EventHandler(this.cboParameterSelectedIndexChanged);
            this.cboParameterField.Leave += new EventHandler(this.cboParameterLeave);
            this.cboParameterField.Enter += new EventHandler(this.cboParameterEnter);
            // 
            // lblParameter
            // 
            resources.ApplyResources(this.lblParameter, "lblParameter");
            this.lblParameter.Name = "lblParameter";
            // 
            // lblParameterLength
            // 
            resources.ApplyResources(this.lblParameterLength, "lblParameterLength");
            this.lblParameterLength.Name = "lblParameterLength";
            // 
            // numParameterDistance
            // 
            this.numParameterDistance.BackColor = Color.Transparent;
            resources.ApplyResources(this.numParameterDistance, "numParameterDistance");
            this.numParameterDistance.MaxValue = 10d;
            this.numParameterDistance.MinValue = -10d;
            this.numParameterDistance.Name = "numParameterDistance";
            this.numParameterDistance.Value = 1d;
            this.numParameterDistance.ValueType = NumericValueType.Length;
            this.numParameterDistance.ValueChanged += new EventHandler(this.numParameterDistanceValueChanged);
            // 
            // numParameterLength
            // 
            this.numParameterLength.BackColor = Color.Transparent;
            resources.ApplyResources(this.numParameterLength, "numParameterLength");
            this.numParameterLength.MaxValue = 10d;
            this.numParameterLength.MinValue = -10d;
            this.numParameterLength.Name = "numParameterLength";
            this.numParameterLength.Value = 1d;
            this.numParameterLength.ValueType = NumericValueType.Length;
            this.numParameterLength.ValueChanged += new EventHandler(this.numParameterLengthValueChanged);
            // 
            // lblParameterDistance
            // 
            resources.ApplyResources(this.lblParameterDistance, "lblParameterDistance");
            this.lblParameterDistance.Name = "lblParameterDistance";
            // 
            // tabPageProfiles
            // 
            this.tabPageProfiles.Controls.Add(this.cboMatOutside);
            this.tabPageProfiles.Controls.Add(this.cboMatInside);
            this.tabPageProfiles.Controls.Add(this.lblMatOutside);
            this.tabPageProfiles.Controls.Add(this.lblMatInside);
            this.tabPageProfiles.Controls.Add(this.txtProfileName);
            this.tabPageProfiles.Controls.Add(this.lblProfileName);
            this.tabPageProfiles.Controls.Add(this.cboProfile);
            this.tabPageProfiles.Controls.Add(this.lblProfile);
            this.tabPageProfiles.Controls.Add(this.lblProfileWidth);
            this.tabPageProfiles.Controls.Add(this.numProfileDepth);
            this.tabPageProfiles.Controls.Add(this.numProfileWidth);
            this.tabPageProfiles.Controls.Add(this.lblProfileDepth);
            resources.ApplyResources(this.tabPageProfiles, "tabPageProfiles");
            this.tabPageProfiles.Name = "tabPageProfiles";
            this.tabPageProfiles.UseVisualStyleBackColor = true;
            // 
            // cboMatOutside
            // 
            this.cboMatOutside.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboMatOutside.FormattingEnabled = true;
            resources.ApplyResources(this.cboMatOutside, "cboMatOutside");
            this.cboMatOutside.Name = "cboMatOutside";
            this.cboMatOutside.SelectedIndexChanged += new EventHandler(this.cboMatOutsideSelectedIndexChanged);
            // 
            // cboMatInside
            // 
            this.cboMatInside.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboMatInside.FormattingEnabled = true;
            resources.ApplyResources(this.cboMatInside, "cboMatInside");
            this.cboMatInside.Name = "cboMatInside";
            this.cboMatInside.SelectedIndexChanged += new EventHandler(this.cboMatInsideSelectedIndexChanged);
            // 
            // lblMatOutside
            // 
            resources.ApplyResources(this.lblMatOutside, "lblMatOutside");
            this.lblMatOutside.Name = "lblMatOutside";
            // 
            // lblMatInside
            // 
            resources.ApplyResources(this.lblMatInside, "lblMatInside");
            this.lblMatInside.Name = "lblMatInside";
            // 
            // txtProfileName
            // 
            resources.ApplyResources(this.txtProfileName, "txtProfileName");
            this.txtProfileName.Name = "txtProfileName";
            this.txtProfileName.TextChanged += new EventHandler(this.txtProfileNameTextChanged);
            // 
            // lblProfileName
            // 
            resources.ApplyResources(this.lblProfileName, "lblProfileName");
            this.lblProfileName.Name = "lblProfileName";
            // 
            // cboProfile
            // 
            this.cboProfile.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboProfile.FormattingEnabled = true;
            resources.ApplyResources(this.cboProfile, "cboProfile");
            this.cboProfile.Name = "cboProfile";
            this.cboProfile.SelectedIndexChanged += new EventHandler(this.cboProfileSelectedIndexChanged);
            // 
            // lblProfile
            // 
            resources.ApplyResources(this.lblProfile, "lblProfile");
            this.lblProfile.Name = "lblProfile";
            // 
            // lblProfileWidth
            // 
            resources.ApplyResources(this.lblProfileWidth, "lblProfileWidth");
            this.lblProfileWidth.Name = "lblProfileWidth";
            // 
            // numProfileDepth
            // 
            this.numProfileDepth.BackColor = Color.Transparent;
            resources.ApplyResources(this.numProfileDepth, "numProfileDepth");
            this.numProfileDepth.MaxValue = 1d;
            this.numProfileDepth.MinValue = 0.001;
            this.numProfileDepth.Name = "numProfileDepth";
            this.numProfileDepth.Value = 1d;
            this.numProfileDepth.ValueType = NumericValueType.Length;
            this.numProfileDepth.ValueChanged += new EventHandler(this.numProfileDepthValueChanged);
            // 
            // numProfileWidth
            // 
            this.numProfileWidth.BackColor = Color.Transparent;
            resources.ApplyResources(this.numProfileWidth, "numProfileWidth");
            this.numProfileWidth.MaxValue = 1d;
            this.numProfileWidth.MinValue = 0.001;
            this.numProfileWidth.Name = "numProfileWidth";
            this.numProfileWidth.Value = 1d;
            this.numProfileWidth.ValueType = NumericValueType.Length;
            this.numProfileWidth.ValueChanged += new EventHandler(this.numProfileWidthValueChanged);
            // 
            // lblProfileDepth
            // 
            resources.ApplyResources(this.lblProfileDepth, "lblProfileDepth");
            this.lblProfileDepth.Name = "lblProfileDepth";
            // 
            // tabPageMaterials
            // 
            this.tabPageMaterials.Controls.Add(this.textureTransformSelector);
            this.tabPageMaterials.Controls.Add(this.aecMaterialSelector);
            this.tabPageMaterials.Controls.Add(this.btnDelMaterial);
            this.tabPageMaterials.Controls.Add(this.btnNewMaterial);
            this.tabPageMaterials.Controls.Add(this.cboMaterial);
            this.tabPageMaterials.Controls.Add(this.lblMaterial);
            resources.ApplyResources(this.tabPageMaterials, "tabPageMaterials");
            this.tabPageMaterials.Name = "tabPageMaterials";
            this.tabPageMaterials.UseVisualStyleBackColor = true;
            // 
            // textureTransformSelector
            // 
            resources.ApplyResources(this.textureTransformSelector, "textureTransformSelector");
            this.textureTransformSelector.Name = "textureTransformSelector";
            this.textureTransformSelector.TextureTransform = null;
            this.textureTransformSelector.TextureTransformed += new EventHandler(this.textureTransformSelectorTextureTransformed);
            // 
            // aecMaterialSelector
            // 
            resources.ApplyResources(this.aecMaterialSelector, "aecMaterialSelector");
            this.aecMaterialSelector.Name = "aecMaterialSelector";
            this.aecMaterialSelector.MaterialChanged += new EventHandler(this.aecMaterialSelectorMaterialChanged);
            // 
            // btnDelMaterial
            // 
            resources.ApplyResources(this.btnDelMaterial, "btnDelMaterial");
            this.btnDelMaterial.Name = "btnDelMaterial";
            this.btnDelMaterial.UseVisualStyleBackColor = true;
            this.btnDelMaterial.Click += new EventHandler(this.btnDelMaterialClick);
            // 
            // btnNewMaterial
            // 
            resources.ApplyResources(this.btnNewMaterial, "btnNewMaterial");
            this.btnNewMaterial.Name = "btnNewMaterial";
            this.btnNewMaterial.UseVisualStyleBackColor = true;
            this.btnNewMaterial.Click += new EventHandler(this.btnNewMaterialClick);
            // 
            // cboMaterial
            // 
            this.cboMaterial.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboMaterial.FormattingEnabled = true;
            resources.ApplyResources(this.cboMaterial, "cboMaterial");
            this.cboMaterial.Name = "cboMaterial";
            this.cboMaterial.SelectedIndexChanged += new EventHandler(this.cboMaterialSelectedIndexChanged);
            // 
            // lblMaterial
            // 
            resources.ApplyResources(this.lblMaterial, "lblMaterial");
            this.lblMaterial.Name = "lblMaterial";
            // 
            // picCasement
            // 
            this.picCasementField.BackColor = Color.White;
            resources.ApplyResources(this.picCasementField, "picCasement");
            this.picCasementField.BorderStyle = BorderStyle.FixedSingle;
            this.picCasementField.Name = "picCasement";
            this.picCasementField.TabStop = false;
            // 
            // sketchConstruction
            // 
            resources.ApplyResources(this.sketchConstructionField, "sketchConstruction");
            this.sketchConstructionField.BackColor = Color.White;
            this.sketchConstructionField.DecimalPlaces = 3;
            this.sketchConstructionField.Name = "sketchConstruction";
            this.sketchConstructionField.VirtualSize = new Size(261, 261);
            // 
            // optShowSketch
            // 
            resources.ApplyResources(this.optShowSketchField, "optShowSketch");
            this.optShowSketchField.Checked = true;
            this.optShowSketchField.Name = "optShowSketch";
            this.optShowSketchField.TabStop = true;
            this.optShowSketchField.UseVisualStyleBackColor = true;
            this.optShowSketchField.CheckedChanged += new EventHandler(this.optShowSketchCheckedChanged);
            // 
            // optShowImage
            // 
            resources.ApplyResources(this.optShowImage, "optShowImage");
            this.optShowImage.Name = "optShowImage";
            this.optShowImage.UseVisualStyleBackColor = true;
            // 
            // toolTipErrors
            // 
            this.toolTipErrors.AutomaticDelay = 100;
            this.toolTipErrors.IsBalloon = true;
            this.toolTipErrors.ShowAlways = true;
            this.toolTipErrors.ToolTipIcon = ToolTipIcon.Warning;
            this.toolTipErrors.ToolTipTitle = "Achtung!";
            // 
            // ConstructionControl
            // 
            this.Controls.Add(this.optShowImage);
            this.Controls.Add(this.optShowSketchField);
            this.Controls.Add(this.sketchConstructionField);
            this.Controls.Add(this.picCasementField);
            this.Controls.Add(this.tabControl);
            this.Name = "ConstructionControl";
            resources.ApplyResources(this, "$this");
            this.tabControl.ResumeLayout(false);
            this.tabPageCasements.ResumeLayout(false);
            this.tabPageCasements.PerformLayout();
            ((ISupportInitialize)this.numCasementOverlap).EndInit();
            ((ISupportInitialize)this.numCasementDepthOffset).EndInit();
            this.tabPageElements.ResumeLayout(false);
            this.tabPageElements.PerformLayout();
            this.tabPageParameters.ResumeLayout(false);
            this.tabPageParameters.PerformLayout();
            ((ISupportInitialize)this.numParameterDistance).EndInit();
            ((ISupportInitialize)this.numParameterLength).EndInit();
            this.tabPageProfiles.ResumeLayout(false);
            this.tabPageProfiles.PerformLayout();
            ((ISupportInitialize)this.numProfileDepth).EndInit();
            ((ISupportInitialize)this.numProfileWidth).EndInit();
            this.tabPageMaterials.ResumeLayout(false);
            this.tabPageMaterials.PerformLayout();
            ((ISupportInitialize)this.aecMaterialSelector).EndInit();
            ((ISupportInitialize)this.picCasementField).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
