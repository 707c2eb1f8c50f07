/*
 * Holds the per-row settings of a solar module row: the gap to the next row, the row's index in
 * the grid, an optional contour, and a flag for using one common row distance. These values travel
 * four ways, each with its own members: binary serialization through GetObjectData and the
 * deserializing constructor, cloning, copying into another instance, and reading or writing
 * defaults in a configuration category. AddDialogPages attaches a property page bound to this same
 * instance. A static event tells listeners in every instance that row distances changed.
 */
using System;
using System.Runtime.Serialization;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.Collections.Generic;


using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Elements;
using Torvolio.PlugIns.SolarPlants.Resources;

namespace Torvolio.PlugIns.SolarPlants.Flat.Flex
{
	/// <summary>
	/// <see cref="SolarModulRowProperties"/> implements memberwise
	/// storage for <see cref="SolarModulRow"/>
	/// </summary>
	[Serializable()]
	public class SolarModulRowProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		protected bool useCommonRowDistance;
		
		/// <summary>
		/// Static, so one subscriber list serves every instance; FireRowDistanceChanged raises it.
		/// </summary>
		internal static event EventHandler RowDistanceChanged;

		internal bool UseCommonRowDistance
		{
			get
			{
				return useCommonRowDistance;
			}
			set
			{
				useCommonRowDistance = value;
			}
		}

		private double distanceToNext;

		public Poly3Ex Contour
		{
			get
			{
				return contour;
			}
			set
			{
				contour = value;
			}
		}

		public double DistanceToNext
		{
			get
			{
				return distanceToNext;
			}
			set
			{
				distanceToNext = value;
			}
		}

		public int RowIndex
		{
			get
			{
				return rowIndex;
			}
			set
			{
				rowIndex = value;
			}
		}

		internal Dictionary<string, double> DialogDistanceList
		{
			get { return dialogDistanceList; }
			set { dialogDistanceList = value; }
		}

		/// <summary>
		/// A value of -1 marks a row with no grid position; GridFlex skips rows whose index falls
		/// outside 0 to dimY - 1.
		/// </summary>
		private int rowIndex = -1;

		private Poly3Ex contour;

		/// <summary>
		/// Default constructor.
		/// Creates a new instance of <see cref="SolarModulRowProperties"/>.
		/// </summary>
		public SolarModulRowProperties()
			: base(typeof(SolarModulRowElement), 0)
		{
			// New rows start with a 0.2 gap, while ReadDefaults falls back to 0.0 when the
			// category has no stored value.
			distanceToNext = 0.2;
		}

		public SolarModulRowProperties(Type elemenType, int subType)
			: base(elemenType, subType)
		{
			distanceToNext = 0.2;
		}

		public SolarModulRowProperties(SolarModulRowProperties source)
			: base(source)
		{
			// The deep copy gives the clone its own dictionary, so later edits to either one's
			// distance list stay separate.
			source.CopyMembersTo(this, true);
		}

		private Dictionary<string, double> dialogDistanceList = new Dictionary<string, double>();

		/// <summary>
		/// Constructor for de-serializing.
		/// </summary>
		protected SolarModulRowProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// These key names must match those written in GetObjectData, including the capitalised
			// "Contour" key.
			distanceToNext = info.GetDouble("distanceToNext");
			rowIndex = info.GetInt32("rowIndex");
			contour = (Poly3Ex)info.GetValue("Contour", typeof(Poly3Ex));
			useCommonRowDistance = info.GetBoolean("useCommonRowDistance");
		}

		#region IUserData Members

		public override object Clone()
		{
			return new SolarModulRowProperties(this);
		}

		#endregion

		#region ISerializable Members

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			info.AddValue("distanceToNext", distanceToNext);
			info.AddValue("rowIndex", rowIndex);
			info.AddValue("Contour", contour);
			info.AddValue("useCommonRowDistance", useCommonRowDistance);
		}

		/// <summary>
		/// With the deep flag the dictionary is copied; otherwise it is shared by reference, so changes
		/// through one instance show in the other.
		/// </summary>
		private void CopyMembersTo(SolarModulRowProperties target, bool deep)
		{
			target.distanceToNext = distanceToNext;
			target.rowIndex = rowIndex;
			target.useCommonRowDistance = useCommonRowDistance;
			target.dialogDistanceList = (deep && dialogDistanceList != null) ? new Dictionary<string, double>(dialogDistanceList) : dialogDistanceList;
		}

		#endregion

		#region IPersistData Members
		
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
				throw new BaseArgumentNullException("destination");

			// Copying onto itself returns early, before the cast and the base copy.
			if (destination == this)
				return;

			SolarModulRowProperties solarRow = (SolarModulRowProperties)destination;

			if (solarRow == null)
				throw new BaseArgumentException("Parameter has not type 'SolarModulRowProperties'.", "destination");

			base.CopyValuesTo(destination);

			// The shallow copy makes the destination share this instance's dialog distance
			// dictionary.
			CopyMembersTo(solarRow, false);
		}

		#endregion

		#region ICyDialogPageProvider Members

		public bool AddDialogPages(CyDialogPageArgs args)
		{
			if (args == null)
				return false;

			SolarModulRowPropertiesPage page = new SolarModulRowPropertiesPage();

			// The page edits this instance directly rather than a copy.
			page.SetDataReference(this);

			page.ListImage = Images.imgSolarRow32;
			page.TreeImage = Images.imgSolarRow16;
			page.Text = Strings.strSolarRowElementSingular;
		
			// The page goes under the given parent node when there is one, otherwise at the top
			// level of the container.
			if (args.ParentPageNode != null)
				args.ParentPageNode.PageNodes.Add(page);
			else
				args.PageContainer.PageNodes.Add(page);

			return true;
		}

		#endregion

		#region ICyDialogDefaultsProvider Members

		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;

			if (category == null)
				return false;

			// Fallbacks used when a key is absent: gap 0.0, index -1, and no common distance.
			distanceToNext = category.GetValue("distanceToNext", 0.0);
			rowIndex = category.GetValue("rowIndex", -1);
			useCommonRowDistance = category.GetValue("useCommonRowDistance", false);
			return true;
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;

			if (category == null)
				return false;

			category.SetValue("distanceToNext", distanceToNext);
			category.SetValue("rowIndex", rowIndex);
			category.SetValue("useCommonRowDistance", useCommonRowDistance);

			// The result reports whether the configuration saved, not only whether the three
			// values were set.
			return category.Configuration.PersistChanges();
		}

		#endregion

		/// <summary>
		/// Each handler is called in turn; an exception from one is traced and does not stop the rest
		/// from being called, and never reaches the caller.
		/// </summary>
		public static void FireRowDistanceChanged(object sender, EventArgs e)
		{
			// Taking a local copy means a handler added or removed during the loop does not change
			// the list being walked.
			EventHandler handlers = RowDistanceChanged;
			if (handlers == null)
				return;
			foreach (EventHandler handler in handlers.GetInvocationList())
			{
				try
				{ handler(sender, e); }
				catch (Exception ex) { System.Diagnostics.Trace.TraceError(ex.ToString()); }
			}
		}
	}
}
