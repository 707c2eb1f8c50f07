/*
 * Reads a drawing file through DxfImport.AcadApp into a list of import blocks, each with its
 * entities and block references, plus a flat layer list, and keeps these together with the import
 * options and a view as dialog data. ImportAcadFile does the reading: it opens the document,
 * creates one layer entry per layer, then converts each visible entity by type, scales it by
 * ImportOptions.Scaling and files it under its block, and finally hands the layer list to the
 * block list's RestoreReferences. Initialize must run first; it reads saved defaults before
 * importing so the options take effect. ReImport repeats the import and puts back the selection
 * flags by position. CreateV2DObjectList then turns the selected blocks, layers and nested
 * references into one flat V2DObjectList, optionally centered on the origin.
 */
using System;
using TeighaX;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.PlugIns.DxfImport.Entities;
using System.Windows.Forms;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using System.Drawing;
using System.Runtime.Serialization;
using System.Reflection;

namespace Torvolio.PlugIns.DxfImport
{
    #region AcadImportData

    /// <summary>
    /// Dialog data for one TORVOLIO file import: holds the file name, the block and layer lists read
    /// from it, the import options and the view used to size text. Serializable, so the block and
    /// layer lists travel with it and are relinked in OnDeserialization.
    /// </summary>
    [Serializable]
    public class AcadImportData : CyDialogData, ICyDialogDefaultsProvider
    {
        #region Private member

        /// <summary>
        /// Path handed to Documents.Open on every import; copied by CopyValuesTo and written by
        /// GetObjectData.
        /// </summary>
        private string       m_fileName;
        /// <summary>
        /// Null until the first import. After ImportAcadFile it is never null, because the finally
        /// block supplies an empty list. It is disposed and replaced on every import and disposed
        /// in Dispose.
        /// </summary>
        private AcadImportBlockList  m_blockList;
        /// <summary>
        /// Layers in the order the document lists them. ReImport saves and restores their Selected
        /// flags by this index, so that order matters. Like the block list, it is non-null after
        /// any import.
        /// </summary>
        private AcadImportLayerList  m_layerList;
        /// <summary>
        /// Scaling and color options that ImportAcadFile reads while it converts entities, so they
        /// must be set before the import runs. Changing them afterwards has no effect until the
        /// next import.
        /// </summary>
        private ImportOptions   m_importOptions;
        /// <summary>
        /// View passed to text and dimension entities so they can compute their world dimensions.
        /// The serialization constructor does not read it, so it stays null in a deserialized
        /// instance.
        /// </summary>
        private IView           m_view;
        /// <summary>
        /// Set by the first Dispose call so a second call skips disposing the block list.
        /// </summary>
        private bool            m_disposed;
        
        /// <summary>
        /// Range applied after hard centering. A drawing 30000 units wide, once its center sits at
        /// the origin, spans -15000 to 15000 and is limited to -10000 to 10000.
        /// </summary>
        private const double    MIN_HARD_CENTER_COORD = -10000.0;
        private const double    MAX_HARD_CENTER_COORD = +10000.0;

        #endregion

        #region Construction

        /// <summary>
        /// Initialisiert eine neue Instanz.
        /// </summary>
        public AcadImportData(string fileName, IView view)
        {
            // The lists stay null here; Initialize must run the import before any member that
            // walks them.
            m_fileName      = fileName;
            m_importOptions = new ImportOptions();
            m_blockList     = null;
            m_layerList     = null;
            m_view          = view;
        }

        /// <summary>
        /// Initialisiert eine neue Instanz.
        /// </summary>
        public AcadImportData(AcadImportData source) : base (source)
        {
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }
            // Goes through the private typed overload, which clones each block and layer into
            // fresh lists rather than sharing them with the source.
            source.CopyValuesTo (this);
        }

        /// <summary>
        /// Serialization-Konstruktor.
        /// </summary>
        protected AcadImportData(SerializationInfo info, StreamingContext context)
        {
            // The key names must match those written in GetObjectData. The view is not among them.
            m_fileName      = info.GetString ("FileName");
            m_blockList     = (AcadImportBlockList)info.GetValue ("BlockList", typeof(AcadImportBlockList));
            m_layerList     = (AcadImportLayerList)info.GetValue ("LayerList", typeof(AcadImportLayerList));
            m_importOptions = (ImportOptions)info.GetValue ("ImportOptions", typeof(ImportOptions));
        }

        #endregion

        #region Finalization

        /// <summary>
        /// Freigabe externer Ressourcen.
        /// </summary>
        protected override void Dispose (bool disposing)
        {
            // The try/finally makes the base Dispose run even if disposing the block list throws.
            // Only the block list is disposed here; the layer list is just left as it is.
            try
            {
                if (!m_disposed)
                {
                    if (disposing)
                    {
                        if (m_blockList != null)
                        {
                            m_blockList.Dispose();
                            m_blockList = null;
                        }
                    }
                }

                // Set outside the inner checks, so a call with disposing false also marks the
                // object disposed, and any later call skips the block list.
                m_disposed = true;
            }
            finally
            {
                base.Dispose (disposing);
            }
        }

        #endregion

        #region Properties

        /// <summary>
        /// Liefert den Dialog-Titel für den AcadImportDialog.
        /// </summary>
        public override string DialogTitle
        {
            // The same resource string is used as the title of the progress dialog during import.
            get { return ResourceHelper.GetString ("strAcadImportData"); }
        }

        public string FileName
        {
            get { return m_fileName; }
        }

        public AcadImportBlockList BlockList
        {
            get { return m_blockList; }
        }

