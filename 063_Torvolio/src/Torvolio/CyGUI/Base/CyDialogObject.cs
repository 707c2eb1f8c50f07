/*
 * Holds a list of dialog data objects and an optional list of fellow objects, and opens a page
 * dialog that edits them. ShowDialog picks a list or tree dialog from the first data object's
 * preferred dialog type. PreparePageDialog checks its arguments and hands off to AddDialogPages,
 * which takes the data from GetDataFromObject and lets each item that provides pages add them.
 * Edited values come back through the ApplyDataToObject overloads, matched by position or by
 * DataIndex. Only the data objects and the version number are serialized. AddDialogPagesEventArgs
 * bundles a page dialog, a parent page node and a data list.
 */
using System;
using System.Collections;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Torvolio.PrilaZo;

namespace Torvolio.CyGUI.Base
{
	[Serializable]
	public abstract class CyDialogObject : ICyDialogObject, ICyDialogService, ISerializable, IDisposable {
		private bool disposed;
		protected CyDialogDataList dataObjects;
		protected CyDialogFellowObjectList fellowObjects;
		protected int objectVersion;
		
		/// <summary>
		/// fellowObjects stays null until a copy constructor or subclass sets it.
		/// </summary>
		public CyDialogObject()
		{
			dataObjects = new CyDialogDataList(this, 1);
			objectVersion = 0;
		}

		/// <summary>
		/// Data objects are copied through Copy; the fellow list is cloned only when the source has
		/// one.
		/// </summary>
		public CyDialogObject(CyDialogObject source)
		{
	  		dataObjects = source.dataObjects.Copy();
			fellowObjects = (source.fellowObjects != null) ? (CyDialogFellowObjectList)source.fellowObjects.Clone() : null;
			objectVersion = source.objectVersion;
		}
  
		/// <summary>
		/// Reads the two keys GetObjectData writes; fellowObjects is not stored, so it is null
		/// after deserialization.
		/// </summary>
		protected CyDialogObject( SerializationInfo info, StreamingContext context )
		{
			dataObjects = (CyDialogDataList)info.GetValue( "DataObjects", typeof(CyDialogDataList) );
			objectVersion = (int)info.GetValue( "ObjectVersion", typeof(int) );
		}

		//
		//	The data objects
		//
		public CyDialogDataList DataObjects {
			get { return dataObjects; }
		}

		//
		//	The type of the dialog user interface
		//
		public virtual Type DialogType {
			get { return null;}
		}

		//
		//	The title of this first-class data object ONE dialog 
		//
		public virtual string DialogTitle {
			get { return ResourceHelper.GetString("strDataObjectDialogTitle"); }
		}
  
		//
		//	Show Dialog to Multi-Selected First-Class Data Objects TOGETHER
		//
		public DialogResult ShowDialog() {
			return this.ShowDialog(null,
				DialogCreateFlags.PresetOpenButton |
				DialogCreateFlags.PresetSaveButton |
				DialogCreateFlags.PresetNewButton |
				DialogCreateFlags.DefaultButton |
				DialogCreateFlags.HelpButton |
				DialogCreateFlags.ApplyButton |
				DialogCreateFlags.Preview3DButton);
		}

		public DialogResult ShowDialog(IWin32Window owner) {
			return this.ShowDialog(owner,
				DialogCreateFlags.PresetOpenButton |
				DialogCreateFlags.PresetSaveButton |
				DialogCreateFlags.PresetNewButton |
				DialogCreateFlags.DefaultButton |
				DialogCreateFlags.HelpButton |
				DialogCreateFlags.ApplyButton |
				DialogCreateFlags.Preview3DButton);
		}

		public DialogResult ShowDialog(IWin32Window owner, DialogCreateFlags createFlags) {
			return this.ShowDialog(owner, createFlags, 0);
		}

		/// <summary>
		/// With no data objects a list dialog is used; a preferred type in neither group leaves
		/// dialog null, and Abort is returned without showing anything.
		/// </summary>
		public DialogResult ShowDialog(IWin32Window owner, DialogCreateFlags createFlags, int preselectPageNode) {
			CyPageDialog dialog = null;
			if (this.dataObjects.Count > 0) {
				PageDialogType kind = this.dataObjects[0].PreferedPageDialog;
				if (kind == PageDialogType.ListDialog || kind == PageDialogType.Tabbed || kind == PageDialogType.Dialog || kind == PageDialogType.Kind3 || kind == PageDialogType.RasterImage || kind == PageDialogType.SinglePage) {
					dialog = new CyListDialog(createFlags);
				}
				if (kind == PageDialogType.TreeDialog || kind == PageDialogType.eNavigationPane || kind == PageDialogType.Preview2D3D) {
					dialog = new CyTreeDialog(createFlags);
				}
			}
			else 
            {
                dialog = new CyListDialog(createFlags);				
			}
            if (dialog != null)
            {
				return dialog.ShowDialog(owner, this, preselectPageNode);
			}
			return DialogResult.Abort;
		}

		//
		//	Get Data Object Type Name
		//
		public virtual string GetTypeName(TypeNameCase nameCase) {
			switch(nameCase) {
				case TypeNameCase.Singular:	return ResourceHelper.GetString("strDialogObjectSingular");
				case TypeNameCase.Plural:	return ResourceHelper.GetString("strDialogObjectPlural");
				case TypeNameCase.Genitive:	return ResourceHelper.GetString("strDialogObjectGenitive");
			}
			return ResourceHelper.GetString("strDialogObjectSingular");
		}

