using System;
using System.ComponentModel;
using System.Drawing;

namespace Torvolio.CyCore.Licensing {
	/// <summary>
	/// Item for license component listbox.
	/// </summary>
	public class LicenseComponentListBoxItem : IDisposable {
		private Image       myItemImage;
		private string      myItemName = string.Empty;
		private string      myItemDescription = string.Empty;
		private string      myItemVersion = string.Empty;
		private bool        myItemChecked;
		private readonly ILicenseComponent myLicenseComponent;

		private readonly ILicenseComponentDialog myLicenseComponentDlg;
		private bool myIsDisposed;
	
		/// <summary>
		/// Creates new item from plug-in.
		/// </summary>
		/// <param name="data">Provides plug-in data.</param>
		public LicenseComponentListBoxItem (PlugIn.PlugInData data) {
			if(data == null)
				throw new Torvolio.PrilaZo.BaseArgumentNullException(A.PP.L(125085));
			
			// Both constructors load a fresh bitmap per item, so each item owns its image and
			// disposes it.
			myItemImage = ResourceHelper.LoadBitmap(A.PP.L(126287));
			myItemName = data.PlugIn.Name;
			myItemDescription = data.PlugIn.Description;
			myItemVersion = data.PlugIn.Version;
			
			// These casts give null when the plug-in does not implement the interface; callers
			// check for null before use.
			myLicenseComponent = data.PlugIn as ILicenseComponent;
			myLicenseComponentDlg = data.PlugIn as ILicenseComponentDialog;
			}

		/// <summary>
		/// Creates new item from the application.
		/// </summary>
		/// <param name="data">Provides plug-in data.</param>
		internal LicenseComponentListBoxItem(A.DP data) {
			myItemName = string.Empty;
			myItemDescription = string.Empty;
			myItemVersion = string.Empty;
			
			// With null data the item keeps empty strings and no image or licence component.
			if(data == null)
				return;
			
			myItemImage = ResourceHelper.LoadBitmap(A.PP.L(126287));
			myItemName = data.APP;
			myItemDescription = data.Produced;
			myItemVersion = data.Version;
			
			myLicenseComponent = data;
			myLicenseComponentDlg = data as ILicenseComponentDialog;
			}

		/// <summary>
		/// Built once per process from resources, so a language change after first use does not
		/// change the prefix.
		/// </summary>
		private static readonly string s_VersionBaseString = (ResourceHelper.GetString(A.PP.L(75483)) + A.PP.L(1));

		/// <summary>
		/// Only the image needs releasing; the licence component and dialog references are not
		/// owned by the item.
		/// </summary>
		private void Dispose(bool disposing) {
			if(!myIsDisposed) {
				if(disposing) {
					if(myItemImage != null)
						myItemImage.Dispose();
					}
										
				myIsDisposed = true;
				}
			}
			
#region "IDisposable"
		/// <summary>
		/// Dispose managed resources.
		/// </summary>
		public void Dispose () {
			this.Dispose(true);
			}
#endregion
		
#region "Properties"
		
		/// <summary>
		/// Image of list item.
		/// </summary>
		public Image ItemImage {
			get {return(myItemImage);}
			// The old image is disposed on replacement, so an image assigned here must not be
			// shared with anything that still uses it.
			set {
				if(myItemImage != null)
					myItemImage.Dispose();
				myItemImage = value;
				}
			}
			
		/// <summary>
		/// Name of list item.
		/// </summary>
		public string ItemName {
			get {return(myItemName);}
			set {myItemName = value;}
			}
			
		/// <summary>
		/// Description of list item.
		/// </summary>
		public string ItemDescription {
			get {return(myItemDescription);}
			set {myItemDescription = value;}
			}
			
		/// <summary>
		/// Version of list item.
		/// </summary>
		public string ItemVersion {
			// The setter stores the bare version and the getter prefixes it, so reading and
			// writing back would add the prefix twice.
			get {return(s_VersionBaseString + myItemVersion);}
			set {myItemVersion = value;}
			}
			
		/// <summary>
		/// Whether item has checkboxes checked.
		/// </summary>
		public bool ItemChecked {
			get {return(myItemChecked);}
			set {myItemChecked = value;}
			}
			
		/// <summary>
		/// Gets the ILicenseComponent or null if not valid.
		/// </summary>
		public ILicenseComponent LicenseComponent {
			get {return(myLicenseComponent);}
			}
			
		/// <summary>
		/// Gets the ILicenseComponentDialog or null if not valid.
		/// </summary>
		public ILicenseComponentDialog LicenseComponentDlg {
			get {return(myLicenseComponentDlg);}
			}
#endregion
		}
	}
