/*
 * Holds the dialog data for the two sides of a door, each an AcpExtendedDoorData built with true
 * for the inside and false for the outside. Copying and cloning go through both sides, and
 * defaults are read and written in the "DoorInside" and "DoorOutside" subcategories of the
 * configuration category passed in. AddDialogPages binds one page to each side object, so edits on
 * a page land straight in this instance. Because the side objects are never replaced, those page
 * bindings stay valid across copies.
 */
using System;

using Torvolio.CaltaRa.Materials;
using Torvolio.CyGUI.Base;
using Torvolio.CyPlugIn;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PlugIns.AcpLoader;
using ResourceHelper = Torvolio.PlugIns.AcpLoader.ResourceHelper;

namespace DoorDialogs
{
	internal class AcpExtendedData : CyDialogData, ICloneable, ICyDialogDefaultsProvider, ICyDialogPageProvider
	{
		/// <summary>
		/// Readonly side objects: copies write into them through CopyValuesFrom instead of swapping
		/// instances, so references already handed to pages keep pointing at live data.
		/// </summary>
		private readonly AcpExtendedDoorData doorInsideData;
		private readonly AcpExtendedDoorData doorOutsideData;
		public AcpExtendedData()
		{
			doorInsideData = new AcpExtendedDoorData(true);
			doorOutsideData = new AcpExtendedDoorData(false);
		}
		/// <summary>
		/// Deep copy: each side is rebuilt through AcpExtendedDoorData's copy constructor, and
		/// Clone relies on this.
		/// </summary>
		public AcpExtendedData(AcpExtendedData source) : base(source)
		{
			if (source == null) {
				throw new BaseArgumentNullException("source");
			}
			doorInsideData = new AcpExtendedDoorData(source.doorInsideData);
			doorOutsideData = new AcpExtendedDoorData(source.doorOutsideData);
		}
		public AcpExtendedDoorData DoorInside {
			get { return doorInsideData; }
		}
		public AcpExtendedDoorData DoorOutside {
			get { return doorOutsideData; }
		}
		public override string DialogTitle {
			get { return ResourceHelper.GetString("strAcpExtendedData"); }
		}
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null) {
				throw new BaseArgumentNullException("destination");
			}
			// Copying onto itself would copy each side onto itself, so it returns early.
			if (destination == this) {
				return;
			}
			// Despite its name, this variable holds the destination; any destination that is not
			// an AcpExtendedData throws.
			AcpExtendedData source = destination as AcpExtendedData;
			if (source == null) {
				throw new BaseArgumentException("Parameter has not type 'AcpExtendedData'.", "destination");
			}
			CopyDataTo(source);
		}
		public override object Clone()
		{
			return new AcpExtendedData(this);
		}
		public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (configCategory == null) {
				return false;
			}
			// Read passes false as the second indexer argument and skips a side whose subcategory
			// comes back null.
			CyConfigCategory doorInside = configCategory.Categories["DoorInside", false];
			if (doorInside != null) {
				// eventArgs.ConfigCategory is overwritten and not restored; afterwards it refers
				// to the last subcategory found, not the one the caller passed.
				eventArgs.ConfigCategory = doorInside;
				doorInsideData.ReadDefaults(eventArgs);
			}
			CyConfigCategory doorOutside = configCategory.Categories["DoorOutside", false];
			if (doorOutside != null) {
				eventArgs.ConfigCategory = doorOutside;
				doorOutsideData.ReadDefaults(eventArgs);
			}
			// Returns true even when neither subcategory existed, as long as the parent category
			// was present.
			return true;
		}
		public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (configCategory == null) {
				return false;
			}
			// Write passes true here, unlike ReadDefaults.
			CyConfigCategory doorInside = configCategory.Categories["DoorInside", true];
			if (doorInside != null) {
				eventArgs.ConfigCategory = doorInside;
				doorInsideData.WriteDefaults(eventArgs);
			}
			CyConfigCategory doorOutside = configCategory.Categories["DoorOutside", true];
			if (doorOutside != null) {
				eventArgs.ConfigCategory = doorOutside;
				doorOutsideData.WriteDefaults(eventArgs);
			}
			// The result comes only from PersistChanges; the two side writes are not checked.
			return configCategory.Configuration.PersistChanges();
		}
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			if (args == null) {
				return false;
			}
			AcpExtendedDoorPage pageDoorInside = new AcpExtendedDoorPage();
			pageDoorInside.ListImage = ResourceHelper.LoadBitmap("imgDoorInside32");
			pageDoorInside.TreeImage = ResourceHelper.LoadBitmap("imgDoorInside16");
			// The page receives this instance's side object itself, which is why that object must
			// never be replaced.
			pageDoorInside.SetDataReference(doorInsideData);
			pageDoorInside.Text = ResourceHelper.GetString("strDoorInside");
			AcpExtendedDoorPage pageDoorOutside = new AcpExtendedDoorPage();
			pageDoorOutside.ListImage = ResourceHelper.LoadBitmap("imgDoorOutside32");
			pageDoorOutside.TreeImage = ResourceHelper.LoadBitmap("imgDoorOutside16");
			pageDoorOutside.SetDataReference(doorOutsideData);
			pageDoorOutside.Text = ResourceHelper.GetString("strDoorOutside");
			// Pages nest under the parent node when one is given; otherwise they go at the top
			// level of the container.
			if (args.ParentPageNode != null) {
				args.ParentPageNode.PageNodes.Add(pageDoorInside);
				args.ParentPageNode.PageNodes.Add(pageDoorOutside);
			} else {
				args.PageContainer.PageNodes.Add(pageDoorInside);
				args.PageContainer.PageNodes.Add(pageDoorOutside);
			}
			return true;
		}
		private void CopyDataTo(AcpExtendedData destination)
		{
			destination.doorInsideData.CopyValuesFrom(doorInsideData);
			destination.doorOutsideData.CopyValuesFrom(doorOutsideData);
		}
	}
}
