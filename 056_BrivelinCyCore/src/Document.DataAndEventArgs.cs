/*
 * Holds a document's name, last edit user and last edit date, and carries documents through
 * events. DocumentData can be copied, cloned, serialized and synced with a configuration category.
 * Its AddDialogPages builds a DocumentDataPage that shares the same instance, so edits made on
 * that page change the object directly. The page's UpdateDialogData moves values between the
 * controls and that object in either direction. ReadDefaults fills the fields from configuration,
 * and WriteDefaults stores them and persists the change.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyCore
{
	#region DocumentData

	/// <summary>
	/// Every copy path (copy constructor, CopyValuesTo, Clone) ends in CopyDataValuesTo, so a new
	/// field must be added there, in GetObjectData and in the serialization constructor.
	/// </summary>
	[Serializable()]
	public class DocumentData : CyDialogData, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		private string	docName;
		private string	lastEditUser;
		private DateTime lastEditDate;

		public DocumentData()
		{
			// New instances start at version 1, the same value GetObjectData writes.
			DataVersion	 = 1;
			docName		= string.Empty;
			lastEditUser	= string.Empty;
			lastEditDate	= DateTime.Now;
		}

		/// <summary>
		/// The base constructor runs first with source, then the three document fields are taken
		/// from source.
		/// </summary>
		public DocumentData(DocumentData source) : base(source)
		{
			source.CopyDataValuesTo(this);
		}

		// For Serialization
		protected DocumentData(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// Document data
			docName	 = (string)info.GetValue("docName", typeof(string));
			// DataVersion is tested as it stands after the base constructor has run. A version 0
			// stream carries only docName, so user and date fall back to empty and the current
			// time.
			if (DataVersion >= 1)
			{
				lastEditUser	= (string)info.GetValue("lastEditUser", typeof(string));
				lastEditDate	= (DateTime)info.GetValue("lastEditDate", typeof(DateTime));
			}
			else
			{
				lastEditUser = string.Empty;
				lastEditDate = DateTime.Now;
			}
		}

		#region Properties

		public string Name
		{
			get
			{
				return docName;
			}
			set
			{
				docName = value;
			}
		}

		public string LastEditUser
		{
			get
			{
				return lastEditUser;
			}
			set
			{
				lastEditUser = value;
			}
		}

		public DateTime LastEditDate
		{
			get
			{
				return lastEditDate;
			}
			set
			{
				lastEditDate = value;
			}
		}

		#endregion

		#region "interface members"

		/// <summary>
		/// A null destination throws. Copying onto itself returns early, and a destination that is
		/// not a DocumentData gets nothing.
		/// </summary>
		public override void CopyValuesTo(CyDialogData destination)
		{
			// sanity check
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			// Don't copy values to the same instance
			if (destination == this)
			{
				return;
			}

			DocumentData destinationObj = destination as DocumentData;
			if (destinationObj == null)
			{
				return;
			}
			CopyDataValuesTo(destinationObj);
		}

		#region ICyDialogPageProvider

		/// <summary>
		/// Returns false only for null args. The page goes under ParentPageNode when one is given,
		/// otherwise at the top level of PageContainer, and the method returns true.
		/// </summary>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			// sanity check
			if (args == null)
			{
				return false;
			}

			DocumentDataPage documentPage = new DocumentDataPage();

			// set reference to data for each page
			documentPage.SetDataReference(this);

			// Create images from resource
			documentPage.ListImage	= ResourceHelper.LoadBitmap("CyCore.Resources.DataDialog.DataDialog_24.png");
			documentPage.TreeImage	= ResourceHelper.LoadBitmap("CyCore.Resources.DataDialog.DataDialog.png");

			if (args.ParentPageNode != null)
			{
				CyPageNode node = args.ParentPageNode.PageNodes.Add(documentPage);
			}
			else
			{
				CyPageNode node = args.PageContainer.PageNodes.Add(documentPage);
			}

			return true;
		}

		#endregion

		#region ICyDialogDefaultsProvider

		/// <summary>
		/// Read values from defaults to dialogs
		/// </summary>
		/// <param name="eventArgs"></param>
		/// <returns></returns>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			// sanity check
			CyConfigCategory configCategory = eventArgs.ConfigCategory;
			// Without a category the method returns false and all fields keep their values.
			if (configCategory == null)
			{
				return false;
			}

			// A missing option, or one with a null value, resets the name to empty, while
			// lastEditUser below keeps its current value in that case. lastEditDate is never read
			// from defaults.
			CyConfigOption option = configCategory.Options["docName"];
			if (option != null && option.Value != null)
			{
				docName = (string)option.Value;
			}
			else
			{
				docName = string.Empty;
			}
			option = configCategory.Options["lastEditUser"];
			if (option != null)
			{
				if (option.Value != null)
				{
					// The last edit user is read from the option only when it holds a value.
					lastEditUser = (string)option.Value;
				}
			}

			return true;
		}

		/// <summary>
		/// Write values from dialogs to defaults
		/// </summary>
		/// <param name="eventArgs"></param>
		/// <returns></returns>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			// sanity check
			CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (configCategory == null)
			{
				return false;
			}

			// Both lookups pass true as a second argument; a null result still skips the write.
			// Only name and user are stored, not the date.
			CyConfigOption option = configCategory.Options["docName", true];
			if (option != null)
			{
				option.Value = docName;
			}
			option = configCategory.Options["lastEditUser", true];
			if (option != null)
			{
				option.Value = lastEditUser;
			}

			// The return value is whatever PersistChanges of the category's configuration reports.
			return configCategory.Configuration.PersistChanges();
		}

		#endregion

		#region ICloneable

		public override object Clone()
		{
			return new DocumentData(this);
		}

		#endregion

		#region ISerializable

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// The version is set to 1 before the base writes, so a later read takes the branch
			// that expects lastEditUser and lastEditDate.
			DataVersion = 1;
			base.GetObjectData(info, context);

			// Document data
			info.AddValue("docName", docName);
			info.AddValue("lastEditUser", lastEditUser);
			info.AddValue("lastEditDate", lastEditDate);
		}

		#endregion

		#endregion

		#region Internal Methods

		/// <summary>
		/// Plain field assignment; strings are immutable and DateTime is a value type, so source
		/// and destination share no mutable state afterwards.
		/// </summary>
		private void CopyDataValuesTo(DocumentData destination)
		{
			destination.docName			= docName;
			destination.lastEditUser	= lastEditUser;
			destination.lastEditDate	= lastEditDate;
		}

		#endregion
	}

	#endregion

	#region DocumentEventArgs

	/// <summary>
	/// Read-only carrier for the document an event is about.
	/// </summary>
	public class DocumentEventArgs : EventArgs
	{
		private Document document;

		public DocumentEventArgs(Document document)
		{
			this.document = document;
		}

		public Document Document
		{
			get
			{
				return document;
			}
		}
	}

	#endregion

	#region DocumentCancelEventArgs

	/// <summary>
	/// With the two-argument constructor Infotext stays empty; the setter is private, so it is
	/// fixed at construction.
	/// </summary>
	public class DocumentCancelEventArgs : System.ComponentModel.CancelEventArgs
	{
		private Document		document;
		private ExceptionStack	bugStack;
		private string			infotext = string.Empty;

		public DocumentCancelEventArgs(Document document, ExceptionStack bugStack)
		{
			this.document   = document;
			this.bugStack   = bugStack;
		}

		public DocumentCancelEventArgs(Document document, ExceptionStack bugStack, string infoText)
		{
			this.document   = document;
			this.bugStack   = bugStack;
			// A null infoText is stored as null, unlike the empty default of the other
			// constructor.
			Infotext        = infoText;
		}

		#region Properties

		public string Infotext
		{
			get
			{
				return infotext;
			}
			private set
			{
				infotext = value;
			}
		}

		public Document Document
		{
			get
			{
				return document;
			}
		}

		public ExceptionStack BugStack
		{
			get
			{
				return bugStack;
			}
		}

		#endregion
	}

	#endregion

	#region DocumentDataPage

	/// <summary>
	/// The general dialog page.
	/// </summary>
	public class DocumentDataPage : CyUserDialogPage
	{
		public DocumentDataPage()
		{
			InitializeComponent();
		}

		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Label lblTooltipActive;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.TextBox txtLastEditUser;
		private System.Windows.Forms.TextBox txtName;
		private System.Windows.Forms.DateTimePicker dateTimePicker1;

		/// <summary>
		/// The components container is disposed only on an explicit Dispose (disposing true), then
		/// the base class cleans up.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Returns Ignored on re-entry and Error when Data is not a DocumentData. Otherwise it
		/// returns Changed for a false argument and Updated for a true one.
		/// </summary>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Event on property changed is raised everytime -> ignore
			if (updatingDialogData)
			{
				return UpdateDialogDataResult.Ignored;
			}

			// sanity check
			DocumentData documentData = Data as DocumentData;
			if (documentData == null)
			{
				return UpdateDialogDataResult.Error;
			}

			// Setting control values can raise change events that call back into this method. The
			// flag makes those nested calls return Ignored until it is cleared below.
			updatingDialogData = true;
			UpdateDialogDataResult result;

			// False copies data into the controls and reports DialogUpdated; true copies the controls
			// back into data and reports DataValidated.
			if (updateDialogData == false)
			{
				// get -> write
				this.txtName.Text = documentData.Name;

				this.txtLastEditUser.Text = documentData.LastEditUser;
				// DateTimePicker rejects values outside its MinDate and MaxDate range with an
				// ArgumentOutOfRangeException.
				this.dateTimePicker1.Value = documentData.LastEditDate;
				result = UpdateDialogDataResult.Changed;
			}
			else
			{
				// set -> read
				documentData.Name = this.txtName.Text;

				documentData.LastEditUser = this.txtLastEditUser.Text;
				// The picker's value is stored back as is, including its time part.
				documentData.LastEditDate = this.dateTimePicker1.Value;
				result = UpdateDialogDataResult.Updated;
			}

			// Update finished
			updatingDialogData = false;
			return result;
		}

		#region Designer Generated
		#region Windows Form Designer generated code

		/// <summary>
		/// Texts, positions and sizes come from the page's resource file through ApplyResources.
		/// txtName sits directly on the page, while the user and date fields sit inside groupBox1.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DocumentDataPage));
			this.lblTooltipActive = new System.Windows.Forms.Label();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.dateTimePicker1 = new System.Windows.Forms.DateTimePicker();
			this.label3 = new System.Windows.Forms.Label();
			this.txtLastEditUser = new System.Windows.Forms.TextBox();
			this.txtName = new System.Windows.Forms.TextBox();
			this.label2 = new System.Windows.Forms.Label();
			this.groupBox1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// lblTooltipActive
			// 
			resources.ApplyResources(this.lblTooltipActive, "lblTooltipActive");
			this.lblTooltipActive.Name = "lblTooltipActive";
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.Add(this.label2);
			this.groupBox1.Controls.Add(this.txtLastEditUser);
			this.groupBox1.Controls.Add(this.label3);
			this.groupBox1.Controls.Add(this.dateTimePicker1);
			resources.ApplyResources(this.groupBox1, "groupBox1");
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.TabStop = false;
			// 
			// dateTimePicker1
			// 
			resources.ApplyResources(this.dateTimePicker1, "dateTimePicker1");
			this.dateTimePicker1.Name = "dateTimePicker1";
			// 
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			// 
			// txtLastEditUser
			// 
			resources.ApplyResources(this.txtLastEditUser, "txtLastEditUser");
			this.txtLastEditUser.Name = "txtLastEditUser";
			// 
			// txtName
			// 
			resources.ApplyResources(this.txtName, "txtName");
			this.txtName.Name = "txtName";
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			// 
			// DocumentDataPage
			// 
			this.Controls.Add(this.txtName);
			this.Controls.Add(this.groupBox1);
			this.Controls.Add(this.lblTooltipActive);
			this.Name = "DocumentDataPage";
			resources.ApplyResources(this, "$this");
			this.groupBox1.ResumeLayout(false);
			this.groupBox1.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
		#endregion
	}

	#endregion
}
