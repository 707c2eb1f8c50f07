using System;
using System.Collections;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Measurement;
using Torvolio.CyCore.Quantities;
using Torvolio.CyCore.Text;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;

using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements;

namespace Torvolio.CaltaRa.Model
{
    /// <summary>
    /// Model of building
    /// </summary>
    [Serializable]
    public class BBuilding : AECModelNode, IVolumeProvider, IAreaProvider
    {
        #region Variablen

        private readonly StoryList _stories; // List of all stories
        readonly GuidCollList _storyGuids;   // for reconstructing and serialization
        // This one is private cause of possible change of the list
        // type if the connected story is removed.
        private BStory _currentStory; // true story connected to this "User interface story".
        Guid _currentStoryGuid;       // for reconstructing and serialization

        readonly ApartmentList _apartments;  // List of all _apartments
        readonly GuidCollList _apartmentGuids;// for reconstructing and serialization
        BApartment _currentApartment; // Current _apartment to maintain.
        readonly Guid _currentApartmentGuid; // for reconstructing and serialization

        // We could assume there are 4 stories/apartments whith a normal person sketching a
        // model in a short time but we dont want a new memory allocation each time a new
        // story/apartment is added
        const int _storyListSize = 4;
        const int _apartmentListSize = 2;
        // If a new building is created the floor level is the "last"
        // story level +  the story height.
        const double _standardHeight = 2.8;

        #endregion

        #region Construction / Destruction

        /// <summary>
        /// Constructor
        /// </summary>
        public BBuilding(Document doc, IAECModelNode parentNode)
        : base(doc, parentNode)
        {
            _stories = new StoryList(_storyListSize);
            _stories.IsUnique = true;
            _storyGuids = new GuidCollList(_storyListSize);

            _apartments = new ApartmentList(_apartmentListSize);
            _apartments.IsUnique = true;
            _apartmentGuids = new GuidCollList(_apartmentListSize);

            _currentStory = null;
            _currentApartment = null;

            // Default-Properties
            BuildingProperties bProps = new BuildingProperties();
            BEnvironment environment = parentNode as BEnvironment;
            bProps.ObjectName = string.Format("{0} {1}",
                ResourceHelper.GetString("strDefaultBuildingName"),
                environment != null ? (environment.Buildings.Count + 1).ToString() : "1");

            objectProps.Add(bProps);
        }

        /// <summary>
        /// Copy-Constructor
        /// </summary>
        public BBuilding(BBuilding source)
        : base(source)
        {
            _stories = (StoryList)source.Stories.Clone();
            // The clone keeps at least one story, adding a default one at the base level if the
            // source had none.
            _storyGuids = new GuidCollList((_stories.Count > 0) ? _stories.Count : _storyListSize);

            // Add a standard-story
            if (_stories.Count == 0)
            {
                _stories.Add(
                    new BStory(this.objectDocument, this, new StoryProperties(), this.Props.BaseLevel, true));
            }
            _currentStory = _stories[0];

            _apartments = (ApartmentList)source.Apartments.Clone();
            _apartmentGuids = new GuidCollList((_apartments.Count > 0) ? _apartments.Count : _apartmentListSize);
            _currentApartment = (_apartments.Count > 0) ? _apartments[0] : null;
        }

        /// <summary>
        /// Deserialization-Constructor
        /// </summary>
        protected BBuilding(
            System.Runtime.Serialization.SerializationInfo info,
            System.Runtime.Serialization.StreamingContext context)
        : base(info, context)
        {
            _currentStoryGuid = (Guid)info.GetValue("CurrentStory", typeof(Guid));
            _storyGuids = (GuidCollList)info.GetValue("StoryGuids", typeof(GuidCollList));

            _currentApartmentGuid = (Guid)info.GetValue("CurrentApartment", typeof(Guid));
            _apartmentGuids = (GuidCollList)info.GetValue("ApartmentGuids", typeof(GuidCollList));

            // Only the GUID lists are read here. The story and apartment objects are resolved
            // later in OnReconstructReferences, after all objects exist.
            _stories = new StoryList((_storyGuids != null && _storyGuids.Count > 0) ?
                _storyGuids.Count : _storyListSize);
            _stories.IsUnique = true;

            _apartments = new ApartmentList((_apartmentGuids != null && _apartmentGuids.Count > 0) ?
                _apartmentGuids.Count : _apartmentListSize);
            _apartments.IsUnique = true;

            _currentStory = null;
            _currentApartment = null;
        }

        #endregion

        #region BFoilObject-Implementation

        /// <summary>
        /// An _object was modified --> we have to rebuild terrain
        /// </summary>
        public override void UpdateModified(BaseObjectEventArgs eventArgs)
        {
            base.UpdateModified(eventArgs);

            // Rebuild terrain if needed
            if (eventArgs.Sender == this)
            {
                if (eventArgs.Description == BaseObjectEventDescription.obedLevel && eventArgs.Reactive == false)
                {
                    BEnvironment env = AECManager.GetEnvironment(objectDocument);
                    if (env != null && env.Terrain.TerrainObject != null)
                    {
                        env.Terrain.TerrainObject.Rebuild(false);
                    }
                }
            }
        }

        public override bool IsMutableBy(Modifications modification)
        {
            return false;
        }

        /// <summary>
        /// Type description of _building
        /// </summary>
        public override string GetTypeName(Torvolio.CyGUI.Base.TypeNameCase nameCase)
        {
            switch (nameCase)
            {
            case Torvolio.CyGUI.Base.TypeNameCase.SINGULAR:
                {
                    return ResourceHelper.GetString("strBuildingSingular");
                }
            case Torvolio.CyGUI.Base.TypeNameCase.PLURAL:
                {
                    return ResourceHelper.GetString("strBuildingPlural");
                }
            case Torvolio.CyGUI.Base.TypeNameCase.GENITIVE:
                {
                    return ResourceHelper.GetString("strBuildingGenitive");
                }
            default:
                {
                    return base.GetTypeName(nameCase);
                }
            }
        }

        // called from document
        protected override void OnDocumentBaseObjectModified(Document sender, BaseObjectEventArgs eventArgs)
        {
            if (eventArgs == null || eventArgs.Sender != this)
            {
                return;
            }

            base.OnDocumentBaseObjectModified(sender, eventArgs);

            switch (eventArgs.Description)
            {
            case BaseObjectEventDescription.obedUndoDelete:
            case BaseObjectEventDescription.obedUndoAdd:
            case BaseObjectEventDescription.obedReorderedChildrenRemoved:
            case BaseObjectEventDescription.ObjectDocRemoved: // the document's removal of the building
            {
                // Undo of add or delete first removes all stories without undo, and then the
                // restored building reinserts its own stories.
                RemoveAllStories(Document.UndoMode.Without);
                BBuilding undoBuilding = eventArgs.Data as BBuilding;
                if(undoBuilding != null)
                {
                    undoBuilding.UndoEventHandler(eventArgs);
                }
                break;
            }
            case BaseObjectEventDescription.obedReorderedChildrenAdded:
            case BaseObjectEventDescription.ObjectUndoInserted: // the document's undo insert of the building
                this.UndoEventHandler(eventArgs);
                break;
            }
        }

        // Used for Undo
        public override object CloneUndo()
        {
            return new BBuilding(this);
        }

