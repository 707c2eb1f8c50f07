/*
 * Roof mounting system made of profiles and clamps: horizontal and vertical profile lists, clamps,
 * mid clamps and rail clamps, added on top of BaseRoofMountingSystem. New systems start with empty
 * lists, and the copy constructor takes each list from the source list's Copy(). Deserialization
 * reads the lists back, horizontal and vertical under the keys lowerProfiles and upperProfiles. It
 * then merges in the clamps of every profile system in SolarPlants.AssemblySystems. The lookup
 * methods find items by identifier, mostly falling back to the first entry, and CopyValuesTo moves
 * list values only between systems with the same identifier.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Security.Permissions;

using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Collections;
using Torvolio.CyVisu;

namespace Torvolio.PlugIns.SolarPlants.Plants
{
    [ClassVersionAttribute(2)]
    [Serializable]
    public class RoofMountingProfileSystem : BaseRoofMountingSystem
    {
        #region Constants

        private const Int32 CLASS_VERSION = 2;
        #endregion

        #region Members

        private BaseList<MountingProfileItem> horizontalProfiles;
        private BaseList<MountingProfileItem> verticalProfiles;
        private BaseList<MountingClampItem> clamps;
        private BaseList<MountingClampItem> midClamps;
        private BaseList<MountingSystemItem> railClamps;
        #endregion

        #region Constructor

        public RoofMountingProfileSystem(string identifier)
        : base(identifier)
        {
            this.horizontalProfiles = new BaseList<MountingProfileItem>();
            this.verticalProfiles = new BaseList<MountingProfileItem>();
            this.clamps = new BaseList<MountingClampItem>();
            this.midClamps = new BaseList<MountingClampItem>();
            // All five lists start empty, so the lookup methods on a new system return null.
            this.railClamps = new BaseList<MountingSystemItem>();
        }

        public RoofMountingProfileSystem(RoofMountingProfileSystem source)
        : base(source)
        {
            this.horizontalProfiles = (BaseList<MountingProfileItem>)source.horizontalProfiles.Copy();
            this.verticalProfiles = (BaseList<MountingProfileItem>)source.verticalProfiles.Copy();
            this.clamps = (BaseList<MountingClampItem>)source.clamps.Copy();
            this.midClamps = (BaseList<MountingClampItem>)source.midClamps.Copy();
            this.railClamps = (BaseList<MountingSystemItem>)source.railClamps.Copy();
            // With replaceReferences true the private overload copies nothing, so the lists taken
            // from Copy() stay in place.
            source.CopyValuesTo(this, true);
        }

        protected RoofMountingProfileSystem(SerializationInfo info, StreamingContext context)
        : base(info, context)
        {
            // A failed read is logged. Every list read after it stays null, and later steps such
            // as the pitch values and the clamp merge are skipped.
            try
            {
                this.horizontalProfiles = (BaseList<MountingProfileItem>)info.GetValue("lowerProfiles", typeof(BaseList<MountingProfileItem>));
                this.verticalProfiles = (BaseList<MountingProfileItem>)info.GetValue("upperProfiles", typeof(BaseList<MountingProfileItem>));
                this.clamps = (BaseList<MountingClampItem>)info.GetValue("clamps", typeof(BaseList<MountingClampItem>));
                this.midClamps = (BaseList<MountingClampItem>)info.GetValue("midClamps", typeof(BaseList<MountingClampItem>));
                this.railClamps = (BaseList<MountingSystemItem>)info.GetValue("railClamps", typeof(BaseList<MountingSystemItem>));

                MinPitch = info.GetDouble("minPitch");
                MaxPitch = info.GetDouble("maxPitch");

                // Every mid clamp and clamp of each RoofMountingProfileSystem in
                // SolarPlants.AssemblySystems is appended unless Contains already finds an equal
                // item. For example, own clamps [X] and a registered system with [X, Y] give [X,
                // Y]. Profiles and rail clamps are not merged.
                foreach (BaseRoofMountingSystem item in SolarPlants.AssemblySystems)
                {
                    RoofMountingProfileSystem profileSystem = item as RoofMountingProfileSystem;
                    if (profileSystem != null)
                    {
                        foreach (MountingClampItem clampItem in profileSystem.MidClamps)
                        {
                            if (!midClamps.Contains(clampItem))
                                midClamps.Add(clampItem);
                        }
                        foreach (MountingClampItem clampItem in profileSystem.Clamps)
                        {
                            if (!clamps.Contains(clampItem))
                                clamps.Add(clampItem);
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                Logging.Log(this, exception);
            }
        }
        #endregion

        #region Events

        #endregion

        #region Public Methods
        public override object Clone()
        {
            return new RoofMountingProfileSystem(this);
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);

            // Keys must match those read in the serialization constructor.
            info.AddValue("lowerProfiles", this.horizontalProfiles);
            info.AddValue("upperProfiles", this.verticalProfiles);
            info.AddValue("clamps", this.clamps);
            info.AddValue("midClamps", this.midClamps);
            info.AddValue("railClamps", this.railClamps);
        }

        public virtual void CopyValuesTo(RoofMountingProfileSystem destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");

            // Acts only between distinct systems with equal identifiers; values go into the
            // destination's existing lists rather than replacing them.
            if ((destination == this) || !destination.Identifier.Equals(this.Identifier))
                return;

            this.CopyValuesTo(destination, false);
        }

        public virtual void CopyValuesFrom(RoofMountingProfileSystem source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source");

            if (source == this)
                return;

            // Delegates, so the identifier check of CopyValuesTo applies.
            source.CopyValuesTo(this);
        }

        /// <summary>
        /// Returns the backing list itself, as do the other list getters, so callers that add or
        /// remove items change this system.
        /// </summary>
        public List<MountingProfileItem> HorizontalProfiles
        {
            get
            {
                return horizontalProfiles;
            }
        }

        public List<MountingProfileItem> VerticalProfiles
        {
            get
            {
                return verticalProfiles;
            }
        }

        public List<MountingClampItem> Clamps
        {
            get
            {
                return clamps;
            }
        }

        public List<MountingClampItem> MidClamps
        {
            get
            {
                return midClamps;
            }
        }

        public BaseList<MountingSystemItem> RailClamps
        {
            get
            {
                return this.railClamps;
            }
        }
        #endregion

        #region Methods

        /// <summary>
        /// Chooses SingleProfiles for single-layer mounting; otherwise it chooses verticalProfiles
        /// for cross profiles and horizontalProfiles for the rest. Returns the item with the given
        /// identifier, else the first item, or null for an empty list. Example: crossProfile true,
        /// identifier "P2" and verticalProfiles [P1] return P1.
        /// </summary>
        public MountingProfileItem GetProfileItem(bool singleLayer, bool crossProfile, string itemIdentifier)
        {
            MountingProfileItem result = null;
            List<MountingProfileItem> items;
            if (singleLayer)
                items = SingleProfiles;
            else
            {
                if (crossProfile)
                    items = this.verticalProfiles;
                else
                    items = this.horizontalProfiles;
            }

            foreach (MountingProfileItem item in items)
            {
                if (item != null && item.Identifier == itemIdentifier)
                {
                    result = item;
                    break;
                }
            }
            if (result == null && items.Count > 0)
                result = items[0];

            // The default path is written into the stored item itself, so it stays set for later
            // calls.
            if (result != null && string.IsNullOrEmpty(result.ItemFile))
                result.ItemFile = @"*\GenericSolar\OnRoof.profile";

            return result;
        }

        /// <summary>
        /// Searches only clamps. An unknown or null identifier falls back to the first clamp, and
        /// an empty list yields null.
        /// </summary>
        public MountingSystemItem GetClampItem(string itemIdentifier)
        {
            MountingSystemItem result = null;
            foreach (MountingSystemItem item in this.clamps)
            {
                if (item != null && item.Identifier == itemIdentifier)
                {
                    result = item;
                    break;
                }
            }

            if (result == null && this.clamps.Count > 0)
                result = this.clamps[0];

            return result;
        }

        /// <summary>
        /// Unlike GetClampItem there is no fallback: an unknown identifier returns null.
        /// </summary>
        public MountingSystemItem GetMidClampItem(string clampIdentifier)
        {
            int index = -1;
            for (int i = 0; i < midClamps.Count; i++)
            {
                if (midClamps[i].Identifier == clampIdentifier)
                {
                    index = i;
                    break;
                }
            }
            if (index >= 0 && index < midClamps.Count)
                return midClamps[index];

            return null;
        }
        #endregion

        #region Private Methods

        /// <summary>
        /// With replaceReferences false, each destination list takes the values of the matching
        /// source list through CopyValuesFrom. With true nothing happens, because the copy
        /// constructor has already set the lists. A null destination is ignored.
        /// </summary>
        private void CopyValuesTo(RoofMountingProfileSystem destination, bool replaceReferences)
        {
            if (destination == null)
                return;
            if (!replaceReferences)
            {
                destination.horizontalProfiles.CopyValuesFrom(horizontalProfiles);
                destination.verticalProfiles.CopyValuesFrom(verticalProfiles);
                destination.clamps.CopyValuesFrom(clamps);
                destination.midClamps.CopyValuesFrom(midClamps);
                destination.railClamps.CopyValuesFrom(railClamps);
            }
        }
        #endregion
    }
}
