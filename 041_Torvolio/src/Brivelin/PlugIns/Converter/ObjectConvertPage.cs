/*
 * Edits conversion settings held in a ConvertPropertiesHandler taken from the page's Data: scale,
 * drop target, height, two-sided material flag, an optional PDF document path, and manufacturer
 * and product link texts. UpdateDialogData copies handler values into the controls when its
 * argument is false, and copies control values back into the handler when it is true. Clicking the
 * document check box sets a flag and signals a page change. The next update then opens a file
 * picker if the path is not an existing file. Finishing with OK cancels when the box is checked
 * but the file is missing.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Brivelin.CyVisu.Public;
using Brivelin.CyMath;
using Brivelin.CyGUI;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Controls;
using Brivelin.PrilaZo.IO;

namespace Brivelin.PlugIns.Converter
{
	public partial class ObjectConvertPage : CyUserDialogPage
	{
		private Infragistics.Win.Misc.UltraGroupBox grpPlace;
		private RadioButton optPlaceCeiling;
		private Infragistics.Win.Misc.UltraGroupBox grpInternet;
		private Label label1;
		private Label label2;
		private Infragistics.Win.Misc.UltraGroupBox grpScale;
		private Label lbllength;
		private Panel panel1;
		private NumericEditor numHeight;
		private RadioButton optPlaceFree;
		private RadioButton optPlaceFloor;
		private PathLabel edtDocument;
		private CheckBox chkWithDocument;
		private Panel pnlInternetInfo;
		private NumericEditor numScale;
		private bool documentCheckBoxChanged;
		private Label lblManufacturer;
		private Label lblArticle;
		private Label lblArticleName;
		private Label lblManufacturerName;
		private TextBox edtCompanyInternetLink;
		private Infragistics.Win.UltraWinEditors.UltraTextEditor edtCompanyShownLink;
		private TextBox edtCompany;
		private TextBox edtProduct;
		private TextBox edtProductLink;
		private Label label3;
		private Label label4;
		private Infragistics.Win.UltraWinEditors.UltraTextEditor edtProductShownLink;
		private CheckBox chkTwoSidedMat;
		private RadioButton optPlaceNone;
		///<summary>
		///Benötigter Designervariable.
		///</summary>
		private System.ComponentModel.Container components = null;		

		/// <summary>
		/// Page constructor
		/// </summary>
		public ObjectConvertPage() : this(false)
		{			
		}


		/// <summary>
		/// Page constructor
		/// </summary>
		/// <param name="preInitialize">Specifies if the constructor should only pre-initialize attributes of the dialog</param>
		public ObjectConvertPage(bool preInitialize)
		{
			// The pre-initialize path only reads the page size and title from resources and
			// returns before InitializePage.
			if (preInitialize)
			{
				preInitialized = true;
				System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ObjectConvertPage));
				preInitSize = (System.Drawing.Size)resources.GetObject("$this.Size");
				preInitText = resources.GetString("$this.Text");
				return;
			}

			InitializePage();
		}
		/// <summary>
		/// Die verwendeten Ressourcen bereinigen.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		protected override Brivelin.CyGUI.Base.UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// While the flag is set, nested calls return None at once instead of running the copy
			// again.
			if(updatingDialogData)
			{
				return Brivelin.CyGUI.Base.UpdateDialogDataResult.None;
			}
			updatingDialogData = true;

			ConvertPropertiesHandler handler = Data as ConvertPropertiesHandler;

			if (handler == null)
			{
				// The flag must be reset before this early return, or every later call would
				// return None.
				updatingDialogData = false;
				return UpdateDialogDataResult.Error;
			}

			UpdateDialogDataResult result;
			if(!updateDialogData)
			{
				numScale.Value = handler.Scale;
				
				// Right maps to free, Down to floor, Up to ceiling, NoSnap to none; any other
				// value leaves the radio buttons as they were.
				switch(handler.Target)
				{
					case DropMode.Right:
						optPlaceFree.Checked = true;
						break;
					case DropMode.Down:
						optPlaceFloor.Checked = true;
						break;
					case DropMode.Up:
						optPlaceCeiling.Checked = true;
						break;
					case DropMode.NoSnap:
						optPlaceNone.Checked = true;
						break;
				}
				numHeight.Value = handler.Height;

				// An empty handler document keeps whatever text the path label already shows.
				if (handler.Document != string.Empty)
				{
					edtDocument.Text = handler.Document;
				}
	
			
				chkTwoSidedMat.Checked = handler.TwoSidedMat;
				// Override mode tests the path whatever the box state, so the box starts checked
				// only when the label names an existing file; an empty path gives false and an
				// unchecked box.
				chkWithDocument.Checked = DocumentCheckBoxChecked(false, true);
				edtDocument.Enabled		= chkWithDocument.Checked;

				edtProductShownLink.Text		= handler.ProductShownLink;
				edtCompanyInternetLink.Text		= handler.CompanyLink;
				edtCompanyShownLink.Text		= handler.CompanyShownLink;
				edtProduct.Text					= handler.Product;
				edtCompany.Text					= handler.Company;
				edtProductLink.Text				= handler.ProductLink;

				result =  UpdateDialogDataResult.ComputedSettingsChanged;
			}
			else
			{
				handler.Scale		= numScale.Value;
				// If no radio button is checked, Target keeps its previous value.
				if (optPlaceFree.Checked)
				{
					handler.Target = DropMode.Right;
				}
				else if (optPlaceFloor.Checked)
				{
					handler.Target = DropMode.Down;
				}
				else if (optPlaceCeiling.Checked)
				{
					handler.Target = DropMode.Up;
				}
				else if (optPlaceNone.Checked)
				{
					handler.Target = DropMode.NoSnap;
				}

				handler.CompanyLink		= edtCompanyInternetLink.Text;
				handler.Product			= edtProduct.Text;
				handler.CompanyShownLink= edtCompanyShownLink.Text;
				handler.TwoSidedMat		= chkTwoSidedMat.Checked;
				handler.Company			= edtCompany.Text;
				handler.ProductLink		= edtProductLink.Text;
				handler.ProductShownLink= edtProductShownLink.Text;
				
				result = UpdateDialogDataResult.SettingsChanged;
			}

		
			// Runs in both directions: height is editable only for free placement and is written
			// back only when Target is Right.
			numHeight.Enabled= optPlaceFree.Checked;
			if (handler.Target == DropMode.Right)
			{
				handler.Height = numHeight.Value;
			}

			edtDocument.Enabled = chkWithDocument.Checked;
			if (chkWithDocument.Checked)
			{
				// Set by chkWithDocument_Click; if the ticked box has no existing file, the picker
				// opens, and only then is the flag cleared.
				if (documentCheckBoxChanged && !DocumentCheckBoxChecked(false, true))
				{
					Button_Click(null,null);
					documentCheckBoxChanged=false;
				}
			}
			else
			{
				handler.Document = string.Empty;
			}

			// This final assignment decides the handler document in both directions, so it is the
			// label text when the box is checked and empty otherwise.
			handler.Document = chkWithDocument.Checked ? edtDocument.Text : string.Empty;

			updatingDialogData = false;
			return result;
		}

		#region Vom Windows Form Designer generierter Code
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ObjectConvertPage));
			this.grpPlace = new Infragistics.Win.Misc.UltraGroupBox();
			this.optPlaceNone = new System.Windows.Forms.RadioButton();
			this.optPlaceFloor = new System.Windows.Forms.RadioButton();
			this.optPlaceFree = new System.Windows.Forms.RadioButton();
			this.optPlaceCeiling = new System.Windows.Forms.RadioButton();
			this.numHeight = new Brivelin.CyGUI.Controls.NumericEditor();
			this.grpInternet = new Infragistics.Win.Misc.UltraGroupBox();
			this.chkWithDocument = new System.Windows.Forms.CheckBox();
			this.edtDocument = new Brivelin.CyGUI.Controls.PathLabel();
			this.pnlInternetInfo = new System.Windows.Forms.Panel();
			this.lblManufacturer = new System.Windows.Forms.Label();
			this.lblArticle = new System.Windows.Forms.Label();
			this.edtProductShownLink = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
			this.lblArticleName = new System.Windows.Forms.Label();
			this.lblManufacturerName = new System.Windows.Forms.Label();
			this.edtCompanyInternetLink = new System.Windows.Forms.TextBox();
			this.label2 = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.edtCompanyShownLink = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
			this.edtCompany = new System.Windows.Forms.TextBox();
			this.edtProduct = new System.Windows.Forms.TextBox();
			this.grpScale = new Infragistics.Win.Misc.UltraGroupBox();
			this.chkTwoSidedMat = new System.Windows.Forms.CheckBox();
			this.lbllength = new System.Windows.Forms.Label();
			this.numScale = new Brivelin.CyGUI.Controls.NumericEditor();
			this.panel1 = new System.Windows.Forms.Panel();
			this.edtProductLink = new System.Windows.Forms.TextBox();
			this.label3 = new System.Windows.Forms.Label();
			this.label4 = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.grpPlace)).BeginInit();
			this.grpPlace.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.grpInternet)).BeginInit();
			this.grpInternet.SuspendLayout();
			this.pnlInternetInfo.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.edtProductShownLink)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.edtCompanyShownLink)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.grpScale)).BeginInit();
			this.grpScale.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numScale)).BeginInit();
			this.panel1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// grpPlace
			// 
			this.grpPlace.Controls.Add(this.optPlaceNone);
			this.grpPlace.Controls.Add(this.optPlaceFloor);
			this.grpPlace.Controls.Add(this.optPlaceFree);
			this.grpPlace.Controls.Add(this.optPlaceCeiling);
			this.grpPlace.Controls.Add(this.numHeight);
			resources.ApplyResources(this.grpPlace, "grpPlace");
			this.grpPlace.Name = "grpPlace";
			// 
			// optPlaceFloor
			// 
			resources.ApplyResources(this.optPlaceFloor, "optPlaceFloor");
			this.optPlaceFloor.Name = "optPlaceFloor";
			// 
			// optPlaceFree
			// 
			resources.ApplyResources(this.optPlaceFree, "optPlaceFree");
			this.optPlaceFree.Name = "optPlaceFree";
			// 
			// optPlaceCeiling
			// 
			resources.ApplyResources(this.optPlaceCeiling, "optPlaceCeiling");
			this.optPlaceCeiling.Name = "optPlaceCeiling";
			// 
			// numHeight
			// 
			this.numHeight.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numHeight, "numHeight");
			this.numHeight.MaxValue = 200;
			this.numHeight.Name = "numHeight";
			this.numHeight.Value = 0.5;
			this.numHeight.ValueType = Brivelin.CyGUI.Controls.NumericValueType.Length;
			// 
			// grpInternet
			// 
			this.grpInternet.Controls.Add(this.chkWithDocument);
			this.grpInternet.Controls.Add(this.edtDocument);
			this.grpInternet.Controls.Add(this.pnlInternetInfo);
			resources.ApplyResources(this.grpInternet, "grpInternet");
			this.grpInternet.Name = "grpInternet";
			// 
			// chkWithDocument
			// 
			resources.ApplyResources(this.chkWithDocument, "chkWithDocument");
			this.chkWithDocument.Name = "chkWithDocument";
			this.chkWithDocument.Click += new System.EventHandler(this.chkWithDocument_Click);
			// 
			// edtDocument
			// 
			this.edtDocument.BackColor = System.Drawing.SystemColors.Window;
			this.edtDocument.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.edtDocument.Cursor = System.Windows.Forms.Cursors.Hand;
			resources.ApplyResources(this.edtDocument, "edtDocument");
			this.edtDocument.Name = "edtDocument";
			// 
			// pnlInternetInfo
			// 
			this.pnlInternetInfo.Controls.Add(this.lblManufacturer);
			this.pnlInternetInfo.Controls.Add(this.lblArticle);
			this.pnlInternetInfo.Controls.Add(this.edtProductLink);
			this.pnlInternetInfo.Controls.Add(this.label3);
			this.pnlInternetInfo.Controls.Add(this.label4);
			this.pnlInternetInfo.Controls.Add(this.edtProductShownLink);
			this.pnlInternetInfo.Controls.Add(this.lblArticleName);
			this.pnlInternetInfo.Controls.Add(this.lblManufacturerName);
			this.pnlInternetInfo.Controls.Add(this.edtCompanyInternetLink);
			this.pnlInternetInfo.Controls.Add(this.label2);
			this.pnlInternetInfo.Controls.Add(this.label1);
			this.pnlInternetInfo.Controls.Add(this.edtCompanyShownLink);
			this.pnlInternetInfo.Controls.Add(this.edtCompany);
			this.pnlInternetInfo.Controls.Add(this.edtProduct);
			resources.ApplyResources(this.pnlInternetInfo, "pnlInternetInfo");
			this.pnlInternetInfo.Name = "pnlInternetInfo";
			// 
			// lblManufacturer
			// 
			resources.ApplyResources(this.lblManufacturer, "lblManufacturer");
			this.lblManufacturer.Name = "lblManufacturer";
			// 
			// lblArticle
			// 
			resources.ApplyResources(this.lblArticle, "lblArticle");
			this.lblArticle.Name = "lblArticle";
			// 
			// edtProductShownLink
			// 
			resources.ApplyResources(this.edtProductShownLink, "edtProductShownLink");
			this.edtProductShownLink.Name = "edtProductShownLink";
			// 
			// lblArticleName
			// 
			resources.ApplyResources(this.lblArticleName, "lblArticleName");
			this.lblArticleName.Name = "lblArticleName";
			// 
			// lblManufacturerName
			// 
			resources.ApplyResources(this.lblManufacturerName, "lblManufacturerName");
			this.lblManufacturerName.Name = "lblManufacturerName";
			// 
			// edtCompanyInternetLink
			// 
			resources.ApplyResources(this.edtCompanyInternetLink, "edtCompanyInternetLink");
			this.edtCompanyInternetLink.Name = "edtCompanyInternetLink";
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// edtCompanyShownLink
			// 
			resources.ApplyResources(this.edtCompanyShownLink, "edtCompanyShownLink");
			this.edtCompanyShownLink.Name = "edtCompanyShownLink";
			// 
			// edtCompany
			// 
			resources.ApplyResources(this.edtCompany, "edtCompany");
			this.edtCompany.Name = "edtCompany";
			// 
			// edtProduct
			// 
			resources.ApplyResources(this.edtProduct, "edtProduct");
			this.edtProduct.Name = "edtProduct";
			// 
			// grpScale
			// 
			this.grpScale.Controls.Add(this.chkTwoSidedMat);
			this.grpScale.Controls.Add(this.lbllength);
			this.grpScale.Controls.Add(this.numScale);
			resources.ApplyResources(this.grpScale, "grpScale");
			this.grpScale.Name = "grpScale";
			// 
			// chkTwoSidedMat
			// 
			resources.ApplyResources(this.chkTwoSidedMat, "chkTwoSidedMat");
			this.chkTwoSidedMat.Name = "chkTwoSidedMat";
			this.chkTwoSidedMat.UseVisualStyleBackColor = true;
			// 
			// lbllength
			// 
			resources.ApplyResources(this.lbllength, "lbllength");
			this.lbllength.Name = "lbllength";
			// 
			// numScale
			// 
			this.numScale.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numScale, "numScale");
			this.numScale.Name = "numScale";
			this.numScale.Value = 100;
			this.numScale.ValueType = Brivelin.CyGUI.Controls.NumericValueType.Other;
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.grpInternet);
			this.panel1.Controls.Add(this.grpScale);
			this.panel1.Controls.Add(this.grpPlace);
			resources.ApplyResources(this.panel1, "panel1");
			this.panel1.Name = "panel1";
			// 
			// edtProductLink
			// 
			resources.ApplyResources(this.edtProductLink, "edtProductLink");
			this.edtProductLink.Name = "edtProductLink";
			// 
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			// 
			// label4
			// 
			resources.ApplyResources(this.label4, "label4");
			this.label4.Name = "label4";
			// 
			// optPlaceNone
			// 
			resources.ApplyResources(this.optPlaceNone, "optPlaceNone");
			this.optPlaceNone.Name = "optPlaceNone";
			// 
			// ObjectConvertPage
			// 
			this.Controls.Add(this.panel1);
			this.Name = "ObjectConvertPage";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this.grpPlace)).EndInit();
			this.grpPlace.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.grpInternet)).EndInit();
			this.grpInternet.ResumeLayout(false);
			this.pnlInternetInfo.ResumeLayout(false);
			this.pnlInternetInfo.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.edtProductShownLink)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.edtCompanyShownLink)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.grpScale)).EndInit();
			this.grpScale.ResumeLayout(false);
			this.grpScale.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numScale)).EndInit();
			this.panel1.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
		/// <summary>
		/// Offers only PDF files. It starts in the personal folder only when the box is checked and
		/// the current path is not an existing file. Cancelling the picker leaves the label text
		/// unchanged.
		/// </summary>
		private void Button_Click(object sender, System.EventArgs e)
		{
			FileTypeDescriptionList descriptions = new FileTypeDescriptionList();
			descriptions.Add(new FileTypeDescription(ResourceHelper.GetString("strPdfFile"), ".pdf"));
			CyOpenFileDialog fileLoadDialog = new CyOpenFileDialog(CyFileType.None);
			if(!DocumentCheckBoxChecked(false, false))
			{
				fileLoadDialog.InitialFolder = new FileSystemFolder(Brivelin.PrilaZo.Win32.Shell32Api.ShellSpecialFolderType.Personal);
			}
			if(fileLoadDialog.ShowDialog(this)== DialogResult.OK)
			{
				edtDocument.Text = fileLoadDialog.ChosenFile;
			}
		}

		/// <summary>
		/// Is called if finishing the dialog occurs.
		/// </summary>
		/// <param name="sender">Sender of the finishing event.</param>
		/// <param name="e">Event arguments for the the finish event.</param>
		protected override void OnFinishingDialogPage(object sender, CyFinishDialogEventArgs e)
		{
			base.OnFinishingDialogPage (sender, e);
			
			// Only an OK result is validated; a missing file shows a message and keeps the page
			// open.
			if(e.Result == DialogResult.OK)
			{
				e.Cancel = !DocumentCheckBoxChecked(true, false);
			}

			// Clears the handler document whenever the page closes uncancelled with the box
			// unchecked.
			if(!e.Cancel && !chkWithDocument.Checked)
			{
				ConvertPropertiesHandler handler = Data as ConvertPropertiesHandler;
				if (handler != null)
				{
					handler.Document = string.Empty;
				}
			}
		}

		private void chkWithDocument_Click(object sender, System.EventArgs e)
		{
			documentCheckBoxChanged=true;
			OnDialogPageChanged(sender, e);
		}

		/// <summary>
		/// Returns true when the box is unchecked and overrideCheckStatus is false, or when the
		/// label text names an existing file. Any exception counts as an invalid document.
		/// </summary>
		private bool DocumentCheckBoxChecked(bool raiseMessageBox, bool overrideCheckStatus)
		{
			if(overrideCheckStatus || chkWithDocument.Checked)
			{
				try
				{
					if (!File.Exists(edtDocument.Text))
					{
						if(raiseMessageBox)
						{
							// The newline is passed as the format argument for the resource text.
							string errString = string.Format(ResourceHelper.GetString("strNoDocumentFile"), '\n');
							MessageBox.Show(errString);
						}
						return false;
					}
				}

				catch
				{
					if(raiseMessageBox)
					{
						MessageBox.Show(ResourceHelper.GetString("strNoValidDocument"));
					}
					return false;
				}
			}
			return true;
		}


		/// <summary>
		/// host will invoke this function after your options object is constructed.
		/// </summary>
		public override void PostInitialize()
		{
			base.PostInitialize();
			// The controls are created here, after the base post-initialization; UpdateDialogData
			// and the handlers use them.
			InitializeComponent();
		}
	}
}