        public AcadImportLayerList LayerList
        {
            get { return m_layerList; }
        }

        /// <summary>
        /// Sums the Entities of every block and ignores selection. Block references are kept in a
        /// separate References list and are not counted. For blocks holding 3 and 5 entities the
        /// result is 8.
        /// </summary>
        public int EntityCount
        {
            get
            {
                if ((m_blockList == null) || (m_blockList.Count == 0))
                {
                    return (0);
                }
                else
                {
                    int _sum = 0;
                    foreach (AcadImportBlock _block in m_blockList)
                    {
                        _sum += _block.Entities.Count;
                    }
                    return (_sum);
                }
            }
        }

        /// <summary>
        /// Counts entities of selected blocks whose layer is null or selected. Unlike
        /// CreateV2DObjectList, it does not skip CustomBlock blocks and does not follow references,
        /// so the two can give different numbers for the same data.
        /// </summary>
        public int SelectedEntityCount
        {
            get
            {
                if ((m_blockList == null) || (m_blockList.Count == 0))
                {
                    return (0);
                }
                else
                {
                    int __result = 0;
                    foreach (AcadImportBlock __block in m_blockList)
                    {
                        if (__block.Selected)
                        {
                            foreach (AcadImportEntity __entity in __block.Entities)
                            {
                                // An entity without a layer counts as selected;
                                // CreateV2DObjectList applies the same rule.
                                if ((__entity.Layer == null) || __entity.Layer.Selected)
                                {
                                    __result++;
                                }
                            }
                        }
                    }
                    return (__result);
                }
            }
        }

        /// <summary>
        /// Based on EntityCount, so it looks at all blocks whether or not they are selected.
        /// </summary>
        public bool IsEmpty
        {
            get { return (this.EntityCount == 0); }
        }

        /// <summary>
        /// Returns the live options object, so changes made through it apply to the next
        /// ImportAcadFile call.
        /// </summary>
        public ImportOptions ImportOptions
        {
            get { return (m_importOptions); }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Initialisierung: Lade Datei und erstelle BlockList und LayerList.
        /// </summary>
        public void Initialize()
        {
            // Defaults are read before the import so that loaded options such as scaling and color
            // handling are already in place when entities are converted. Swapping these two calls
            // would import with the constructor's default options.
            ReadDefaults (new CyDialogDefaultsEventArgs (this, false));
            // No dialog exists yet, so the progress window is parented to the main MDI window.
            ImportAcadFile (CyCore.Application.MDIWindow);
        }

        /// <summary>
        /// Lade Datei erneut ein.
        /// </summary>
        public void ReImport (IWin32Window parentDialog)
        {
            //It is a very bad solution to save the selected state for layer and blocks as flat list!!!!!!

            bool[] blockSelected = new bool[m_blockList.Count];
            // m_blockList and m_layerList must be non-null here. After a failed import they are
            // empty.
            for (int i=0; i<m_blockList.Count; i++)
            {
                // ImportAcadFile disposes the old lists, so these arrays are the only copy of the
                // selection while the file is read again.
                blockSelected[i] = m_blockList[i].Selected;
            }

            // Layer flags are saved the same way, by index rather than by name or id.
            bool[] layerSelected = new bool[m_layerList.Count];
            for (int i=0; i<m_layerList.Count; i++)
            {
                layerSelected[i] = m_layerList[i].Selected;
            }

            // Rebuilds both lists from scratch, so every flag now has the value a fresh import
            // gives it.
            ImportAcadFile (parentDialog);

            // After a failed or changed import the counts differ. In that case the fresh selection
            // states are kept, only a warning is logged, and no dialog update is fired. If the new
            // import failed, the lists are empty or partly filled.
            if ((blockSelected.Length != m_blockList.Count) || (layerSelected.Length != m_layerList.Count))
            {
                Logging.Log (this, "ReImport", "Selected states messed up!", LoggingType.Warning);
                return;
            }

            // Restoring by position assumes the re-read file yields blocks and layers in the same
            // order. If the counts match but the contents changed, each flag lands on whatever
            // item now sits at that index.
            for (int i=0; i<m_blockList.Count; i++)
            {
                m_blockList[i].Selected = blockSelected[i];
            }

            for (int i=0; i<m_layerList.Count; i++)
            {
                m_layerList[i].Selected = layerSelected[i];
            }

            // Fired only after both lists are restored, so the dialog refreshes with the restored
            // flags.
            FireUpdateDialog (null);
        }

        /// <summary>
        /// Erstelle und liefere eine generische V2DObjectList aus der BlockList.
        /// </summary>
        public V2DObjectList CreateV2DObjectList (bool hardCenterObjects)
        {
            // Only blocks that are both Selected and not of type CustomBlock are converted
            // directly. The recursive overload does not check the block type, so a CustomBlock's
            // content still appears wherever a selected block references it.
            V2DObjectList _result = new V2DObjectList();
            foreach(AcadImportBlock _block in m_blockList)
            {
                if (_block.Selected && (_block.BlockType != AcadImportBlock.AcadBlockType.CustomBlock))
                {
                    foreach (AcadImportEntity _entity in _block.Entities)
                    {
                        // Entities on deselected layers are skipped; entities without a layer are
                        // kept.
                        if ((_entity.Layer == null) || _entity.Layer.Selected)
                        {
                            try
                            {
                                // Each object is shifted by minus the block origin. With origin
                                // (10,5,0), an entity at (12,5) ends up at (2,0).
                                V2DObject _v2dObject = _entity.CreateV2DObject();
                                Matrix4 _transform = Matrix4.Translation (-_block.Origin);
                                if (_v2dObject != null)
                                {
                                    _v2dObject.Transform (_transform);
                                    _result.Add (_v2dObject);
                                }
                                // Multi-object entities add more output: either a whole list or
                                // one extra object, depending on DeliversObjectList, both shifted
                                // by the same matrix as the main object.
                                IMultiObjectEntity _multiObjectEntity = _entity as IMultiObjectEntity;
                                if (_multiObjectEntity != null)
                                {
                                    if (_multiObjectEntity.DeliversObjectList)
                                    {
                                        V2DObjectList _v2dObjectList = _multiObjectEntity.CreateAdditionalV2DObjectList();
                                        if (_v2dObjectList != null)
                                        {
                                            _v2dObjectList.Transform (_transform);
                                            _result.AddRange (_v2dObjectList);
                                        }
                                    }
                                    else
                                    {
                                        V2DObject _v2dObject2 = _multiObjectEntity.CreateAdditionalV2DObject();
                                        if (_v2dObject2 != null)
                                        {
                                            _v2dObject2.Transform (_transform);
                                            _result.Add (_v2dObject2);
                                        }
                                    }
                                }
                            }
                            catch (Exception _ex)
                            {
                                // Errors are caught per entity, so a failing entity only loses its
                                // own output. Objects already added to the result before the
                                // exception stay in it.
                                Logging.Log (this, "CreateV2DObjectList", _ex, LoggingType.Error);
                            }
                        }
                    }
                    // References directly in this block get the shift by minus the block origin as
                    // overall transform. Deeper levels get their parent's combined transform.
                    CreateV2DObjectList (_block.References, _result, _block.Origin, Matrix4.Translation (-_block.Origin));
                }
            }

            // Moves the center of the overall bounding box to the origin. With min (100,200),
            // width 40 and height 20, the move is (-120,-210), so the box becomes (-20,-10) to
            // (20,10). The result is then limited to the hard-center range.
            if (hardCenterObjects)
            {
                V2DBoundingBox _bbox = _result.GetBoundingBox();
                Vector2 _move = new Vector2 (-(_bbox.min.x + 0.5 * _bbox.Width),-(_bbox.min.y + 0.5 * _bbox.Height));
                _result.Translate (_move);
                _result.ClipBounds (MIN_HARD_CENTER_COORD, MAX_HARD_CENTER_COORD);
                // The return value of GetDrawingRect is not used.
                _result.GetDrawingRect (null, null);
            }

            return (_result);
        }

        /// <summary>
        /// Applies the same centering as CreateV2DObjectList to a box, in place. Example: min (0,0)
        /// and max (30000,10) give a move of (-15000,-5). The corners become (-15000,-5) and
        /// (15000,5), and clamping leaves (-10000,-5) and (10000,5).
        /// </summary>
        internal void HardCenteringBBox (BBox2 bbox)
        {
            Vector2 _move = new Vector2 (-(bbox.min.x + 0.5 * bbox.Width),-(bbox.min.y + 0.5 * bbox.Height));
            bbox.Translate (_move);
            bbox.min.Clamp (MIN_HARD_CENTER_COORD, MAX_HARD_CENTER_COORD);
            bbox.max.Clamp (MIN_HARD_CENTER_COORD, MAX_HARD_CENTER_COORD);
        }

        #endregion

        #region ICyDialogData Members

        public override System.Type DialogType
        {
            get
            {
                // Names the dialog class that edits this data.
                return (typeof(AcadImportDialog));
            }
        }

        /// <summary>
        /// The self-copy check is needed because the private overload clears the destination lists
        /// before it walks the source lists. Copying onto itself would empty the source first and
        /// leave both sides with nothing.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException ("destination");
            }

