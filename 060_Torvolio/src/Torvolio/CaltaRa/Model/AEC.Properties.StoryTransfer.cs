/*
 * Holds the settings for creating a story from an existing one: the source story, a copy of its
 * properties for the new story, whether it goes above or below, which object types to transfer and
 * which foils. The story-based constructor clones the source's properties and collects the GUIDs
 * of its foils. Init fills the type list from the application categories unless transfer is None.
 * The object supplies its own dialog page and copies by value, except for the source reference,
 * which is shared. It stores the type list, transfer mode and foil flag as configuration defaults,
 * which ReadDefaults restores in the same indexed layout.
 */
namespace Torvolio.CaltaRa.Model
{
    using Torvolio.CaltaRa;
    using Torvolio.CaltaRa.Elements;
    using Torvolio.CyCore;
    using Torvolio.CyCore.Collections;
    using Torvolio.CyGUI.Base;
    using Torvolio.PrilaZo;
    using Torvolio.PrilaZo.Configuration;
    using Torvolio.PrilaZo.Serialization;
    using System;

    public class StoryTransferProperties : BaseProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
    {
        private BStory source;
        /// <summary>
        /// Readonly, so each copy keeps its own instance and receives values through CopyValuesTo.
        /// </summary>
        private readonly StoryProperties new_story;
        private bool above;

        private ObjectTransferType objectTransfer;
        /// <summary>
        /// Readonly; Init, CopyValuesTo and ReadDefaults replace its contents in place, so code
        /// holding ObjectTransferList sees those changes.
        /// </summary>
        private readonly TypeList objectTransferList;
        private bool foilTransferAll;
        private readonly GuidCollList foilTransferGuids;
        /// <summary>
        /// Starts with no source, an empty new StoryProperties, and transfer of all object types
        /// and all foils.
        /// </summary>
        public StoryTransferProperties()
            : base(typeof(BBuilding), 0)
        {
            this.source = null;
            this.new_story = new StoryProperties();
            this.above = true;
            this.objectTransfer = ObjectTransferType.All;
            this.objectTransferList = new TypeList();
            this.foilTransferAll = true;
            this.foilTransferGuids = new GuidCollList();
            this.Init();
        }

        public StoryTransferProperties(BStory story)
            : base(typeof(BBuilding), 0)
        {
            this.source = story;
            // Props is cast to CyDialogData to be cloned, and the clone is cast to
            // StoryProperties; a Props of any other type makes that cast throw.
            this.new_story = (StoryProperties)((CyDialogData)story.Props).Clone();
            this.above = true;
            this.objectTransfer = ObjectTransferType.All;
            this.objectTransferList = new TypeList();
            this.foilTransferAll = true;
            this.foilTransferGuids = new GuidCollList();
            // Null entries in the foil list are skipped, so the GUID list can be shorter than
            // BaseObjectList.
            foreach (BFoil baseObj in story.Foils.BaseObjectList)
            {
                if (baseObj != null)
                {
                    foilTransferGuids.Add(baseObj.ObjectGuid);
                }
            }
            Init();
        }

        public StoryTransferProperties(StoryTransferProperties source)
            : base(source)
        {
            if (source == null)
            {
                throw new BaseArgumentNullException("source", "Trying to initialize a 'StoryTransferProperties' object using a null reference.");
            }
            // Fields first get fresh defaults, so this object has its own lists and
            // StoryProperties before the values are copied in from source.
            this.source = null;
            this.new_story = new StoryProperties();
            this.above = true;
            this.objectTransfer = ObjectTransferType.All;
            this.objectTransferList = new TypeList();
            this.foilTransferAll = true;
            this.foilTransferGuids = new GuidCollList();
            source.CopyValuesTo(this);
        }
        /// <summary>
        /// Clears the type list and, unless transfer is None, refills it with every type the
        /// application categories provide.
        /// </summary>
        private void Init()
        {
            objectTransferList.Clear();
            if (objectTransfer == ObjectTransferType.None)
            {
                return;
            }
            Torvolio.CyCore.Application.Categories.FillTypeList(objectTransferList);
        }
        private void CopyValuesTo(StoryTransferProperties b)
        {
            // The source story is shared by reference, while new_story's values are copied into
            // the destination's own instance.
            b.source = source;
            ((CyDialogData)new_story).CopyValuesTo(b.new_story);
            b.above = above;
            b.objectTransfer = objectTransfer;
            // Lists are emptied and refilled rather than reassigned because the fields are
            // readonly, so each object keeps its own list.
            b.objectTransferList.Clear();
            b.objectTransferList.AddRange(objectTransferList);
            b.foilTransferAll = foilTransferAll;
            b.foilTransferGuids.Clear();
            b.foilTransferGuids.AddRange(foilTransferGuids);
        }