		// 
		//	Prepare the page dialog
		// 
		//	Adds dialog pages to the page tree by invoking AddDialogPages().
		//	Returns the PAGE DATA objects of all pages that are part of this dialog.
		//
		public virtual IList PreparePageDialog(CyDialogPageArgs args) {
			if (args == null || args.PageDialog == null) {
				Logging.Log(this, "PreparePageDialog", "Invalid arguments!", LoggingType.Error);
				return null;
			}
			return this.AddDialogPages(args);
		}
  
		//
		// Add Dialog Pages
		//
		//	Here the individual Data-Objects ADD THEIR DIALOG PAGES to the PageDialog in the Arguments.
		//
		//	The method returns the list of page data objects obtained from GetDataFromObject.
		//
		public virtual IList AddDialogPages(CyDialogPageArgs args) {
			// Each element is cast to CyDialogData; only those implementing ICyDialogPageProvider
			// add pages, but the whole list is returned.
			IList pageDataList = this.GetDataFromObject(args.DeepCopyDataObjects);
			foreach(object dataObject in pageDataList) {
				ICyDialogPageProvider provider = (CyDialogData)dataObject as ICyDialogPageProvider;
				if (provider != null) {
					provider.AddDialogPages(args);
				}
			}
			return pageDataList;
		}
  
		//
		// GET Page Dialog Data from Data Object
		//
		//	If deepCopyDataObjects is set to TRUE please return a deep-copy of you data object.
		//	Otherwise its is sufficient to return a new DataObjectList that packs all your data objects.
		//
		public virtual IList GetDataFromObject(bool deepCopyDataObjects) {
			// A deep copy when requested; otherwise a clone of the list that packs the same data
			// objects.
			if (deepCopyDataObjects) {
				return this.dataObjects.Copy();
			}
			return (CyDialogDataList)this.dataObjects.Clone();
		}
    
		//
		// APPLY the value from page to data-object
		//
		public virtual bool ApplyDataToObject(IList modifiedDataObjects, CyDialogChangeEventArgs eventArgs) {
			// Positional: element i is copied into dataObjects[i]. A null list or a count mismatch
			// returns false and changes nothing.
			if (modifiedDataObjects == null || modifiedDataObjects.Count != this.dataObjects.Count) return false;
			for (int i = 0; i < modifiedDataObjects.Count; i++) {
				this.dataObjects[i].CopyValuesFrom(modifiedDataObjects[i] as CyDialogData);
			}
			return true;
		}

		//
		// APPLY the value from a page to the data-object
		//
		public virtual bool ApplyDataToObject(CyDialogData modifiedData, CyDialogChangeEventArgs eventArgs) {
			// DataIndex picks the target; with two data objects, DataIndex 2 returns false.
			if (modifiedData == null || modifiedData.DataIndex >= this.dataObjects.Count) return false;
			this.dataObjects[modifiedData.DataIndex].CopyValuesFrom(modifiedData);
			return true;
		}

		/// <summary>
		/// Base hooks around an update: InitializeUpdate returns true, and its result is handed to
		/// FinalizeUpdate.
		/// </summary>
		public virtual bool InitializeUpdate() {
			return true;
		}

		public virtual void FinalizeUpdate(bool initializeResult) {
		}

		public virtual bool HasFellowObjects {
			get {
				return (this.fellowObjects != null) && (this.fellowObjects.Count > 0);
			}
		}

		public virtual CyDialogFellowObjectList FellowObjects {
			get {
				// Wraps fellowObjects, which may be null, in a read-only list.
				return CyDialogFellowObjectList.ReadOnly(this.fellowObjects);
			}
		}

		/// <summary>
		/// Each data object is disposed only on the first call with disposing set; the flag is set
		/// after the check in every case.
		/// </summary>
		protected virtual void Dispose(bool disposing) {
			if (!this.disposed) {
				if (disposing) {
					foreach(CyDialogData o in dataObjects) {
						o.Dispose();
					}
				}
			}
			this.disposed = true;
		}

		public void Dispose() {
			this.Dispose(true);
		}

		public virtual void GetObjectData( SerializationInfo info, StreamingContext context ) {
			info.AddValue( "DataObjects", dataObjects );
			info.AddValue( "ObjectVersion", objectVersion );
		}
	}

	/// <summary>
	/// PageContainer is read from the dialog on each access and is null without one; the
	/// constructor taking CyDialogPageArgs leaves DataObjects null.
	/// </summary>
	public class AddDialogPagesEventArgs : EventArgs {
		private IList dataObjects;
		private CyPageDialog pageDialog;
		private CyPageNode parentPageNode;
    
		public AddDialogPagesEventArgs(CyPageDialog pageDialog) : this(pageDialog, null, null) {}

		public AddDialogPagesEventArgs(CyDialogPageArgs pageArgs) : this(pageArgs.PageDialog, pageArgs.ParentPageNode, null) {}

		public AddDialogPagesEventArgs(CyPageDialog pageDialog, CyPageNode parentPageNode, IList dataObjects) {
			this.pageDialog = pageDialog;
			this.parentPageNode = parentPageNode;
			this.dataObjects = dataObjects;
		}

		public CyPageDialog PageDialog {
			get {
				return this.pageDialog;
			}
		}

		public CyDialogPageContainer PageContainer {
			get {
				if (this.pageDialog != null) {
					return this.pageDialog.PageContainer;
				}
				return null;
			}
		}

		public CyPageNode ParentPageNode {
			get {
				return this.parentPageNode;
			}
		}

		public IList DataObjects {
			get {
				return this.dataObjects;
			}
		}
	}
}
