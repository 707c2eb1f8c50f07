using System;
using System.Runtime.Serialization;

using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;

using Torvolio.PlugIns.SolarPlants.PartsList;

namespace Torvolio.PlugIns.SolarPlants.Plants
{
	/// <summary>
	/// Summary description for SystemPreSettings.
	/// </summary>
	[Serializable]
	[ClassVersion(103)]
	public class SystemPreSettings: ICloneable, ICopyable<SystemPreSettings>, ISerializable, ICyDialogDefaultsProvider
	{
		#region Constructors
		/// <summary>
		/// Constructs new SystemPreSettings instance with default values.
		/// </summary>
		public SystemPreSettings()
		{
			// When no panel with this article number is in the parts list, the module stays null.
			ModuleArticleId("5537");

			rafterDistance = 0.0;
			roofCladdingType = RoofCladdingType.Tile;
			roofAttachementType = AttachementType.OnRoof;
			roofType = RoofType.GableRoof;
		}

		internal void ModuleArticleId(string id)
		{
			// Only the first parts list entry with a matching article number is taken, and a clone
			// of it, so later edits do not change the parts list.
			var searchKey = new { moduleId = id };
			ModuleArticle systemComponent = PartsListHandler.Panels.Find(entry => entry.ArticleNumber == searchKey.moduleId);
			if (systemComponent != null)
				module = (ModuleArticle)systemComponent.Clone();
		}

		/// <summary>
		/// Takes a clone of the mounting article with this number as the anchor; with no such
		/// article the anchor stays as it is.
		/// </summary>
		internal void SetAnchorArticle(string articleNumber)
		{
			MountingArticle article = PartsListHandler.FindAssemblyArticle(articleNumber);
			if (article != null)
				anchorArticle = (MountingArticle)article.Clone();
		}

		/// <summary>
		/// The anchor article chosen for the system, or null.
		/// </summary>
		internal MountingArticle AnchorArticle
		{
			get { return anchorArticle; }
		}

		private MountingArticle anchorArticle;

		/// <summary>
		/// Copy constructor.
		/// </summary>
		public SystemPreSettings(SystemPreSettings source)
		{
			// The module is copied here because CopyBaseTo is told to skip it; a null source
			// module stays null.
			module = source.module != null ? new ModuleArticle(source.module) : null;
			source.CopyBaseTo(this, true);
		}

		/// <summary>
		/// Special constructor for (de-)serialization.
		/// </summary>
		public SystemPreSettings(SerializationInfo info, StreamingContext context)
		{
			try 
			{
				// A failure on any entry skips all later ones, leaving them at their type
				// defaults; the error is only logged.
				module = (ModuleArticle)info.GetValue("ModuleData", typeof(ModuleArticle));
				rafterDistance		= info.GetDouble("RafterDistance");
				roofAttachementType = (AttachementType)info.GetInt32("RoofAttachementType");
				roofCladdingType	= (RoofCladdingType)info.GetInt32("roofCladdingType");
				roofType			= (RoofType)info.GetInt32("RoofType");
				panelOrientation	= (PanelOrientation)info.GetInt32("PanelOrientation");
				// Widths are read only when the current class version is above 102, because older
				// stored data has no such entries.
				if (Torvolio.PrilaZo.Serialization.Util.GetCurrentClassVersion(this.GetType().FullName) > 102)
				{
					clearWidth		= info.GetDouble("clearWidth");
					ledgeWidth		= info.GetDouble("ledgeWidth");
				}
				anchorsOnTile		= info.GetBoolean("AnchorsOnTile");
			}
			catch (Exception e)
			{
				Logging.Log(this, e);
			}
		}
		#endregion

		#region ICloneable Implementation
		/// <summary>
		/// Implements the ICloneable interface.
		/// </summary>
		public object Clone()
		{
			return new SystemPreSettings(this);
		}
		#endregion

		#region ICopyable Implementation
		/// <summary>
		/// Implements the ICopyable generic interface.
		/// </summary>
		public virtual void CopyValuesTo(SystemPreSettings destination)
		{
			if (destination == null)
				throw new BaseArgumentNullException("destination");
			else if (destination == this)
				return;

			CopyBaseTo(destination, false);
		}

		/// <summary>
		/// Implements the ICopyable generic interface.
		/// </summary>
		public virtual void CopyValuesFrom(SystemPreSettings source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source");
			else if (source == this)
				return;

			source.CopyValuesTo(this);
		}
		#endregion

