/*
 * Provides a WinForms control for choosing and sizing a cross-section shape: a circle, a
 * rectangle, a profile loaded from the profile catalog, or a 3D object file shown in a preview.
 * One of the two Initialize overloads must run before use. One takes a provider that supplies the
 * profile, type, plane position, node size and object file; the other takes a bare profile, type
 * and file path. While the shared loading flag is set, every change handler returns early, so code
 * can fill the radio buttons and editors without side effects. User edits are written into the
 * shared profile or the provider's node size and announced through ProfileChanged or
 * Object3DChanged.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyMath.Geo2D;
using System.ComponentModel;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo.IO;
using Torvolio.CyCore;
using System.IO;
using Torvolio.CyGUI;
using Torvolio.Preview;
using Torvolio.CyVisu.Public;
using Torvolio.CyGUI.Sketches;
using Torvolio.CyMath;
using static Torvolio.CyMath.Util;

namespace Torvolio.CaltaRa.Controls
{
    public class ProfileControl : UserControl
    {
        /// <summary>
        /// Null when the profile-based Initialize overload was used; most branches below test it to
        /// choose between provider mode and standalone mode.
        /// </summary>
        IProfileObjectProvider profileProvider;
        /// <summary>
        /// Rotation, scaling and catalog loading change this object in place rather than replacing
        /// it, so whoever passed it in sees the edits.
        /// </summary>
        Profile2 profile;
        /// <summary>
        /// While true, UpdateProfileSizes, OnSelectProfileType, CatalogFileSelector_FileChanged and
        /// btnLoadObject_Click return at once.
        /// </summary>
        bool loading = false;
        ProfileType profileType;
        /// <summary>
        /// Object file used when there is no provider; in provider mode the provider's ObjectFile
        /// is used instead.
        /// </summary>
        string object3DCurrentFilePath;
        /// <summary>
        /// Only used to detect a selection that did not change the type.
        /// </summary>
        ProfileType previousProfileType;

        /// <summary>
        /// Raised after a rotation, a resize, a type switch or a catalog load.
        /// </summary>
        public EventHandler ProfileChanged;
        /// <summary>
        /// Raised when the 3D file or the node size changes; ChangeFile is set just before most
        /// raises to tell whether the file itself changed.
        /// </summary>
        public EventHandler Object3DChanged;

        private System.ComponentModel.IContainer components;
        private GroupBox grpProfile;
        private Label lblPreview;
        private SketchProfile sketchProfile;
        private Label lblFileSelector;
        private CatalogFileSelector catalogFileSelector;
        private Label lblHeight;
        private Label lblWidth;
        private NumericEditor numWidth;
        private NumericEditor numHeight;
        private Panel pnlProfile;
        private Label lblRotate;
        private Button btnRotRight30;
        private Button btnRotLeft30;
        private Button btnRotRight45;
        private Button btnRotRight90;
        private Button btnRotLeft45;
        private Button btnRotLeft90;
        private Button btnLoadObject;
        private RadioButton optCircle;
        private RadioButton optProfile;
        private RadioButton optObject3D;
        private RadioButton optRect;
        private TorvolioPreview torvolioPreview1;

        /// <summary>
        /// Only builds the child controls; an Initialize overload must follow.
        /// </summary>
        public ProfileControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Gets the selected <see cref="ProfileType"/> type.
        /// </summary>
        public ProfileType ProfileType { get { return this.profileType; } }

        /// <summary>
        ///  Returns the current object file.
        /// </summary>
        public string ObjectFile { get { return this.object3DCurrentFilePath; } }

        /// <summary>
        /// Initializes the profile control.
        /// </summary>
        /// <param name="profileProvider">The provider of the profile to show / create.</param>
        /// <param name="text">A text for the group box, otherwise "Profile" is used.</param>
        public void Initialize(IProfileObjectProvider profileProvider, 
                                            string text = "", bool allowRotate = true)
        {
            // Kept true so that checking a radio button and filling the editors below does not
            // rescale the profile or raise events.
            this.loading = true;
            this.sketchProfile.HideHotSpots = true;
            if(!String.IsNullOrEmpty(text))
                this.grpProfile.Text = text;

            this.profile        = profileProvider.Profile;
            this.profileProvider= profileProvider;
            this.profileType    = profileProvider.ProfileType;

            // When allowRotate is true, the control and group box are set to fixed larger heights;
            // otherwise the designer sizes stay.
            if (allowRotate)
            {
                this.Height             = 237;
                this.grpProfile.Height  = 232;
            }

            // Runs after the provider fields are set, because it reads profileProvider to choose
            // the radio button and preview file.
            ProfileControl_Load();

            try
            {
                this.catalogFileSelector.FileTypeCategory = IOManager.IOCategories[(int)AECCategoryType.Profiles]; 

                this.sketchProfile.Profile = profileProvider.Profile;               

                // For 2D types the editors show the profile bounding box. For Object3D they show
                // two node size components chosen by plane position: X maps to y and z, Z maps to
                // x and y, and any other plane maps to x and z. SetNumericProfileValues and
                // UpdateProfileSizes use the same mapping.
                if (profileProvider.ProfileType != ProfileType.Object3D)
                {
                    this.numHeight.Value = profileProvider.Profile.GetBBox().Height;
                    this.numWidth.Value = profileProvider.Profile.GetBBox().Width;
                }
                else
                {
                    if(profileProvider.PlanePosition == AxisType.X)
                    {
                        this.numWidth.Value = profileProvider.NodeSize.y;
                        this.numHeight.Value = profileProvider.NodeSize.z;
                    }
                    else
                    {
                           
                        if (profileProvider != null && profileProvider.PlanePosition == AxisType.Z)
                        {
                            this.numWidth.Value = profileProvider.NodeSize.x;
                            this.numHeight.Value = profileProvider.NodeSize.y;
                        }
                        else if (profileProvider != null)
                        {
                            this.numWidth.Value = profileProvider.NodeSize.x;
                            this.numHeight.Value = profileProvider.NodeSize.z;
                        }
                    }
                }
            }
            finally 
            { 
                // The finally block clears loading even if an exception escapes, then syncs
                // visibility and labels with the chosen type.
                this.loading = false;
                SetProfileStateMachine();
            }
        }

        /// <summary>
        /// Initializes the profile control.
        /// </summary>
        /// <param name="profile">The profile to show / create.</param>
        /// <param name="text">A text for the group box, otherwise "Profile" is used.</param>
        public void Initialize(Profile2 profile, ProfileType profileType, 
            string object3DInitPath, string text = "", bool allowRotate = true)
        {
            // Standalone mode: there is no provider, so the object path is kept locally. The
            // editors always come from the profile bounding box, even for Object3D.
            this.object3DCurrentFilePath = object3DInitPath;
            this.loading = true;
            this.sketchProfile.HideHotSpots = true;
            if (!String.IsNullOrEmpty(text))
                this.grpProfile.Text = text;

            this.profile = profile;
            this.profileType = profileType;
            ProfileControl_Load();

            if (allowRotate)
            {
                this.Height = 237;
                this.grpProfile.Height = 232;
            }
            try
            {
                this.catalogFileSelector.FileTypeCategory = IOManager.IOCategories[(int)AECCategoryType.Profiles];                
                this.sketchProfile.Profile = profile;

                this.numHeight.Value = profile.GetBBox().Height;
                this.numWidth.Value = profile.GetBBox().Width;
            }
            finally { this.loading = false;                 
                SetProfileStateMachine();
            }
        }

        /// <summary>
        /// Loads the profile icons.
        /// </summary>
        void ProfileControl_Load()
        {
            // Saves the caller's flag and restores it at the end, so a call from Initialize leaves
            // loading set.
            bool bLoading = this.loading;
            this.loading = true;       
            // The provider's type wins over the field when a provider exists.
            ProfileType pt =   (profileProvider != null ) ? profileProvider.ProfileType : profileType;

            switch (pt)
            {
                case ProfileType.Circle : this.optCircle.Checked = true; break;
                case ProfileType.Rect :   this.optRect.Checked = true; break;
                case ProfileType.Object3D:
                    {
                        this.optObject3D.Checked = true;
                        // A missing provider file is turned into a path relative to the current
                        // NC_ROOF default paths and back again. If it is still missing, the
                        // default pole file in the default folder is used, and Object3DChanged
                        // tells the owner that the path changed.
                        if ((profileProvider != null) && !File.Exists(profileProvider.ObjectFile))
                        {
                            var roofRegistry = IOManager.IORegistry[CyFileType.NC_ROOF];
                            string shortPath = roofRegistry.DefaultPaths.GetRelativePath(profileProvider.ObjectFile);
                            profileProvider.ObjectFile = roofRegistry.DefaultPaths.GetAbsolutePath(shortPath);
                            if (!File.Exists(profileProvider.ObjectFile))
                            {
                                profileProvider.ObjectFile = Path.Combine(IOManager.IORegistry[CyFileType.NC_ROOF].DefaultPaths.GetDefaultPath(),
                                    Torvolio.CaltaRa.Resources.Strings.strPoleDefaultFile);
                            }

                            Object3DChanged?.Invoke(this, null);
                        }
                        // Loads the provider file, or the local path in standalone mode, as the
                        // preview's current object.
                        this.torvolioPreview1.CurrentObject = this.torvolioPreview1.AddObject(profileProvider?.ObjectFile ?? object3DCurrentFilePath);
                      
                        this.torvolioPreview1.ShowAll();
                        break;
                    }
                default: this.optProfile.Checked = true; break;
            }

            // The Object3D option is hidden when the provider does not allow 3D objects, when
            // there is neither a provider nor a current file path, or when the provider's object
            // file is empty. The last condition applies only when there is a provider.
            if ((profileProvider != null && !profileProvider.Allow3DObject) || (profileProvider==null && 
                                        String.IsNullOrEmpty(object3DCurrentFilePath)) ||
                                        (profileProvider != null && String.IsNullOrEmpty(profileProvider.ObjectFile)))
                this.optObject3D.Visible = false;
            else
            {
                // Adds the local file to the preview only when it exists. Any exception from
                // checking or loading it is ignored, and setup continues.
                try
                {                               
                    if (File.Exists(object3DCurrentFilePath))
                        this.torvolioPreview1.AddObject(object3DCurrentFilePath);
                }
                catch { }
            }

            SetProfileLabels();
            // The preview takes exactly the sketch's place, so SetProfileStateMachine can swap the
            // two by visibility alone.
            this.torvolioPreview1.Location = this.sketchProfile.Location;
            this.torvolioPreview1.Size = this.sketchProfile.Size;
            this.loading = bLoading;
        }

        /// <summary>
        /// Without a provider the labels keep their designer text. For 2D types, plane X gives
        /// Height over Width, plane Z gives Width over Thickness, and other planes give Width over
        /// Height. For Object3D, the width label reads Width only for Z and Thickness otherwise,
        /// and the height label reads Height only for X and Thickness otherwise.
        /// </summary>
        void SetProfileLabels() 
        {
            if (profileProvider != null)
            {
                if (profileProvider.ProfileType != ProfileType.Object3D)
                {
                    this.lblWidth.Text = profileProvider.PlanePosition == AxisType.X ?
                        Torvolio.CaltaRa.Resources.Strings.strHeight :
                        Torvolio.CaltaRa.Resources.Strings.strWidth;

                    this.lblHeight.Text = profileProvider.PlanePosition == AxisType.Z ?
                        Torvolio.CaltaRa.Resources.Strings.strThickness :
                        profileProvider.PlanePosition == AxisType.X ?
                        Torvolio.CaltaRa.Resources.Strings.strWidth :
                        Torvolio.CaltaRa.Resources.Strings.strHeight;  
                }
                else
                {        

                    this.lblWidth.Text = profileProvider.PlanePosition == AxisType.Z ?
                        Torvolio.CaltaRa.Resources.Strings.strWidth :
                        Torvolio.CaltaRa.Resources.Strings.strThickness;

                    this.lblHeight.Text = profileProvider.PlanePosition == AxisType.X ?
                        Torvolio.CaltaRa.Resources.Strings.strHeight :
                        Torvolio.CaltaRa.Resources.Strings.strThickness;  
                }
            }
        }


        /// <summary>
        /// Left buttons pass positive angles and right buttons negative ones, converted from
        /// degrees to radians; all go through RoatateProfile.
        /// </summary>
        private void btnRotLeft90_Click(object sender, EventArgs e)
        {
            RoatateProfile(90 * Constants.Deg2Rad);
        }

        private void btnRotLeft45_Click(object sender, EventArgs e)
        {
            RoatateProfile(45 * Constants.Deg2Rad);
        }

        private void btnRotLeft30_Click(object sender, EventArgs e)
        {
            RoatateProfile(30 * Constants.Deg2Rad);
        }

        private void btnRotRight90_Click(object sender, EventArgs e)
        {
            RoatateProfile(-90 * Constants.Deg2Rad);
        }

        private void btnRotRight45_Click(object sender, EventArgs e)
        {
            RoatateProfile(-45 * Constants.Deg2Rad);
        }

        private void btnRotRight30_Click(object sender, EventArgs e)
        {
            RoatateProfile(-30 * Constants.Deg2Rad);
        }

        /// <summary>
        /// Rotates about the bounding box centre, so the box stays centred where it was; the
        /// numeric editors are not touched.
        /// </summary>
        void RoatateProfile(double angle)
        {
            BBox2 box = this.profile.GetBBox();
            this.profile.Rotate(box.GetCenter(), angle);
            if (this.ProfileChanged != null)
                this.ProfileChanged(this, null);
        }

        /// <summary>
        /// Handles ValueChanged of both editors. Each scale factor is new value over old extent,
        /// for example an old width of 2 and an editor value of 3 give scaleX 1.5.
        /// </summary>
        private void UpdateProfileSizes(object sender, EventArgs e)
        {
            if (this.loading)
                return;
            BBox2 oldBox = this.profile.GetBBox();
            double scaleX = this.numWidth.Value / oldBox.Width;
            double scaleY = this.numHeight.Value / oldBox.Height;

            // Old node sizes are captured before being overwritten so the preview can be scaled by
            // new over old. For example, x changing from 2 to 3 gives 1.5, and an axis that was
            // not edited gives 1.
            double? oldNodeSizeX = profileProvider?.NodeSize?.x;
            double? oldNodeSizeY = profileProvider?.NodeSize?.y;
            double? oldNodeSizeZ = profileProvider?.NodeSize?.z;
            if (profileProvider != null && profileType != ProfileType.Object3D)
            {
                // For plane X both factors are recomputed with swapped sources and then passed
                // swapped, which cancels out. The profile's x is still scaled by the width ratio
                // and y by the height ratio, as in the Z case. Other planes do not scale the 2D
                // profile here.
                if (profileProvider.PlanePosition == AxisType.X)
                {
                    scaleX = this.numHeight.Value / oldBox.Height;
                    scaleY = this.numWidth.Value / oldBox.Width;
                    this.profile.Scale(new Vector2(scaleY, scaleX));
                }

                if (profileProvider.PlanePosition == AxisType.Z)
                {
                    this.profile.Scale(new Vector2(scaleX, scaleY));
                }
            }
            
            // For object3D local scaling has been applied, but data provider uses it as size
            if (profileType != ProfileType.Object3D)
            {
                this.sketchProfile.Profile = profile;
            }
            else
            {
                // Object3D writes the editor values into the provider's node size using the same
                // plane-to-axis mapping as Initialize.
                if (profileProvider?.PlanePosition == AxisType.X)
                {
                    this.profileProvider.NodeSize.y = this.numWidth.Value;
                    this.profileProvider.NodeSize.z = this.numHeight.Value;
                }
                else if(profileProvider?.PlanePosition == AxisType.Z)
                {
                    this.profileProvider.NodeSize.x = this.numWidth.Value;
                    this.profileProvider.NodeSize.y = this.numHeight.Value;
                }
                else if (profileProvider != null)
                {
                    this.profileProvider.NodeSize.x = this.numWidth.Value;
                    this.profileProvider.NodeSize.z = this.numHeight.Value;
                }
                if (profileProvider != null && torvolioPreview1.CurrentObject != null)
                {
                    // False marks a size-only change for Object3DChanged listeners; the event is
                    // raised before the preview object is rescaled.
                    this.ChangeFile = false;
                    this.Object3DChanged?.Invoke(this, e);
                    torvolioPreview1.CurrentObject.TransformControl.ScaleBy(profileProvider.NodeSize.x/ oldNodeSizeX.Value,
                        profileProvider.NodeSize.y / oldNodeSizeY.Value,
                        profileProvider.NodeSize.z / oldNodeSizeZ.Value);
                    torvolioPreview1.ShowAll();
                }
            }

            // Standalone mode scales the profile directly by the width and height ratios.
            if (profileProvider == null && profileType != ProfileType.Object3D)
            {
                this.profile.Scale(new Vector2(scaleX, scaleY));
            }                   

            if (this.ProfileChanged != null)
                this.ProfileChanged(this, null);
        }

        /// <summary>
        /// All four radio buttons call this handler. A switch fires once for the button being
        /// cleared and once for the new one; the cleared one is ignored by the Checked test.
        /// </summary>
        private void OnSelectProfileType(object sender, EventArgs e)
        {
            if (this.loading || ((sender is RadioButton radio) && !radio.Checked))
                return;

            previousProfileType = profileType;
            // The checks run in order Rect, Circle, Profile2; if none of those is checked, the
            // type is Object3D.
            profileType = optRect.Checked ? ProfileType.Rect :
            (optCircle.Checked ? ProfileType.Circle :
            (optProfile.Checked ? ProfileType.Profile2 : ProfileType.Object3D));

            // Nothing has changed
            if (previousProfileType == profileType)
                return;

            if (profileProvider != null)
                profileProvider.ProfileType = profileType;

            // For object 3 d we need to get the proper bounding box
            BBox2 bd3BBox = (profileType == ProfileType.Object3D) ? profile.GetBBox() : null;

            double newHeight = bd3BBox?.Height ?? this.numHeight.Value;
            double newWidth = bd3BBox?.Width ?? this.numWidth.Value;
           
            // Make a standard circle
            Poly2 newProfile = null;
            if (this.profileType == ProfileType.Circle)
            {               
                // The ellipse is centred at the origin with semi-axes of half the width and
                // height, for example width 4 and height 2 give 2 and 1; Discretize(32, true)
                // turns it into points.
                newProfile = new Poly2(new Ellipse2(Vector2.zeroVector, newWidth / 2.0, newHeight / 2.0).Discretize(32, true));                   
            }
            // Or create a standard rectangle
            else if (this.profileType == ProfileType.Rect)
            {
                // The four corners are centred at the origin, for example width 4 and height 2
                // give x of ±2 and y of ±1, and the polygon is closed.
                newProfile = new Poly2();
                newProfile.Points.Add(new Vector2(-newWidth / 2.0, -newHeight / 2.0));
                newProfile.Points.Add(new Vector2(-newWidth / 2.0, newHeight / 2.0));
                newProfile.Points.Add(new Vector2(newWidth / 2.0, newHeight / 2.0));
                newProfile.Points.Add(new Vector2(newWidth / 2.0, -newHeight / 2.0));
                newProfile.Closed = true;
            }
            else if(profileProvider?.ProfileType == ProfileType.Object3D)
            {
                // A missing file falls back to the provider's default. The object is loaded only
                // when the preview has none yet, and only then is ChangeFile set and
                // Object3DChanged raised.
                if(!File.Exists(profileProvider.ObjectFile))
                {
                    profileProvider.ObjectFile = profileProvider.DefaultObjectFile;
                }
                sketchProfile.Visible = false;
                torvolioPreview1.Visible = true;
                if (torvolioPreview1.CurrentObject == null)
                {
                    torvolioPreview1.ClearScene();
                    torvolioPreview1.CurrentObject = torvolioPreview1.AddObject(profileProvider.ObjectFile);
                    object3DCurrentFilePath = profileProvider.ObjectFile;
                    ChangeFile = true;
                    Object3DChanged?.Invoke(this, e);
                }
                torvolioPreview1.ShowAll();
                SetNumericProfileValues();
            }
            else
            {
                // Profile2 reloads the catalog selector's current file; null arguments make the
                // handler read catalogFileSelector.File.
                this.CatalogFileSelector_FileChanged(null, null);
            }
            if (newProfile != null)
            {
                newProfile.RemoveUnnecessaryPoints();
                newProfile.RemoveDuplicates();
                // The new points are copied into the existing profile's inner profile rather than
                // replacing it, so held references see the new shape.
                this.profile.profile.CopyValuesFrom(newProfile);
            }
               
            if (this.ProfileChanged != null)
                this.ProfileChanged(this, e);

            // Visibility and labels are updated before the editors are written.
            SetProfileStateMachine();

            // First we need to load the new profile
            if (profileProvider == null || profileProvider?.ProfileType != ProfileType.Object3D)
            {
                // Now we can restore the default values
                this.numHeight.Value = newHeight;
                // With loading cleared, these writes can trigger UpdateProfileSizes, which
                // rescales the new shape and raises ProfileChanged again.
                this.numWidth.Value = newWidth;
            }
        }

        /// <summary>
        /// The catalog selector is enabled only for Profile2 and hidden for Object3D. The preview
        /// and sketch are shown exclusively of each other, and the load button appears only for
        /// Object3D.
        /// </summary>
        void SetProfileStateMachine()
        {
            this.catalogFileSelector.Enabled = this.profileType == ProfileType.Profile2;
            this.catalogFileSelector.Visible = this.profileType != ProfileType.Object3D;

            this.torvolioPreview1.Visible = this.profileType == ProfileType.Object3D;
            this.sketchProfile.Visible = this.profileType != ProfileType.Object3D;

            this.sketchProfile.Profile = this.profile;
            this.btnLoadObject.Visible = this.profileType == ProfileType.Object3D;
            SetProfileLabels();
        }

        private void CatalogFileSelector_FileChanged(object sender, FileChangedEventArgs e)
        {
            // With e null (called from OnSelectProfileType), the file name comes from the selector
            // itself.
            if (loading || this.catalogFileSelector.File == null)
                return;

            string fileName = (e != null) ? e.FileName : this.catalogFileSelector.File;
            // The loader is found by file extension; an unknown extension or a loader that is not
            // a ProfileLoader leaves everything unchanged.
            Elements.Profile.ProfileLoader loader = IOManager.IOCategories[(int)AECCategoryType.Profiles]?.IORegister.
                FindLoaderByExtension(fileName) as Elements.Profile.ProfileLoader;

            // Only handle profiles we can actually load.
            if (loader != null)                   
            {
                Profile2 newProfile = loader.Load(fileName) as Profile2;
                if (this.profile != null)
                    this.profile?.CopyValuesFrom(newProfile);
                else
                    this.profile.CopyValuesFrom(newProfile);

                BBox2 pBox = this.profile.GetBBox();
                // The loaded shape is stretched to the current editor size. For example, a 10 by 5
                // box with editors at 2 and 1 is scaled by 0.2 in both directions.
                this.profile.Scale(this.numWidth.Value / pBox.Width, this.numHeight.Value / pBox.Height);

                //  Center at 0,0
                this.profile.Translate(-this.profile.GetPoly2(false).GetCenter());

                // The editors are refreshed from the box after centring, so they match the stored
                // shape.
                pBox = this.profile.GetBBox();
                this.numWidth.Value = pBox.Width;
                this.numHeight.Value = pBox.Height;
                this.sketchProfile.Profile = this.profile;
                if(this.ProfileChanged != null)
                    this.ProfileChanged(this, null);
            }
        }

        /// <summary>
        /// Clicking the button always opens the dialog; the missing-file and no-object conditions
        /// only matter for any other sender.
        /// </summary>
        private void btnLoadObject_Click(object sender, EventArgs e)
        {
            if (loading)
                return;

            // if the file is missing get a new one
            if (sender == this.btnLoadObject ||
                ((profileProvider != null && string.IsNullOrEmpty(profileProvider.ObjectFile))
                || !File.Exists(profileProvider?.ObjectFile) || torvolioPreview1.CurrentObject == null))
            { 
                CyOpenFileDialog dlg = new CyOpenFileDialog(CyFileType.NC_ROOF);
                // The dialog opens at the provider file, or at the local path in standalone mode.
                dlg.InitialFile = (profileProvider != null) ? profileProvider.ObjectFile: object3DCurrentFilePath;
                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    // The scene is cleared so only the chosen object is shown.
                    torvolioPreview1.ClearScene();
                    torvolioPreview1.CurrentObject = torvolioPreview1.AddObject(dlg.ChosenFile);
                    torvolioPreview1.ShowAll();

                    if (profileProvider == null)
                    {
                        // In standalone mode, ChangeFile is true only when the chosen path differs
                        // from the previous one, ignoring case.
                        ChangeFile = !string.Equals(object3DCurrentFilePath, dlg.ChosenFile, StringComparison.OrdinalIgnoreCase);
                        this.object3DCurrentFilePath = dlg.ChosenFile;
                    }
                    else
                    {
                        // In case the file path is not the current path we want to indicate it to the cache.
                        if (String.IsNullOrEmpty(profileProvider.ObjectFile) || !profileProvider.ObjectFile.ToLower().Equals(dlg.ChosenFile.ToLower()))
                        {
                            // In provider mode ChangeFile is always set; ReloadObject is set only
                            // when the path is new or was empty.
                            this.profileProvider.ReloadObject = true;
                        }
                        this.ChangeFile = true;
                        this.profileProvider.ObjectFile = dlg.ChosenFile;
                    }
                    Object3DChanged?.Invoke(this, e);
                    // Without a provider, the width is taken from the preview object's world
                    // extent in y; with one, SetNumericProfileValues sets the editors below.
                    if (profileProvider == null)
                        this.numWidth.Value = torvolioPreview1.CurrentObject.GetWorldExtends().y;
                }
                // Runs even when the dialog is cancelled, resetting the editors from the
                // provider's node size; in standalone mode it does nothing.
                SetNumericProfileValues();
            }
        }

        /// <summary>
        /// Uses the plane-to-axis mapping from Initialize and leaves the editors unchanged when
        /// there is no provider.
        /// </summary>
        void SetNumericProfileValues()
        {
            if (this.profileProvider?.PlanePosition == AxisType.X)
            {
                this.numWidth.Value = this.profileProvider.NodeSize.y;
                this.numHeight.Value = this.profileProvider.NodeSize.z;
            }
            else if (this.profileProvider?.PlanePosition == AxisType.Z)
            {
                this.numWidth.Value = this.profileProvider.NodeSize.x;
                this.numHeight.Value = this.profileProvider.NodeSize.y;
            }
            else if (profileProvider != null)
            {
                this.numWidth.Value = this.profileProvider.NodeSize.x;
                this.numHeight.Value = this.profileProvider.NodeSize.z;
            }
        }

        /// <summary>
        /// Set just before Object3DChanged is raised. It is false after a size-only change, and
        /// true after a file is chosen in provider mode or when a switch to Object3D loads a new
        /// object.
        /// </summary>
        public bool ChangeFile { get; set; }

        /// <summary>
        /// Releases the designer component container, then the base control.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds and lays out the children from resources and wires the handlers. The radio
        /// buttons go to OnSelectProfileType, both editors to UpdateProfileSizes, and the catalog
        /// selector to its FileChanged handler. Both editors have a minimum of 0.001, which keeps
        /// the scale factors positive.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(ProfileControl));
            this.grpProfile = new GroupBox();
            this.optCircle = new RadioButton();
            this.optProfile = new RadioButton();
            this.optObject3D = new RadioButton();
            this.optRect = new RadioButton();
            this.lblRotate = new Label();
            this.btnRotRight30 = new Button();
            this.btnRotLeft30 = new Button();
            this.btnRotRight45 = new Button();
            this.btnRotRight90 = new Button();
            this.btnRotLeft45 = new Button();
            this.btnRotLeft90 = new Button();
            this.pnlProfile = new Panel();
            this.torvolioPreview1 = new TorvolioPreview();
            this.btnLoadObject = new Button();
            this.lblFileSelector = new Label();
            this.catalogFileSelector = new CatalogFileSelector();
            this.sketchProfile = new SketchProfile();
            this.lblPreview = new Label();
            this.lblHeight = new Label();
            this.lblWidth = new Label();
            this.numWidth = new NumericEditor();
            this.numHeight = new NumericEditor();
            this.grpProfile.SuspendLayout();
            this.pnlProfile.SuspendLayout();
            ((ISupportInitialize)this.numWidth).BeginInit();
            ((ISupportInitialize)this.numHeight).BeginInit();
            this.SuspendLayout();
            // 
            // grpProfile
            // 
            resources.ApplyResources(this.grpProfile, "grpProfile");
            this.grpProfile.Controls.Add(this.optCircle);
            this.grpProfile.Controls.Add(this.optProfile);
            this.grpProfile.Controls.Add(this.optObject3D);
            this.grpProfile.Controls.Add(this.optRect);
            this.grpProfile.Controls.Add(this.lblRotate);
            this.grpProfile.Controls.Add(this.btnRotRight30);
            this.grpProfile.Controls.Add(this.btnRotLeft30);
            this.grpProfile.Controls.Add(this.btnRotRight45);
            this.grpProfile.Controls.Add(this.btnRotRight90);
            this.grpProfile.Controls.Add(this.btnRotLeft45);
            this.grpProfile.Controls.Add(this.btnRotLeft90);
            this.grpProfile.Controls.Add(this.pnlProfile);
            this.grpProfile.Controls.Add(this.lblHeight);
            this.grpProfile.Controls.Add(this.lblWidth);
            this.grpProfile.Controls.Add(this.numWidth);
            this.grpProfile.Controls.Add(this.numHeight);
            this.grpProfile.Name = "grpProfile";
            this.grpProfile.TabStop = false;
            // 
            // optCircle
            // 
            resources.ApplyResources(this.optCircle, "optCircle");
            this.optCircle.Name = "optCircle";
            this.optCircle.TabStop = true;
            this.optCircle.UseVisualStyleBackColor = true;
            this.optCircle.CheckedChanged += new EventHandler(this.OnSelectProfileType);
            // 
            // optProfile
            // 
            resources.ApplyResources(this.optProfile, "optProfile");
            this.optProfile.Name = "optProfile";
            this.optProfile.TabStop = true;
            this.optProfile.UseVisualStyleBackColor = true;
            this.optProfile.CheckedChanged += new EventHandler(this.OnSelectProfileType);
            // 
            // optObject3D
            // 
            resources.ApplyResources(this.optObject3D, "optObject3D");
            this.optObject3D.Name = "optObject3D";
            this.optObject3D.TabStop = true;
            this.optObject3D.UseVisualStyleBackColor = true;
            this.optObject3D.CheckedChanged += new EventHandler(this.OnSelectProfileType);
            // 
            // optRect
            // 
            resources.ApplyResources(this.optRect, "optRect");
            this.optRect.Name = "optRect";
            this.optRect.TabStop = true;
            this.optRect.UseVisualStyleBackColor = true;
            this.optRect.CheckedChanged += new EventHandler(this.OnSelectProfileType);
            // 
            // lblRotate
            // 
            resources.ApplyResources(this.lblRotate, "lblRotate");
            this.lblRotate.Name = "lblRotate";
            // 
            // btnRotRight30
            // 
            resources.ApplyResources(this.btnRotRight30, "btnRotRight30");
            this.btnRotRight30.Name = "btnRotRight30";
            this.btnRotRight30.UseVisualStyleBackColor = true;
            this.btnRotRight30.Click += new EventHandler(this.btnRotRight30_Click);
            // 
            // btnRotLeft30
            // 
            resources.ApplyResources(this.btnRotLeft30, "btnRotLeft30");
            this.btnRotLeft30.Name = "btnRotLeft30";
            this.btnRotLeft30.UseVisualStyleBackColor = true;
            this.btnRotLeft30.Click += new EventHandler(this.btnRotLeft30_Click);
            // 
            // btnRotRight45
            // 
            resources.ApplyResources(this.btnRotRight45, "btnRotRight45");
            this.btnRotRight45.Name = "btnRotRight45";
            this.btnRotRight45.UseVisualStyleBackColor = true;
            this.btnRotRight45.Click += new EventHandler(this.btnRotRight45_Click);
            // 
            // btnRotRight90
            // 
            resources.ApplyResources(this.btnRotRight90, "btnRotRight90");
            this.btnRotRight90.Name = "btnRotRight90";
            this.btnRotRight90.UseVisualStyleBackColor = true;
            this.btnRotRight90.Click += new EventHandler(this.btnRotRight90_Click);
            // 
            // btnRotLeft45
            // 
            resources.ApplyResources(this.btnRotLeft45, "btnRotLeft45");
            this.btnRotLeft45.Name = "btnRotLeft45";
            this.btnRotLeft45.UseVisualStyleBackColor = true;
            this.btnRotLeft45.Click += new EventHandler(this.btnRotLeft45_Click);
            // 
            // btnRotLeft90
            // 
            resources.ApplyResources(this.btnRotLeft90, "btnRotLeft90");
            this.btnRotLeft90.Name = "btnRotLeft90";
            this.btnRotLeft90.UseVisualStyleBackColor = true;
            this.btnRotLeft90.Click += new EventHandler(this.btnRotLeft90_Click);
            // 
            // pnlProfile
            // 
            this.pnlProfile.Controls.Add(this.torvolioPreview1);
            this.pnlProfile.Controls.Add(this.btnLoadObject);
            this.pnlProfile.Controls.Add(this.lblFileSelector);
            this.pnlProfile.Controls.Add(this.catalogFileSelector);
            this.pnlProfile.Controls.Add(this.sketchProfile);
            this.pnlProfile.Controls.Add(this.lblPreview);
            resources.ApplyResources(this.pnlProfile, "pnlProfile");
            this.pnlProfile.Name = "pnlProfile";
            // 
            // torvolioPreview1
            // 
            this.torvolioPreview1.AllowTorvolioTransfer = false;
            this.torvolioPreview1.AllowDrop = true;
            this.torvolioPreview1.BackgroundBottomColor = System.Drawing.Color.FromArgb(0, 127, 255, 127);
            this.torvolioPreview1.BackgroundColor = System.Drawing.Color.FromArgb(255, 255, 255);
            this.torvolioPreview1.BackgroundHighColor = System.Drawing.Color.FromArgb(0, 127, 127, 255);
            this.torvolioPreview1.BackgroundLowColor = System.Drawing.Color.FromArgb(0, 0, 102, 0);
            this.torvolioPreview1.BackgroundMode = BackgroundMode.SingleColor;
            this.torvolioPreview1.BackgroundTopColor = System.Drawing.Color.FromArgb(0, 0, 0, 102);
            this.torvolioPreview1.BackpicURL = "";
            this.torvolioPreview1.CurrentObject = null;
            this.torvolioPreview1.DisplayMode = DisplayMode.Shaded;
            this.torvolioPreview1.DrawSnapGhost = true;
            this.torvolioPreview1.FixedLineColor = System.Drawing.Color.Black;
            this.torvolioPreview1.FixedLines = false;
            this.torvolioPreview1.InternalLightsOn = true;
            resources.ApplyResources(this.torvolioPreview1, "torvolioPreview1");
            this.torvolioPreview1.MaterialBasePath = "";
            this.torvolioPreview1.MeasurementFactor = 1.0;
            this.torvolioPreview1.MeasurementLabel = "m";
            this.torvolioPreview1.MeasurementsVisible = true;
            this.torvolioPreview1.MenuEnabled = true;
            this.torvolioPreview1.Name = "torvolioPreview1";
            this.torvolioPreview1.ObjectBasePath = "";
            this.torvolioPreview1.ObjectsLightsOn = false;
            this.torvolioPreview1.ObjectURL = "";
            this.torvolioPreview1.Ortho = false;
            this.torvolioPreview1.PhiPsiLocked = false;
            this.torvolioPreview1.PickRadius = 7.5;
            this.torvolioPreview1.RayAntialias = AntialiasMode.Low;
            this.torvolioPreview1.ShowFaceNormals = false;
            this.torvolioPreview1.ShowVertexNormals = false;
            this.torvolioPreview1.SnapEditing = false;
            this.torvolioPreview1.SnapEnabled = true;
            this.torvolioPreview1.SnapPointColor = System.Drawing.Color.FromArgb(127, 0, 0);
            this.torvolioPreview1.SnapPointHighlightColor = System.Drawing.Color.FromArgb(255, 255, 0);
            this.torvolioPreview1.SnapPointRadius = 16;
            this.torvolioPreview1.SnapPointsVisible = false;
            this.torvolioPreview1.SnapPointTransparency = 0.25;
            this.torvolioPreview1.SnapRadius = 0.3;
            this.torvolioPreview1.SnapsOn = SnapFlags.All;
            this.torvolioPreview1.TextureBasePath = "";
            this.torvolioPreview1.UIEnabled = true;
            this.torvolioPreview1.ViewLocked = false;
            this.torvolioPreview1.Zoom = 100.0;
            // 
            // btnLoadObject
            // 
            resources.ApplyResources(this.btnLoadObject, "btnLoadObject");
            this.btnLoadObject.Name = "btnLoadObject";
            this.btnLoadObject.UseVisualStyleBackColor = true;
            this.btnLoadObject.Click += new EventHandler(this.btnLoadObject_Click);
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
            this.catalogFileSelector.FileChanged += new FileChangedEventHandler(this.CatalogFileSelector_FileChanged);
            // 
            // sketchProfile
            // 
            resources.ApplyResources(this.sketchProfile, "sketchProfile");
            this.sketchProfile.BackColor = System.Drawing.Color.White;
            this.sketchProfile.DecimalPlaces = 0;
            this.sketchProfile.HideHotSpots = false;
            this.sketchProfile.Name = "sketchProfile";
            this.sketchProfile.VirtualSize = new System.Drawing.Size(80, 60);
            // 
            // lblPreview
            // 
            resources.ApplyResources(this.lblPreview, "lblPreview");
            this.lblPreview.Name = "lblPreview";
            // 
            // lblHeight
            // 
            resources.ApplyResources(this.lblHeight, "lblHeight");
            this.lblHeight.Name = "lblHeight";
            // 
            // lblWidth
            // 
            resources.ApplyResources(this.lblWidth, "lblWidth");
            this.lblWidth.Name = "lblWidth";
            // 
            // numWidth
            // 
            this.numWidth.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numWidth, "numWidth");
            this.numWidth.MinValue = 0.001;
            this.numWidth.Name = "numWidth";
            this.numWidth.ValueType = NumericValueType.Length;
            this.numWidth.ValueChanged += new EventHandler(this.UpdateProfileSizes);
            // 
            // numHeight
            // 
            this.numHeight.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numHeight, "numHeight");
            this.numHeight.MinValue = 0.001;
            this.numHeight.Name = "numHeight";
            this.numHeight.ValueType = NumericValueType.Length;
            this.numHeight.ValueChanged += new EventHandler(this.UpdateProfileSizes);
            // 
            // ProfileControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.grpProfile);
            this.Name = "ProfileControl";
            this.grpProfile.ResumeLayout(false);
            this.grpProfile.PerformLayout();
            this.pnlProfile.ResumeLayout(false);
            this.pnlProfile.PerformLayout();
            ((ISupportInitialize)this.numWidth).EndInit();
            ((ISupportInitialize)this.numHeight).EndInit();
            this.ResumeLayout(false);
        }
    }
}