        // Used for Serialization
        public override void OnReconstructReferences()
        {
            base.OnReconstructReferences();

            // Insert all stories
            bool needCallback = false;
            // Stories that are already in the document are reused. Unknown GUIDs get placeholder
            // stories, which are completed in OnReconstructedReferences once all foils are loaded.
            foreach (Guid storyGuid in _storyGuids)
            {
                BaseObject existingObj = Document.FindBaseObjectByGuid(storyGuid) as BaseObject;
                if (existingObj is BStory && !_stories.Contains(existingObj as BStory))
                {
                    _stories.Add(existingObj as BStory);
                    continue;
                }
                // No UN_DO-Registration --> when we open a document we do not have an undo-buffer
                BStory story = new BStory(objectDocument, this, 0.0, storyGuid);
                _stories.Add(story);
                needCallback = true;
            }
            // Sorting is postponed until the placeholders have received their foils and levels.
            if (needCallback)
            {
                objectFoil.ReconstructedReferences += new EventHandler(this.OnReconstructedReferences);
            }

            // Check data
            if (_stories.Count == 0)
            {
                Logging.Log(this, "OnReconstructReferences",
                    "No stories in this building!",
                    LoggingType.DEBUG);
            }
            else if (_currentStoryGuid == Guid.Empty)
            {
                // Old state (<prior to 2006 V4.x) store no current
                // story. We init it with the first story in _building.
                _currentStory = _stories[0];
            }
            else
            {
                // Set to current story
                foreach (BStory story in _stories)
                {
                    if (story.ObjectGuid == _currentStoryGuid)
                    {
                        _currentStory = story;
                        break;
                    }
                }
            }

            // Insert all _apartments
            foreach (Guid apartmentGuid in _apartmentGuids)
            {
                BaseObject existingObj = Document.FindBaseObjectByGuid(apartmentGuid) as BaseObject;
                if (existingObj is BApartment && !_apartments.Contains(existingObj as BApartment))
                {
                    _apartments.Add(existingObj as BApartment);
                    continue;
                }
            }

            // Check data
            if (_apartments.Count == 0)
            {
                _currentApartment = null;
            }
            else if (_currentApartmentGuid == Guid.Empty)
            {
                // Old state (prior to 2006 V4.x) store no current
                // apartment. We init it with the first apartment in _building.
                _currentApartment = _apartments[0];
            }
            else
            {
                // Set to current apartment
                foreach (BApartment apartment in _apartments)
                {
                    if (apartment.ObjectGuid == _currentApartmentGuid)
                    {
                        _currentApartment = apartment;
                        break;
                    }
                }
            }

            // If we do not need a callback then sort the stories, otherwise
            // it's done in the imported handler
            if (!needCallback)
            {
                SortStoriesDescending();
            }
        }

        #endregion

        #region BAECObject-Implementation ... Copy, Rotation

        public override object Clone()
        {
            BBuilding ret = new BBuilding(this)
            {
                objectGuid = Guid.NewGuid()
            };
            return ret;
        }

        public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
        {
            // Rotation about z axis only
            if (axis.z != 1)
            {
                return;
            }

            base.Rotate(center, axis, angle, false);
        }

        #endregion

        #region Properties

        /// <summary>
        /// This is the level of the first story in the list, or 0 when there are none.
        /// </summary>
        public override double Level
        {
            get
            {
                if (_stories != null && _stories.Count > 0)
                {
                    return _stories[0].Level;
                }
                return 0.0d;
            }
        }

        /// <summary>
        /// Environment the building belongs to.
        /// </summary>
        public BEnvironment Environment
        {
            get
            {
                return parent as BEnvironment;
            }
        }

        /// <summary>
        /// All apartments of the building.
        /// </summary>
        public ApartmentList Apartments
        {
            get
            {
                return _apartments;
            }
        }

        /// <summary>
        /// Current apartment to maintain.
        /// </summary>
        public BApartment CurrentApartment
        {
            get
            {
                return _currentApartment;
            }
            set
            {
                _currentApartment = value;
            }
        }

        /// <summary>
        /// All stories of the building.
        /// </summary>
        public StoryList Stories
        {
            get
            {
                return _stories;
            }
        }

