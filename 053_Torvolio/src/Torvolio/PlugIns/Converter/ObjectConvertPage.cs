/*
 * Shows and edits a ConverterSettings object on a dialog page: object scale and rotation, material
 * adjustments, placement mode with a free height, company and product link texts, and an optional
 * document file. UpdateDialogData copies settings into the controls when called with false and
 * back into the settings when called with true, then enables each numeric editor to match its
 * checkbox or radio button. OnFinishingDialogPage and OnBrowseDocumentClick both depend on
 * IsDocumentValid, which checks that edtDocument names an existing file. With pre-initialization
 * the controls are created only when PostInitialize runs, so they are null until then.
 */
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Win32;
using Torvolio.CyVisu.Public;
using TorvolioObjectScaling;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;

namespace Torvolio.PlugIns.Converter
{
	public partial class ObjectConvertPage : CyUserDialogPage
	{
		private GroupBox grpInternet;

		private CheckBox chkWithDocument;

		/// <summary>
		/// Holds the chosen document path; IsDocumentValid tests it, and it is saved to
		/// DocumentName only when chkWithDocument is checked and the file exists.
		/// </summary>
		private PathLabel edtDocument;

		private GroupBox grpScale;

		private CheckBox chkWeldMaterials;

		private NumericEditor numDiffuseRateIfZero;

		private CheckBox chkChangeDiffusePartIfZero;

		private NumericEditor numSpecularRate;

		private CheckBox chkChangeSpecularRate;

		private CheckBox chkDiffuseFactor;

		private NumericEditor numDiffuseFactor;

		private CheckBox chkTwoSidedMat;

		private Label lblLength;

		private NumericEditor numScale;

		private GroupBox grpPlace;

		private RadioButton optPlaceNone;

		private RadioButton optPlaceFloor;

		private RadioButton optPlaceFree;

		private RadioButton optPlaceCeiling;

		/// <summary>
		/// Enabled only while optPlaceFree is checked, and its value is written back to DefaultZ
		/// only in free placement mode.
		/// </summary>
		private NumericEditor numHeight;

		private Label lblManufacturer;

		private Label lblArticle;

		private TextBox edtProductLink;

		private Label lblProductShownLink;

		private Label lblProductLink;

		private TextBox edtProductShownLink;

		private Label lblProduct;

		private Label lblCompany;

		private TextBox edtCompanyInternetLink;

		private Label lblCompanyShownLink;

		private Label lblCompanyInternetLink;

		private TextBox edtCompanyShownLink;

		private TextBox edtCompany;

		private TextBox edtProduct;

		private NumericEditor numShininess;

		private CheckBox chkChangeShininess;

		private CheckBox chkRotateZ;

		private NumericEditor numRotateObject;

		private readonly Container components;

		public ObjectConvertPage()
			: this(false)
		{
		}