		#region ISerializable Implementation
		/// <summary>
		/// Serializable required method.
		/// </summary>
		public void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("ModuleData", module);

			info.AddValue("RafterDistance", rafterDistance);
			info.AddValue("RoofAttachementType", (int)roofAttachementType);
			// AnchorsOnTile is read back last by the deserialization constructor.
			info.AddValue("AnchorsOnTile", anchorsOnTile);
			info.AddValue("roofCladdingType", (int)roofCladdingType);
			info.AddValue("RoofType", (int)roofType);
			info.AddValue("PanelOrientation", (int)panelOrientation);
			info.AddValue("clearWidth", clearWidth);
			info.AddValue("ledgeWidth", ledgeWidth);
		}
		#endregion

		#region ICyDialogDefaultsProvider Implementation
		/// <summary>
		/// Called to read the default config values.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory config = eventArgs.ConfigCategory;
			if (config == null)
				return false;

			rafterDistance			= config.GetValue<double>("RafterDistance", 0.0);
			// The cladding type key begins with a lowercase letter, unlike the others, and must
			// stay so to match stored files.
			roofCladdingType		= config.GetValue<RoofCladdingType>("roofCladdingType", RoofCladdingType.Tile);
			roofAttachementType		= config.GetValue<AttachementType>("RoofAttachementType", AttachementType.OnRoof);
			AnchorsOnTile			= config.GetValue<bool>("AnchorsOnTile", false);
			roofType				= config.GetValue<RoofType>("RoofType", RoofType.GableRoof);
			return true;
		}

		/// <summary>
		/// Called to write the default config values.
		/// </summary>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory config = eventArgs.ConfigCategory;
			if (config == null)
				return false;

			config.SetValue("RafterDistance", rafterDistance);
			config.SetValue("roofCladdingType", (int)roofCladdingType);
			config.SetValue("RoofAttachementType", (int)roofAttachementType);
			// AnchorsOnTile is written here so that ReadDefaults can read it back.
			config.SetValue("AnchorsOnTile", anchorsOnTile);
			config.SetValue("RoofType", roofType);
			return config.Configuration.PersistChanges();
		}
		#endregion

		#region Properties
		public ModuleArticle Module
		{
			get { return module; }
			set { module = value; }
		}

		public double RafterDistance
		{
			get { return rafterDistance; }
			set { rafterDistance = value; }
		}

		public RoofCladdingType RoofCladdingType
		{
			get { return roofCladdingType; }
			set { roofCladdingType = value; }
		}

		public RoofType RoofType
		{
			get { return roofType; }
			set { roofType = value; }
		}

		public bool AnchorsOnTile
		{
			get { return anchorsOnTile; }
			set { anchorsOnTile = value; }
		}

		public AttachementType RoofAttachementType
		{
			get { return roofAttachementType; }
			set { roofAttachementType = value; }
		}

		public PanelOrientation Orientation
		{
			get { return panelOrientation; }
			set { panelOrientation = value; }
		}
		internal double ClearWidth
		{
			get { return clearWidth; }
			set { clearWidth = value; }
		}
		internal double LedgeWidth
		{
			get { return ledgeWidth; }
			set { ledgeWidth = value; }
		}
		#endregion

		#region Implementation
		private void CopyBaseTo(SystemPreSettings destination, bool skipModule)
		{
			if (destination == null)
				return;

			// A null source module leaves the destination's module unchanged instead of clearing
			// it.
			if (!skipModule && module != null)
				destination.module = new ModuleArticle(module);

			destination.rafterDistance		= rafterDistance;
			destination.roofCladdingType	= roofCladdingType;
			destination.roofAttachementType	= roofAttachementType;
			destination.roofType			= roofType;
			destination.anchorsOnTile		= anchorsOnTile;
			destination.panelOrientation	= panelOrientation;
			destination.clearWidth			= clearWidth;
			destination.ledgeWidth			= ledgeWidth;
		}
		#endregion

		#region Private Members
		private ModuleArticle module;
		private double rafterDistance;					// distance between rafter device (anchors) on the roof
		private RoofCladdingType roofCladdingType;		// roof covering
		private AttachementType roofAttachementType;
		private bool anchorsOnTile;						//EEG 2012: it is allowed to drill in tiles!
		private RoofType roofType;						// roof type
		private PanelOrientation panelOrientation;		// landscape, portrait
		double clearWidth;
		double ledgeWidth;

		const int   classVersion = 103;
		const double rafterDistanceDefault = 0.00;
		const RoofType roofTypeDefault = RoofType.GableRoof;
		#endregion
	}
}
