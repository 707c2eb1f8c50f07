/*
 * Holds the state of one ACP import for the dialog framework: the file name, the parsed project
 * tree, mesh object items, texture references, imported object records, warnings and the extended
 * door settings. Initialize must run first; it resets the flags and most lists, builds a fresh
 * ProjectRoot from the file and reloads the extended defaults. The replace-texture and
 * replace-object dialogs are then shown on this same instance and throw ProgressAbortException
 * when cancelled. DoPostProcessing loads textures and meshes, inserts a clone per mesh link into
 * the document, evaluates tag parts against element properties and places the north arrow. The
 * postProcessed, missingTextures and missingObjects flags set along the way choose the text of
 * DialogTitle.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Windows.Forms;

using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Collections;
using Torvolio.PlugIns.AcpLoader;
using AcpImport.Elements;
using ResourceHelper = Torvolio.PlugIns.AcpLoader.ResourceHelper;

namespace DoorDialogs
{
    /// <summary>
    /// Import data
    /// </summary>
    internal class ImportContext : CyDialogData, ICloneable
    {
        #region Fields
        /// <summary>
        /// File name
        /// </summary>
        private string fileName;
        /// <summary>
        /// Project
        /// </summary>
        private ProjectRoot projectInfo;

        /// <summary>
        /// Post processing done?
        /// </summary>
        private bool postProcessed;

        /// <summary>
        /// Objects with post processing
        /// </summary>
        private int postProcessObjectsCount;

        /// <summary>
        /// Missing texture
        /// </summary>
        private bool missingTextures;

        /// <summary>
        /// Missing object
        /// </summary>
        private bool missingObjects;

        /// <summary>
        /// Disposed
        /// </summary>
        private bool disposed;
        
        /// <summary>
        /// List of objects
        /// </summary>
        private readonly List<ObjectItem> meshObjects = new List<ObjectItem>();

        /// <summary>
        /// List of textures
        /// </summary>
        private readonly List<TextureReference> textures = new List<TextureReference>();

        /// <summary>
        /// List of objects
        /// </summary>
        private readonly List<IObjectData> objects = new List<IObjectData>();

        /// <summary>
        /// List of warnings
        /// </summary>
        private readonly StringCollection warnings = new StringCollection();

        /// <summary>
        /// Additional properties
        /// </summary>
        private readonly AcpExtendedData extendedData = new AcpExtendedData();
        #endregion

        #region Construction
        /// <summary>
        /// Initializes a new instance of the <see cref="ImportContext"/> class.
        /// </summary>
        public ImportContext(string fileName)
        {
            // Only the file name is stored here; projectInfo stays null until Initialize runs, so
            // the lookups that check it (FindStoryById, GetCurrentFoil) return null before then.
            this.fileName = fileName;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ImportContext"/> class.
        /// </summary>
        /// <param name="source">
        /// Source object
        /// </param>
        public ImportContext(ImportContext source)
            : base(source)
        {
            // The base constructor has already been given source when this check runs, so this
            // guard protects the CopyDataTo call below.
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }
            // Deep copy: the new instance gets its own ProjectRoot built from the source's, a
            // clone of each mesh object, texture and object record, its own copy of the warnings
            // and copied extended data values.
            source.CopyDataTo(this);
        }
        #endregion

        #region IDisposable Members
        /// <summary>
        /// Managed cleanup happens only on the first call and only when disposing is true; disposed
        /// is set either way, so a later Dispose(true) after a finalizer-path call skips the
        /// cleanup. The base implementation runs in finally, so it is reached even if one of the
        /// disposals throws.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (!this.disposed)
                {
                    if (disposing)
                    {
                        // Free managed resources here.
                        if (this.projectInfo != null)
                        {
                            // Nulling the field after disposal keeps Initialize and CopyDataTo
                            // from disposing the same ProjectRoot a second time.
                            this.projectInfo.Dispose();
                            this.projectInfo = null;
                        }
                        // Of the three lists, only the mesh object items get a disposal call here.
                        foreach (ObjectItem meshObject in this.meshObjects)
                        {
                            meshObject.DisposeObject();
                        }                   
                    }
                }
                this.disposed = true;
            }
            finally
            {
                // Call base class implementation.
                base.Dispose(disposing);
            }
        }
        #endregion

        #region Properties
        /// <summary>
        /// File name
        /// </summary>
        public string FileName
        {
            get { return this.fileName; }
        }

        /// <summary>
        /// Project
        /// </summary>
        public ProjectRoot ProjectInfo
        {
            get { return this.projectInfo; }
        }

        /// <summary>
        /// Objects
        /// </summary>
        public List<ObjectItem> MeshObjects
        {
            // The live list is returned, so callers can add or remove items directly; Dispose,
            // CopyDataTo and the post-processing steps act on whatever it holds at that moment.
            get { return this.meshObjects; }
        }

        /// <summary>
        /// Textures
        /// </summary>
        public List<TextureReference> Textures
        {
            get { return this.textures; }
        }

        /// <summary>
        /// Objects
        /// </summary>
        public List<IObjectData> Objects
        {
            get { return this.objects; }
        }

        /// <summary>
        /// List of warnings
        /// </summary>
        public StringCollection Warnings
        {
            get { return this.warnings; }
        }

        /// <summary>
        /// Gets or sets the post process objects count.
        /// </summary>
        /// <value>The post process objects count.</value>
        public int PostProcessObjectsCount
        {
            // Not computed in this class; DoPostProcessing uses it only as the progress maximum
            // for the tag evaluation phase.
            get { return this.postProcessObjectsCount; }
            set { this.postProcessObjectsCount = value; }
        }

        /// <summary>
        /// Gets the extended data.
        /// </summary>
        /// <value>The extended data.</value>
        public AcpExtendedData ExtendedData
        {
            get { return this.extendedData; }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Initializes the import data.
        /// </summary>
        public void Initialize(ProjectImporter acpFile)
        {
            // All three flags are cleared so DialogTitle falls back to the plain import title
            // until a dialog or post-processing sets one again.
            this.postProcessed = false;
            this.missingTextures = false;
            this.missingObjects = false;
            this.textures.Clear();
            this.objects.Clear();
            this.warnings.Clear();
            // The project name is the file name without folder or extension, e.g.
            // "plans/house.acp" gives "house"; it names the new ProjectRoot and is passed to
            // ReadFromFile.
            string prjName = Path.GetFileNameWithoutExtension(this.fileName);
            // A ProjectRoot from an earlier Initialize call is disposed before being replaced.
            if (this.projectInfo != null)
            {
                this.projectInfo.Dispose();
            }
            this.projectInfo = new ProjectRoot(prjName);
            this.projectInfo.ReadFromFile(acpFile, this.fileName, prjName);
            // The extended data is reloaded from its stored defaults on every Initialize, so
            // values from a previous import are not kept.
            this.extendedData.ReadDefaults(new CyDialogDefaultsEventArgs(this.extendedData, false));
            // make sure the texture have been loaded
            if (this.extendedData.DoorInside.FrameMaterial.VisuMaterial == null)
            {
                // Frame materials are loaded only when they have no visual material yet, so ones
                // the defaults already loaded are kept; inside and outside door frames are checked
                // separately.
                this.extendedData.DoorInside.FrameMaterial.LoadVisuMaterial();
            }
            if (this.extendedData.DoorOutside.FrameMaterial.VisuMaterial == null)
            {
                this.extendedData.DoorOutside.FrameMaterial.LoadVisuMaterial();
            }
        }

        /// <summary>
        /// Convenience function to add a warning message.
        /// </summary>
        /// <param name="msg">The text of the warning</param>
        public void AddWarning(string msg)
        {
            this.AddWarning(msg, false);
        }

        /// <summary>
        /// Convenience function to add a warning message.
        /// </summary>
        /// <param name="msg">The text of the warning</param>
        /// <param name="addOnlyOnce">if set to <c>true</c> the warning messages are visited to avoid duplicated entries.</param>
        public void AddWarning(string msg, bool addOnlyOnce)
        {
            // The duplicate check is a linear scan using string ==, which is ordinal and
            // case-sensitive: "Missing file" and "missing file" are both kept.
            if (addOnlyOnce)
            {
                foreach (string wrn in this.warnings)
                {
                    if (wrn == msg)
                    {
                        return;
                    }
                }
            }
            this.warnings.Add(msg);
        }

        /// <summary>
        /// Shows the replace textures dialog.
        /// </summary>
        public void ShowReplaceTexturesDialog()
        {
            // The flag stays true while the dialog is open so DialogTitle, read from this same
            // data object, returns the missing-textures title.
            this.missingTextures = this.HasMissingTextures();
            if (this.missingTextures)
            {
                try
                {
                    if (new ReplaceTexturesDialog().ShowDialog(Torvolio.CyCore.Application.MDIWindow, this) != DialogResult.OK)
                    {
                        // Any result other than OK aborts the whole import through
                        // ProgressAbortException; the finally below still clears the flag.
                        throw new ProgressAbortException();
                    }
                }
                finally
                {
                    // Cleared even on abort so later dialogs for this data do not keep the
                    // missing-textures title.
                    this.missingTextures = false;
                }
            }
        }

        /// <summary>
        /// Determines whether [is missing texture].
        /// </summary>
        /// <returns>
        /// 	<c>true</c> if [is missing texture]; otherwise, <c>false</c>.
        /// </returns>
        internal bool HasMissingTextures()
        {
            // The loop does not stop at the first missing texture because CheckExistence must run
            // on every texture to refresh each IsMissing value that the replace dialog then reads.
            bool result = false;
            foreach (TextureReference texture in this.textures)
            {
                texture.CheckExistence();
                if (texture.IsMissing)
                {
                    result = true;
                }
            }
            return result;
        }

        /// <summary>
        /// Gets the texture by ID.
        /// </summary>
        internal TextureReference FindTextureById(int id)
        {
            // First match wins: with two textures sharing an ID the later one is never returned;
            // null when no texture has the ID.
            foreach (TextureReference texture in this.textures)
            {
                if (texture.ID == id)
                {
                    return texture;
                }
            }
            return null;
        }

        /// <summary>
        /// Gets the story by ID.
        /// </summary>
        internal BStory FindStoryById(int id)
        {
            // Before Initialize there is no project tree to search.
            if (this.projectInfo == null)
            {
                return null;
            }
            // Only two levels are searched: the project's groups and their direct children; a
            // StoryEntry nested deeper is not found.
            foreach (AcpImport.Elements.ProjectNode group in this.projectInfo.Children)
            {
                foreach (AcpImport.Elements.ProjectNode child in group.Children)
                {
                    StoryEntry story = child as StoryEntry;
                    if (story != null && story.StoryID == id)
                    {
                        return story.StoryRef;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Gets the foil of a story by ID.
        /// </summary>
        internal BFoil GetFoilByStoryId(int id)
        {
            BStory story = this.FindStoryById(id);
            if (story == null)
            {
                return null;
            }
            return story.CurrentFoil;
        }

        /// <summary>
        /// Gets the first story-foil
        /// </summary>
        internal BFoil GetCurrentFoil()
        {
            if (this.projectInfo == null)
            {
                return null;
            }
            // Only the first child of the first group is considered; if it is not a StoryEntry or
            // its ID is negative, the result is null without searching further.
            if (this.projectInfo.Children.Count > 0 && this.projectInfo.Children[0].Children.Count > 0)
            {
                StoryEntry story = this.projectInfo.Children[0].Children[0] as StoryEntry;
                if (story != null && story.StoryID >= 0)
                {
                    // The foil is then found again by ID through FindStoryById, which returns the
                    // first entry with that ID.
                    return this.GetFoilByStoryId(story.StoryID);
                }
            }
            return null;
        }

        /// <summary>
        /// Shows the replace objects dialog.
        /// </summary>
        public void ShowReplaceObjectsDialog()
        {
            // Same pattern as the texture check: the flag selects the missing-objects title while
            // the dialog is open and is cleared afterwards even on abort.
            this.missingObjects = this.HasMissingObjects();
            if (this.missingObjects)
            {
                try
                {
                    if (new ReplaceObjectsDialog().ShowDialog(Torvolio.CyCore.Application.MDIWindow, this) != DialogResult.OK)
                    {
                        throw new ProgressAbortException();
                    }
                }
                finally
                {
                    this.missingObjects = false;
                }
            }
        }

        /// <summary>
        /// Indicates if there are missing mesh objects.
        /// </summary>
        /// <returns>
        /// 	<c>true</c> if missing...
        /// </returns>
        internal bool HasMissingObjects()
        {
            // Like HasMissingTextures, every item is checked so each IsMissing is refreshed, not
            // just the first.
            bool result = false;
            foreach (ObjectItem meshObject in this.meshObjects)
            {
                meshObject.CheckExistence();
                if (meshObject.IsMissing)
                {
                    result = true;
                }
            }
            return result;
        }

        /// <summary>
        /// Gets the index of the mesh object with the specified file name.
        /// </summary>
        /// <returns>The index, or -1 if not found.</returns>
        internal int FindMeshObjectIndex(string fileName)
        {
            // Ordinal, case-sensitive comparison: "Door.3ds" and "door.3ds" are different entries;
            // the first matching index is returned.
            for (int i = 0; i < this.meshObjects.Count; i++)
            {
                if (string.CompareOrdinal(fileName, this.meshObjects[i].FileName) == 0)
                {
                    return i;
                }
            }
            return -1;
        }

        /// <summary>
        /// Shows the warnings dialog.
        /// </summary>
        public void ShowWarningsDialog()
        {
            // The dialog is skipped when no warnings were collected.
            if (this.warnings.Count > 0)
            {
                new WarningsDialog().ShowDialog(Torvolio.CyCore.Application.MDIWindow, this);
            }
        }

        /// <summary>
        /// Does the post processing for the whole project
        /// </summary>
        public void DoPostProcessing(Document doc, CyProgressDialog progressDialog)
        {
            // The order matters: textures must be loaded before InsertMeshObjects swaps them into
            // materials, and mesh items must be loaded before insertion clones them, since both
            // steps skip entries whose texture or mesh is still null.
            try
            {
                this.LoadTextures(progressDialog);
                this.LoadObjects(progressDialog);
                this.InsertMeshObjects(doc, progressDialog);

                // In this phase the bar advances once per tagged AEC element, against the
                // externally set PostProcessObjectsCount.
                string text = ResourceHelper.GetString("strDocLoadProgressPostProcessObjects");
                if (progressDialog != null)
                {
                    progressDialog.OverallValue = 0;
                    progressDialog.OverallMaximum = this.postProcessObjectsCount;
                }
                // Check and evaluate additional properties
                foreach (IBaseObject bo in doc.DocumentGroup.BaseObjectList)
                {
                    BFoil foil = bo as BFoil;
                    if (foil != null)
                    {
                        foreach (IBaseObject child in foil.BaseObjectList)
                        {
                            BaseObject baseObject = child as BaseObject;
                            if (baseObject != null)
                            {
                                ObjectTag tag = baseObject.Tag as ObjectTag;
                                if (tag != null)
                                {
                                    AECElement element = baseObject as AECElement;
                                    if (element != null)
                                    {
                                        if (progressDialog != null)
                                        {
                                            progressDialog.OverallValue++;
                                            progressDialog.OverallText = string.Format("{0} ({1}/{2})", text, progressDialog.OverallValue, progressDialog.OverallMaximum);
                                        }
                                        // Each tag part is evaluated against the property set at
                                        // its PropsIndex. E.g. parts with index 0 and 2 on an
                                        // element whose entries 0 and 2 are AECProperties both
                                        // run; a part whose index points at a non-AECProperties
                                        // entry, or past the end, is never evaluated.
                                        for (int i = 0; i < element.Properties.Count; i++)
                                        {
                                            AECProperties properties = element.Properties[i] as AECProperties;
                                            if (properties != null)
                                            {
                                                foreach (ITagPart proc in tag)
                                                {
                                                    if (proc.PropsIndex == i)
                                                    {
                                                        proc.Evaluate(this, properties);
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                // apply compass (north arrow)
                this.ApplyNorthArrow(doc);
            }
            finally
            {
                // Set in finally, so even a failed or aborted post-processing switches DialogTitle
                // to the warnings title.
                this.postProcessed = true;
            }
        }

        /// <summary>
        /// Load the textures
        /// </summary>
        private void LoadTextures(CyProgressDialog progressDialog)
        {
            string text = ResourceHelper.GetString("strDocLoadProgressLoadingTextures");
            if (progressDialog != null)
            {
                // Each loading phase resets the shared overall bar, so the three phases reuse it
                // one after another rather than adding up.
                progressDialog.OverallValue = 0;
                progressDialog.OverallMaximum = this.textures.Count;
            }

            foreach (TextureReference texture in this.textures)
            {
                // Update progress
                if (progressDialog != null)
                {
                    progressDialog.OverallValue++;
                    progressDialog.OverallText = string.Format("{0} ({1}/{2})", text, progressDialog.OverallValue, progressDialog.OverallMaximum);
                }
                // Every texture reference is loaded once, including ones still marked missing; the
                // progress counts all of them.
                texture.LoadTexture();
            }
        }

        /// <summary>
        /// Count the mesh-objects
        /// </summary>
        private int CountMeshObjects()
        {
            // Group records are excluded; the count is the progress maximum for insertion, which
            // only advances for mesh links whose mesh loaded, so the bar may end short of it.
            int result = 0;
            foreach (IObjectData ro in this.objects)
            {
                if (!ro.IsGroup)
                {
                    result++;
                }
            }
            return result;
        }

        /// <summary>
        /// Load the objects
        /// </summary>
        private void LoadObjects(CyProgressDialog progressDialog)
        {
            string text = ResourceHelper.GetString("strDocLoadProgressLoadingObjects");
            if (progressDialog != null)
            {
                progressDialog.OverallValue = 0;
                progressDialog.OverallMaximum = this.meshObjects.Count;
            }

            // Each mesh item is loaded once even if several object links refer to it; insertion
            // clones it per link.
            foreach (ObjectItem meshObject in this.meshObjects)
            {
                // Update progress
                if (progressDialog != null)
                {
                    progressDialog.OverallValue++;
                    progressDialog.OverallText = string.Format("{0} ({1}/{2})", text, progressDialog.OverallValue, progressDialog.OverallMaximum);
                }
                meshObject.LoadObject();
            }
        }

        /// <summary>
        /// Insert the mesh-objects
        /// </summary>
        private void InsertMeshObjects(Document doc, CyProgressDialog progressDialog)
        {
            string text = ResourceHelper.GetString("strDocLoadProgressInsertingObjects");
            if (progressDialog != null)
            {
                progressDialog.OverallValue = 0;
                progressDialog.OverallMaximum = this.CountMeshObjects();
            }

            foreach (IObjectData element in this.objects)
            {
                // Records that are not mesh links, such as groups, are skipped here; groups
                // contribute only through their transformation via Parent.
                MeshObjectLink meshElement = element as MeshObjectLink;
                if (meshElement != null)
                {
                    ObjectItem meshObject = meshElement.MeshObjectInfo;
                    // Links whose item is missing or failed to load are skipped without a warning.
                    if (meshObject != null && meshObject.MeshObject != null)
                    {
                        // Update progress
                        if (progressDialog != null)
                        {
                            progressDialog.OverallValue++;
                            progressDialog.OverallText = string.Format("{0} ({1}/{2})", text, progressDialog.OverallValue, progressDialog.OverallMaximum);
                        }
                        // Each inserted link works on a clone rather than on the loaded mesh item
                        // itself, so several links can share one loaded item.
                        ISceneNode clonedData = meshObject.MeshObject.Clone(true, false);

                        // compute matrix for element
                        Matrix4 path;
                        // With a parent, the element's matrix is cloned first so PostConcat does
                        // not change the stored transformation; parents are then applied from the
                        // nearest up to the root. E.g. element T under group P1 under group P2
                        // gives T.PostConcat(P1).PostConcat(P2). Without a parent the stored
                        // matrix object is passed as is.
                        if (meshElement.Parent != null)
                        {
                            path = (Matrix4)element.Transformation.Clone();
                            for (IObjectData parent = meshElement.Parent; parent != null; parent = parent.Parent)
                            {
                                path.PostConcat(parent.Transformation);
                            }
                        }
                        else
                        {
                            path = element.Transformation;
                        }
                        BMeshObject clonedObject = new BMeshObject(doc, clonedData, meshObject.FileName);
                        clonedObject.Transform(path, false);

                        // assign textures to model
                        if (meshElement.TexIDs != null && meshElement.TexIDs.Count > 0)
                        {
                            // Distinct base textures are collected in material order and the i-th
                            // of them is replaced by the texture whose ID is TexIDs[i]. E.g.
                            // materials using A, B, A, C give [A, B, C]; TexIDs [7, 9] gives
                            // replaceCount 2, so both A materials get texture 7, B gets 9, C is
                            // unchanged. An ID not found, or a texture not loaded, keeps the
                            // original.
                            IMaterialList materials = clonedObject.VisualizationMaterials;

                            ITextureList uptex = new TextureList(materials.Count);
                            foreach (IMaterial imat in materials)
                            {
                                if (imat.BaseTexture != null && !uptex.Contains(imat.BaseTexture))
                                {
                                    uptex.Add(imat.BaseTexture);
                                }
                            }

                            int replaceCount = Torvolio.CyMath.Util.Min(uptex.Count, meshElement.TexIDs.Count);
                            for (int i = 0; i < replaceCount; i++)
                            {
                                TextureReference texture = this.FindTextureById(meshElement.TexIDs[i]);
                                if (texture != null && texture.Texture != null)
                                {
                                    foreach (IMaterial imat in materials)
                                    {
                                        if (imat.BaseTexture != null && uptex[i] == imat.BaseTexture)
                                        {
                                            imat.BaseTexture = texture.Texture;
                                        }
                                    }
                                }
                            }
                        }
                        // Insert element into building
                        doc.Insert(clonedObject, FindTargetFoil(doc, element), Document.UndoMode.NoUndo);
                    }
                }
            }
        }

        /// <summary>
        /// Applies the compass (north arrow) settings.
        /// </summary>
        private void ApplyNorthArrow(Document doc)
        {
            // Nothing is done when the document has no north arrow.
            BNorthArrow northArrow = BNorthArrow.FindNorthArrow(doc);
            
            if (northArrow!=null)
            {
                // Apply settings
                bool doZoom = northArrow.InitializeUpdate();
                // The arrow is placed at the project origin, taken as a 2D vector, plus the north
                // position offset, and rotated by the project's north angle; the value from
                // InitializeUpdate is handed back to FinalizeUpdate.
                northArrow.Props.Position.CopyValuesFrom(new Vector2(this.projectInfo.Origin) + this.projectInfo.NorthPos);
                northArrow.Props.Rotation = this.projectInfo.NorthAngle;
                northArrow.FireAppliedData(null);
                northArrow.FinalizeUpdate(doZoom);
            }
        }

        /// <summary>
        /// Copies the data to the specified instance.
        /// </summary>
        private void CopyDataTo(ImportContext cpy)
        {
            // The destination's previous ProjectRoot is disposed before it receives a new one
            // copied from this instance.
            cpy.fileName = this.fileName;
            if (cpy.projectInfo != null)
            {
                cpy.projectInfo.Dispose();
            }
            cpy.projectInfo = new ProjectRoot(this.projectInfo);
            cpy.postProcessed = this.postProcessed;
            cpy.postProcessObjectsCount = this.postProcessObjectsCount;
            cpy.missingTextures = this.missingTextures;
            cpy.missingObjects = this.missingObjects;
            cpy.meshObjects.Clear();
            // Items are cloned one by one, so the destination's lists do not share entries with
            // this instance's lists.
            foreach (ObjectItem meshObject in this.meshObjects)
            {
                cpy.meshObjects.Add((ObjectItem)meshObject.Clone());
            }
            cpy.textures.Clear();
            foreach (TextureReference texture in this.textures)
            {
                cpy.textures.Add((TextureReference)texture.Clone());
            }
            cpy.objects.Clear();
            foreach (IObjectData ro in this.objects)
            {
                cpy.objects.Add((IObjectData)ro.Clone());
            }
            cpy.warnings.Clear();
            foreach (string wrn in this.warnings)
            {
                cpy.warnings.Add(wrn);
            }
            cpy.extendedData.CopyValuesFrom(this.extendedData);
        }

        /// <summary>
        /// finds the target foil
        /// </summary>
        private static BFoil FindTargetFoil(Document doc, IObjectData ro)
        {
            if (ro==null)
            {
                return null;
            }
            // The building is chosen by BuildingIndex when it is in range, otherwise the current
            // building. The story is the first whose range [Level, Level + Height) contains the
            // translation z, otherwise the current story. E.g. stories at Level 0 and Level 3,
            // both Height 3, with z = 3 select the second story.
            int buildingID = ro.BuildingIndex;
            // The translation is read from row 3, columns 0 to 2, of the element's transformation.
            Vector3 orgPos = new Vector3(ro.Transformation[3, 0], ro.Transformation[3, 1], ro.Transformation[3, 2]);

            BEnvironment environment = AECManager.GetEnvironment(doc);
            BBuilding building = environment.CurrentBuilding;
            if (buildingID >= 0 && buildingID < environment.Buildings.Count)
            {
                building = environment.Buildings[buildingID];
            }
            BStory story = null;
            foreach (BStory bs in building.Stories)
            {
                if (orgPos.z >= bs.Level && orgPos.z < bs.Level + bs.Height)
                {
                    story = bs;
                    break;
                }
            }
            if (story==null)
            {
                story = building.CurrentStory;
            }
            // The target is the first entry of the story's foil list; the as-cast yields null if
            // that entry is not a BFoil.
            return story.Foils.BaseObjectList[0] as BFoil;
        }
        #endregion

        #region ICloneable Members
        public override object Clone()
        {
            // Goes through the copy constructor, so the clone is a deep copy as done by
            // CopyDataTo.
            return new ImportContext(this);
        }

        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }
            // Copying onto itself would clear each list before reading from it and dispose the
            // project before copying it, leaving the object empty; returning early avoids that.
            if (destination == this)
            {
                return;
            }

            ImportContext element = destination as ImportContext;
            if (element == null)
            {
                // Only another ImportContext can receive the values; any other CyDialogData type
                // is rejected.
                throw new BaseArgumentException("Parameter has not type 'AcpImportData'.", "destination");
            }
            this.CopyDataTo(element);
        }
        #endregion

        #region CyDialogData Members
        /// <summary>
        /// Gets the title of the dialog
        /// </summary>
        /// <value>The dialog title.</value>
        public override string DialogTitle
        {
            get
            {
                // Priority is postProcessed, then missing textures, then missing objects, then the
                // default title; because the dialog methods set their flags only while their
                // dialog is open, the title matches the dialog being shown.
                if (this.postProcessed)
                {
                    return ResourceHelper.GetString("strAcpImportDataWarnings");
                }
                else if (this.missingTextures)
                {
                    return ResourceHelper.GetString("strAcpImportDataMissingTextures");
                }
                else if (this.missingObjects)
                {
                    return ResourceHelper.GetString("strAcpImportDataMissingObjects");
                }
                return ResourceHelper.GetString("strAcpImportData");
            }
        }       

        /// <summary>
        /// Gets an instance of the dialog to use
        /// </summary>
        /// <value>The dialog type.</value>
        public override Type DialogType
        {
            get { return typeof(AcpImportDialog); }
        }
        #endregion
    }
}