		/// <summary>
		/// With preInitialize set, only the page size and title are read from resources and control
		/// creation waits for PostInitialize; otherwise the controls are built at once.
		/// </summary>
		public ObjectConvertPage(bool preInitialize)
		{
			if (preInitialize)
			{
				preInitialized = true;
				ResourceManager resources = new ResourceManager(typeof(ObjectConvertPage));
				preInitSize = (Size)resources.GetObject("$this.Size");
				preInitText = resources.GetString("$this.Text");
			}
			else
			{
				InitializeComponent();
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Guard against re-entry: a call made while another is still running returns NoChange
			// and leaves both the controls and the settings as they are.
			if (updatingDialogData)
			{
				return UpdateDialogDataResult.NoChange;
			}
			updatingDialogData = true;
			ConverterSettings options = base.Data as ConverterSettings;
			if (options == null)
			{
				// The flag is cleared before returning Failed so that later calls are not turned
				// away as re-entrant.
				updatingDialogData = false;
				return UpdateDialogDataResult.Failed;
			}
			UpdateDialogDataResult result;
			if (!updateDialogData)
			{
				numScale.Value = options.ScaleFactor;
				chkChangeSpecularRate.Checked = options.ChangeSpecularRate;
				numSpecularRate.Value = options.SpecularRate;
				chkChangeDiffusePartIfZero.Checked = options.ChangeDiffuseRateIfZero;
				numDiffuseRateIfZero.Value = options.DiffuseRateIfZero;
				chkDiffuseFactor.Checked = options.ChangeDiffuseRate;
				chkChangeShininess.Checked = options.ChangeShininess;
				numDiffuseFactor.Value = options.DiffuseFactor;
				chkTwoSidedMat.Checked = options.TwoSidedMat;
				chkWeldMaterials.Checked = options.WeldMaterials;
				numShininess.Value = options.Shininess;
				numRotateObject.Value = options.RotationZ;
				chkRotateZ.Checked = options.RotateZ;
				switch (options.DropMode)
				{
				case DropMode.DROP_MODE_FREE:
					optPlaceFree.Checked = true;
					break;
				case DropMode.DROP_MODE_CEILING:
					optPlaceFloor.Checked = true;
					break;
				case DropMode.DROP_MODE_FLOOR:
					optPlaceCeiling.Checked = true;
					break;
				case DropMode.DROP_MODE_NONE:
					optPlaceNone.Checked = true;
					break;
				}
				numHeight.Value = options.DefaultZ;
				edtCompany.Text = options.Company;
				edtCompanyInternetLink.Text = options.CompanyUrl;
				edtCompanyShownLink.Text = options.ShownCompanyUrl;
				edtProduct.Text = options.Product;
				edtProductLink.Text = options.ProductUrl;
				edtProductShownLink.Text = options.ShownProductUrl;
				if (options.DocumentName != string.Empty)
				{
					edtDocument.Text = options.DocumentName;
				}
				// The checkbox comes up checked only when the loaded path names a file that
				// exists, so a stale path shows the box unchecked.
				chkWithDocument.Checked = IsDocumentValid(updateInterface: false);
				edtDocument.Enabled = chkWithDocument.Checked;
				result = UpdateDialogDataResult.DialogChanged;
			}
			else
			{
				options.ScaleFactor = numScale.Value;
				options.ChangeSpecularRate = chkChangeSpecularRate.Checked;
				options.SpecularRate = numSpecularRate.Value;
				options.ChangeDiffuseRateIfZero = chkChangeDiffusePartIfZero.Checked;
				options.DiffuseRateIfZero = numDiffuseRateIfZero.Value;
				options.ChangeDiffuseRate = chkDiffuseFactor.Checked;
				options.DiffuseFactor = numDiffuseFactor.Value;
				options.TwoSidedMat = chkTwoSidedMat.Checked;
				options.WeldMaterials = chkWeldMaterials.Checked;
				options.ChangeShininess = chkChangeShininess.Checked;
				if (optPlaceFree.Checked)
				{
					options.DropMode = DropMode.DROP_MODE_FREE;
				}
				else if (optPlaceFloor.Checked)
				{
					options.DropMode = DropMode.DROP_MODE_CEILING;
				}
				else if (optPlaceCeiling.Checked)
				{
					options.DropMode = DropMode.DROP_MODE_FLOOR;
				}
				else if (optPlaceNone.Checked)
				{
					options.DropMode = DropMode.DROP_MODE_NONE;
				}
				// In the other placement modes DefaultZ keeps its earlier value rather than taking
				// numHeight.
				if (options.DropMode == DropMode.DROP_MODE_FREE)
				{
					options.DefaultZ = numHeight.Value;
				}
				options.Company = edtCompany.Text;
				options.CompanyUrl = edtCompanyInternetLink.Text;
				options.ShownCompanyUrl = edtCompanyShownLink.Text;
				options.Product = edtProduct.Text;
				options.ProductUrl = edtProductLink.Text;
				options.ShownProductUrl = edtProductShownLink.Text;
				// A missing file or an unchecked box both store an empty DocumentName, so no
				// invalid path is ever saved from here.
				if (IsDocumentValid(updateInterface: false) && chkWithDocument.Checked)
				{
					options.DocumentName = edtDocument.Text;
				}
				else
				{
					options.DocumentName = string.Empty;
				}
				options.Shininess = numShininess.Value;
				options.RotationZ = numRotateObject.Value;
				options.RotateZ = chkRotateZ.Checked;
				result = UpdateDialogDataResult.PageChanged;
			}
			// Runs after both directions: after loading, options matches the controls; after
			// saving, options holds the new control values, so the enabled states are correct
			// either way.
			numSpecularRate.Enabled = options.ChangeSpecularRate;
			numDiffuseRateIfZero.Enabled = options.ChangeDiffuseRateIfZero;
			numDiffuseFactor.Enabled = options.ChangeDiffuseRate;
			numHeight.Enabled = optPlaceFree.Checked;
			edtDocument.Enabled = chkWithDocument.Checked;
			numRotateObject.Enabled = options.RotateZ;
			updatingDialogData = false;
			return result;
		}

		protected override void OnFinishingDialogPage(object sender, CyFinishDialogEventArgs e)
		{
			base.OnFinishingDialogPage(sender, e);
			// The null checks cover a page that was pre-initialized but whose PostInitialize has
			// not yet created the controls.
			if (e.Result == DialogResult.OK && chkWithDocument != null && chkWithDocument.Checked)
			{
				// On OK with the box checked, an invalid path shows a message and cancels
				// finishing, keeping the dialog open.
				e.Cancel = !IsDocumentValid(updateInterface: true);
			}
			// Clears the stored document when the box is unchecked, even if an earlier save on
			// this page recorded a path.
			if (!e.Cancel && chkWithDocument != null && !chkWithDocument.Checked)
			{
				ConverterSettings options = base.Data as ConverterSettings;
				if (options != null)
				{
					options.DocumentName = string.Empty;
				}
			}
		}

		private void OnBrowseDocumentClick(object sender, EventArgs e)
		{
			FileTypeDescriptionList fileTypeDescriptionList = new FileTypeDescriptionList();
			fileTypeDescriptionList.Add(new FileTypeDescription(ResourceHelper.GetString("strPdfFile"), ".pdf"));
			CyOpenFileDialog cyOpenFileDialog = new CyOpenFileDialog(fileTypeDescriptionList);
			// The open dialog starts at the current file when that file exists, and otherwise in
			// the user's Documents folder.
			if (IsDocumentValid(updateInterface: false))
			{
				cyOpenFileDialog.InitialFile = edtDocument.Text;
			}
			else
			{
				cyOpenFileDialog.InitialFolder = new FileSystemFolder(Shell32Api.ShellSpecialFolderType.Documents);
			}
			if (cyOpenFileDialog.ShowDialog(this) == DialogResult.OK)
			{
				edtDocument.Text = cyOpenFileDialog.ChosenFile;
			}
			else
			{
				edtDocument.Text = string.Empty;
			}
		}

		private bool IsDocumentValid(bool updateInterface)
		{
			try
			{
				// An empty path and a path to a missing file both count as invalid, with the same
				// message; the newline is passed in as the format argument.
				if (string.IsNullOrEmpty(edtDocument.Text) || !System.IO.File.Exists(edtDocument.Text))
				{
					if (updateInterface)
					{
						MessageBox.Show(string.Format(ResourceHelper.GetString("strNoDocumentFile"), '\n'));
					}
					return false;
				}
			}
			catch
			{
				if (updateInterface)
				{
					MessageBox.Show(ResourceHelper.GetString("strNoValidDocument"));
				}
				return false;
			}
			return true;
		}

		/// <summary>
		/// Base initialization runs first and the controls are created afterwards, which completes
		/// the deferred setup of a pre-initialized page.
		/// </summary>
		public override void PostInitialize()
		{
			base.PostInitialize();
			InitializeComponent();
		}

		/// <summary>
		/// Creates every control, with layout suspended and each NumericEditor inside
		/// BeginInit/EndInit, then applies localized resources by name. The caps it sets are
		/// 6.28319 for rotation, 1.0 for the percent editors and 200 for height. Start values such
		/// as scale 100 and specular 0.1 last only until UpdateDialogData loads the settings.
		/// lblLength is looked up under the resource key "lbllength".
		/// </summary>
		private void InitializeComponent()
		{
			ComponentResourceManager componentResourceManager = new ComponentResourceManager(typeof(ObjectConvertPage));
			grpInternet = new GroupBox();
			lblManufacturer = new Label();
			lblArticle = new Label();
			edtProductLink = new TextBox();
			lblProductShownLink = new Label();
			lblProductLink = new Label();
			edtProductShownLink = new TextBox();
			lblProduct = new Label();
			lblCompany = new Label();
			edtCompanyInternetLink = new TextBox();
			lblCompanyShownLink = new Label();
			lblCompanyInternetLink = new Label();
			edtCompanyShownLink = new TextBox();
			edtCompany = new TextBox();
			edtProduct = new TextBox();
			chkWithDocument = new CheckBox();
			edtDocument = new PathLabel();
			grpScale = new GroupBox();
			chkRotateZ = new CheckBox();
			numRotateObject = new NumericEditor();
			chkChangeShininess = new CheckBox();
			numShininess = new NumericEditor();
			chkWeldMaterials = new CheckBox();
			numDiffuseRateIfZero = new NumericEditor();
			chkChangeDiffusePartIfZero = new CheckBox();
			numSpecularRate = new NumericEditor();
			chkChangeSpecularRate = new CheckBox();
			chkDiffuseFactor = new CheckBox();
			numDiffuseFactor = new NumericEditor();
			chkTwoSidedMat = new CheckBox();
			lblLength = new Label();
			numScale = new NumericEditor();
			grpPlace = new GroupBox();
			optPlaceNone = new RadioButton();
			optPlaceFloor = new RadioButton();
			optPlaceFree = new RadioButton();
			optPlaceCeiling = new RadioButton();
			numHeight = new NumericEditor();
			grpInternet.SuspendLayout();
			grpScale.SuspendLayout();
			((ISupportInitialize)numRotateObject).BeginInit();
			((ISupportInitialize)numShininess).BeginInit();
			((ISupportInitialize)numDiffuseRateIfZero).BeginInit();
			((ISupportInitialize)numSpecularRate).BeginInit();
			((ISupportInitialize)numDiffuseFactor).BeginInit();
			((ISupportInitialize)numScale).BeginInit();
			grpPlace.SuspendLayout();
			((ISupportInitialize)numHeight).BeginInit();
			((ISupportInitialize)this).BeginInit();
			SuspendLayout();
			grpInternet.Controls.Add(lblManufacturer);
			grpInternet.Controls.Add(lblArticle);
			grpInternet.Controls.Add(edtProductLink);
			grpInternet.Controls.Add(lblProductShownLink);
			grpInternet.Controls.Add(lblProductLink);
			grpInternet.Controls.Add(edtProductShownLink);
			grpInternet.Controls.Add(lblProduct);
			grpInternet.Controls.Add(lblCompany);
			grpInternet.Controls.Add(edtCompanyInternetLink);
			grpInternet.Controls.Add(lblCompanyShownLink);
			grpInternet.Controls.Add(lblCompanyInternetLink);
			grpInternet.Controls.Add(edtCompanyShownLink);
			grpInternet.Controls.Add(edtCompany);
			grpInternet.Controls.Add(edtProduct);
			grpInternet.Controls.Add(chkWithDocument);
			grpInternet.Controls.Add(edtDocument);
			componentResourceManager.ApplyResources(grpInternet, "grpInternet");
			grpInternet.Name = "grpInternet";
			grpInternet.TabStop = false;
			componentResourceManager.ApplyResources(lblManufacturer, "lblManufacturer");
			lblManufacturer.Name = "lblManufacturer";
			componentResourceManager.ApplyResources(lblArticle, "lblArticle");
			lblArticle.Name = "lblArticle";
			componentResourceManager.ApplyResources(edtProductLink, "edtProductLink");
			edtProductLink.Name = "edtProductLink";
			componentResourceManager.ApplyResources(lblProductShownLink, "lblProductShownLink");
			lblProductShownLink.Name = "lblProductShownLink";
			componentResourceManager.ApplyResources(lblProductLink, "lblProductLink");
			lblProductLink.Name = "lblProductLink";
			componentResourceManager.ApplyResources(edtProductShownLink, "edtProductShownLink");
			edtProductShownLink.Name = "edtProductShownLink";
			componentResourceManager.ApplyResources(lblProduct, "lblProduct");
			lblProduct.Name = "lblProduct";
			componentResourceManager.ApplyResources(lblCompany, "lblCompany");
			lblCompany.Name = "lblCompany";
			componentResourceManager.ApplyResources(edtCompanyInternetLink, "edtCompanyInternetLink");
			edtCompanyInternetLink.Name = "edtCompanyInternetLink";
			componentResourceManager.ApplyResources(lblCompanyShownLink, "lblCompanyShownLink");
			lblCompanyShownLink.Name = "lblCompanyShownLink";
			componentResourceManager.ApplyResources(lblCompanyInternetLink, "lblCompanyInternetLink");
			lblCompanyInternetLink.Name = "lblCompanyInternetLink";
			componentResourceManager.ApplyResources(edtCompanyShownLink, "edtCompanyShownLink");
			edtCompanyShownLink.Name = "edtCompanyShownLink";
			componentResourceManager.ApplyResources(edtCompany, "edtCompany");
			edtCompany.Name = "edtCompany";
			componentResourceManager.ApplyResources(edtProduct, "edtProduct");
			edtProduct.Name = "edtProduct";
			componentResourceManager.ApplyResources(chkWithDocument, "chkWithDocument");
			chkWithDocument.Name = "chkWithDocument";
			edtDocument.BackColor = SystemColors.Window;
			edtDocument.BorderStyle = BorderStyle.Fixed3D;
			edtDocument.Cursor = Cursors.Hand;
			componentResourceManager.ApplyResources(edtDocument, "edtDocument");
			edtDocument.Name = "edtDocument";
			grpScale.Controls.Add(chkRotateZ);
			grpScale.Controls.Add(numRotateObject);
			grpScale.Controls.Add(chkChangeShininess);
			grpScale.Controls.Add(numShininess);
			grpScale.Controls.Add(chkWeldMaterials);
			grpScale.Controls.Add(numDiffuseRateIfZero);
			grpScale.Controls.Add(chkChangeDiffusePartIfZero);
			grpScale.Controls.Add(numSpecularRate);
			grpScale.Controls.Add(chkChangeSpecularRate);
			grpScale.Controls.Add(chkDiffuseFactor);
			grpScale.Controls.Add(numDiffuseFactor);
			grpScale.Controls.Add(chkTwoSidedMat);
			grpScale.Controls.Add(lblLength);
			grpScale.Controls.Add(numScale);
			componentResourceManager.ApplyResources(grpScale, "grpScale");
			grpScale.Name = "grpScale";
			grpScale.TabStop = false;
			componentResourceManager.ApplyResources(chkRotateZ, "chkRotateZ");
			chkRotateZ.Name = "chkRotateZ";
			chkRotateZ.UseVisualStyleBackColor = true;
			numRotateObject.BackColor = Color.Transparent;
			numRotateObject.DecimalPlaces = 2;
			componentResourceManager.ApplyResources(numRotateObject, "numRotateObject");
			numRotateObject.MaxValue = 6.28319;
			numRotateObject.Name = "numRotateObject";
			numRotateObject.ValueType = NumericValueType.Angle;
			componentResourceManager.ApplyResources(chkChangeShininess, "chkChangeShininess");
			chkChangeShininess.Name = "chkChangeShininess";
			chkChangeShininess.UseVisualStyleBackColor = true;
			numShininess.BackColor = Color.Transparent;
			numShininess.DecimalPlaces = 2;
			componentResourceManager.ApplyResources(numShininess, "numShininess");
			numShininess.MaxValue = 1.0;
			numShininess.Name = "numShininess";
			numShininess.ValueType = NumericValueType.Percent;
			componentResourceManager.ApplyResources(chkWeldMaterials, "chkWeldMaterials");
			chkWeldMaterials.Name = "chkWeldMaterials";
			chkWeldMaterials.UseVisualStyleBackColor = true;
			numDiffuseRateIfZero.BackColor = Color.Transparent;
			componentResourceManager.ApplyResources(numDiffuseRateIfZero, "numDiffuseRateIfZero");
			numDiffuseRateIfZero.MaxValue = 1.0;
			numDiffuseRateIfZero.Name = "numDiffuseRateIfZero";
			numDiffuseRateIfZero.Value = 0.5;
			numDiffuseRateIfZero.ValueType = NumericValueType.Percent;
			componentResourceManager.ApplyResources(chkChangeDiffusePartIfZero, "chkChangeDiffusePartIfZero");
			chkChangeDiffusePartIfZero.Name = "chkChangeDiffusePartIfZero";
			chkChangeDiffusePartIfZero.UseVisualStyleBackColor = true;
			numSpecularRate.BackColor = Color.Transparent;
			componentResourceManager.ApplyResources(numSpecularRate, "numSpecularRate");
			numSpecularRate.MaxValue = 1.0;
			numSpecularRate.Name = "numSpecularRate";
			numSpecularRate.Value = 0.1;
			numSpecularRate.ValueType = NumericValueType.Percent;
			componentResourceManager.ApplyResources(chkChangeSpecularRate, "chkChangeSpecularRate");
			chkChangeSpecularRate.Name = "chkChangeSpecularRate";
			chkChangeSpecularRate.UseVisualStyleBackColor = true;
			componentResourceManager.ApplyResources(chkDiffuseFactor, "chkDiffuseFactor");
			chkDiffuseFactor.Name = "chkDiffuseFactor";
			chkDiffuseFactor.UseVisualStyleBackColor = true;
			numDiffuseFactor.BackColor = Color.Transparent;
			numDiffuseFactor.DecimalPlaces = 2;
			componentResourceManager.ApplyResources(numDiffuseFactor, "numDiffuseFactor");
			numDiffuseFactor.Name = "numDiffuseFactor";
			componentResourceManager.ApplyResources(chkTwoSidedMat, "chkTwoSidedMat");
			chkTwoSidedMat.Name = "chkTwoSidedMat";
			chkTwoSidedMat.UseVisualStyleBackColor = true;
			componentResourceManager.ApplyResources(lblLength, "lbllength");
			lblLength.Name = "lbllength";
			numScale.BackColor = Color.Transparent;
			componentResourceManager.ApplyResources(numScale, "numScale");
			numScale.Name = "numScale";
			numScale.Value = 100.0;
			numScale.ValueType = NumericValueType.Percent;
			grpPlace.Controls.Add(optPlaceNone);
			grpPlace.Controls.Add(optPlaceFloor);
			grpPlace.Controls.Add(optPlaceFree);
			grpPlace.Controls.Add(optPlaceCeiling);
			grpPlace.Controls.Add(numHeight);
			componentResourceManager.ApplyResources(grpPlace, "grpPlace");
			grpPlace.Name = "grpPlace";
			grpPlace.TabStop = false;
			componentResourceManager.ApplyResources(optPlaceNone, "optPlaceNone");
			optPlaceNone.Name = "optPlaceNone";
			componentResourceManager.ApplyResources(optPlaceFloor, "optPlaceFloor");
			optPlaceFloor.Name = "optPlaceFloor";
			componentResourceManager.ApplyResources(optPlaceFree, "optPlaceFree");
			optPlaceFree.Name = "optPlaceFree";
			componentResourceManager.ApplyResources(optPlaceCeiling, "optPlaceCeiling");
			optPlaceCeiling.Name = "optPlaceCeiling";
			numHeight.BackColor = Color.Transparent;
			componentResourceManager.ApplyResources(numHeight, "numHeight");
			numHeight.MaxValue = 200.0;
			numHeight.Name = "numHeight";
			numHeight.Value = 0.5;
			numHeight.ValueType = NumericValueType.Length;
			base.Controls.Add(grpInternet);
			base.Controls.Add(grpScale);
			base.Controls.Add(grpPlace);
			base.Name = "ObjectConvertPage";
			componentResourceManager.ApplyResources(this, "$this");
			grpInternet.ResumeLayout(false);
			grpInternet.PerformLayout();
			grpScale.ResumeLayout(false);
			grpScale.PerformLayout();
			((ISupportInitialize)numRotateObject).EndInit();
			((ISupportInitialize)numShininess).EndInit();
			((ISupportInitialize)numDiffuseRateIfZero).EndInit();
			((ISupportInitialize)numSpecularRate).EndInit();
			((ISupportInitialize)numDiffuseFactor).EndInit();
			((ISupportInitialize)numScale).EndInit();
			grpPlace.ResumeLayout(false);
			((ISupportInitialize)numHeight).EndInit();
			((ISupportInitialize)this).EndInit();
			ResumeLayout(false);
		}
	}
}
