/*
 * Holds the settings of a profile-rail roof mounting system for a solar plant and turns them into
 * the plant's mounting data. The settings are the rail and cross-rail article ids, the clamp ids,
 * the cross-rail direction and some rafter-related measures. Values come from the constructor
 * defaults, from serialized data, from another instance through CopyTo, or from the stored dialog
 * defaults. UpdateProperties is the main path: it sizes the panels from the selected module, sets
 * the rail flags, picks the valid rail profiles and calls HandleSingleProfile to write profile,
 * clamp and anchor files into the plant's RoofMountingData, then calls UpdateSystem. After
 * loading, OnDeserializationFinished fills missing ids with defaults and rebuilds the parts list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PlugIns.SolarPlants.Plants;
using Torvolio.PrilaZo;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PlugIns.SolarPlants.PartsList;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyCore;
#pragma warning disable 1591

namespace Torvolio.PlugIns.SolarPlants
{
    [Serializable]
	[ClassVersion(RoofMountingProfileSystemProperties.CurrentDataVersion)]
	public class RoofMountingProfileSystemProperties : BaseRoofSolarPlantProperties
	{
        double calculatedValue;

		/// <summary>
		/// Stored, serialized, copied and kept in the dialog defaults; the constructor leaves it at
		/// 0, and ReadDefaults falls back to 0.5 when no value is stored.
		/// </summary>
		double railDistanceRatio;
		/// <summary>
		/// Article ids; HandleSingleProfile looks up profileId, crossProfileId, clampId and
		/// midClampId in the mounting system.
		/// </summary>
		string profileId;
		string crossProfileId;
		string clampId;
		string midClampId;
		string crossClampId;
		/// <summary>
		/// Direction of the second rail layer; None means a single layer, which selects the
		/// single-profile branches throughout the class.
		/// </summary>
		MountingDirection crossProfileDirection;
        /// <summary>
        /// Set in UpdateProperties to the rafter wood dimension minus 0.06 for a vertical
        /// single-rail layout; read from saved data only from data version 108.
        /// </summary>
        double maxRafterOffset;
        /// <summary>
        /// Serialized and copied together with maxRafterOffset, under the same version rule.
        /// </summary>
        double realRafterDistance;

		/// <summary>
		/// Set by UpdateProperties in the vertical single-rail case when a module is selected;
		/// copied by CopyTo.
		/// </summary>
		internal bool AllowVerticalStandard { get; set; } 

		/// <summary>
		/// Current data version.
		/// </summary>
		private const int CurrentDataVersion = 108;
		/// <summary>
		/// Used by ReadDefaults when no rail distance ratio is stored.
		/// </summary>
		const double DEFAULT_RAIL_DISTANCE_RATIO = 0.5;
		/// <summary>
		/// The default profile id.
		/// </summary>
		const string DEFAULT_PROFILE_ID = "4536";
		/// <summary>
		/// These constants are applied by the constructor, ReadDefaults and SetDefault.
		/// </summary>
		const string DEFAULT_CROSS_PROFILE_ID = "4536";
		const string DEFAULT_CLAMP_ID = "1536";
		const string DEFAULT_MID_CLAMP_ID = "2536";
		const string DEFAULT_CROSS_CLAMP_ID = "0536";
		const MountingDirection DEFAULT_CROSS_PROFILE_DIRECTION = MountingDirection.None;

		/// <summary>
		/// Constructor.
		/// </summary>
		public RoofMountingProfileSystemProperties()
		{
			// Without a stored configuration the fields start from these constants.
			crossProfileDirection = DEFAULT_CROSS_PROFILE_DIRECTION;
			profileId = DEFAULT_PROFILE_ID;
			crossProfileId = DEFAULT_CROSS_PROFILE_ID;
			clampId = DEFAULT_CLAMP_ID;
			midClampId = DEFAULT_MID_CLAMP_ID;
			crossClampId = DEFAULT_CROSS_CLAMP_ID;
			DistanceX = 0.02;
			DistanceY = 0.02;
			// Takes the first RoofMountingProfileSystem among the registered assembly systems, or
			// null when there is none; UpdateProperties then skips all work that needs a mounting
			// system.
			mountingSystem = SolarPlants.AssemblySystems.OfType<RoofMountingProfileSystem>().FirstOrDefault();
			displayFilter = new ModulesDisplayFilter();
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="source">source</param>
		protected RoofMountingProfileSystemProperties(RoofMountingProfileSystemProperties source)
			: base(source)
		{
			mountingSystem = new RoofMountingProfileSystem((RoofMountingProfileSystem)source.MountingSystem);
			// CopyTo runs after the base copy and replaces the mounting system built on the line
			// above with another new one made from the source's system.
			source.CopyTo(this);
		}

		/// <summary>
		/// Deserialization constructor.
		/// </summary>
		/// <param name="info">serialization info</param>
		/// <param name="context">context</param>
		protected RoofMountingProfileSystemProperties(SerializationInfo info, StreamingContext context)
		: base(info, context)
		{
			try
			{
				// Keys must match those written by GetObjectData, including the lower-case
				// "midClampId".
				profileId = info.GetString("ProfileId");
				crossProfileId = info.GetString("CrossProfileId");
				clampId = info.GetString("ClampId");
				midClampId = info.GetString("midClampId");
				crossClampId = info.GetString("CrossClampId");
				crossProfileDirection = (MountingDirection)info.GetValue("CrossProfileDirection", typeof(MountingDirection));
				mountingSystem = (RoofMountingProfileSystem)info.GetValue("mountingSystem", typeof(RoofMountingProfileSystem));
				railDistanceRatio = info.GetDouble("RailDistanceRatio");
				// The rafter values were added with data version 108; older data has no such
				// entries, so these fields stay 0.
				if (DataVersion > 107)
				{
					maxRafterOffset = info.GetDouble("maxRafterOffset");
					realRafterDistance = info.GetDouble("realRafterDistance");
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
			// The display filter is not serialized and is rebuilt on every load, even after a
			// failed read.
			displayFilter = new ModulesDisplayFilter();
		}

		/// <summary>
		/// Clone the instance.
		/// </summary>
		/// <returns>cloned instance</returns>
		public override object Clone()
		{
			return new RoofMountingProfileSystemProperties(this);
		}

		/// <summary>
		/// Called when the data of the instance should be serialized.
		/// </summary>
		/// <param name="info">serialization info</param>
		/// <param name="context">context</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Each key written here is read back by the deserialization constructor; renaming one
			// breaks loading of saved data.
			base.GetObjectData(info, context);
			info.AddValue("ProfileId", profileId);
			info.AddValue("CrossProfileId", crossProfileId);
			info.AddValue("Version", CurrentDataVersion);
			info.AddValue("ClampId", clampId);
			info.AddValue("midClampId", midClampId);
			info.AddValue("CrossClampId", crossClampId);
			info.AddValue("CrossProfileDirection", crossProfileDirection);
			info.AddValue("RailDistanceRatio", railDistanceRatio);
			info.AddValue("maxRafterOffset", maxRafterOffset);
			info.AddValue("realRafterDistance", realRafterDistance);
		}

		/// <summary>
		/// Copies the values from this instance to another instance.
		/// </summary>
		/// <param name="destination">target</param>
		public override void CopyValuesTo(CyDialogData destination)
		{
			// Null is rejected, and copying onto itself does nothing.
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			if (destination == this)
			{
				return;
			}

			RoofMountingProfileSystemProperties target = destination as RoofMountingProfileSystemProperties;
			// Base values are copied before the type check, so a destination of another type
			// receives them and then gets the exception.
			base.CopyValuesTo(destination);
			if (target == null)
			{
				throw new BaseArgumentException("Parameter has not type 'RoofMountingProfileSystemProperties'.", "destination");
			}

			CopyTo(target);
		}

		#region Properties

		/// <summary>
		/// Gets/Sets a value indicating the id of the profile.
		/// </summary>
		public string ProfileId
		{
			get
			{
				return profileId;
			}

			set
			{
				profileId = value;
			}
		}

		/// <summary>
		/// Gets/Sets a value indicating the id of the cross profile.
		/// </summary>
		public string CrossProfileId
		{
			get
			{
				return crossProfileId;
			}

			set
			{
				crossProfileId = value;
			}
		}

		/// <summary>
		/// Gets/Sets a value indicating the id of the clamp.
		/// </summary>
		public string ClampId
		{
			get
			{
				return clampId;
			}
			set
			{
				clampId = value;
			}
		}

		/// <summary>
		/// Gets/Sets a value indicating the direction of the corss profile.
		/// </summary>
		public MountingDirection CrossProfileDirection
		{
			get
			{
				return crossProfileDirection;
			}

			set
			{
				crossProfileDirection = value;
			}
		}

		/// <summary>
		/// Gets/Sets a value indicating the id of the 'mid' clamp.
		/// </summary>
		public string MidClampId
		{
			get
			{
				return midClampId;
			}

			set
			{
				midClampId = value;
			}
		}

		/// <summary>
		/// Gets/Sets a value indicating the id of the 'cross' clamp.
		/// </summary>
		public string CrossClampId
		{
			get
			{
				return crossClampId;
			}
			set
			{
				crossClampId = value;
			}
		}
		#endregion


		/// <summary>
		/// Adds the dialog pages.
		/// </summary>
		/// <param name="args">parameters.</param>
		/// <returns>success flag</returns>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			// Adds no pages and reports success.
			return true;
		}

		/// <summary>
		/// Reads the default values.
		/// </summary>
		/// <param name="eventArgs">arguments</param>
		/// <returns>success flag</returns>
		public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			// Without a configuration category it returns false and skips the base call, so no
			// default changes.
			CyConfigCategory root = eventArgs.ConfigCategory;
			if (root == null)
			{
				return false;
			}

			// Each missing key falls back to the matching constant.
			railDistanceRatio = root.GetValue("RailDistanceRatio", DEFAULT_RAIL_DISTANCE_RATIO);
			profileId = root.GetValue("ProfileId", DEFAULT_PROFILE_ID);
			crossProfileId = root.GetValue("CrossProfileId", DEFAULT_CROSS_PROFILE_ID);
			clampId = root.GetValue("ClampId", DEFAULT_CLAMP_ID);
			midClampId = root.GetValue("midClampId", DEFAULT_MID_CLAMP_ID);
			// This falls back to the cross clamp default, and the key differs in case from the one
			// used in serialization.
			crossClampId = root.GetValue("crossClampId", DEFAULT_CROSS_CLAMP_ID);
			crossProfileDirection = root.GetValue("CrossProfileDirection", DEFAULT_CROSS_PROFILE_DIRECTION);

			return base.ReadDefaults(eventArgs);
		}

		/// <summary>
		/// Writes the default values.
		/// </summary>
		/// <param name="eventArgs">arguments</param>
		/// <returns>success flag</returns>
		public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			// Key names mirror ReadDefaults, so the written values are read back.
			CyConfigCategory root = eventArgs.ConfigCategory;
			if (root == null)
			{
				return false;
			}

			root.SetValue("RailDistanceRatio", railDistanceRatio);
			root.SetValue("ProfileId", profileId);
			root.SetValue("CrossProfileId", crossProfileId);
			root.SetValue("ClampId", clampId);
			root.SetValue("midClampId", midClampId);
			// The cross clamp id uses the same key as in ReadDefaults.
			root.SetValue("crossClampId", crossClampId);
			root.SetValue("CrossProfileDirection", crossProfileDirection);

			return base.WriteDefaults(eventArgs);
		}

		/// <summary>
		/// Applies these settings to the given panel and plant properties; it goes past the base
		/// update only when applyToGivenProps is true and a module is selected, and a null
		/// plantProps ends it after the panel sizing.
		/// </summary>
		public override void UpdateProperties(BaseSolarPanelProperties panelProps, BaseSolarPlantProperties plantProps, bool applyToGivenProps)
		{
            base.UpdateProperties(panelProps, plantProps, applyToGivenProps);
			calculatedValue = double.MinValue;
			if (!applyToGivenProps)
			{
				return;
			}

			if (SystemSettings.Module == null)
			{
				return;
			}

			// Vertical single-rail layout with a known rafter spacing: here the rail spacing
			// follows the rafters, and the non-zero check keeps the stepping loop below from
			// running forever.
			if (ProfileDirection == MountingDirection.Vertical && crossProfileDirection == MountingDirection.None && Math.Abs(rafterDistance) > 0.00001)
			{
				BaseSolarPlant plant = Parent as BaseSolarPlant;
				if (plant != null && plant.ParentRoofCrease != null)
				{
					maxRafterOffset = plant.ParentRoofCrease.GetWoodDimension(RoofComponentType.Rafter, false) - 0.06;
				}

				// Every panel article in the parts list is made valid for display.
				displayFilter.ValidModules.Clear();
				foreach (ModuleArticle dp in Torvolio.PlugIns.SolarPlants.PartsList.PartsListHandler.Panels)
				{
					displayFilter.ValidModules.Add(dp.ArticleName);
				}

				AllowVerticalStandard = SystemSettings.Module != null;
				if (AllowVerticalStandard)
				{
					// The loop finds the largest whole multiple of rafterDistance that is not
					// above three fifths of the module length. Example: length 1.7 gives 1.02;
					// with rafterDistance 0.8 the loop stops at 0.8, because 1.6 is too large.
					double realDistance = SystemSettings.Module.Length / 5 * 3;
					double effectiveOverhang;
					for (effectiveOverhang = 0; effectiveOverhang + rafterDistance <= realDistance; effectiveOverhang += rafterDistance)
					{
					}

					// Continuing the example with a panel width of 1.0: overhang = (1.0 - 0.8) / 2
					// = 0.1, not above 0.8, so DistanceX = 0.8 - 0.2 = 0.6. The width used is the
					// panel width before the resizing further down.
					double overhang = (panelProps.Width - effectiveOverhang) / 2;
					if (overhang > rafterDistance)
					{
						plantProps.DistanceX = (panelProps.Width - rafterDistance) / 2;
					}
					else
					{
						plantProps.DistanceX = rafterDistance - 2 * overhang;
					}
					// This span becomes the horizontal anchor limit that the profile check and
					// ResetInvalidFlags compare with rafterDistance.
					plantProps.MountingData.MaxAnchorDistanceHori = effectiveOverhang;
				}
			}

			// In the vertical single-rail case DistanceX is derived above, so it is frozen and the
			// later copy of DistanceX is skipped.
			FreezeDistancX = (ProfileDirection == MountingDirection.Vertical && crossProfileDirection == MountingDirection.None);

			// Both property objects get this instance as their extended plant properties.
			if (panelProps != null)
			{
				panelProps.ExtendedPlantProperties = this;
			}
			if (plantProps != null)
			{
				plantProps.ExtendedPlantProperties = this;
			}

			if (panelProps != null)
			{
				panelProps.ObjectFile = SystemSettings.Module.ObjectFile;
				panelProps.PanelType = BaseRoofPanelProperties.RoofPanelType.Standard;
				// Landscape uses the module height as panel height and its length as width;
				// portrait swaps them.
				panelProps.Height = (panelProps.Orientation == PanelOrientation.Landscape) ? SystemSettings.Module.Height : SystemSettings.Module.Length;
				panelProps.Width = (panelProps.Orientation == PanelOrientation.Portrait) ? SystemSettings.Module.Height : SystemSettings.Module.Length;
				panelProps.Depth = SystemSettings.Module.Depth;
				panelProps.PeakPower = (SystemSettings.Module != null) ? SystemSettings.Module.NominalPower : 100;
			}

			if (plantProps == null)
			{
				return;
			}

			plantProps.DistanceY = DistanceY;
            if (ProfileDirection != MountingDirection.Vertical || crossProfileDirection != MountingDirection.None)
            {
                plantProps.DistanceX = DistanceX;
            }
			// The mounting data is replaced only when the system changes.
			if (mountingSystem != null && plantProps.MountingData.Identifier != mountingSystem.Identifier)
			{
				plantProps.MountingData = new RoofMountingData(mountingSystem.Identifier);
			}

			// Profile offsets are reset to zero on each update.
			plantProps.MountingData.ProfileOffsetH = new Vector3();
			plantProps.MountingData.ProfileOffsetV = new Vector3();
			if (mountingSystem != null)
			{
				// These flags must be set before HandleSingleProfile runs, because it reads
				// IsProfileHorizontalTop to place the cross rail.
				plantProps.MountingData.IsProfileHorizontalBottom = ProfileDirection == MountingDirection.Horizontal;
				plantProps.MountingData.IsProfileVerticalBottom = ProfileDirection == MountingDirection.Vertical;
				plantProps.MountingData.IsProfileHorizontalTop = crossProfileDirection == MountingDirection.Horizontal;
				plantProps.MountingData.IsProfileVerticalTop = crossProfileDirection == MountingDirection.Vertical;

				RoofMountingProfileSystem profSys = mountingSystem as RoofMountingProfileSystem;
				if (profSys != null)
				{
					// ValidProfiles is rebuilt from scratch on every update.
					ValidProfiles.Clear();
					string currentProfileId = profileId;
					if (ProfileDirection == MountingDirection.Horizontal && crossProfileDirection == MountingDirection.None)
					{
						IList<MountingProfileItem> profList = crossProfileDirection == MountingDirection.None ? profSys.SingleProfiles : profSys.HorizontalProfiles;

						// Each candidate is made current in turn and written into the mounting
						// data. It is kept when the horizontal anchor limit spans at least one
						// rafter spacing: 1.0 / 0.8 floors to 1 (kept), while 0.6 / 0.8 floors to
						// 0 (dropped).
						foreach (MountingProfileItem profItem in profList)
						{
							profileId = profItem.Identifier;
							HandleSingleProfile(profSys, plantProps, panelProps);

							if ((int) (Math.Floor(plantProps.MountingData.MaxAnchorDistanceHori / rafterDistance)) > 0)
							{
								ValidProfiles.Add(profItem);
							}
						}

						// After the loop, the id chosen earlier is restored if it is still valid;
						// otherwise the first valid id is used, and failing that the default.
						if (currentProfileId != null)
						{
							CheckAndSetProfileId(currentProfileId);
						}

						if (profileId == null)
						{
							profileId = DEFAULT_PROFILE_ID;
						}
						// Runs again because the loop left the last candidate's files in the
						// mounting data.
						HandleSingleProfile(profSys, plantProps, panelProps);
					}
					else
					{
						// Other layouts accept every profile of the matching list without a check.
						ValidProfiles.AddRange(crossProfileDirection == MountingDirection.None ? profSys.SingleProfiles : profSys.VerticalProfiles);
						HandleSingleProfile(profSys, plantProps, panelProps);
					}
				}

				// Anchor file and offset come from the item for AnchorId; a missing item leaves
				// the previous values.
				MountingSystemItem anchorProfile = mountingSystem.GetAnchorItem(AnchorId);
				if (anchorProfile != null)
				{
					plantProps.MountingData.RoofHookFile = anchorProfile.ItemFile;
					plantProps.MountingData.RoofHookOffset = anchorProfile.Offset;
				}

				// A non-zero support height sets the anchor height. When the plant sits on a
				// BaseRoof, that height is replaced by the cladding thickness plus 0.02, so 0.03
				// of cladding gives 0.05.
				if (anchorProfile != null && Math.Abs(anchorProfile.SupportHeight) > 0.00001)
				{
					plantProps.MountingData.AnchorHeight = anchorProfile.SupportHeight;
					BaseSolarPlant parent = Parent as BaseSolarPlant;
					if (parent != null)
					{
						BaseRoof rf = parent.Parent as BaseRoof;
						if (rf != null)
						{
							plantProps.MountingData.AnchorHeight = rf.RoofProps.CladdingProps.CladdingThickness + 0.02;
						}
					}
				}
			}
			// Runs last, after all mounting fields are set, and also when no mounting system is
			// set.
			plantProps.MountingData.UpdateSystem();
		}

		/// <summary>
		/// Checks if a profile can be used, and sets it to profile id if yes, and sets it to the first valid one
		/// if not.
		/// </summary>
		/// <param name="oldProfileId">id of the profile to check</param>
		private void CheckAndSetProfileId(string oldProfileId)
		{
			// With an empty ValidProfiles the id becomes null, and UpdateProperties then falls
			// back to DEFAULT_PROFILE_ID.
			if (ValidProfiles.Find(a => a.Identifier == oldProfileId) != null)
			{
				profileId = oldProfileId;
			}
			else
			{
				profileId = ValidProfiles.Count > 0 ? ValidProfiles[0].Identifier : null;
			}
		}

		/// <summary>
		/// Calculates the max. value the overhang can have without producing power loss by shadow.
		/// </summary>
		/// <param name="realDistance">real distance of rafters</param>
		/// <param name="vertical">true if panel is in portrait mode.</param>
		/// <returns>effective overhang</returns>
		public override double CalculateOverhang(double realDistance, bool vertical)
		{
			// Ignores both arguments: without a plant parent it returns a fixed 0.2, otherwise the
			// plant's horizontal extension limit.
			BaseSolarPlant plant = Parent as BaseSolarPlant;
			if (plant == null)
			{
				return 0.2;
			}
			return plant.PlantProps.MountingData.MaxExtensionHori;
		}

		/// <summary>
		/// Handles the mounting properties of a single profile mounting system.
		/// </summary>
		/// <param name="profSys">Overlying profile system</param>
		/// <param name="plantProps">plant properties</param>
		/// <param name="panelProps">panel properties</param>
		void HandleSingleProfile(RoofMountingProfileSystem profSys, BaseSolarPlantProperties plantProps, BaseSolarPanelProperties panelProps)
		{
			// The lookup flags depend only on whether a cross rail exists; a null item clears the
			// matching file below.
			MountingSystemItem profileItem = profSys.GetProfileItem(crossProfileDirection == MountingDirection.None, false, profileId);
			// Single layer: only the file for the rail's own direction is set, the other is
			// cleared, and the ratio across the rail is fixed (vertical 0.5 for horizontal rails,
			// horizontal 0.0 for vertical rails).
			if (crossProfileDirection == MountingDirection.None)
			{
				if (ProfileDirection == MountingDirection.Horizontal)
				{
					plantProps.MountingData.ProfileFileH = (profileItem != null) ? profileItem.ItemFile : null;
					plantProps.MountingData.DistanceRatioVert = 0.5;
					plantProps.MountingData.ProfileFileV = null;
				}
				else
				{
					plantProps.MountingData.ProfileFileH = null;
					plantProps.MountingData.ProfileFileV = (profileItem != null) ? profileItem.ItemFile : null;
					plantProps.MountingData.DistanceRatioHori = 0.0;
				}
			}
			else
			{
				// Two layers: IsProfileHorizontalTop, set by UpdateProperties, decides whether the
				// cross rail takes the horizontal or the vertical file; the base rail takes the
				// other one.
				MountingSystemItem crossProfileItem = profSys.GetProfileItem(false, true, crossProfileId);
				if (plantProps.MountingData.IsProfileHorizontalTop)
				{
					plantProps.MountingData.ProfileFileH = (crossProfileItem != null) ? crossProfileItem.ItemFile : null;
					plantProps.MountingData.ProfileFileV = (profileItem != null) ? profileItem.ItemFile : null;
					plantProps.MountingData.DistanceRatioVert = 0.5;
				}
				else
				{
					plantProps.MountingData.ProfileFileH = (profileItem != null) ? profileItem.ItemFile : null;
					plantProps.MountingData.ProfileFileV = (crossProfileItem != null) ? crossProfileItem.ItemFile : null;
					plantProps.MountingData.DistanceRatioHori = 0.5;
				}
			}

            // Zero anchor limits become 1.00, so the validity check in UpdateProperties does not
            // see a zero span.
            if (Math.Abs(plantProps.MountingData.MaxAnchorDistanceHori) < 0.00001)
            {
                plantProps.MountingData.MaxAnchorDistanceHori = 1.00;
            }
            if (Math.Abs(plantProps.MountingData.MaxAnchorDistanceVert) < 0.00001)
            {
                plantProps.MountingData.MaxAnchorDistanceVert = 1.00;
            }

			// A missing clamp item leaves the previous clamp file in place.
			MountingSystemItem clampItem = profSys.GetClampItem(clampId);
			if (clampItem != null)
			{
				plantProps.MountingData.EndClampFile = clampItem.ItemFile;
				plantProps.MountingData.EndClampOffset = clampItem.Offset;
			}
			MountingSystemItem midClampItem = profSys.GetMidClampItem(midClampId);
			if (midClampItem != null)
			{
				plantProps.MountingData.MidClampFile = midClampItem.ItemFile;
				if (panelProps != null)
				{
					// The z offset is the panel depth minus 0.020, so a panel 0.04 deep gives
					// 0.02.
					plantProps.MountingData.MidClampOffset = new Vector3( 0.000, 0.000, -0.020+panelProps.Depth);
				}
			}
		}

		/// <summary>
		/// Copies the properties to another instance.
		/// </summary>
		/// <param name="destination">target</param>
		void CopyTo(RoofMountingProfileSystemProperties destination)
		{
			// Copies every stored setting; the mounting system is a new object built from this
			// one's, so the two instances never hold the same reference.
			destination.profileId = profileId;
			destination.crossProfileId = crossProfileId;
			destination.clampId = clampId;
			destination.midClampId = midClampId;
			destination.railDistanceRatio = railDistanceRatio;
			destination.crossProfileDirection = crossProfileDirection;
			destination.mountingSystem = new RoofMountingProfileSystem(mountingSystem as RoofMountingProfileSystem);
			destination.CrossClampId = crossClampId;
			destination.AllowVerticalStandard = AllowVerticalStandard;
            destination.maxRafterOffset = maxRafterOffset;
            destination.realRafterDistance = realRafterDistance;
		}

		internal override PanelOrientation GetDefaultPanelOrientation()
		{
			// Portrait only when the cross rail is vertical; every other direction, None included,
			// gives landscape.
			if (crossProfileDirection == MountingDirection.Vertical)
			{
				return PanelOrientation.Portrait;
			}
			return PanelOrientation.Landscape;
		}

		/// <summary>
		/// Returns 0 on every path; StandardVerticalMounted is called only for a vertical
		/// single-rail layout with a plant parent.
		/// </summary>
		public override double CalculatePanelOffsetX(Matrix4 transform, double translationX, double panelWidth, bool fromRafter)
		{
            BaseSolarPlant plant = Parent as BaseSolarPlant;
            if (plant != null)
            {
                if (ProfileDirection == MountingDirection.Horizontal || crossProfileDirection != MountingDirection.None)
                {
                    return 0;
                }

                RafterMountingSystems.Instance.StandardVerticalMounted(0.5, plant.PlantProps.MountingData.MaxAnchorDistanceHori);
            }
			return 0;
		}

		public override void ComputeMountingResult(BaseSolarPanelProperties panelProps, BaseSolarPlantProperties plantProps, Line3List rafterAxes, double parentDepthOffset, Matrix4 transformation)
		{
            // The rafter axes are copied before being moved into local space, so the caller's list
            // is not changed.
            Matrix4 trInv = transformation.Inverse();
            Line3List re = rafterAxes.Copy();
            re.Transform(trInv);

            // With more than one rafter but no rafter spacing, no mounting result is computed.
            if (re.Count > 1 && rafterDistance < 0.00001)
            {
                return;
            }
            base.ComputeMountingResult(panelProps, plantProps, rafterAxes, parentDepthOffset, transformation);
		}

		/// <summary>
		/// Recalculates the error ids vor the plant.
		/// </summary>
		internal override void ResetInvalidFlags()
		{
			base.ResetInvalidFlags();
			BaseSolarPlant plant = Parent as BaseSolarPlant;
			if (plant != null)
			{
				// Flags the plant when its horizontal anchor limit is shorter than the rafter
				// spacing.
				if (plant.PlantProps.MountingData.MaxAnchorDistanceHori < rafterDistance)
				{
					InvalidFlags += (int)(InvalidFlags.NoValidStandardDistance);
				}
			}
		}

		/// <summary>
		/// Gives the values that a load left empty (a missing entry skips all later ones) their
		/// defaults, as the constructor sets them.
		/// </summary>
		private void SetDefault(BaseSolarPlant plant)
		{
			// Without a plant parent nothing is filled in.
			if (plant == null)
				return;
			profileId = profileId ?? DEFAULT_PROFILE_ID;
			crossProfileId = crossProfileId ?? DEFAULT_CROSS_PROFILE_ID;
			clampId = clampId ?? DEFAULT_CLAMP_ID;
			midClampId = midClampId ?? DEFAULT_MID_CLAMP_ID;
			crossClampId = crossClampId ?? DEFAULT_CROSS_CLAMP_ID;
			if (mountingSystem == null)
				mountingSystem = SolarPlants.AssemblySystems.OfType<RoofMountingProfileSystem>().FirstOrDefault();
		}

		public override void OnDeserializationFinished()
		{
			base.OnDeserializationFinished();
			BaseSolarPlant plant = Parent as BaseSolarPlant;
			// Defaults are filled in before the parts list is built, so the list never sees null
			// ids.
			SetDefault(plant);
			BaseSolarPlant parentPlant = Parent as BaseSolarPlant;
			if (plant != null)
			{
				// The parts-list properties come from the plant and are null when it holds none of
				// that type.
				SolarPlantPartsListProperties pProps = parentPlant.Properties.GetTypedObject(typeof(SolarPlantPartsListProperties)) as SolarPlantPartsListProperties;
				PartsListCreator.UpdatePartsList(parentPlant.PlantProps, this, pProps);
			}
		}
	}
}