        public BStory SourceStory
        {
            get
            {
                return source;
            }
            set
            {
                // A null value is ignored, so once the source story is set it cannot be cleared.
                if (value != null)
                {
                    source = value;
                }
            }
        }
        public StoryProperties StoryProps
        {
            get
            {
                return new_story;
            }
        }
        public bool Above
        {
            get
            {
                return above;
            }
            set
            {
                above = value;
            }
        }
        public ObjectTransferType ObjectTransfer
        {
            get
            {
                return objectTransfer;
            }
            set
            {
                objectTransfer = value;
                // Selection leaves the list as it is so the chosen types can be edited in place;
                // None empties the list and All refills it completely.
                if (objectTransfer != ObjectTransferType.Selection)
                {
                    this.Init();
                }
            }
        }
        public TypeList ObjectTransferList
        {
            get
            {
                return objectTransferList;
            }
        }
        public bool FoilTransferAll
        {
            get
            {
                return foilTransferAll;
            }
            set
            {
                foilTransferAll = value;
            }
        }
        public GuidCollList FoilTransferGuids
        {
            get
            {
                return foilTransferGuids;
            }
        }

        /// <summary>
        /// Throws for null or for a destination of another type; copying onto itself does nothing.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }
            if (destination == this)
            {
                return;
            }
            StoryTransferProperties b = destination as StoryTransferProperties;
            if (b == null)
            {
                throw new BaseArgumentException("Parameter 'destination' is not of type 'StoryTransferProperties'.");
            }
            CopyValuesTo(b);
        }

        /// <summary>
        /// Binds a new StoryTransferPropertiesPage to this object and adds it under the parent page
        /// node if one is given, otherwise at the top of the page container; returns false only for
        /// null args.
        /// </summary>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            if (args == null)
            {
                return false;
            }
            StoryTransferPropertiesPage page = new StoryTransferPropertiesPage();
            page.SetDataReference(this);
            page.ListImage = Torvolio.CaltaRa.ResourceHelper.LoadBitmap("imgStoryTransferProps32");
            if (args.ParentPageNode != null)
            {
                args.ParentPageNode.PageNodes.Add(page);
            }
            else
            {
                args.PageContainer.PageNodes.Add(page);
            }
            return true;
        }
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory area = eventArgs.ConfigCategory;
            if (area == null)
            {
                return false;
            }
            int num = 0;
            // Entries are read at consecutive indices starting from 0, and reading stops at the
            // first missing or null one. The current list is cleared only when index 0 exists, so
            // with no stored entries it keeps its contents.
            CyConfigOption option = area.Options[string.Format("ObjectTransferList{0}{1}", CyConfig.DefaultTypeSubTypeSeparator, num)];
            if (option != null && option.Value != null)
            {
                objectTransferList.Clear();
            }
            while (option != null && option.Value != null)
            {
                Type type = Type.GetType((string)option.Value);
                // A type name that no longer resolves is skipped, but the index still advances, so
                // later entries are still read.
                if (type != null)
                {
                    objectTransferList.Add(type);
                }
                num++;
                option = area.Options[string.Format("ObjectTransferList{0}{1}", CyConfig.DefaultTypeSubTypeSeparator, num)];
            }
            option = area.Options["ObjectTransfer"];
            if (option != null && option.Value != null)
            {
                // Assigned to the field directly, so Init does not run and the type list read
                // above is kept whatever the mode.
                objectTransfer = (ObjectTransferType)option.Value;
            }
            else
            {
                objectTransfer = ObjectTransferType.All;
            }
            option = area.Options["FoilTransferAll"];
            if (option != null && option.Value != null)
            {
                foilTransferAll = (bool)option.Value;
            }
            else
            {
                foilTransferAll = true;
            }
            return true;
        }
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory area = eventArgs.ConfigCategory;
            if (area == null)
            {
                return false;
            }
            // Every option in the category is removed first, so entries beyond the new list length
            // cannot be read back after a shorter list is saved.
            area.Options.Clear();
            int num = 0;
            foreach (Type type in objectTransferList)
            {
                CyConfigOption option = area.Options[string.Format("ObjectTransferList{0}{1}", CyConfig.DefaultTypeSubTypeSeparator, num), true];
                if (option != null)
                {
                    option.Value = Util.GetSmartTypeDescription(type);
                    // The index grows only when an option was created, which keeps the indices
                    // contiguous for ReadDefaults; it resolves each stored description back with
                    // Type.GetType.
                    num++;
                }
            }
            CyConfigOption option2 = area.Options["ObjectTransfer", true];
            if (option2 != null)
            {
                option2.Value = objectTransfer;
            }
            option2 = area.Options["FoilTransferAll", true];
            if (option2 != null)
            {
                option2.Value = foilTransferAll;
            }
            // Returns whether the configuration could persist the changes; FoilTransferGuids is
            // not stored.
            return area.Configuration.PersistChanges();
        }

        public override object Clone()
        {
            // Clones through the copy constructor, so the source story is shared while the lists
            // and StoryProperties are copied.
            return new StoryTransferProperties(this);
        }

        /// <summary>
        /// None clears the type list, All fills it with every category type, and Selection keeps
        /// whatever list is present.
        /// </summary>
        public enum ObjectTransferType
        {
            None,
            All,
            Selection
        }
    }
}
