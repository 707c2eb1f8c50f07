/*
 * Holds the settings of the quantities visualizer: which element quantities are shown, which model
 * nodes are checked, whether areas and volumes are dissected, the area formula text style and two
 * volume thresholds. A new object starts with built-in defaults. ReadDefaults fills it from
 * configuration, the page added in AddDialogPages edits it, and it is saved with versioned
 * serialization. Checked model nodes are saved as Guids and only become nodes again in
 * OnReconstructReferences, which runs after deserialization and needs a parent with a document.
 * Renderers read the settings through the type-list helpers and UpdateDissectionSettings.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;
using System.Text;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Quantities;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PlugIns.Quantities.Visibilities;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CyCore.Graphics3D;

namespace Torvolio.PlugIns.Quantities
{
	/// <summary>
	/// Serialized by hand through GetObjectData and the protected constructor; the stored data
	/// version decides which blocks the reader expects.
	/// </summary>
	[Serializable]
	[ClassVersion(3)]
	public class QuantitiesVisualizerProperties : BaseProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		private bool m_AutoAdjustElements;

		/// <summary>
		/// The list object never changes. Copies and the dialog change only its contents.
		/// </summary>
		private readonly QuantitiesVisibilityCollList m_Visibilities;

		/// <summary>
		/// Live model nodes. After deserialization this list gets its entries only when
		/// OnReconstructReferences resolves m_CheckedModelNodeGuids.
		/// </summary>
		private readonly AECModelNodeList m_CheckedModelNodes;

		private bool m_ShowDissectedAreas;

		private bool m_ShowAreaFormula;

		private readonly TextData m_AreaFormulaText;

		private bool m_ShowDissectedVolumes;

		private double m_VolumeDissectionThreshold;

		private double m_VolumeOutputThreshold;

		/// <summary>
		/// Links saved Guids to live nodes. It is filled by deserialization, read by
		/// OnReconstructReferences, and rebuilt from m_CheckedModelNodes on every save.
		/// </summary>
		private GuidCollList m_CheckedModelNodeGuids;

		/// <summary>
		/// Version stamped by a new object and by GetObjectData; the reader gates its blocks at 1,
		/// 2 and 3.
		/// </summary>
		private const int mc_DataVersion = 3;

		/// <summary>
		/// The constructor, ReadDefaults and the deserialization fallback write the literals 0.001
		/// and 0.00001 instead of these constants, so a new default must be changed in each of
		/// those places.
		/// </summary>
		private const double mc_DefaultVolumeDissectionThreshold = 0.001;

		private const double mc_DefaultVolumeOutputThreshold = 0.00001;

		public override string DialogTitle
		{
			get
			{
				return ResourceHelper.GetString("strVisualizerProperties");
			}
		}

		public bool AutoAdjustElements
		{
			get
			{
				return this.m_AutoAdjustElements;
			}
			set
			{
				this.m_AutoAdjustElements = value;
			}
		}

		public QuantitiesVisibilityCollList Visibilities
		{
			get
			{
				return this.m_Visibilities;
			}
		}

		public AECModelNodeList CheckedModelNodes
		{
			get
			{
				return this.m_CheckedModelNodes;
			}
		}

		public bool ShowDissectedAreas
		{
			get
			{
				return this.m_ShowDissectedAreas;
			}
			set
			{
				this.m_ShowDissectedAreas = value;
			}
		}

		public bool ShowAreaFormula
		{
			get
			{
				return this.m_ShowAreaFormula;
			}
			set
			{
				this.m_ShowAreaFormula = value;
			}
		}

		public TextData AreaFormulaTextData
		{
			get
			{
				return this.m_AreaFormulaText;
			}
		}

		public bool ShowDissectedVolumes
		{
			get
			{
				return this.m_ShowDissectedVolumes;
			}
			set
			{
				this.m_ShowDissectedVolumes = value;
			}
		}

		public double VolumeDissectionThreshold
		{
			get
			{
				return this.m_VolumeDissectionThreshold;
			}
			set
			{
				this.m_VolumeDissectionThreshold = value;
			}
		}

		public double VolumeOutputThreshold
		{
			get
			{
				return this.m_VolumeOutputThreshold;
			}
			set
			{
				this.m_VolumeOutputThreshold = value;
			}
		}

		public QuantitiesVisualizerProperties() : base(typeof(BQuantitiesVisualizer), 0)
		{
			// A fresh object is written with the newest layout.
			base.DataVersion = mc_DataVersion;
			this.m_AutoAdjustElements = true;
			// Starts with the full default list of 36 visibility entries.
			this.m_Visibilities = QuantitiesVisualizerProperties.CreateDefaultVisibilities();
			this.m_CheckedModelNodes = new AECModelNodeList();
			this.m_ShowDissectedAreas = true;
			this.m_ShowAreaFormula = true;
			this.m_AreaFormulaText = new TextData();
			// These text settings (height 2.5, centered, baseline) are repeated in both
			// deserialization fallbacks and should stay the same there.
			this.m_AreaFormulaText.WorldHeight = 2.5;
			this.m_AreaFormulaText.HAlign = HAlignment.Center;
			this.m_AreaFormulaText.VAlign = VAlignment.Baseline;
			this.m_ShowDissectedVolumes = false;
			this.m_VolumeDissectionThreshold = 0.001;
			this.m_VolumeOutputThreshold = 0.00001;
		}

		/// <summary>
		/// Builds a separate properties object. The empty containers are created first because the
		/// private CopyValuesTo fills the destination's existing lists and TextData instead of
		/// replacing them.
		/// </summary>
		public QuantitiesVisualizerProperties(QuantitiesVisualizerProperties source) : base(source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source", "Trying to initialize a 'QuantitiesVisualizerProperties' object using a null reference.");
			}
			this.m_Visibilities = new QuantitiesVisibilityCollList();
			this.m_CheckedModelNodes = new AECModelNodeList();
			this.m_AreaFormulaText = new TextData();
			source.CopyValuesTo(this);
		}

		/// <summary>
		/// Reads the keys written by GetObjectData. The checked nodes arrive only as Guids, and the
		/// nodes themselves are added later by OnReconstructReferences.
		/// </summary>
		protected QuantitiesVisualizerProperties(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			this.m_AutoAdjustElements = info.GetBoolean("AutoAdjustElements");
			this.m_Visibilities = (QuantitiesVisibilityCollList)info.GetValue("Visibilities", typeof(QuantitiesVisibilityCollList));
			this.m_CheckedModelNodeGuids = (GuidCollList)info.GetValue("CheckedModelNodes", typeof(GuidCollList));
			this.m_CheckedModelNodes = new AECModelNodeList(this.m_CheckedModelNodeGuids.Count);
			// Each newer block is read only when the stored version has it. A field that is
			// missing or unreadable falls back to defaults inside the try. Older data skips the
			// block and keeps the type defaults, such as false and 0.0; the formula text still
			// gets the default text settings.
			if (base.DataVersion >= 1)
			{
				try
				{
					this.m_ShowDissectedAreas = info.GetBoolean("ShowDissectedAreas");
					this.m_ShowAreaFormula = info.GetBoolean("ShowAreaFormula");
					// A stored null leaves the field null here; the check below replaces it.
					this.m_AreaFormulaText = (info.GetValue("AreaFormulaTextData", typeof(TextData)) as TextData);
				}
				catch
				{
					this.m_ShowDissectedAreas = false;
					this.m_ShowAreaFormula = false;
					this.m_AreaFormulaText = new TextData();
					this.m_AreaFormulaText.WorldHeight = 2.5;
					this.m_AreaFormulaText.HAlign = HAlignment.Center;
					this.m_AreaFormulaText.VAlign = VAlignment.Baseline;
				}
			}
			// Covers both version 0 data, where the block above never assigned the field, and a
			// null read from the stream. After construction the field is therefore never null.
			if (this.m_AreaFormulaText == null)
			{
				this.m_AreaFormulaText = new TextData();
				this.m_AreaFormulaText.WorldHeight = 2.5;
				this.m_AreaFormulaText.HAlign = HAlignment.Center;
				this.m_AreaFormulaText.VAlign = VAlignment.Baseline;
			}
			if (base.DataVersion >= 2)
			{
				try
				{
					this.m_ShowDissectedVolumes = info.GetBoolean("ShowDissectedVolumes");
				}
				catch
				{
					this.m_ShowDissectedVolumes = false;
				}
			}
			// Example: data written with version 2 reads ShowDissectedVolumes but leaves both
			// thresholds at 0.0, not at 0.001 and 0.00001.
			if (base.DataVersion >= 3)
			{
				try
				{
					this.m_VolumeDissectionThreshold = info.GetDouble("VolumeDissectionThreshold");
					this.m_VolumeOutputThreshold = info.GetDouble("VolumeOutputThreshold");
				}
				catch
				{
					this.m_VolumeDissectionThreshold = 0.001;
					this.m_VolumeOutputThreshold = 0.00001;
				}
			}
		}

		/// <summary>
		/// Turns the Guids read during deserialization into live nodes by looking each one up in
		/// the parent's document. Empty Guids, Guids with no matching object and objects that are
		/// not IAECModelNode are skipped without error. Nothing is added for an object that has no
		/// Guid list or whose parent is not a BaseObject.
		/// </summary>
		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences();
			if (this.m_CheckedModelNodeGuids == null)
			{
				return;
			}
			BaseObject baseObject = base.Parent as BaseObject;
			if (baseObject == null)
			{
				return;
			}
			foreach (Guid guid in this.m_CheckedModelNodeGuids)
			{
				if (guid != Guid.Empty)
				{
					IAECModelNode iaecmodelNode = baseObject.Document.FindBaseObjectByGuid(guid) as IAECModelNode;
					if (iaecmodelNode != null)
					{
						this.m_CheckedModelNodes.Add(iaecmodelNode);
					}
				}
			}
		}

		/// <summary>
		/// Copying onto itself returns at once. Without that check the private overload would clear
		/// each list and then add from that same, now empty, list, losing every entry. Any
		/// destination of another type throws.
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
			QuantitiesVisualizerProperties quantitiesVisualizerProperties = destination as QuantitiesVisualizerProperties;
			if (quantitiesVisualizerProperties == null)
			{
				throw new BaseArgumentException("Parameter 'destination' is not of type 'QuantitiesVisualizerProperties'!");
			}
			// Binds to the private overload below, because the argument's static type is now the
			// exact class.
			this.CopyValuesTo(quantitiesVisualizerProperties);
		}

		/// <summary>
		/// Returns false only for null args. The page is bound to this object through
		/// SetDataReference. It goes under the parent node when one is given, otherwise at the
		/// container's top level.
		/// </summary>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			if (args == null)
			{
				return false;
			}
			QuantitiesVisualizerPropertiesPage quantitiesVisualizerPropertiesPage = new QuantitiesVisualizerPropertiesPage();
			quantitiesVisualizerPropertiesPage.ListImage = (ResourceHelper.LoadBitmap("imgVisualizerPage32") as Image);
			quantitiesVisualizerPropertiesPage.TreeImage = (ResourceHelper.LoadBitmap("imgVisualizerPage16") as Image);
			quantitiesVisualizerPropertiesPage.SetDataReference(this);
			if (args.ParentPageNode != null)
			{
				args.ParentPageNode.PageNodes.Add(quantitiesVisualizerPropertiesPage);
			}
			else
			{
				args.PageContainer.PageNodes.Add(quantitiesVisualizerPropertiesPage);
			}
			return true;
		}

		/// <summary>
		/// Each fallback equals the constructor default, so a missing key gives the same value a
		/// new object has. Visibilities and checked nodes are not read. Without a category it
		/// returns false and changes nothing.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (configCategory == null)
			{
				return false;
			}
			this.m_AutoAdjustElements = configCategory.GetValue<bool>("AutoAdjustElements", true);
			this.m_ShowDissectedAreas = configCategory.GetValue<bool>("ShowDissectedAreas", true);
			this.m_ShowAreaFormula = configCategory.GetValue<bool>("ShowAreaFormula", true);
			// The formula text reads its own defaults from the same event args.
			this.m_AreaFormulaText.ReadDefaults(eventArgs);
			this.m_ShowDissectedVolumes = configCategory.GetValue<bool>("ShowDissectedVolumes", false);
			this.m_VolumeDissectionThreshold = configCategory.GetValue<double>("VolumeDissectionThreshold", 0.001);
			this.m_VolumeOutputThreshold = configCategory.GetValue<double>("VolumeOutputThreshold", 0.00001);
			return true;
		}

		/// <summary>
		/// Writes the same keys ReadDefaults reads. It returns whether the configuration persisted
		/// the changes; false for a missing category means nothing was written.
		/// </summary>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (configCategory == null)
			{
				return false;
			}
			configCategory.SetValue("AutoAdjustElements", this.m_AutoAdjustElements);
			configCategory.SetValue("ShowDissectedAreas", this.m_ShowDissectedAreas);
			configCategory.SetValue("ShowAreaFormula", this.m_ShowAreaFormula);
			this.m_AreaFormulaText.WriteDefaults(eventArgs);
			configCategory.SetValue("ShowDissectedVolumes", this.m_ShowDissectedVolumes);
			configCategory.SetValue("VolumeDissectionThreshold", this.m_VolumeDissectionThreshold);
			configCategory.SetValue("VolumeOutputThreshold", this.m_VolumeOutputThreshold);
			return configCategory.Configuration.PersistChanges();
		}

		public override object Clone()
		{
			return new QuantitiesVisualizerProperties(this);
		}

		/// <summary>
		/// Stamps the newest version before the base writes its data, so a reader sees version 3
		/// and expects every block below. The key names must match the protected constructor
		/// exactly.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.DataVersion = mc_DataVersion;
			base.GetObjectData(info, context);
			info.AddValue("AutoAdjustElements", this.m_AutoAdjustElements);
			info.AddValue("Visibilities", this.m_Visibilities);
			// Reuses the Guid field as a buffer and rebuilds it from the current nodes on each
			// save. Nodes that are not a BaseObject are dropped, since only a BaseObject supplies
			// an ObjectGuid here.
			if (this.m_CheckedModelNodeGuids == null)
			{
				this.m_CheckedModelNodeGuids = new GuidCollList();
			}
			else
			{
				this.m_CheckedModelNodeGuids.Clear();
			}
			foreach (IAECModelNode iaecmodelNode in this.m_CheckedModelNodes)
			{
				BaseObject baseObject = iaecmodelNode as BaseObject;
				if (baseObject != null)
				{
					this.m_CheckedModelNodeGuids.Add(baseObject.ObjectGuid);
				}
			}
			info.AddValue("CheckedModelNodes", this.m_CheckedModelNodeGuids);
			info.AddValue("ShowDissectedAreas", this.m_ShowDissectedAreas);
			info.AddValue("ShowAreaFormula", this.m_ShowAreaFormula);
			info.AddValue("AreaFormulaTextData", this.m_AreaFormulaText);
			info.AddValue("ShowDissectedVolumes", this.m_ShowDissectedVolumes);
			info.AddValue("VolumeDissectionThreshold", this.m_VolumeDissectionThreshold);
			info.AddValue("VolumeOutputThreshold", this.m_VolumeOutputThreshold);
		}

		/// <summary>
		/// Returns an empty list when no node is checked. Otherwise index 0 is a new BFoil whose
		/// own object list collects each checked story, followed by the foils of every checked
		/// BStory. Checked nodes that are not stories add nothing. Example: two checked stories
		/// with three foils each give seven entries, the BFoil and then six foils.
		/// </summary>
		internal BaseObjectCollList GetSelectedWallAssociateObject()
		{
			BaseObjectCollList baseObjectCollList = new BaseObjectCollList();
			if (this.m_CheckedModelNodes.Count > 0)
			{
				baseObjectCollList.Add(new BFoil(null, string.Empty, null));
				foreach (IAECModelNode iaecmodelNode in this.m_CheckedModelNodes)
				{
					BStory bstory = iaecmodelNode as BStory;
					if (bstory != null)
					{
						baseObjectCollList.AddRange(bstory.Foils.BaseObjectList);
						(baseObjectCollList[0] as BFoil).BaseObjectList.Add(bstory);
					}
				}
			}
			return baseObjectCollList;
		}

		/// <summary>
		/// Union of the types drawn transparent, taken only from entries whose Visible flag is set.
		/// Duplicates are skipped, and the first appearance fixes the order. Example: with a
		/// ceiling area entry and a chimney entry visible, BaseWall, listed by both, appears once.
		/// </summary>
		internal TypeList GetTransparentTypeList()
		{
			TypeList typeList = new TypeList();
			foreach (QuantitiesVisibility quantitiesVisibility in this.m_Visibilities)
			{
				if (quantitiesVisibility.Visible)
				{
					foreach (Type item in quantitiesVisibility.ObjectsToBeTransparent)
					{
						if (!typeList.Contains(item))
						{
							typeList.Add(item);
						}
					}
				}
			}
			return typeList;
		}

		/// <summary>
		/// Same union as GetTransparentTypeList, built from the types each visible entry hides.
		/// </summary>
		internal TypeList GetInvisibleTypeList()
		{
			TypeList typeList = new TypeList();
			foreach (QuantitiesVisibility quantitiesVisibility in this.m_Visibilities)
			{
				if (quantitiesVisibility.Visible)
				{
					foreach (Type item in quantitiesVisibility.ObjectsToBeInvisible)
					{
						if (!typeList.Contains(item))
						{
							typeList.Add(item);
						}
					}
				}
			}
			return typeList;
		}

		/// <summary>
		/// Pushes the volume settings into the static FormulaCreator settings. The property setters
		/// never do this, so this method must run after the values change before formula output
		/// uses them.
		/// </summary>
		internal void UpdateDissectionSettings()
		{
			FormulaCreator.DissectionSettings.Enabled = this.m_ShowDissectedVolumes;
			FormulaCreator.DissectionSettings.MinDissectionVolume = this.m_VolumeDissectionThreshold;
			FormulaCreator.Settings.VolumeThreshold = this.m_VolumeOutputThreshold;
		}

		/// <summary>
		/// Copies values into an existing instance. Scalars are assigned, and both lists are
		/// cleared and refilled with the source's entries. The formula text copies into the
		/// destination's own TextData, which must already exist.
		/// </summary>
		private void CopyValuesTo(QuantitiesVisualizerProperties destinationProp)
		{
			destinationProp.m_AutoAdjustElements = this.m_AutoAdjustElements;
			destinationProp.m_Visibilities.Clear();
			destinationProp.m_Visibilities.AddRange(this.m_Visibilities);
			destinationProp.m_CheckedModelNodes.Clear();
			destinationProp.m_CheckedModelNodes.AddRange(this.m_CheckedModelNodes);
			destinationProp.m_ShowDissectedAreas = this.m_ShowDissectedAreas;
			destinationProp.m_ShowAreaFormula = this.m_ShowAreaFormula;
			this.m_AreaFormulaText.CopyValuesTo(destinationProp.m_AreaFormulaText);
			destinationProp.m_ShowDissectedVolumes = this.m_ShowDissectedVolumes;
			destinationProp.m_VolumeDissectionThreshold = this.m_VolumeDissectionThreshold;
			destinationProp.m_VolumeOutputThreshold = this.m_VolumeOutputThreshold;
		}

		/// <summary>
		/// Builds the 36 default entries, one per element type and quantity variant, in the order
		/// written here.
		/// </summary>
		private static QuantitiesVisibilityCollList CreateDefaultVisibilities()
		{
			return new QuantitiesVisibilityCollList(3)
			{
				new SupportVisibility(BaseSupport.SupportAreaType.Loadbearing),
				new SupportVisibility(BaseSupport.SupportAreaType.NotLoadbearing),
				new SupportVisibility(),
				new WallVisibility(WallAreaType.Loadbearing),
				new WallVisibility(WallAreaType.NotLoadbearing),
				new WallVisibility(),
				new FloorVisibility(QuantitiesType.Area),
				new FloorVisibility(QuantitiesType.Volume),
				new FloorVisibility(QuantitiesType.Length),
				new CeilingVisibility(QuantitiesType.Area),
				new CeilingVisibility(QuantitiesType.Volume),
				new ChimneyVisibility(BaseChimney.AreaType.Contact),
				new ChimneyVisibility(BaseChimney.AreaType.Surface),
				new ChimneyVisibility(),
				new RoomVisibility(BRoom.AreaType.Total),
				new RoomVisibility(BRoom.AreaType.Ceiling),
				new RoomVisibility(BRoom.AreaType.Walls),
				new RoomVisibility(BRoom.AreaType.Floor),
				new RoomVisibility(BRoom.AreaType.UsedSpace),
				new RoomVisibility(BRoom.VolumeType.Total),
				new RoomVisibility(BRoom.VolumeType.UsedSpace),
				new StoryVisibility(0),
				new StoryVisibility(1),
				new SolidConstructionVisibility(QuantitiesType.Area),
				new SolidConstructionVisibility(QuantitiesType.Volume),
				new RoofVisibility(RoofAreaType.Total),
				new RoofVisibility(RoofLengthType.ValleyCarrier),
				new RoofVisibility(RoofLengthType.Ridges),
				new RoofVisibility(RoofLengthType.Hips),
				new RoofVisibility(RoofLengthType.VaulterHips),
				new RoofVisibility(RoofLengthType.Valleys),
				new FoundationVisibility(QuantitiesType.Area),
				new FoundationVisibility(QuantitiesType.Volume),
				new StripFoundationVisibility(WallAreaType.Loadbearing),
				new StripFoundationVisibility(WallAreaType.NotLoadbearing),
				new StripFoundationVisibility()
			};
		}
	}
}