            if (destination == this)
            {
                return;
            }

            AcadImportData _destination = destination as AcadImportData;
            if (_destination == null)
            {
                // Only AcadImportData can take these values; any other dialog data type is
                // rejected.
                throw new BaseArgumentException ("Parameter has not type 'AcadImportData'.", "destination");
            }

            CopyValuesTo(_destination);
        }

        #endregion

        #region ICyDialogDefaultsProvider Members

        /// <summary>
        /// Without a configuration category nothing is read and false is returned. Only the import
        /// options are persisted; the block and layer lists are not.
        /// </summary>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory _category = eventArgs.ConfigCategory;
            if (_category == null)
            {
                return (false);
            }

            m_importOptions.ReadDefaults (eventArgs);

            return (true);
        }

        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory _category = eventArgs.ConfigCategory;
            if (_category == null)
            {
                return (false);
            }

            // Only the import options are written; the lists and the file name are not stored as
            // defaults.
            m_importOptions.WriteDefaults (eventArgs);

            // The result reports whether the configuration could actually be persisted, not just
            // whether the values were handed over.
            return (_category.Configuration.PersistChanges());
        }

        #endregion

        public override object Clone ()
        {
            // A deep copy through the copy constructor: blocks and layers are cloned and the
            // options are copied, but the view object is shared.
            return (new AcadImportData (this));
        }

        public override void GetObjectData (SerializationInfo info, StreamingContext context)
        {
            // The base data is written first; the four keys below must match the serialization
            // constructor.
            base.GetObjectData (info, context);

            info.AddValue ("FileName", m_fileName);
            info.AddValue ("BlockList", m_blockList);
            info.AddValue ("LayerList", m_layerList);
            info.AddValue ("ImportOptions", m_importOptions);
        }

        public override void OnDeserialization(object sender)
        {
            base.OnDeserialization (sender);
            
            // Runs after the whole object graph is deserialized, when both lists are complete, so
            // the block list can be relinked to the layer list.
            m_blockList.RestoreReferences (m_layerList);
        }

        private void CopyValuesTo (AcadImportData destination)
        {
            // Existing destination lists are reused after Clear, or created if missing. Every
            // block and layer is added as its own Clone, so edits to the copy do not touch the
            // source.
            destination.m_fileName = m_fileName;

            if (destination.m_blockList != null)
            {
                destination.m_blockList.Clear();
            }
            else
            {
                destination.m_blockList = new AcadImportBlockList();
            }
            foreach (AcadImportBlock block in m_blockList)
            {
                destination.m_blockList.Add ((AcadImportBlock)block.Clone());
            }

            if (destination.m_layerList != null)
            {
                destination.m_layerList.Clear();
            }
            else
            {
                destination.m_layerList = new AcadImportLayerList();
            }
            foreach (AcadImportLayer layer in m_layerList)
            {
                destination.m_layerList.Add ((AcadImportLayer)layer.Clone());
            }

            // The destination options object is created only when missing; otherwise its values
            // are overwritten in place.
            if (destination.m_importOptions == null)
            {
                destination.m_importOptions = new ImportOptions();
            }
            m_importOptions.CopyValuesTo (destination.m_importOptions);

            // The view is shared by reference, not cloned.
            destination.m_view = m_view;
        }

        /// <summary>
        /// Discards any previous lists first. If opening or reading fails, missing lists are left
        /// empty, or partly filled if the error comes mid-read, and only a message is logged.
        /// </summary>
        private void ImportAcadFile (IWin32Window parentDialog)
        {
            // The old block list is disposed before reading. The layer list is only dropped, and
            // both stay null until the new ones are built.
            if (m_blockList != null)
            {
                m_blockList.Dispose();
                m_blockList = null;
            }
            m_layerList = null;

            // A non-modal progress window with a single bar; its text is switched as the import
            // passes through layers, then block counting, then entities.
            CyProgressDialog _progressDialog = new CyProgressDialog();
            _progressDialog.Text = ResourceHelper.GetString ("strAcadImportData");
            _progressDialog.OverallText = ResourceHelper.GetString ("strProgressReadFile");
            _progressDialog.ShowBothBars = false;
            _progressDialog.Show (parentDialog);
            // Lets the progress window paint before the blocking open and read calls start.
            System.Windows.Forms.Application.DoEvents();

            AcadDocument _doc = null;

            try
            {
                // If Open returns null, nothing is read and the finally block leaves both lists
                // empty.
                _doc = DxfImport.AcadApp.Documents.Open (m_fileName, true, string.Empty);
                if (_doc != null)
                {
                    _progressDialog.OverallText = ResourceHelper.GetString ("strProgressCreateLayer");

                    // The layer list is built before the blocks, so it already exists when
                    // RestoreReferences runs at the end.
                    m_layerList = new AcadImportLayerList();

                    foreach (AcadLayer _acadLayer in _doc.Layers)
                    {
                        if (_acadLayer != null)
                        {
                            // Each layer keeps its ObjectID, cast to int, together with its name.
                            AcadImportLayer _layer = new AcadImportLayer ((int)_acadLayer.ObjectID, _acadLayer.Name);
                            m_layerList.Add (_layer);
                        }
                    }

                    m_blockList = new AcadImportBlockList();

                    // A first pass over all blocks adds up their entity counts to size the bar.
                    // Blocks with 40 and 60 entities give a maximum of 100.
                    int _totalEntityCount = 0;
                    foreach (AcadBlock _block in _doc.Blocks)
                    {
                        if (_block != null)
                        {
                            _totalEntityCount += _block.Count;
                        }
                    }

                    _progressDialog.OverallText = ResourceHelper.GetString ("strProgressCreateEntity");
                    _progressDialog.OverallMaximum = _totalEntityCount;
                    _progressDialog.OverallValue = 0;

                    foreach (AcadBlock _acadBlock in _doc.Blocks)
                    {
                        if (_acadBlock != null)
                        {
                            AcadImportBlock _block = new AcadImportBlock (_acadBlock.ObjectID, _acadBlock.Name, 
                                                AcadPoint2V3D(_acadBlock.Origin));
                            m_blockList.Add(_block);

                            foreach (AcadEntity _entity in _acadBlock)
                            {
                                // Incremented before the null and visibility checks, so skipped
                                // entities advance the bar too and it reaches the counted maximum.
                                _progressDialog.OverallValue++;
                                if (_entity != null)
                                {
                                    // Invisible entities are not imported at all.
                                    if (_entity.Visible)
                                    {
                                        // The entity is tested against one interface after
                                        // another, and the first match decides its import type.
                                        // Arcs are tested before circles, for instance. An entity
                                        // matching none of them is dropped without a log entry.
                                        IAcadArc _arc = _entity as IAcadArc;
                                        if (_arc != null)
                                        {
                                            Vector3 _center = AcadPoint2V3D(_arc.Center);
                                            // Points are scaled in place. The radius is a plain
                                            // number, so it is multiplied separately, and the
                                            // normal is left unscaled. With scaling 2, a center at
                                            // (1,2,0) becomes (2,4,0) and a radius of 3 becomes 6.
                                            AdjustCoordinatesToScale (_center, m_importOptions.Scaling);
                                            Vector3 _startPoint = AcadPoint2V3D(_arc.StartPoint);
                                            AdjustCoordinatesToScale (_startPoint, m_importOptions.Scaling);
                                            Vector3 _endPoint = AcadPoint2V3D(_arc.EndPoint);
                                            AdjustCoordinatesToScale (_endPoint, m_importOptions.Scaling);
                                            Vector3 _normal = AcadPoint2V3D(_arc.Normal);

                                            AcadImportArc _importArc = new AcadImportArc (_arc, 
                                                                        _center, m_importOptions.Scaling * _arc.Radius, 
                                                                        _normal, _startPoint, _endPoint);

                                            _importArc.LineProps.LineColor = AcadColor2SysColor (_arc.TrueColor);
                                            _block.Entities.Add (_importArc);
                                        }
                                        else
                                        {
                                            // Block references go into the block's References
                                            // list, not into Entities. CreateV2DObjectList later
                                            // expands them by block name, and EntityCount ignores
                                            // them.
                                            IAcadBlockReference _blockReference = _entity as IAcadBlockReference;
                                            if (_blockReference != null)
                                            {
                                                Vector3 _insertionPoint = AcadPoint2V3D(_blockReference.InsertionPoint);
                                                // Only the insertion point is scaled here; the rest
                                                // of the reference's placement comes from its own
                                                // GetTransformation later.
                                                AdjustCoordinatesToScale (_insertionPoint, m_importOptions.Scaling);
                                                
                                                AcadImportBlockReference _importBlockReference = new AcadImportBlockReference (_blockReference,
                                                                                                    _insertionPoint);

                                                _block.References.Add (_importBlockReference);
                                            }
                                            else
                                            {
                                                IAcadCircle _circle = _entity as IAcadCircle;
                                                if (_circle != null)
                                                {
                                                    // Circles are handled like arcs: the center and the
                                                    // radius are scaled, and the normal is left as read.
                                                    Vector3 _center = AcadPoint2V3D(_circle.Center);
                                                    AdjustCoordinatesToScale (_center, m_importOptions.Scaling);
                                                    Vector3 _normal = AcadPoint2V3D(_circle.Normal);

                                                    AcadImportCircle _importCircle = new AcadImportCircle (_circle, 
                                                                                        _center, m_importOptions.Scaling * _circle.Radius, 
                                                                                        _normal);

                                                    _importCircle.LineProps.LineColor = AcadColor2SysColor (_circle.TrueColor);
                                                    _block.Entities.Add (_importCircle);
                                                }
                                                else
                                                {
                                                    IAcadEllipse _ellipse = _entity as IAcadEllipse;
                                                    if (_ellipse != null)
                                                    {
                                                        // Both ellipse radii are scaled along with the
                                                        // center, start and end points.
                                                        Vector3 _center = AcadPoint2V3D(_ellipse.Center);
                                                        AdjustCoordinatesToScale (_center, m_importOptions.Scaling);
                                                        Vector3 _startPoint = AcadPoint2V3D(_ellipse.StartPoint);
                                                        AdjustCoordinatesToScale (_startPoint, m_importOptions.Scaling);
                                                        Vector3 _endPoint = AcadPoint2V3D(_ellipse.EndPoint);
                                                        AdjustCoordinatesToScale (_endPoint, m_importOptions.Scaling);
                                                        Vector3 _normal = AcadPoint2V3D(_ellipse.Normal);
                                                        AcadImportEllipse _importEllipse = new AcadImportEllipse (_ellipse,
                                                            _center, m_importOptions.Scaling * _ellipse.MajorRadius, 
                                                            m_importOptions.Scaling * _ellipse.MinorRadius,
                                                            _startPoint, _endPoint, _normal);
                                                        _importEllipse.LineProps.LineColor = AcadColor2SysColor (_ellipse.TrueColor);
                                                        _block.Entities.Add (_importEllipse);
                                                    }
                                                    else
                                                    {
                                                        IAcadPoint _point = _entity as IAcadPoint;
                                                        if (_point != null)
                                                        {
                                                            // Points get a position only; no color is taken from
                                                            // the source entity.
                                                            Vector3 _position = AcadPoint2V3D(_point.Coordinates);
                                                            AdjustCoordinatesToScale (_position, m_importOptions.Scaling);
                                                            AcadImportPoint _importPoint = new AcadImportPoint (_point, _position);
                                                            _block.Entities.Add (_importPoint);
                                                        }
                                                        else
                                                        {
                                                            IAcadLine _line = _entity as IAcadLine;
                                                            if (_line != null)
                                                            {
                                                                // Lines need only their two end points scaled.
                                                                Vector3 _startPoint = AcadPoint2V3D(_line.StartPoint);
                                                                AdjustCoordinatesToScale (_startPoint, m_importOptions.Scaling);
                                                                Vector3 _endPoint = AcadPoint2V3D(_line.EndPoint);
                                                                AdjustCoordinatesToScale (_endPoint, m_importOptions.Scaling);
                                                                AcadImportLine _importLine = new AcadImportLine (_line, _startPoint, _endPoint);
                                                                _importLine.LineProps.LineColor = AcadColor2SysColor (_line.TrueColor);
                                                                _block.Entities.Add (_importLine);
                                                            }
                                                            else
                                                            {
                                                                IAcadLWPolyline _polyline = _entity as IAcadLWPolyline;
                                                                if (_polyline != null)
                                                                {
                                                                    // Lightweight polylines deliver flat x,y pairs,
                                                                    // which become a Poly2. A polyline that is not valid
                                                                    // afterwards is skipped.
                                                                    Poly2 _poly2 = AcadPointList2Poly2 (_polyline.Coordinates, _polyline.Closed);
                                                                    if (_poly2.IsValid)
                                                                    {
                                                                        AdjustCoordinatesToScale (_poly2, m_importOptions.Scaling);
                                                                        AcadImportLWPolyLine _lwPolyLine = new AcadImportLWPolyLine (_polyline, _poly2);
                                                                        _lwPolyLine.LineProps.LineColor = AcadColor2SysColor (_polyline.TrueColor);
                                                                        _block.Entities.Add (_lwPolyLine);
                                                                    }
                                                                }
                                                                else
                                                                {
                                                                    IAcadMText _mText = _entity as IAcadMText;
                                                                    // Text entities with an empty string are skipped.
                                                                    if ((_mText != null) && !string.IsNullOrEmpty (_mText.TextString))
                                                                    {
                                                                        Vector3 _insPoint = AcadPoint2V3D(_mText.InsertionPoint);
                                                                        AdjustCoordinatesToScale (_insPoint, m_importOptions.Scaling);
                                                                        AcadImportMText _importMText = new AcadImportMText (_mText, _insPoint);

                                                                        _importMText.TextData.Scaled = true;
                                                                        // The world height is the source height times the
                                                                        // scaling, so 2.5 at scaling 10 gives 25. The three
                                                                        // update calls come after the height and color are
                                                                        // set, so they work with the scaled values.
                                                                        _importMText.TextData.WorldHeight = _mText.Height * m_importOptions.Scaling;
                                                                        _importMText.TextData.Color = AcadColor2SysColor (_mText.TrueColor);
                                                                        _importMText.UpdateFont();
                                                                        _importMText.UpdateWorldDimensions (m_view);
                                                                        _importMText.UpdatePosition();
                                                                        _block.Entities.Add (_importMText);
                                                                    }
                                                                    else
                                                                    {
                                                                        IAcadPolyline _polyline0 = _entity as IAcadPolyline;
                                                                        if (_polyline0 != null)
                                                                        {
                                                                            // Heavy polylines deliver x,y,z triples. No
                                                                            // self-intersection check is made for them, unlike
                                                                            // solids.
                                                                            Poly3 _poly3 = AcadPointList2Poly3 (_polyline0.Coordinates, 
                                                                                            _polyline0.Closed, false);
                                                                            if (_poly3.IsValid)
                                                                            {
                                                                                AdjustCoordinatesToScale (_poly3, m_importOptions.Scaling);
                                                                                AcadImportPolyLine _importPolyLine = new AcadImportPolyLine (_polyline0, _poly3);
                                                                                _importPolyLine.LineProps.LineColor = AcadColor2SysColor (_polyline0.TrueColor);
                                                                                _block.Entities.Add (_importPolyLine);
                                                                            }
                                                                        }
                                                                        else
                                                                        {
                                                                            IAcadSolid _solid = _entity as IAcadSolid;
                                                                            if (_solid != null)
                                                                            {
                                                                                // Solids are always treated as closed and checked
                                                                                // for self-intersection. Both the outline and the
                                                                                // fill take the entity's color.
                                                                                Poly3 _poly3 = AcadPointList2Poly3 (_solid.Coordinates, true, true);
                                                                                if (_poly3.IsValid)
                                                                                {
                                                                                    AdjustCoordinatesToScale (_poly3, m_importOptions.Scaling);
                                                                                    AcadImportSolid _importSolid = new AcadImportSolid (_solid, _poly3);
                                                                                    _importSolid.LineProps.LineColor = AcadColor2SysColor (_solid.TrueColor);
                                                                                    _importSolid.FillProps.FillColor = AcadColor2SysColor (_solid.TrueColor);
                                                                                    _block.Entities.Add (_importSolid);
                                                                                }
                                                                            }
                                                                            else
                                                                            {
                                                                                IAcadSpline _spline = _entity as IAcadSpline;
                                                                                if (_spline != null)
                                                                                {
                                                                                    // HINT: Mangels einer einfachen Möglichkeit aus
                                                                                    // AutoTORVOLIO einen Spline zu erhalten, muß an dieser Stelle
                                                                                    // eine Approximation mittels ControlPoints vorgenommen werden.
                                                                                    Poly3 _poly3 = AcadPointList2Poly3 (_spline.ControlPoints, _spline.Closed, false);
                                                                                    // The control polygon is scaled like any other
                                                                                    // Poly3. There is no IsValid check, so it is added
                                                                                    // in every case.
                                                                                    AdjustCoordinatesToScale (_poly3, m_importOptions.Scaling);
                                                                                    AcadImportSpline _importSpline = new AcadImportSpline (_spline, _poly3);
                                                                                    _importSpline.LineProps.LineColor = AcadColor2SysColor (_spline.TrueColor);
                                                                                    _block.Entities.Add (_importSpline);
                                                                                }
                                                                                else
                                                                                {
                                                                                    IAcadText _text = _entity as IAcadText;
                                                                                    if ((_text != null) && !string.IsNullOrEmpty (_text.TextString))
                                                                                    {
                                                                                        Vector3 _insPoint = AcadPoint2V3D(_text.InsertionPoint);
                                                                                        AdjustCoordinatesToScale (_insPoint, m_importOptions.Scaling);
                                                                                        Vector3 _alnPoint = AcadPoint2V3D(_text.TextAlignmentPoint);
                                                                                        AdjustCoordinatesToScale (_alnPoint, m_importOptions.Scaling);
                                                                                        AcadImportText _importText = new AcadImportText (_text, _insPoint, _alnPoint);
                                                                                        _importText.TextData.Scaled = true;
                                                                                        // The height also includes the text's own
                                                                                        // ScaleFactor: height 2, factor 1.5 and scaling 10
                                                                                        // give 30. The alignment point is scaled together
                                                                                        // with the insertion point.
                                                                                        _importText.TextData.WorldHeight = _text.Height * _text.ScaleFactor * m_importOptions.Scaling;
                                                                                        _importText.TextData.Color = AcadColor2SysColor (_text.TrueColor);
                                                                                        _importText.UpdateFont();
                                                                                        _importText.UpdateWorldDimensions (m_view);
                                                                                        _importText.UpdatePosition();
                                                                                        _block.Entities.Add (_importText);
                                                                                    }
                                                                                    else
                                                                                    {
                                                                                        IAcadDimRotated _acadDimRotated = _entity as IAcadDimRotated;
                                                                                        IAcadDimAligned _acadDimAligned = _entity as IAcadDimAligned;
                                                                                        if ((_acadDimRotated != null) || (_acadDimAligned != null))
                                                                                        {
                                                                                            // Rotated and aligned dimensions share one import
                                                                                            // type. The color comes from whichever cast
                                                                                            // succeeded, and scaling is passed into the
                                                                                            // constructor rather than applied here.
                                                                                            Color _color = AcadColor2SysColor (_acadDimRotated != null ? _acadDimRotated.TrueColor : _acadDimAligned.TrueColor);
                                                                                            AcadImportDimLine _dimLine = new AcadImportDimLine (_acadDimRotated ?? (IAcadEntity)_acadDimAligned, _color, m_importOptions.Scaling);
                                                                                            _dimLine.UpdateWorldDimensions (m_view);
                                                                                            _block.Entities.Add (_dimLine);
                                                                                        }
                                                                                        else
                                                                                        {
                                                                                            IAcadHatch _importHatch = _entity as IAcadHatch;
                                                                                            if (_importHatch != null)
                                                                                            {
                                                                                                // The hatch constructor applies the scaling itself.
                                                                                                AcadImportHatch _hatch = new AcadImportHatch (_entity,
                                                                                                                                              m_importOptions.Scaling);
                                                                                                // Only hatches with pattern name "SOLID" get a fill
                                                                                                // color.
                                                                                                if (_importHatch.PatternName == "SOLID")
                                                                                                {
                                                                                                    _hatch.FillProps.FillColor = AcadColor2SysColor (_importHatch.TrueColor);
                                                                                                }
                                                                                                // The hatch is kept only when its outline has at
                                                                                                // least three points.
                                                                                                if (_hatch.Poly.PointCount > 2)
                                                                                                {
                                                                                                    _block.Entities.Add (_hatch);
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

                    // Runs once all blocks and layers exist and is handed the complete layer list.
                    m_blockList.RestoreReferences (m_layerList);
                }
           }
            catch (Exception _ex)
            {
                // Only the exception message is logged, not the stack. The parts of the lists
                // built so far are kept.
                Logging.Log (this, "ImportAcadFile", _ex.Message, LoggingType.Error);
            }
            finally
            {
                // These fallbacks make both lists non-null after every import, which ReImport,
                // CopyValuesTo and CreateV2DObjectList rely on when they iterate them.
                if (m_layerList == null)
                {
                    m_layerList = new AcadImportLayerList();
                }
                if (m_blockList == null)
                {
                    m_blockList = new AcadImportBlockList();
                }
                if (_doc != null)
                {
                    // Missing.Value leaves the optional COM parameters of Close unspecified. The
                    // document is closed whether the read succeeded or failed.
                    _doc.Close (Missing.Value, Missing.Value);
                }
                _progressDialog.Close();
            }
        }

        /// <summary>
        /// A null color gives white, checked before IgnoreColors, which makes every other color
        /// black. With SwapBlackWhite, only exact white and exact black trade places: (255,255,255)
        /// becomes black, while (254,255,255) stays as it is. The result is always opaque.
        /// </summary>
        private Color AcadColor2SysColor (IAcadAcCmColor color)
        {
            if (color == null)
            {
                return Color.White;
            }

            if (m_importOptions.IgnoreColors)
            {
                return Color.Black;
            }

            Color _result = Color.FromArgb (color.Red, color.Green, color.Blue);

            if (m_importOptions.SwapBlackWhite)
            {
                // The components are compared because Color equality also tells named from unnamed
                // colors, so a FromArgb white would not equal Color.White.
                if ((_result.R == Color.White.R) && (_result.G == Color.White.G) && (_result.B == Color.White.B))
                {
                    return Color.Black;
                }
                else if ((_result.R == Color.Black.R) && (_result.G == Color.Black.G) && (_result.B == Color.Black.B))
                {
                    return Color.White;
                }
            }

            return (_result);
        }
        
        /// <summary>
        /// Expects a boxed double array of exactly three values. Anything else, such as a
        /// two-element array, gives null.
        /// </summary>
        private static Vector3 AcadPoint2V3D (object point)
        {
            double[] _points = point as double[];
            if ((_points != null) && (_points.Length == 3))
            {
                return new Vector3 (_points[0], _points[1], _points[2]);
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Reads x,y pairs. The loop bound drops a trailing odd value. Input that is not a double
        /// array gives null.
        /// </summary>
        private static Poly2 AcadPointList2Poly2 (object pointList, bool closed)
        {
            double[] _points = pointList as double[];
            if (_points != null)
            {
                Poly2 _result = new Poly2();

                for (int i = 0; i < _points.Length-1; i += 2)
                {
                    _result.Points.Add (new Vector2 (_points[i], _points[i+1]));
                }

                _result.Closed = closed;

                // A closing point that repeats the first one is removed, and the polygon is marked
                // closed even if the flag was false. For example, [0,0, 1,0, 1,1, 0,0] yields
                // three points, closed.
                if (_result.PointCount > 0)
                {
                    if (_result.Points[0].NearEqual (_result.Points[_result.PointCount-1]))
                    {
                        _result.Points.RemoveAt (_result.PointCount-1);
                        _result.Closed = true;
                    }
                }

                return (_result);
            }
            else
            {
                return (null);
            }
        }

        /// <summary>
        /// Reads x,y,z triples. The Length-2 bound drops an incomplete trailing triple, so 7 values
        /// give 2 points. A repeated closing point is handled as in the Poly2 version.
        /// </summary>
        private static Poly3 AcadPointList2Poly3 (object pointList, bool closed, bool checkSelfIntersection)
        {
            double[] _points = pointList as double[];
            if (_points != null)
            {
                Poly3 _result = new Poly3();

                for (int i = 0; i < _points.Length-2; i += 3)
                {
                    _result.Points.Add (new Vector3 (_points[i], _points[i+1], _points[i+2]));
                }

                _result.Closed = closed;

                if (_result.PointCount > 0)
                {
                    if (_result.Points[0].NearEqual (_result.Points[_result.PointCount-1]))
                    {
                        _result.Points.RemoveAt (_result.PointCount-1);
                        _result.Closed = true;
                    }
                }

                // Only a 4-point shape gets repair attempts. Swap is applied first to indices 2
                // and 3, then, after undoing that, to 1 and 2, then to 0 and 1, and the first
                // order that no longer crosses itself is returned. For corners given as
                // (0,0),(1,0),(0,1),(1,1), the first swap yields the square
                // (0,0),(1,0),(1,1),(0,1).
                if (checkSelfIntersection && _result.IsSelfIntersecting)
                {
                    if (_result.PointCount == 4)
                    {
                        _result.Points[2].Swap (_result.Points[3]);
                        if (!_result.IsSelfIntersecting)
                        {
                            return (_result);
                        }
                        _result.Points[2].Swap(_result.Points[3]);
                        _result.Points[1].Swap (_result.Points[2]);
                        if (!_result.IsSelfIntersecting)
                        {
                            return (_result);
                        }
                        _result.Points[1].Swap(_result.Points[2]);
                        _result.Points[0].Swap (_result.Points[1]);
                    }

                    // Covers both a 4-point shape still crossing after the third swap and any
                    // other point count. Either way the shape is replaced by a rectangle spanning
                    // its bounding box.
                    if (_result.IsSelfIntersecting)
                    {
                        BBox3 _bbox = _result.GetBBox();
                        return Poly3.CreateShapeRectangular(_bbox.min,_bbox.max);
                    }
                }

                return (_result);

            }
            else
            {
                return (null);
            }
        }

        /// <summary>
        /// Scales the passed object in place. Callers do not reassign the result, so they rely on
        /// the argument being changed itself.
        /// </summary>
        private static void AdjustCoordinatesToScale(Vector3 point, double scale)
        {
            point.Scale(scale,scale,scale);
        }

        /// <summary>
        /// Same in-place scaling for a 2D polygon.
        /// </summary>
        private static void AdjustCoordinatesToScale (Poly2 poly2, double scale)
        {
            poly2.Scale(scale,scale);
        }

        /// <summary>
        /// Same in-place scaling for a 3D polygon, used for polylines, solids and splines.
        /// </summary>
        private static void AdjustCoordinatesToScale (Poly3 poly3, double scale)
        {
            poly3.Scale (scale, scale, scale);
        }

        /// <summary>
        /// Expands the given references recursively. The foreach casts every element to
        /// AcadImportBlockReference, so a References list must hold only that type.
        /// </summary>
        private void CreateV2DObjectList (AcadImportEntityList entities, V2DObjectList v2dObjectList,
                                            Vector3 origin, Matrix4 overallTransform)
        {
            foreach (AcadImportBlockReference _importEntity in entities)
            {
                // A reference is skipped when it is invisible or on a deselected layer, along with
                // everything nested below it.
                if ((_importEntity != null) && _importEntity.Visible)
                {
                    if ((_importEntity.Layer == null) || _importEntity.Layer.Selected)
                    {
                        // The referenced block is looked up by the reference's name. An unknown
                        // name or a deselected block drops the whole reference.
                        AcadImportBlock _block = m_blockList[_importEntity.Name];
                        if (_block != null)
                        {
                            if (_block.Selected)
                            {
                                Matrix4 _transform = _importEntity.GetTransformation();
                                // Combines the reference's own transformation, the parent's
                                // combined transform and a shift by minus this block's origin into
                                // one matrix. When there is no parent transform, a clone of the
                                // reference's transform is used instead.
                                Matrix4 _objTransform = ((overallTransform != null) ? _transform * overallTransform : (Matrix4)_transform.Clone()) * Matrix4.Translation (-_block.Origin);
                                foreach (AcadImportEntity _entity in _block.Entities)
                                {
                                    // Applies the same layer rule as the top level. Only
                                    // CreateV2DObject results are added here; the extra objects of
                                    // multi-object entities are produced only at the top level.
                                    if (_entity.Layer == null || _entity.Layer.Selected)
                                    {
                                        V2DObject _v2dObject = _entity.CreateV2DObject();
                                        if (_v2dObject != null)
                                        {
                                            _v2dObject.Transform (_objTransform);
                                            v2dObjectList.Add (_v2dObject);
                                        }
                                    }
                                }
                                // Nested references receive this level's combined matrix as their
                                // parent transform, so each deeper level builds on all transforms
                                // above it.
                                CreateV2DObjectList (_block.References, v2dObjectList, _block.Origin, _objTransform);
                            }
                        }
                    }
                }
            }
        }
    }

    #endregion
}