        /// <summary>
        /// Current story; setting it activates the story's current foil in the active view map.
        /// </summary>
        public BStory CurrentStory
        {
            get
            {
                return _currentStory;
            }
            set
            {
                _currentStory = value;
                if (_currentStory != null)
                {
                    Torvolio.CyCore.IViewMap actMap = Torvolio.CyCore.Application.ActiveViewMap;
                    if (actMap != null)
                    {
                        bool foilChanged = actMap.ActiveFoil != _currentStory.CurrentFoil;
                        actMap.ActiveFoil = _currentStory.CurrentFoil;
                        if (foilChanged)
                        {
                            objectDocument.UpdateAllViews(ViewUpdateReason.ActiveFoilChanged, actMap);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Properties of the building.
        /// </summary>
        public BuildingProperties Props
        {
            get
            {
                return objectProps.GetTypedObject(typeof(BuildingProperties)) as BuildingProperties;
            }
        }

        /// <summary>
        /// Returns all _objects in the _building.
        /// </summary>
        public BaseObjectCollList GetObjects(bool transform)
        {
            BaseObjectCollList list = new BaseObjectCollList();
            foreach (BStory story in _stories)
            {
                list.AddRange(story.GetObjects(transform));
            }
            return list;
        }

        /// <summary>
        /// Returns a cumulated solid of all story's outline solids (from bottom to top).
        /// </summary>
        public Solid GetOutlineSolid()
        {
            Solid ret = null;
            try
            {
                for (int i = 0; i < _stories.Count; i++)
                {
                    BStory story = _stories[i];
                    Poly2List outlines = story.GetOutlineContours();
                    if (outlines == null || outlines.Count == 0)
                    {
                        continue;
                    }
                    foreach (Poly2 outline in outlines)
                    {
                        outline.Winding = Torvolio.CyMath.Util.WindingRule.CCW;
                        Poly3 planeCont = new Poly3(outline, story.Level);
                        double height = story.Height;
                        // Stories with zero or negative height are extruded with the 2.8 default,
                        // so they still contribute a solid.
                        if (height <= 0.0d)
                        {
                            height = _standardHeight;
                        }
                        Vector3 stopPosition = new Vector3(0.0d, 0.0d, height);
                        Solid ext = null;

                        // ext --> "extruded"
                        if (planeCont.UserValidation(
                            Poly3.UserValidationFlags.CheckSize |
                            Poly3.UserValidationFlags.CheckIntersectionSelf |
                            Poly3.UserValidationFlags.CheckWathlingsDirection,
                            false
                            ))
                        {
                            ext = new Solid();
                            ext.Sweep(planeCont, stopPosition);
                        }

                        if (ext != null)
                        {
                            if (ret == null)
                            {
                                ret = ext;
                            }
                            else
                            {
                                ret += ext;
                            }
                        }
                    } // end foreach outline
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return null;
            }
            return ret;
        }

        public double GetHeight()
        {
            double result = 0.0d;
            bool noRoofs = true;
            // roofs first
            BaseObjectCollList structs = AECManager.GetEnvironment(Document).GetObjects(ObjectSearchScope.Document, null, typeof(Torvolio.CaltaRa.Elements.BaseRoof), true);
            foreach(IBaseObject obj in structs)
            {
                Torvolio.CaltaRa.Elements.BaseRoof roof = (Torvolio.CaltaRa.Elements.BaseRoof)obj;
                if (this == roof.ParentStory.Building)
                {
                    noRoofs = false;
                    // Ridge tiles add half their diameter on top of the cladding.
                    double max = roof.RoofCladdingTop.Max.z + (roof.RoofProps.CladdingProps.WithRidgeTiles ? roof.RoofProps.CladdingProps.RidgeTilesDiameter  / 2.0d : 0);
                    double top = max + roof.Level + roof.ParentStory.Level;
                    if (result < top)
                        result = top;
                }
            }
            // If any roof belongs to this building, the height is the highest roof top minus the
            // bottom story level. Otherwise it is the sum of the story heights.
            if(!noRoofs)
            {
                result -= Level;
            }
            else
            {
            for(int n = 0; n < _stories.Count; n++)
            {
                BStory story = _stories[n];
                result += story.Props.Height;
            }
            }
            return result;
        }

        /// <summary>
        /// Returns a collection of all story's outline solids.
        /// </summary>
        public SolidCollList GetOutlineSolids()
        {
            SolidCollList ret = new SolidCollList();
            // The bottom story is lowered by 0.01 and the top story is extended by 0.01, so the
            // combined outline reaches slightly past the building on both ends. Example: a single
            // story at level 0.0 with height 2.8 is extruded from -0.01 to 2.8 high plus 0.01.
            double _heightOffset = (0.01);
            for (int i = 0; i < _stories.Count; i++)
            {
                BStory story = _stories[i];
                Poly2List outlines = story.GetOutlineContours();
                if (outlines == null || outlines.Count == 0)
                {
                    continue;
                }
                foreach (Poly2 outline in outlines)
                {
                    outline.Winding = Torvolio.CyMath.Util.WindingRule.CCW;
                    Poly3 planeCont = new Poly3(outline, (i == 0) ? story.Level - _heightOffset : story.Level);
                    Solid ext = new Solid();
                    ext.Sweep(planeCont, new Vector3(0.0d, 0.0d, story.Height + ((i == 0) ? _heightOffset : 0.0d) + ((i == _stories.Count - 1) ? _heightOffset : 0.0d)));
                    ret.Add(ext);
                } // end foreach outline
            }
            return ret;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Move the adjacent-story of sourceStory and all stories above or below
        /// this story
        /// </summary>
        public void NewStoryRelocateAdjacent(BStory sourceStory, double newStoryHeight, bool above)
        {
            BStory adjacent = GetAdjacentStory(sourceStory, above);
            if (adjacent == null)
            {
                return;
            }
            int indexOfStory = _stories.IndexOf(sourceStory);
            // Every story beyond the source, in the chosen direction, shifts by the full new-story
            // height. Example: adding a 2.8 story above index 1 out of 4 moves indices 2 and 3 up
            // by 2.8.
            Vector3 offset = new Vector3 (0, 0, above ? newStoryHeight : -newStoryHeight);
            int step = above ? 1 : -1;
            indexOfStory += step;

            // The loop body runs once before the bounds are checked. This is safe only because
            // GetAdjacentStory has already confirmed that a neighbour exists at indexOfStory.
            do
            {
                _stories[indexOfStory].Move(offset, false);
                indexOfStory += step;
            } while (indexOfStory >= 0 && indexOfStory < _stories.Count);
        }

        public bool RelocateAdjacentStories(BStory sourceStory, double offsetLevel, double offsetHeight, bool fromUndo)
        {
            // Series of work to do:
            // 1.... move the adjacent through anchors (need undo)
            // 2.... move all stories above or below with offset (need undo)

            // check for illegal positions
            int sourceIndex = _stories.IndexOf(sourceStory);
            BStory adjacentStoryAbove = GetAdjacentStory(sourceStory, true);
            BStory adjacentStoryBelow = GetAdjacentStory(sourceStory, false);

            if (adjacentStoryAbove == null && adjacentStoryBelow == null)
            {
                // only one story in building
                return true;
            }
            if (adjacentStoryAbove == null && Torvolio.CyMath.Util.NearZero(offsetLevel))
            {
                // topmost story without level change
                return true;
            }
            double diff = 0.0d;
            bool forceShift = true; // move all above
            bool forceShiftBelow = true; // move all below
            bool stretch = (adjacentStoryAbove != null);
            if (adjacentStoryAbove != null)
            {
                // diff is the total movement of the source story's top. Example: a level offset of
                // 0.2 plus a height offset of 0.3 moves the top by 0.5.
                diff = offsetLevel + offsetHeight;
                // If the source top would reach or pass the adjacent story's top, shrinking the
                // story above is not possible and it has to move instead.
                if (sourceStory.Level + sourceStory.Height + diff >= adjacentStoryAbove.Level + adjacentStoryAbove.Height)
                {
                    stretch = false;
                    // would "collide" in sorted list so move the adjacent above
                }
            }
            bool stretchBelow = (adjacentStoryBelow != null);
            if (adjacentStoryBelow != null)
            {
                // The story below can only be stretched if its height stays positive after
                // absorbing the level change. Example: a height of 2.8 with an offset of -3.0
                // cannot be stretched.
                stretchBelow = (adjacentStoryBelow.Height + offsetLevel) > 0.0d;
            }

            bool stretchAboveDialog = true;
            bool stretchBelowDialog = true;
            // If neither neighbour can stretch, only a yes/no translation dialog is shown.
            // Choosing to translate still moves all stories, because both forceShift flags remain
            // true.
            if (!stretch && !stretchBelow)
            {
                if (!fromUndo)
                {
                    TranslateStoriesDialog transDialog = new TranslateStoriesDialog();
                    if (transDialog.ShowDialog() == System.Windows.Forms.DialogResult.Cancel)
                    {
                        return false;
                    }
                    if (!transDialog.Translate)
                    {
                        return true;
                    }
                }
            }
            else
            {
                if (!fromUndo)
                {
                    AdjustStoriesDialog dialog =
                        new AdjustStoriesDialog(adjacentStoryAbove != null, adjacentStoryBelow != null, stretch, stretchBelow);
                    if (dialog.ShowDialog() == System.Windows.Forms.DialogResult.Cancel)
                    {
                        return false;
                    }
                    forceShift = dialog.TranslateStoriesAbove;
                    forceShiftBelow = dialog.TranslateStoriesBelow;
                    // Option index 2 in either dialog group means "leave that side untouched".
                    stretchAboveDialog = dialog.OptAbove.CheckedIndex != 2;
                    stretchBelowDialog = dialog.OptBelow.CheckedIndex != 2;
                }
                else
                {
                    // During undo no dialog is shown, so only the single adjacent story is
                    // adjusted and nothing is shifted as a whole.
                    forceShift = false;
                    forceShiftBelow = false;
                }
            }

            // View updates are suspended while several stories move. They are re-enabled in
            // finally only if this call was the one that disabled them.
            bool enableAfterwardsDialog = Document.DisableAllViewMans(ViewMan.DefaultViewManUpdateFlags);

            try
            {
                if (adjacentStoryAbove != null && stretchAboveDialog)
                {
                    if (forceShift)
                    {
                        // Shift all stories from sourcestory+1 to above
                        Vector3 shiftUp = new Vector3(0, 0, diff);
                        for (int index = sourceIndex + 1; index < _stories.Count; index++)
                        {
                            _stories[index].Move(shiftUp, false);
                        }
                    }
                    else
                    {
                        // Only shift adjacent one above and resize it
                        adjacentStoryAbove.Props.Level += diff;
                        adjacentStoryAbove.AdjustLevel(diff);

                        adjacentStoryAbove.Height -= diff;
                        adjacentStoryAbove.AdjustHeight(-diff);
                    }
                }

                if (adjacentStoryBelow != null && stretchBelowDialog)
                {
                    if (forceShiftBelow)
                    {
                        // Shift all stories below new storey
                        Vector3 shiftBelow = new Vector3(0, 0, offsetLevel);
                        for (int index = sourceIndex - 1; index >= 0; index--)
                        {
                            _stories[index].Move(shiftBelow, false);
                        }
                    }
                    else
                    {
                        // Shift only the adjacent at the bottom
                        adjacentStoryBelow.Height = sourceStory.Level + offsetLevel - adjacentStoryBelow.Level;
                        adjacentStoryBelow.AdjustHeight(offsetLevel);
                    }
                }
            }
            finally
            {
                if (enableAfterwardsDialog)
                {
                    Document.EnableAllViewMans(true);
                }
            }
            return true;
        }

        /// <summary>
        /// Add a _apartment
        /// </summary>
        public void AddApartment(ApartmentProperties apartmentProps)
        {
            BApartment newApartment = new BApartment(Document, apartmentProps, this);
            Document.Insert(newApartment, Foil);
            _apartments.Add(newApartment);
            _currentApartment = newApartment;
        }

        /// <summary>
        /// Add a _apartment
        /// </summary>
        public void AddApartment(BApartment apartment)
        {
            if (apartment == null)
            {
                throw new BaseArgumentNullException("apartment");
            }
            _apartments.Add(apartment);
            _currentApartment = apartment;
        }

        /// <summary>
        /// Add a story
        /// </summary>
        public void AddStory()
        {
            BStory newStory = new BStory(Document, this, new StoryProperties(), this.Props.BaseLevel, true);
            _stories.Add(newStory);
            _currentStory = newStory;
        }

        /// <summary>
        /// Add a story
        /// </summary>
        public void AddStory(BStory story)
        {
            if (story == null)
            {
                throw new BaseArgumentNullException("story");
            }
            if (story.ReInsertIndex >= 0)
            {
                _stories.Insert(story.ReInsertIndex, story);
            }
            else
            {
                _stories.Add(story);
            }
            _currentStory = story;
        }

        public void AddStory(BStory adjacentStory, BStory newStory, bool above)
        {
            if (adjacentStory == null)
            {
                throw new BaseArgumentNullException("adjacentStory");
            }
            if (newStory == null)
            {
                throw new BaseArgumentNullException("newStory");
            }

            int storyIndex = _stories.IndexOf(adjacentStory);

            if (above)
            {
                if (storyIndex == _stories.Count - 1)
                {
                    _stories.Add(newStory);
                    return;
                }

                _stories.Insert(storyIndex + 1, newStory);
            }
            else
            {
                _stories.Insert(storyIndex, newStory);
            }
        }

        public BaseObjectCollList CollectOneWayReferences(BFoil foil, StoryTransferProperties transferProps)
        {
            BaseObjectCollList oneWayRefs = new BaseObjectCollList();
            foreach (IBaseObject baseObject in foil.BaseObjectList)
            {
                BaseObject foilObject = (BaseObject)baseObject;
                if (!this.MayCopyObjectToNewStory(foilObject, transferProps, null, true)
                    || foilObject is BaseCeiling || foilObject is BaseFloor || foilObject is BaseSurfaceArea)
                {
                    continue;
                }
                bool ignoreRefs = false;
                AECElement el = foilObject as AECElement;
                if (el != null)
                {
                    ignoreRefs = el.IsTreeElement && el.IsRootOfTree;
                }
                // Add to _list only if the reference can't be resolved by
                // deep copy. This means if the referenced _object also will be
                // transferred and this transfer contains the flags if contained
                // references should be linked or copied.
                bool addToOneWayRefs = false;
                // The object is listed as a one-way reference as soon as one of its references
                // points to a transferable object that does not refer back to it. Root tree
                // elements are never listed.
                foreach (Guid refId in foilObject.ReferencedGuids)
                {
                    // Find the referenced base_object
                    BaseObject refObject = (BaseObject)Document.FindBaseObjectByGuid(refId);
                    if (refObject != null
                        && MayCopyObjectToNewStory(refObject, transferProps, null, false)
                        && !refObject.ReferencedGuids.Contains(foilObject.ObjectGuid) // if this is true avody infinte loop in case of elements references each other
                        && !ignoreRefs)
                    {
                        // referenced _object will also be transferred! Do not
                        // add it as onewayreference
                        // Set flag to add _object to _list
                        addToOneWayRefs = true;
                        break;
                    }
                    // otherwise: the referenced _object will not be
                    // transferred and oneway reference must be stored
                }
                if (addToOneWayRefs)
                {
                    // We have to copy this _object because at least one of
                    // the referenced _objects could not be resolved in the
                    // deep copy transfer.
                    oneWayRefs.Add(foilObject);
                }
            }
            return oneWayRefs;
        }

        private void AddStoryObject(BaseObjectCollList list, BaseObject sourceObject, BaseObject newObject,
            StoryTransferProperties transferProps, BFoil foil,
            GuidCollList oldGuids, GuidCollList newGuids)
        {
            foreach (IBaseObject baseObj in list)
            {
                BaseObject foilObject = (BaseObject)baseObj;
                if (this.MayCopyObjectToNewStory(foilObject, transferProps, null, false))
                {
                    // Only objects that refer to the source object are cloned or rewired. oldGuids
                    // and newGuids stay index-aligned, so each original maps to exactly one clone.
                    if (foilObject.ReferencedGuids.Contains(sourceObject.ObjectGuid))
                    {
                        // OneWayRef must be adjusted
                        if (oldGuids.Contains(foilObject.ObjectGuid))
                        {
                            int addedIndex = oldGuids.IndexOf(foilObject.ObjectGuid);
                            BaseObject objectAdded = (BaseObject) foil.BaseObjectList[newGuids[addedIndex]];
                            if (objectAdded != null)
                            {
                                objectAdded.ExChangeReference(sourceObject, newObject);
                            }
                            continue;
                        }

                        oldGuids.Add(foilObject.ObjectGuid);
                        BaseObject clonedObject = (BaseObject)foilObject.Clone();
                        clonedObject.Document = this.Document;
                        newGuids.Add(clonedObject.ObjectGuid);

                        foil.AddBaseObject(clonedObject);
                        clonedObject.ExChangeReference(sourceObject, newObject);
                    }
                }
            }
        }
        private void AddStoryElements(BaseObjectCollList list, AECElement oldElement, AECElement newElement,
            StoryTransferProperties transferProps, BFoil foil,
            GuidCollList oldGuids, GuidCollList newGuids)
        {
            this.AddStoryObject(list, oldElement, newElement, transferProps, foil, oldGuids, newGuids);
            int j = 0;

            // j advances only over children that were copied, which matches how CloneWithChildren
            // skips children it does not transfer. This relies on both child lists keeping the
            // same order.
            for (int i = 0; i < oldElement.Children.Count; i++)
            {
                AECElement oldchildElement = (AECElement)oldElement.Children[i];

                if (this.MayCopyObjectToNewStory(oldchildElement, transferProps, null, false))
                {
                    AECElement newChildElem = null;
                    if (j < newElement.Children.Count)
                        newChildElem = (AECElement)newElement.Children[j];
                    j++;
                    if (newChildElem != null)
                    {
                        this.AddStoryElements(list, oldchildElement, newChildElem, transferProps, foil, oldGuids, newGuids);
                    }
                }
            }
        }
        private void CopyStoryElementsToFoil(AECElement element,
            StoryTransferProperties transferProps, BFoil foil,
            BaseObjectCollList oneWayRefs, GuidCollList oldGuids,
            GuidCollList newGuids)
        {
            // Child types that refuse transfer are removed from the shared transfer list, so later
            // objects in the same AddStory call are affected too.
            foreach (IAECElement child in element.Children)
            {
                AECElement childElement = (AECElement)child;
                Type childType = child.GetType();
                if (!childElement.TransferToNewStory())
                {
                    int childIndex = transferProps.ObjectTransferList.IndexOf(childType);
                    if (childIndex >= 0)
                    {
                        transferProps.ObjectTransferList.RemoveAt(childIndex);
                    }
                }

            }
            AECElement newElement = element.CloneWithChildren(transferProps.ObjectTransferList, true);

            foil.AddBaseObject((BaseObject)newElement);

            ((BaseObject)newElement).Document = ((BaseObject)foil).Document;
            BaseStair stair = newElement as BaseStair;
            if (stair != null)
            {
                BFoilAEC foilAEC = foil as BFoilAEC;
                if (foilAEC != null)
                {
                    stair.ParentStory = (foilAEC).Story;
                }
            }

            SetFoilOfChildren(newElement, foil);
            AddStoryElements(oneWayRefs, element, newElement, transferProps, foil, oldGuids, newGuids);
        }

        /// <summary>
        /// This method is used to copy an object from origin foil to new foil of new story.
        /// In case of references to other objects the references will be solved deep copy or one way link.
        /// The link between oneway in foil objects will be created on base of collected OneWay references.
        /// </summary>
        /// <param name="foilObject">Origin foil object</param>
        /// <param name="transferProps">Transfer properties</param>
        /// <param name="newFoil">New foil of new story</param>
        /// <param name="oneWayRefs">Collection of oneway refs</param>
        /// <param name="oldGuids">Collecion of copied objects</param>
        /// <param name="newGuids">Collecion of copied and newly agglomerated objects</param>
        public void CopyObjectToNewFoil(BaseObject foilObject, StoryTransferProperties transferProps,
            BFoil newFoil, BaseObjectCollList oneWayRefs, GuidCollList oldGuids, GuidCollList newGuids)
        {
            AECElement element = foilObject as AECElement;
            if (element != null)
            {
                this.CopyStoryElementsToFoil(element, transferProps, newFoil, oneWayRefs, oldGuids, newGuids);
                return;
            }

            if (!this.MayCopyObjectToNewStory(foilObject, transferProps, oneWayRefs, true))
            {
                return;
            }
            BaseObject newObject = (BaseObject)foilObject.Clone();
            newFoil.AddBaseObject(newObject);
            if (newObject.Document != Document)
            {
                newObject.Document = Document;
            }
            this.AddStoryObject(oneWayRefs, foilObject, newObject, transferProps, newFoil, oldGuids, newGuids);
        }

        /// <summary>
        /// Add a story with transfer-flags.
        /// </summary>
        public bool AddStory(BStory newStory, StoryTransferProperties transferProps)
        {
            if (newStory == null)
            {
                throw new BaseArgumentNullException("newStory");
            }
            if (transferProps == null)
            {
                throw new BaseArgumentNullException("transferProps");
            }
            if (transferProps.SourceStory == null)
            {
                throw new BaseArgumentNullException("transferProps.SourceStory");
            }

            // Adjust story positions when there will be collisions
            NewStoryRelocateAdjacent(transferProps.SourceStory, transferProps.StoryProps.Height, transferProps.Above);

            bool enableAfterwardsDialog = Document.DisableAllViewMans(ViewMan.DefaultViewManUpdateFlags);
            BEnvironment env = AECManager.GetEnvironment(Document);

            Document.DocUndoManager.OpenEntry(Torvolio.CyCore.UndoRedo.UndoManager.UndoType.Undo, ResourceHelper.GetString("strNewStory"));
            // The new story's level starts at the source story's level and moves by this offset.
            // Above, it moves up by the source story's height; below, it moves down by the new
            // story's own height. Example: source at 3.0 with height 2.8 and adding above gives
            // 5.8; adding below with a new height of 2.5 gives 0.5.
            double heightOffset = (transferProps.Above) ? transferProps.SourceStory.Height : -newStory.Height;
            newStory.Props.Level = newStory.Props.Level + heightOffset;
            int cntFoils = 0;

            try
            {
                foreach (Guid foilGuid in transferProps.FoilTransferGuids)
                {
                    BFoil sourceFoil = Document.FindBaseObjectByGuid(foilGuid) as BFoil;
                    if (sourceFoil == null)
                    {
                        continue;
                    }

                    WorkingPlane newWp = new WorkingPlane(sourceFoil.WorkingPlane);
                    newWp.PlanePoint.z = sourceFoil.WorkingPlane.PlanePoint.z + heightOffset;

                    // Create new foil
                    BFoilAEC newFoil = new BFoilAEC(Document, newStory, sourceFoil.Name, newWp);
                    if (sourceFoil is BFoilAEC)
                    {
                        (newFoil).Props.Level = (sourceFoil as BFoilAEC).Props.Level;
                    }

                    newStory.CurrentFoil = newFoil;

                    // Get all one way references
                    // oneWayRefs --> Die Referenzen können nicht durch ein deep-copy in den
                    // Zielfoil gelöst werden. Referenzen auf Objekte auf die nicht umkopiert
                    // werden (z.B. eine Decke im WallHelper-Modus)
                    BaseObjectCollList oneWayRefs = CollectOneWayReferences(sourceFoil, transferProps);

                    GuidCollList oldGuids = new GuidCollList();
                    GuidCollList newGuids = new GuidCollList();
                    int firstRoomIndex = newStory.Rooms.Count;

                    foreach (IBaseObject baseObj in sourceFoil.BaseObjectList)
                    {
                        BaseObject foilObject = (BaseObject)baseObj;

                        try
                        {
                            if (!this.MayCopyObjectToNewStory(foilObject, transferProps, oneWayRefs, true))
                            {
                                continue;
                            }
                            this.CopyObjectToNewFoil(foilObject, transferProps, newFoil, oneWayRefs, oldGuids, newGuids);
                        }
                        catch (Exception ex)
                        {
                            Logging.Log(this, ex);
                        }
                    }

                    if (transferProps.ObjectTransfer == StoryTransferProperties.ObjectTransferType.All || transferProps.ObjectTransferList.Contains(typeof(BaseWall)))
                    {
                        // Create copies of all rooms
                        foreach (BRoom sourceRoom in transferProps.SourceStory.Rooms)
                        {
                            if (sourceRoom.Foil != sourceFoil)
                            {

                                continue;
                            }

                            try
                            {
                                // Create new room
                                BRoom roomClone = new BRoom(Document, newStory, sourceRoom.Contour, null);
                                roomClone.Props.ObjectName = sourceRoom.Props.ObjectName;
                                roomClone.Foil = newFoil;
                                roomClone.CreateFloor(newFoil, false, null);
                                roomClone.Floor.AdoptPropertiesFrom(sourceRoom.Floor);
                                roomClone.Floor.Thickness = (newStory.Props.FloorHeightPreset);
                                newFoil.AddBaseObject(roomClone.Floor);

                                // Inventory-Text
                                BRoomText textClone = sourceRoom.FindChildText();
                                if (textClone != null)
                                {
                                    new BRoomText(textClone, roomClone);
                                }
                                else
                                {
                                    new BRoomText(Document, roomClone,
                                        Torvolio.CyCore.Application.ActiveView, BRoom.DefaultTextProperties);
                                }

                                // Tell the new story
                                newStory.Rooms.Add(roomClone);

                                // Get all wall-segments without window-&-door-openings.
                                sourceRoom.GetWallSegments(sourceFoil);
                                WallSegmentList newSegments = sourceRoom.GetWallSegments(newFoil);

                                // The new contour from segments
                                roomClone.AssignWallSegments(newSegments);

                                // Set dependencies of wall segments in the new story to
                                // each other so that we can move dependant wall segments later.
                                if(newSegments.Count > 0)
                                    Elements.Wall.WallIntersector.SetNextSegments(newSegments[0].WallSide.Owner, newFoil, newStory);
                            }
                            catch (Exception ex)
                            {
                                Logging.Log(this, ex);
                            }
                        } // end of copying rooms
                    }
                    // The story is put into the list only once, on the first foil that resolves.
                    // If no foil resolves, the story is added to the list after the loop.
                    if (cntFoils == 0)
                    {
                        // No floor-/ceiling-plates so far --> Profiles of the new
                        // story are empty!
                        AddStory(transferProps.SourceStory, newStory, transferProps.Above);
                    }
                    ++cntFoils;

                    // Set dependencies of the new moved collected _objects
                    BaseObjectCollList measures = new BaseObjectCollList();
                    // This loops over a copy of the foil's object list because moving objects can
                    // change the list itself.
                    foreach (IBaseObject baseObj in new BaseObjectCollList((newFoil).BaseObjectList))
                    {
                        BaseObject foilObject = (BaseObject)baseObj;
                        try
                        {
                            if (!this.MayCopyObjectToNewStory(foilObject, transferProps, null, true))
                            {
                                continue;
                            }

                            if (foilObject is BMeasure)
                            {
                                measures.Add(foilObject);
                            }

                            MoveBasicObject(newStory, transferProps.SourceStory, foilObject, heightOffset);
                        }
                        catch (Exception ex)
                        {
                            Logging.Log(this, ex);
                        }
                    }

                    newStory.SetDependencies(newFoil);

                    foreach (IBaseObject baseObject in measures)
                    {
                        ((BMeasure)baseObject).InsertionBeforeUpdate = true;
                    }
                    // Insert copied _objects into new foil.
                    Document.Insert(newFoil, null, Document.UndoMode.Without);

                    foreach (IBaseObject baseObject in measures)
                    {
                        BMeasure measure = (BMeasure)baseObject;
                        try
                        {
                            Document.ViewManRemove(measure, false);
                            measure.InsertionBeforeUpdate = false;
                            measure.CreateLines(null);
                            measure.FinalizeInsert();
                            Document.ViewManInsert(measure, false);
                        }
                        catch(Exception ex)
                        {
                            Logging.Log(this, ex);
                        }
                    }

                    // Now add foil to _current story, after _objects are inserted,
                    // so we don't take care about the visibility of the foil in
                    // anyone of the _current viewmaps.
                    newStory.AddFoil(newFoil);

                    for(int n = firstRoomIndex; n < newStory.Rooms.Count; n++)
                    {
                        try
                        {
                            BRoom room = newStory.Rooms[n];

                            // Insert the room and the floor into the new foils
                            Document.Insert(room, newFoil, Document.UndoMode.Without);

                            // This takes the source room at the same index as the new room, so the
                            // two room lists have to stay in the same order.
                            BRoom someRoom = transferProps.SourceStory.Rooms[n];

                            if (room.Floor != null)
                            {
                                Document.ViewManRemove(room.Floor, false);
                                room.Floor.AdjustContourToOpenings(true, null);
                                Document.ViewManInsert(room.Floor, false);
                            }
                        }
                        catch(Exception ex)
                        {
                            Logging.Log(this, ex);
                        }
                    }
                }

                if (cntFoils == 0)
                {
                    AddStory(transferProps.SourceStory, newStory, transferProps.Above);
                }

                BaseObjectEventArgs eventArgs = new BaseObjectEventArgs(this, BaseObjectEventDescription.obedModified, null, false);
                foreach(BRoom room in newStory.Rooms)
                {
                    room.Floor.UpdateModified(eventArgs);
                }
                // Now make new story _current
                CurrentStory = newStory;
                newStory.UpdateCeiling();
                // Insert the new story into the parent foil.
                Document.Insert(newStory, Foil, Document.UndoMode.With); // let the undo buffer run a backup
                Document.DocUndoManager.CloseEntry();

                foreach (IBaseObject chimney in env.GetObjects(ObjectSearchScope.GivenObject, this, typeof(Torvolio.CaltaRa.Elements.BaseChimney)))
                {
                    Torvolio.CaltaRa.Elements.BaseChimney bChim = (Torvolio.CaltaRa.Elements.BaseChimney)chimney;
                    MoveBasicObject(newStory, transferProps.SourceStory, bChim, heightOffset);
                }

                BaseObjectCollList obs = new BaseObjectCollList();
                foreach (IBaseObject baseObject in newStory.Foils.BaseObjectList)
                {
                    foreach(IBaseObject it in  ((BFoil)baseObject).BaseObjectList)
                    {
                        BaseObject obj = (BaseObject) it;
                        if (obj is AECElement)
                            obs.Add(obj);
                    }
                }

                foreach (AECElement element in obs)
                {
                    element.AfterNewStoryInserted(newStory);
                }

                // Reposition terrain if needed
                if (env.Terrain.TerrainObject != null)
                {
                    double newStoryTop = newStory.Level + newStory.Height;
                    double topLevel = env.Terrain.TopLevel;
                    // The terrain is rebuilt only when the new story spans the terrain top level.
                    if (newStory.Level < topLevel && newStoryTop >= topLevel)
                    {
                        env.Terrain.TerrainObject.Rebuild(false);
                    }
                }

                if(newStory.CurrentFoil != null)
                {
                    Torvolio.CyCore.Application.ActiveViewMap.ActiveFoil = newStory.CurrentFoil;
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, "AddStory", ex.Message, LoggingType.ERROR);
                // Try to fix an broken _building...
                BaseObjectCollList deleteList = new BaseObjectCollList();
                foreach (IBaseObject baseObj in newStory.Foils.BaseObjectList)
                {
                    BFoil foil = (BFoil)baseObj;
                    BaseObjectCollList objCollList = new BaseObjectCollList();
                    foreach (IBaseObject foilObj in foil.BaseObjectList)
                    {
                        BaseObject oneObject = (BaseObject)foilObj;
                        objCollList.Add(oneObject);
                    }

                    foreach (IBaseObject foilObj in objCollList)
                    {
                        BaseObject oneObject = (BaseObject)foilObj;
                        // first remove from foil without generating undo entries...
                        foil.RemoveBaseObject(oneObject);
                        Document.ViewManRemove(oneObject, false);
                    }
                    objCollList.Clear();
                    deleteList.Add(foil);
                }

                foreach (IBaseObject baseObj in deleteList)
                {
                    BFoil foil = (BFoil)baseObj;
                    // .. and then remove later without generating undo entries
                    newStory.RemoveFoil(foil, true, Document.UndoMode.Without);
                    Document.Remove(foil, Document.UndoMode.Without, false, false);
                }
                deleteList.Clear();

                if (_stories.Contains(newStory))
                {
                    RemoveStory(newStory, false);
                }

                if (newStory.Foil != null)
                {
                    // Remove the new story from the parent foil.
                    Document.Remove(newStory, Document.UndoMode.Without, false, false);
                }

                // The entry may still be open when the exception is thrown before CloseEntry, so
                // it is closed here before RemoveOneEntry discards it.
                if (Document.DocUndoManager.CurrentEntry != null)
                {
                    Document.DocUndoManager.CloseEntry();
                }

                Document.DocUndoManager.RemoveOneEntry();
                return false;
            }
            finally
            {
                if (enableAfterwardsDialog)
                {
                    Document.EnableAllViewMans(true);
                }
            }

            // The catch block returns false, so callers can tell whether the insertion failed.
            return true;
        }

        public bool AddStory(StoryTransferProperties transferProps)
        {
            if (transferProps == null)
            {
                throw new BaseArgumentNullException("transferProps");
            }
            if (transferProps.SourceStory == null)
            {
                throw new BaseArgumentNullException("transferProps.SourceStory");
            }
            BStory newStory = new BStory(Document, this, transferProps.StoryProps, transferProps.SourceStory.Level, false);
            return AddStory(newStory, transferProps);
        }

        public void RemoveAllStories(Document.UndoMode undoMode)
        {
            foreach (BStory story in _stories)
            {
                Document.Remove(story, undoMode);
            }
        }

        public void RemoveStory(BStory story, bool removeLastStory, bool rebuildTerrain)
        {
            if (_stories.Count > 1)
            {
                int storyIndex = _stories.IndexOf(story);
                // The next current story is the one below the removed story, or index 1 when the
                // bottom story is removed.
                if (storyIndex == 0)
                {
                    storyIndex = 1;
                }
                else
                {
                    storyIndex--;
                }
                // This is reached only when the story is not in the list: -1 decremented gives -2.
                // The GUID search may still leave the value negative.
                if (storyIndex < 0)
                {
                    for (int i = 0; i < _stories.Count; i++)
                    {
                        if (_stories[i].ObjectGuid.Equals(story.ObjectGuid))
                        {
                            storyIndex = i;
                            break;
                        }
                    }
                }
                _currentStory = _stories[storyIndex];
                Torvolio.CyCore.IViewMap actMap = Torvolio.CyCore.Application.ActiveViewMap;
                if (actMap != null)
                {
                    actMap.ActiveFoil = _currentStory.CurrentFoil;
                }
            }
            // The removal index is remembered so that AddStory(BStory) can put the story back in
            // the same slot on undo.
            story.ReInsertIndex = _stories.IndexOf(story);
            _stories.Remove(story);
            // Unless removeLastStory is true, the building always keeps at least one story. It
            // gets a replacement at the base level with the removed story's properties.
            if (!removeLastStory && _stories.Count == 0)
            {
                BStory newStory = new BStory(Document, this, story.Props, this.Props.BaseLevel, true);

                Document.Insert(newStory, Foil, Document.UndoMode.Without); // Let the undo buffer make a backup
                _currentStory = newStory;
                Torvolio.CyCore.Application.ActiveViewMap.ActiveFoil = newStory.CurrentFoil;
                _stories.Add(newStory);
            }
        }

        public void RemoveStory(BStory story, bool removeLastStory)
        {
            this.RemoveStory(story, removeLastStory, true);
        }

        public BStory GetAdjacentStory(BStory story, bool above)
        {
            int index = _stories.IndexOf(story);

            if (above)
            {
                if (index < _stories.Count - 1)
                {
                    return _stories[index + 1];
                }
            }
            else
            {
                if (index > 0)
                {
                    return _stories[index - 1];
                }
            }
            return null;
        }

        #endregion

        #region Serialization

        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            base.GetObjectData(info, context);

            // Container from stories to Guids
            info.AddValue("CurrentStory", (this._currentStory != null) ? _currentStory.ObjectGuid : Guid.Empty);
            // The GUID lists are rebuilt on every save from the live lists, so the stored order
            // matches _stories.
            _storyGuids.Clear();
            foreach (BStory story in _stories)
            {
                _storyGuids.Add(story.ObjectGuid);
            }
            info.AddValue("StoryGuids", _storyGuids);

            // Container from _apartments to Guids
            info.AddValue("CurrentApartment", (this._currentApartment != null) ? _currentApartment.ObjectGuid : Guid.Empty);
            _apartmentGuids.Clear();
            foreach (BApartment apartment in _apartments)
            {
                _apartmentGuids.Add(apartment.ObjectGuid);
            }
            info.AddValue("ApartmentGuids", this._apartmentGuids);
        }

        #endregion

        #region P R I V A T E

        private void UndoEventHandler(BaseObjectEventArgs eventArgs)
        {
            BFoil sourceFoil = this.Foil;
            if (sourceFoil == null)
            {
                sourceFoil = Document.FindBaseObjectByGuid(FoilGuid) as BFoil;
            }
            if (sourceFoil == null)
            {
                return;
            }

            foreach (BStory story in _stories)
            {
                // The stories are this building's (Undo's copy of a changed building takes them over).
                story.Parent = this;
                // When undoing a deletion, UndoInsert avoids a refresh that would call this
                // handler again.
                if (eventArgs != null &&  eventArgs.Description == BaseObjectEventDescription.obedReorderedChildrenAdded)
                {
                    // when undoing a deletion then do not insert in document - might cause a refresh (user screen) which would repeat
                    // this method in a loop but we use 'undo - insert' to avoid the refresh
                    objectDocument.UndoInsert(story, sourceFoil);
                }
                else
                {
                    Document.Insert(story, sourceFoil, Document.UndoMode.Without);
                    story.InsertAllFoils();
                }
            }
        }

        /// <summary>
        /// Search segment of the attended _building which has same start point as end point from source
        /// segment.
        /// </summary>
        /// <param name="source">Source segment</param>
        /// <param name="walls">List of walls with wall sides</param>
        /// <returns>_Current ordered _wall segment or _wall without physical extend</returns>
        private Elements.Wall.WallSegment FindNextSegment(Elements.Wall.WallSegment source, BaseWallList walls)
        {
            // Compare start and end point of all segments
            WallSegmentList nextSegments = new WallSegmentList();
            foreach (BaseWall wall in walls)
            {
                // from current _wall
                for (int j = 0; j < 4; j++)
                {
                    for (int i = 0; i < wall.WallSides[j].Segments.Count; i++)
                    {
                        Elements.Wall.WallSegment ws = wall.WallSides[j].Segments[i];
                        if (ws.p1.NearEqual(source.p2))
                        {
                            nextSegments.Add(ws);
                            continue;
                        }
                    }
                }
            }
            // Look if we find exact one successor wall segment.
            if (nextSegments.Count == 1)
            {
                return nextSegments[0];
            }

            foreach (Elements.Wall.WallSegment segment in nextSegments)
            {
                if (segment.WallSide.Owner != source.WallSide.Owner)
                {
                    return segment;
                }
            }

            return null;
        }

        /// <summary>
        /// Some Elements are building of other elements (Like Aboni builds a Säule
        /// Add all _children to foil of copied parent
        /// </summary>
        private void SetFoilOfChildren(AECElement parent, BFoil foil)
        {
            foreach (IAECElement child in parent.Children)
            {
                AECElement childElement = (AECElement)child;
                foil.AddBaseObject(childElement);

                childElement.Document = foil.Document;
                SetFoilOfChildren(childElement, foil);
            }
        }

        /// <summary>
        /// Checks the given foilObject if a deep-copy to a new building can be performed in
        /// the building created by method AddStory. If it is allowed the transfer by
        /// transfer properties method returns true.
        /// </summary>
        private bool MayCopyObjectToNewStory(BaseObject foilObject,
                                            StoryTransferProperties transferProps, BaseObjectCollList oneWayRefs, bool allMembers)
        {
            // oneway refs will be transferred separately
            if (oneWayRefs != null && oneWayRefs.Contains(foilObject))
            {
                return false; // Later or this oneway _object will be copied and the reference will be adju_sted
            }
            // measures will be recalculated...
            if (foilObject is BMeasureLine || foilObject is BMeasureText)
            {
                return false;
            }

            // rooms and roomes texts are specializations of spaces, furniture and texts
            if (foilObject is BRoom || foilObject is BRoomText)
            {
                return false;
            }

            // settings in Dialog say: DON'T transfer this _object
            AECElement aecElement = foilObject as AECElement;
            if (aecElement != null && !aecElement.TransferToNewStory())
            {
                return false;
            }
            // With a full transfer and a single-object check, any object that passes the
            // exclusions above is accepted.
            if (transferProps.ObjectTransfer == StoryTransferProperties.ObjectTransferType.All && !allMembers)
            {
                return true;
            }
            // In an all-members check, child elements are rejected because they are copied through
            // their parent.
            if (allMembers && aecElement != null)
            {
                if (aecElement.Parent != null)
                    return false;
            }
            // So we not look at children - left check for all kind of elements
            if (transferProps.ObjectTransfer == StoryTransferProperties.ObjectTransferType.All)
            {
                // There are some special elements:
                // 1. columbs - aboni if/while rebuilded they loose their molds
                // 2. molds - aboni if/while rebuilded the rebuild procedure must have the mold information
                // 3. profiles - if rebuilded for a wall or floor then the profile has their parent. simple deep copy to a
                //               new foil or layer would cause problems and it would be wrong
                return true;
            }

            Type objType = foilObject.GetType();
            BChildText childText = foilObject as BChildText;
            if(childText != null && childText.Parent != null)
            {
                if (!transferProps.ObjectTransferList.Contains(childText.Parent.GetType()))
                {
                    return false;
                }
            }
            // In the _object transfer list you will find the most derived _objects.
            // Aboni/Molds are derived from their CyXML counterparts.
            if (transferProps.ObjectTransferList.Contains(objType))
            {
                return true;
            }
            // The check walks up the type hierarchy, so listing a base type also admits every type
            // derived from it.
            while (objType.BaseType != null)
            {
                objType = objType.BaseType;

                if (transferProps.ObjectTransferList.Contains(objType))
                {
                    return true;
                }
            }

            return false;
        }

        private void CopyElementSignature(BaseObject baseObject, BaseObject cloneObject, StoryTransferProperties transferProps, BFoilAEC foil)
        {
            if (!(baseObject is AECElement))
            {
                return;
            }
            if (!(cloneObject is AECElement))
            {
                return;
            }
            AECElement cloneElement = cloneObject as AECElement;
            foreach (IAECElement element in (baseObject as AECElement).Children)
            {
                if (this.MayCopyObjectToNewStory((BaseObject)element, transferProps, null, false))
                {
                    IAECElement cloneChild = (IAECElement)((ICloneable)element).Clone();
                    cloneElement.AddChildElement(cloneChild, false);
                    foil.AddBaseObject((BaseObject)cloneChild);
                }
            }
        }

        /// <summary>
        /// Despite the name this method also moves new framing objects to it's new age
        /// </summary>
        private void MoveBasicObject(BStory story, BStory sourceStory, BaseObject foilObject, double moveZ)
        {
            try
            {
                AECElement aecElement = foilObject as AECElement;
                if (aecElement != null)
                {
                    aecElement.OnNewStoryInserted(story, moveZ);
                    if (!Torvolio.CyMath.Util.NearEqual(story.Height, sourceStory.Height))
                    {
                        aecElement.OnStoryHeightChanged(story, story.Height - sourceStory.Height);
                    }
                }
                else
                {
                    // Bemassung od gar text ...
                    if (foilObject is BMeasure)
                    {
                        // will be moved by measurement self
                        return;
                    }
                    // Move all non-building _objects like everything else
                    foilObject.Move(new Vector3(0.0d, 0.0d, moveZ), false);
                }
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
            }
        }

        /// <summary>
        /// Sort stories (z-value of foil of story descending)
        /// </summary>
        private void SortStoriesDescending()
        {
            _stories.Sort((IComparer)new SortClass()); // Sorting w/ copm class
        }

        private void OnReconstructedReferences(object sender, EventArgs e)
        {
            foreach (BStory story in _stories)
            {
                if (!((BFoil)objectFoil).BaseObjectList.Contains(story))
                {
                    double level = 0.0d;
                    foreach (IBaseObject foil in objectDocument.DocumentGroup.BaseObjectList)
                    {
                        BFoilAEC fhite = foil as BFoilAEC;
                        if (fhite != null)
                        {
                            Guid storyGuid = fhite.StoryGuid;
                            if (storyGuid.Equals(story.ObjectGuid))
                            {
                                story.AddFoil(fhite);
                                // The story level is recovered as the working-plane height minus
                                // the foil's own level offset.
                                level = fhite.WorkingPlane.PlanePoint.z - fhite.Props.Level;
                                break;
                            }
                        }
                    }
                    story.Props.Level = level;
                    ((BFoil)objectFoil).AddBaseObject(story);
                }
            }
            // The handler removes itself so it runs only once per reconstruction.
            objectFoil.ReconstructedReferences -= new EventHandler(this.OnReconstructedReferences);
            SortStoriesDescending();
        }

        #endregion

        #region Calculation

        public IBounds Bounds
        {
            get
            {
                Solid solid = GetOutlineSolid();
                return (solid != null) ? solid.GetBounds() : null;
            }
        }


        #region IVolumeProvider Members

        /// <summary>
        /// Geometry volume _object transferred as double
        /// </summary>
        public double GetVolume(params object[] options)
        {
            double vol = 0;
            foreach (Solid solid in GetOutlineSolids())
            {
                vol += solid.Volume();
            }
            return vol;
        }

        /// <summary>
        /// Geometry volume _object transferred as "result" _object
        /// </summary>
        public VolumeResult GetVolumeResult(params object[] options)
        {
            SolidCollList solidCollList = GetOutlineSolids();
            if (solidCollList != null && solidCollList.Count > 0)
            {
                Solid solid = solidCollList[0];
                for (int n = 1; n < solidCollList.Count; n++)
                {
                    // The outline solids are merged into the first solid in the returned list.
                    solid.Union(solidCollList[n]);
                }
                return FormulaCreator.CreateVolumeResult(solid);
            }
            return null;
        }

        #endregion

        #region IAreaProvider Members

        /// <summary>
        /// Area as sum of face areas _object transferred as double
        /// </summary>
        public double GetArea(params object[] options)
        {
            double area = 0;
            foreach (BStory story in _stories)
            {
                area += story.GetArea(options);
            }
            return area;
        }

        /// <summary>
        /// Area as sum of face areas _object transferred as "result" _object
        /// </summary>
        public AreaResult GetAreaResult(params object[] options)
        {
            Poly3ExList list = new Poly3ExList();

            foreach (BStory story in _stories)
            {
                foreach (Poly2 poly in story.GetOutlineContours())
                {
                    Poly3Ex polyEx = new Poly3Ex(new Poly3(poly));
                    list.Add(polyEx);
                }
            }

            return FormulaCreator.CreateAreaResult(list);
        }
        #endregion

        #region ILengthProvider Members

        /// <summary>
        /// Returns lenght as double
        /// </summary>
        /// <param name="options"></param>
        /// <returns></returns>
        public double GetLength(params object[] options)
        {
            double length = 0;
            foreach (BStory story in _stories)
            {
                foreach (Poly2 poly in story.GetOutlineContours())
                {
                    length += poly.Length;
                }
            }
            return length;
        }

        /// <summary>
        /// Returns the length as result object
        /// </summary>
        /// <param name="options"></param>
        /// <returns></returns>
        public LengthResult GetLengthResult(params object[] options)
        {
            // This assumes there is at least one story with at least one outline. An empty
            // building throws here.
            Poly3 poly = new Poly3(this._stories[0].GetOutlineContours()[0], this.Transformation.Matrix.Origin.z );
            return FormulaCreator.CreateLengthResult(poly);
        }

        #endregion


        #endregion


    }
}
