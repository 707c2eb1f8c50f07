/*
 * Shows a single fence object file in a 3D preview, lists its size and catalog info, and lets the
 * user edit its drop mode and default Z while stepping to neighbouring entries, either in a list
 * of catalog items or among sibling tree nodes. InitFence finds a loader by file extension, puts
 * the loaded object into the preview scene and fills the labels, with values from an embedded info
 * chunk taking precedence. DrawObject then stores the object's drop mode and default Z as a
 * baseline and copies them into the editors through UpdateDialogData(false).
 * UpdateDialogData(true) writes edits back into the object, and before moving to another entry or
 * closing with OK the values are compared against the baseline to decide whether the object is
 * saved to fileName. The default Z shown to the user is the object's DefaultZ minus half its world
 * height.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinTabControl;

using Torvolio.PrilaZo.IO;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;
using Torvolio.CyCore.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using CatalogTreeView = Torvolio.CyGUI.Controls.CatalogTreeView;
using Torvolio.CyVisu.Files;
using Torvolio.Preview;



namespace Torvolio.CyCatalog
{
   public class InfoFences : Torvolio.CyGUI.Base.CyDialog
   {
      private System.Windows.Forms.Panel tabPanel;
      private Infragistics.Win.UltraWinTabControl.UltraTabControl tabControl;
      private Infragistics.Win.UltraWinTabControl.UltraTabPageControl pageView;
      private Infragistics.Win.UltraWinTabControl.UltraTabPageControl layoutPage;
      private Infragistics.Win.Misc.UltraGroupBox grpCommon;
      private System.Windows.Forms.Panel pagePanel;
      private System.Windows.Forms.Panel prvPanel;
      private Torvolio.Preview.TorvolioPreview prvControl;
      private Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage ultraTabSharedControlsPage;
      private System.Windows.Forms.Label lblProductValue;
      private System.Windows.Forms.Label lblProduct;
      private System.Windows.Forms.Label lblDepth;
      private System.Windows.Forms.Label lblHeight;
      private System.Windows.Forms.Label lblWidth;
      private System.Windows.Forms.Label lblPath;
      private Torvolio.CyGUI.Controls.PathLabel lblPathValue;
      private Torvolio.CyGUI.Controls.NumericEditor numWidth;
      private Torvolio.CyGUI.Controls.NumericEditor numHeight;
      private Torvolio.CyGUI.Controls.NumericEditor numDepth;
      private Infragistics.Win.Misc.UltraGroupBox grpData;
      private System.Windows.Forms.Label lblCompanyLink;
      private System.Windows.Forms.Label lblProductLink;
      private System.Windows.Forms.Label lblCompanyValue;
      private System.Windows.Forms.Label lblCompany;
      private Torvolio.CyGUI.Controls.CyLinkLabel lnkProduct;
      private Torvolio.CyGUI.Controls.CyLinkLabel lnkCompany;
      private Torvolio.CyGUI.Controls.PdfChunkButton btnPDF;
      private System.Windows.Forms.Button btnNext;
      private System.Windows.Forms.Button btnPrevious;
      private System.ComponentModel.IContainer components;
      private System.Windows.Forms.Label lblDropMode;
      private System.Windows.Forms.ComboBox cboDropMode;
      private System.Windows.Forms.Label lblDefaultZ;
      private Torvolio.CyGUI.Controls.NumericEditor numDefaultZ;

      /// <summary>
      /// Path of the object shown now and the target of SaveObject; InitFence sets it only when a
      /// loader for the extension was found.
      /// </summary>
      private string fileName;
      private CygFileInfo cygInfoChunk;
      /// <summary>
      /// World extents of the current object (x width, y depth, z height); half of z converts
      /// between the stored DefaultZ and the displayed value, and it stays null until an object has
      /// been loaded.
      /// </summary>
      private Vector3 dfExtends;
      /// <summary>
      /// Drop mode and displayed default Z as loaded, set in DrawObject; a difference from these
      /// values is what triggers a save.
      /// </summary>
      private DropMode cyDropMode;
      private double cyDefaultZ;
      /// <summary>
      /// Source for list navigation; when null, Previous and Next walk the siblings of treeNode
      /// instead.
      /// </summary>
      private readonly List<CatalogListViewItem> itemCollection;
      private int itemIndex;
      private TreeNode treeNode;

      /// <summary>
      /// Builds the controls only; no object is loaded and fileName stays empty.
      /// </summary>
      public InfoFences() :
         base(CyGUI.Base.DialogCreateFlags.Default)
      {
         InitializeComponent();
         Icon = VersionResources.AppIcon;

         this.fileName = string.Empty;
      }

      public InfoFences(string fileName, string internalName,
         TreeNode treeNode = null) :
         base(CyGUI.Base.DialogCreateFlags.Default)
      {
         InitializeComponent();

         // Without a tree node the navigation buttons keep their designer state.
         if( treeNode != null )
         {
            this.treeNode = treeNode;
            EnableTabButtons();
         }

         InitFence(fileName, internalName);
      }

      public InfoFences(string fileName, string internalName,
         List<CatalogListViewItem> itemCollection = null) :
         base(CyGUI.Base.DialogCreateFlags.Default)
      {
         InitializeComponent();

         if( itemCollection != null )
         {
            this.itemCollection = itemCollection;
            // Picks the first non-directory entry with the same file name, for example index 2 in
            // [dir, a, b] when opening b; FindIndex yields -1 when no entry matches.
            ItemIndex = this.itemCollection.FindIndex(
               e => !e.IsDir && e.FileName == fileName);

            EnableTabButtons();
         }

         InitFence(fileName, internalName);
      }

      protected override void Dispose(bool disposing)
      {
         if( disposing )
         {
            components?.Dispose();
         }
         base.Dispose(disposing);
      }

      /// <summary>
      /// Runs after base initialization so the baseline and editor values come from the object
      /// InitFence loaded in the constructor.
      /// </summary>
      protected override void OnInitDialog(object sender,
         CyInitDialogEventArgs e)
      {
         base.OnInitDialog(sender, e);

         DrawObject();
      }

      /// <summary>
      /// The flag selects the direction: true copies editors into the object, false copies the
      /// object into the editors. Setting cboDropMode.SelectedItem raises SelectedValueChanged,
      /// which calls back here with true; the updatingDialogData guard makes that nested call
      /// return Ok without touching the object.
      /// </summary>
      protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
      {
         if( updatingDialogData )
         {
            return UpdateDialogDataResult.Ok;
         }

         if( prvControl.CurrentObject == null )
         {
            return UpdateDialogDataResult.Failed;
         }

         updatingDialogData = true;
         try
         {
            UpdateDialogDataResult result;

            if( updateDialogData )
            {
               if( prvControl.CurrentObject != null )
               {
                  prvControl.CurrentObject.DropMode = (DropMode)cboDropMode.SelectedItem;

                  if( prvControl.CurrentObject != null && dfExtends != null)
                  {
                     // 1 / 2.0 is evaluated as double, giving 0.5; for example a displayed value
                     // of 0.5 and a height of 2.0 store DefaultZ = 0.5 + 1.0 = 1.5.
                     prvControl.CurrentObject.DefaultZ = numDefaultZ.Value + 1 / 2.0 * dfExtends.z;
                  }
               }

               result = UpdateDialogDataResult.Settings;
            }
            else
            {
               if( prvControl.CurrentObject != null )
               {
                  cboDropMode.SelectedItem = prvControl.CurrentObject.DropMode;

                  if( dfExtends != null)
                  {
                     // Inverse of the conversion above: a stored 1.5 with height 2.0 is shown as
                     // 0.5.
                     numDefaultZ.Value = prvControl.CurrentObject.DefaultZ - 1 / 2.0 * dfExtends.z;
                  }
               }

               result = UpdateDialogDataResult.Data;
            }

            // Runs in both directions, so the default Z editor is enabled exactly while Automatic
            // is selected.
            numDefaultZ.Enabled = (DropMode)cboDropMode.SelectedItem == DropMode.Automatic;

            return result;
         }
         finally
         {
            updatingDialogData = false;
         }
      }

      protected override void OnFinishingDialog(object sender,
         CyFinishDialogEventArgs e)
      {
         base.OnFinishingDialog(sender, e);

         if( e.Result != DialogResult.OK )
         {
            return;
         }

         // Writes the editors into the object first so the comparison below sees the user's last
         // edits.
         UpdateDialogData(true);

         DropMode dropMode = default(DropMode);
         double defaultZ = 0;

         if( prvControl.CurrentObject != null )
         {
            dropMode = prvControl.CurrentObject.DropMode;

            if( dfExtends != null )
            {
               defaultZ = prvControl.CurrentObject.DefaultZ - 0.5 * dfExtends.z;
            }
         }

         if( prvControl.CurrentObject != null )
         {
            // NearEqual tolerates rounding from the add and subtract of half the height; a change
            // is saved here without asking.
            if( !Util.NearEqual(cyDefaultZ, defaultZ) || cyDropMode != dropMode )
            {
               prvControl.SaveObject(prvControl.CurrentObject, fileName);
            }
         }
      }

      void layoutPage_Layout(object sender, LayoutEventArgs e)
      {
         // Only size changes of the tab page trigger a relayout.
         if( e == null || !(e.AffectedControl is UltraTabPageControl) ||
             e.AffectedProperty != "Bounds" )
         {
            return;
         }

         UpdateLayout();
      }

      /// <summary>
      /// A new selection goes into the object at once, which also updates whether the default Z
      /// editor is enabled.
      /// </summary>
      void cboDropMode_SelectedValueChanged(object sender, EventArgs e)
      {
         UpdateDialogData(true);
      }

      void btnPrevious_Click(object sender, EventArgs e)
      {
         // Any pending change is offered for saving before the next object replaces it.
         SaveModifiedObject();

         if( itemCollection != null )
         {
            int index = ItemIndex;
            // Steps back only when the previous entry exists and is not a directory; for example
            // at index 3 with a directory at 2 the index stays 3 and DrawNode reloads the same
            // item.
            if( index - 1 >= 0 )
            {
               if( !itemCollection[index - 1].IsDir )
               {
                  --index;
               }
            }

            ItemIndex = index;
         }
         else
         {
            // Tree mode moves to the previous sibling, or stays on the current node when there is
            // none.
            if( treeNode.PrevNode != null )
            {
               treeNode = treeNode.PrevNode;
            }
         }

         DrawNode();
      }

      void btnNext_Click(object sender, EventArgs e)
      {
         SaveModifiedObject();

         if( itemCollection != null )
         {
            int index = ItemIndex;
            // Mirror of the Previous logic: advances only onto an existing non-directory entry.
            if( index + 1 <= itemCollection.Count - 1 )
            {
               if( !itemCollection[index + 1].IsDir )
               {
                  ++index;
               }
            }

            ItemIndex = index;
         }
         else
         {
            if( treeNode.NextNode != null )
            {
               treeNode = treeNode.NextNode;
            }
         }

         DrawNode();
      }

      /// <summary>
      /// Same change test as on closing, but asks with OK/Cancel; Cancel leaves the file unsaved
      /// and the edited object is dropped when the next one loads.
      /// </summary>
      private void SaveModifiedObject()
      {
         UpdateDialogData(true);

         if( prvControl.CurrentObject != null )
         {
            double defaultZ = 0;
            DropMode dropMode = prvControl.CurrentObject.DropMode;

            if( dfExtends != null )
            {
               defaultZ = prvControl.CurrentObject.DefaultZ - 0.5 * dfExtends.z;
            }

            if( !Util.NearEqual(cyDefaultZ, defaultZ) || cyDropMode != dropMode)
            {
               if( MessageBox.Show("Möchten Sie das geänderte Objekt speichern?", "Achtung!",
                     MessageBoxButtons.OKCancel, MessageBoxIcon.Question) == DialogResult.OK )
               {
                  prvControl.SaveObject(prvControl.CurrentObject, fileName);
               }
            }
         }
      }

      /// <summary>
      /// Refreshes the buttons for the new position, loads that entry and resets the baseline
      /// through DrawObject.
      /// </summary>
      void DrawNode()
      {
         EnableTabButtons();

         if( itemCollection != null )
         {
            InitFence(itemCollection[ItemIndex].FileName,
               itemCollection[ItemIndex].Text);
         }
         else
         {
            // In tree mode the node Tag is read as a product node and its AssemblyDrawingPath is
            // loaded; the internal name is empty, so the product label stays blank unless the file
            // has an info chunk.
            InitFence(((CatalogTreeView.CatalogTreeNodeProduct)treeNode.Tag).AssemblyDrawingPath, string.Empty);
         }

         DrawObject();
      }

      /// <summary>
      /// Records the baseline before filling the editors; when dfExtends is null, cyDefaultZ keeps
      /// its previous value.
      /// </summary>
      private void DrawObject()
      {
         if( prvControl.CurrentObject != null )
         {
            cyDropMode = prvControl.CurrentObject.DropMode;

            if( dfExtends != null )
            {
               cyDefaultZ = prvControl.CurrentObject.DefaultZ - 0.5 * dfExtends.z;
            }

            UpdateDialogData(false);
         }
      }

      /// <summary>
      /// In list mode a button is enabled only when the neighbouring index exists and is not a
      /// directory; in tree mode only when a sibling exists.
      /// </summary>
      private void EnableTabButtons()
      {
         if( itemCollection != null )
         {
            btnPrevious.Enabled = (ItemIndex - 1 >= 0) ?
               !itemCollection[ItemIndex - 1].IsDir : false;

            btnNext.Enabled = (ItemIndex + 1 <= itemCollection.Count - 1) ?
               !itemCollection[ItemIndex + 1].IsDir : false;
         }
         else
         {
            btnPrevious.Enabled = treeNode.PrevNode != null;
            btnNext.Enabled = treeNode.NextNode != null;
         }
      }

      private void InitFence(string fileName, string internalName)
      {
         // The combo is repopulated with every DropMode value on each load.
         cboDropMode.DataSource = Enum.GetValues(typeof(DropMode));

         Icon = VersionResources.AppIcon;

         //Fence muss vorher geladen werden
         ILoaderPreviewNodeProvider previewNodeLoader =
            IOManager.IORegistry[CyFileType.Visu].FindLoaderByExtension(fileName)
            as ILoaderPreviewNodeProvider;

         // Without a matching loader the scene and fileName stay unchanged, but the labels below
         // are still overwritten.
         if( previewNodeLoader != null )
         {
            ISceneNode fence = previewNodeLoader.LoadPreviewObject(fileName);

            this.fileName = fileName;

            prvControl.ClearScene();
            prvControl.Scene.AddObject(fence);
            prvControl.CurrentObject = fence;

            if( prvControl.CurrentObject != null )
            {
               // Stops the user from moving the previewed object.
               prvControl.CurrentObject.Moveable = false;
            }
            prvControl.ShowAll();
         }

         this.lblProductValue.Text = internalName;

         // The product link defaults to the preview's ObjectURL and the company fields to resource
         // strings; an info chunk replaces both.
         lnkProduct.SetValues(prvControl.ObjectURL, prvControl.ObjectURL);

         this.lblCompanyValue.Text = ResourceHelper.GetString("strDefaultObjectCompany");
         lnkCompany.SetValues(ResourceHelper.GetString("strDefaultObjectCompanyLink"),
                              ResourceHelper.GetString("strDefaultObjectCompanyLinkText"));

         if( prvControl.CurrentObject != null )
         {
            dfExtends = prvControl.CurrentObject.GetWorldExtends();

            // Height is taken from the z extent and depth from y.
            numWidth.Value = dfExtends.x;
            numHeight.Value = dfExtends.z;
            numDepth.Value = dfExtends.y;

            //Gucken ob es undokumentierte Chunks gibt, und wenn ja die anzeigen
            this.btnPDF.PdfChunk = null;
            // Every non-visual chunk is checked; if several PDF or info chunks exist, the last one
            // wins.
            foreach( FileChunk chunk in prvControl.CurrentObject.NonVisualChunks )
            {
               // btnPDF is cleared above and assigned only when this entry has a PDF chunk.
               if( chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_PDF )
               {
                  this.btnPDF.PdfChunk = chunk;
               }
               if( chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_INFO )
               {
                  cygInfoChunk = CygFile.DecodeInfoChunk(chunk);

                  if( cygInfoChunk != null )
                  {
                     this.lblProductValue.Text = cygInfoChunk.Product;
                     this.lnkProduct.SetValues(cygInfoChunk.ProductLink, cygInfoChunk.ProductLinkText);

                     this.lblCompanyValue.Text = cygInfoChunk.Company;
                     this.lnkCompany.SetValues(cygInfoChunk.CompanyLink, cygInfoChunk.CompanyLinkText);
                  }
               }
            }
         }

         lblPathValue.Text = fileName;
         // The full path also goes into a tooltip.
         ToolTips.SetToolTip(lblPathValue, lblPathValue.Text);
      }

      /// <summary>
      /// Places both group boxes inside an 8-pixel margin, for example x 8 and width 384 on a
      /// 400-pixel page, keeping their heights; value labels end 8 pixels before the PDF button or
      /// the group edge, and grpData sits 8 pixels below grpCommon.
      /// </summary>
      private void UpdateLayout()
      {
         layoutPage.SuspendLayout();
         Rectangle rc = layoutPage.ClientRectangle;
         rc.Inflate(-8, -8);
         grpCommon.SetBounds(rc.Location.X, rc.Location.Y, rc.Size.Width, grpCommon.Size.Height);
         lblProductValue.Width = this.btnPDF.Location.X - lblProductValue.Location.X -
            8;
         lnkProduct.Width = this.btnPDF.Location.X - lnkProduct.Location.X - 8;
         lblCompanyValue.Width = grpCommon.Width - lblCompanyValue.Location.X -
            8;
         lnkCompany.Width = grpCommon.Width - lnkCompany.Location.X - 8;
         rc.Offset(0, grpCommon.Size.Height + 8);
         grpData.SetBounds(rc.Location.X, rc.Location.Y, rc.Size.Width, grpData.Size.Height);
         lblPathValue.Width = grpData.Width - lblPathValue.Location.X - 8;
         layoutPage.ResumeLayout();
      }

      #region Properties

      /// <summary>
      /// Index into itemCollection of the shown entry; tree mode does not use it.
      /// </summary>
      public int ItemIndex
      {
         get
         {
            return this.itemIndex;
         }
         set
         {
            this.itemIndex = value;
         }
      }

      #endregion Properties

      #region Windows Form Designer generated code

      /// <summary>
      /// Creates the preview tab and the details tab and wires the drop mode, navigation and layout
      /// events used above.
      /// </summary>
      private void InitializeComponent()
      {
         System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(InfoFences));
         Infragistics.Win.UltraWinTabControl.UltraTab ultraTab1 = new Infragistics.Win.UltraWinTabControl.UltraTab();
         Infragistics.Win.UltraWinTabControl.UltraTab ultraTab2 = new Infragistics.Win.UltraWinTabControl.UltraTab();
         this.pageView = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
         this.pagePanel = new System.Windows.Forms.Panel();
         this.prvPanel = new System.Windows.Forms.Panel();
         this.prvControl = new Torvolio.Preview.TorvolioPreview();
         this.layoutPage = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
         this.grpData = new Infragistics.Win.Misc.UltraGroupBox();
         this.lblDropMode = new System.Windows.Forms.Label();
         this.cboDropMode = new System.Windows.Forms.ComboBox();
         this.lblDefaultZ = new System.Windows.Forms.Label();
         this.numDefaultZ = new Torvolio.CyGUI.Controls.NumericEditor();
         this.numDepth = new Torvolio.CyGUI.Controls.NumericEditor();
         this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
         this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
         this.lblPathValue = new Torvolio.CyGUI.Controls.PathLabel();
         this.lblPath = new System.Windows.Forms.Label();
         this.lblDepth = new System.Windows.Forms.Label();
         this.lblHeight = new System.Windows.Forms.Label();
         this.lblWidth = new System.Windows.Forms.Label();
         this.grpCommon = new Infragistics.Win.Misc.UltraGroupBox();
         this.btnPDF = new Torvolio.CyGUI.Controls.PdfChunkButton();
         this.lnkCompany = new Torvolio.CyGUI.Controls.CyLinkLabel();
         this.lnkProduct = new Torvolio.CyGUI.Controls.CyLinkLabel();
         this.lblCompanyLink = new System.Windows.Forms.Label();
         this.lblProductLink = new System.Windows.Forms.Label();
         this.lblCompanyValue = new System.Windows.Forms.Label();
         this.lblCompany = new System.Windows.Forms.Label();
         this.lblProductValue = new System.Windows.Forms.Label();
         this.lblProduct = new System.Windows.Forms.Label();
         this.tabPanel = new System.Windows.Forms.Panel();
         this.btnNext = new System.Windows.Forms.Button();
         this.btnPrevious = new System.Windows.Forms.Button();
         this.tabControl = new Infragistics.Win.UltraWinTabControl.UltraTabControl();
         this.ultraTabSharedControlsPage = new Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage();
         this.pageView.SuspendLayout();
         this.pagePanel.SuspendLayout();
         this.prvPanel.SuspendLayout();
         this.layoutPage.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.grpData)).BeginInit();
         this.grpData.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.numDefaultZ)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.numDepth)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.grpCommon)).BeginInit();
         this.grpCommon.SuspendLayout();
         this.tabPanel.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.tabControl)).BeginInit();
         this.tabControl.SuspendLayout();
         this.SuspendLayout();
         //
         // pageView
         //
         this.pageView.Controls.Add(this.pagePanel);
         resources.ApplyResources(this.pageView, "pageView");
         this.pageView.Name = "pageView";
         //
         // pagePanel
         //
         this.pagePanel.BackColor = System.Drawing.SystemColors.ControlLightLight;
         this.pagePanel.Controls.Add(this.prvPanel);
         resources.ApplyResources(this.pagePanel, "pagePanel");
         this.pagePanel.Name = "pagePanel";
         //
         // prvPanel
         //
         this.prvPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
         this.prvPanel.Controls.Add(this.prvControl);
         resources.ApplyResources(this.prvPanel, "prvPanel");
         this.prvPanel.Name = "prvPanel";
         //
         // prvControl
         //
         this.prvControl.AllowTorvolioTransfer = false;
         this.prvControl.AllowDrop = true;
         this.prvControl.BackgroundBottomColor = System.Drawing.Color.FromArgb(127, 255, 127, 0);
         this.prvControl.BackgroundColor = System.Drawing.Color.FromArgb(255, 255, 255);
         this.prvControl.BackgroundHighColor = System.Drawing.Color.FromArgb(127, 127, 255, 0);
         this.prvControl.BackgroundLowColor = System.Drawing.Color.FromArgb(0, 102, 0, 0);
         this.prvControl.BackgroundMode = default(Torvolio.CyVisu.Public.BackgroundMode);
         this.prvControl.BackgroundTopColor = System.Drawing.Color.FromArgb(0, 0, 102, 0);
         this.prvControl.BackpicURL = "";
         this.prvControl.CurrentObject = null;
         this.prvControl.DisplayMode = Torvolio.CyVisu.Public.DisplayMode.Textured;
         resources.ApplyResources(this.prvControl, "prvControl");
         this.prvControl.DrawSnapGhost = true;
         this.prvControl.FixedLineColor = System.Drawing.Color.Black;
         this.prvControl.FixedLines = false;
         this.prvControl.InternalLightsOn = true;
         this.prvControl.MaterialBasePath = "";
         this.prvControl.MeasurementFactor = 1D;
         this.prvControl.MeasurementLabel = "m";
         this.prvControl.MeasurementsVisible = true;
         this.prvControl.MenuEnabled = true;
         this.prvControl.Name = "prvControl";
         this.prvControl.ObjectBasePath = "";
         this.prvControl.ObjectsLightsOn = false;
         this.prvControl.ObjectURL = "";
         this.prvControl.Ortho = false;
         this.prvControl.PhiPsiLocked = false;
         this.prvControl.PickRadius = 7.5D;
         this.prvControl.RayAntialias = Torvolio.Preview.AntialiasMode.Normal;
         this.prvControl.ShowFaceNormals = false;
         this.prvControl.ShowVertexNormals = false;
         this.prvControl.SnapEditing = false;
         this.prvControl.SnapEnabled = true;
         this.prvControl.SnapPointColor = System.Drawing.Color.FromArgb(127, 0, 0, 0);
         this.prvControl.SnapPointHighlightColor = System.Drawing.Color.FromArgb(255, 0, 0);
         this.prvControl.SnapPointRadius = 16;
         this.prvControl.SnapPointsVisible = false;
         this.prvControl.SnapPointTransparency = 0.25D;
         this.prvControl.SnapRadius = 0.3D;
         this.prvControl.SnapsOn = Torvolio.CyVisu.Public.SnapFlags.All;
         this.prvControl.TextureBasePath = "";
         this.prvControl.UIEnabled = true;
         this.prvControl.ViewLocked = false;
         this.prvControl.Zoom = 100D;
         //
         // layoutPage
         //
         this.layoutPage.Controls.Add(this.grpData);
         this.layoutPage.Controls.Add(this.grpCommon);
         resources.ApplyResources(this.layoutPage, "pageDetails");
         this.layoutPage.Name = "pageDetails";
         this.layoutPage.Layout += new System.Windows.Forms.LayoutEventHandler(this.layoutPage_Layout);
         //
         // grpData
         //
         resources.ApplyResources(this.grpData, "grpData");
         this.grpData.BackColorInternal = System.Drawing.Color.Transparent;
         this.grpData.Controls.Add(this.lblDropMode);
         this.grpData.Controls.Add(this.cboDropMode);
         this.grpData.Controls.Add(this.lblDefaultZ);
         this.grpData.Controls.Add(this.numDefaultZ);
         this.grpData.Controls.Add(this.numDepth);
         this.grpData.Controls.Add(this.numHeight);
         this.grpData.Controls.Add(this.numWidth);
         this.grpData.Controls.Add(this.lblPathValue);
         this.grpData.Controls.Add(this.lblPath);
         this.grpData.Controls.Add(this.lblDepth);
         this.grpData.Controls.Add(this.lblHeight);
         this.grpData.Controls.Add(this.lblWidth);
         this.grpData.Name = "grpData";
         //
         // lblDropMode
         //
         resources.ApplyResources(this.lblDropMode, "lblDropMode");
         this.lblDropMode.Name = "lblDropMode";
         //
         // cboDropMode
         //
         this.cboDropMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
         this.cboDropMode.FormattingEnabled = true;
         resources.ApplyResources(this.cboDropMode, "cboDropMode");
         this.cboDropMode.Name = "cboDropMode";
         this.cboDropMode.SelectedValueChanged += new System.EventHandler(this.cboDropMode_SelectedValueChanged);
         //
         // lblDefaultZ
         //
         resources.ApplyResources(this.lblDefaultZ, "lblDefaultZ");
         this.lblDefaultZ.BackColor = System.Drawing.Color.Transparent;
         this.lblDefaultZ.Name = "lblDefaultZ";
         //
         // numDefaultZ
         //
         this.numDefaultZ.BackColor = System.Drawing.Color.Transparent;
         this.numDefaultZ.LabelWidth = 24;
         resources.ApplyResources(this.numDefaultZ, "numDefaultZ");
         this.numDefaultZ.MaxValue = 1000D;
         this.numDefaultZ.MinValue = -1000D;
         this.numDefaultZ.Name = "numDefaultZ";
         this.numDefaultZ.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
         //
         // numDepth
         //
         this.numDepth.BackColor = System.Drawing.Color.Transparent;
         this.numDepth.Editable = false;
         this.numDepth.LabelWidth = 24;
         resources.ApplyResources(this.numDepth, "numDepth");
         this.numDepth.Name = "numDepth";
         this.numDepth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
         //
         // numHeight
         //
         this.numHeight.BackColor = System.Drawing.Color.Transparent;
         this.numHeight.Editable = false;
         this.numHeight.LabelWidth = 24;
         resources.ApplyResources(this.numHeight, "numHeight");
         this.numHeight.Name = "numHeight";
         this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
         //
         // numWidth
         //
         this.numWidth.BackColor = System.Drawing.Color.Transparent;
         this.numWidth.Editable = false;
         this.numWidth.LabelWidth = 24;
         resources.ApplyResources(this.numWidth, "numWidth");
         this.numWidth.Name = "numWidth";
         this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
         //
         // lblPathValue
         //
         resources.ApplyResources(this.lblPathValue, "lblPathValue");
         this.lblPathValue.BackColor = System.Drawing.Color.Transparent;
         this.lblPathValue.ForeColor = System.Drawing.SystemColors.ControlText;
         this.lblPathValue.Name = "lblPathValue";
         //
         // lblPath
         //
         resources.ApplyResources(this.lblPath, "lblPath");
         this.lblPath.BackColor = System.Drawing.Color.Transparent;
         this.lblPath.Name = "lblPath";
         //
         // lblDepth
         //
         resources.ApplyResources(this.lblDepth, "lblDepth");
         this.lblDepth.BackColor = System.Drawing.Color.Transparent;
         this.lblDepth.Name = "lblDepth";
         //
         // lblHeight
         //
         resources.ApplyResources(this.lblHeight, "lblHeight");
         this.lblHeight.BackColor = System.Drawing.Color.Transparent;
         this.lblHeight.Name = "lblHeight";
         //
         // lblWidth
         //
         resources.ApplyResources(this.lblWidth, "lblWidth");
         this.lblWidth.BackColor = System.Drawing.Color.Transparent;
         this.lblWidth.Name = "lblWidth";
         //
         // grpCommon
         //
         resources.ApplyResources(this.grpCommon, "grpCommon");
         this.grpCommon.BackColorInternal = System.Drawing.Color.Transparent;
         this.grpCommon.Controls.Add(this.btnPDF);
         this.grpCommon.Controls.Add(this.lnkCompany);
         this.grpCommon.Controls.Add(this.lnkProduct);
         this.grpCommon.Controls.Add(this.lblCompanyLink);
         this.grpCommon.Controls.Add(this.lblProductLink);
         this.grpCommon.Controls.Add(this.lblCompanyValue);
         this.grpCommon.Controls.Add(this.lblCompany);
         this.grpCommon.Controls.Add(this.lblProductValue);
         this.grpCommon.Controls.Add(this.lblProduct);
         this.grpCommon.Name = "grpCommon";
         //
         // btnPDF
         //
         resources.ApplyResources(this.btnPDF, "btnPDF");
         this.btnPDF.Name = "btnPDF";
         //
         // lnkCompany
         //
         resources.ApplyResources(this.lnkCompany, "lnkCompanyLink");
         this.lnkCompany.Name = "lnkCompanyLink";
         //
         // lnkProduct
         //
         resources.ApplyResources(this.lnkProduct, "lnkProductLink");
         this.lnkProduct.Name = "lnkProductLink";
         //
         // lblCompanyLink
         //
         resources.ApplyResources(this.lblCompanyLink, "lblCompanyLink");
         this.lblCompanyLink.BackColor = System.Drawing.Color.Transparent;
         this.lblCompanyLink.Name = "lblCompanyLink";
         //
         // lblProductLink
         //
         resources.ApplyResources(this.lblProductLink, "lblProductLink");
         this.lblProductLink.BackColor = System.Drawing.Color.Transparent;
         this.lblProductLink.Name = "lblProductLink";
         //
         // lblCompanyValue
         //
         resources.ApplyResources(this.lblCompanyValue, "lblCompanyValue");
         this.lblCompanyValue.BackColor = System.Drawing.Color.Transparent;
         this.lblCompanyValue.Name = "lblCompanyValue";
         //
         // lblCompany
         //
         resources.ApplyResources(this.lblCompany, "lblCompany");
         this.lblCompany.BackColor = System.Drawing.Color.Transparent;
         this.lblCompany.Name = "lblCompany";
         //
         // lblProductValue
         //
         resources.ApplyResources(this.lblProductValue, "lblProductValue");
         this.lblProductValue.BackColor = System.Drawing.Color.Transparent;
         this.lblProductValue.Name = "lblProductValue";
         //
         // lblProduct
         //
         resources.ApplyResources(this.lblProduct, "lblProduct");
         this.lblProduct.BackColor = System.Drawing.Color.Transparent;
         this.lblProduct.Name = "lblProduct";
         //
         // tabPanel
         //
         this.tabPanel.Controls.Add(this.btnNext);
         this.tabPanel.Controls.Add(this.btnPrevious);
         this.tabPanel.Controls.Add(this.tabControl);
         resources.ApplyResources(this.tabPanel, "tabPanel");
         this.tabPanel.Name = "tabPanel";
         //
         // btnNext
         //
         resources.ApplyResources(this.btnNext, "btnNext");
         this.btnNext.Name = "btnNext";
         this.btnNext.UseVisualStyleBackColor = true;
         this.btnNext.Click += new System.EventHandler(this.btnNext_Click);
         //
         // btnPrevious
         //
         resources.ApplyResources(this.btnPrevious, "btnPrevious");
         this.btnPrevious.Name = "btnPrevious";
         this.btnPrevious.UseVisualStyleBackColor = true;
         this.btnPrevious.Click += new System.EventHandler(this.btnPrevious_Click);
         //
         // tabControl
         //
         this.tabControl.Controls.Add(this.ultraTabSharedControlsPage);
         this.tabControl.Controls.Add(this.pageView);
         this.tabControl.Controls.Add(this.layoutPage);
         resources.ApplyResources(this.tabControl, "tabControl");
         this.tabControl.Name = "tabControl";
         this.tabControl.SharedControlsPage = this.ultraTabSharedControlsPage;
         ultraTab1.TabPage = this.pageView;
         resources.ApplyResources(ultraTab1, "ultraTab1");
         ultraTab1.ForceApplyResources = "";
         ultraTab2.TabPage = this.layoutPage;
         resources.ApplyResources(ultraTab2, "ultraTab2");
         ultraTab2.ForceApplyResources = "";
         this.tabControl.Tabs.AddRange(new Infragistics.Win.UltraWinTabControl.UltraTab[] {
            ultraTab1,
            ultraTab2});
         //
         // ultraTabSharedControlsPage
         //
         resources.ApplyResources(this.ultraTabSharedControlsPage, "ultraTabSharedControlsPage");
         this.ultraTabSharedControlsPage.Name = "ultraTabSharedControlsPage";
         //
         // InfoFences
         //
         resources.ApplyResources(this, "$this");
         this.Controls.Add(this.tabPanel);
         this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable;
         this.Name = "InfoFences";
         this.Controls.SetChildIndex(this.tabPanel, 0);
         this.pageView.ResumeLayout(false);
         this.pagePanel.ResumeLayout(false);
         this.prvPanel.ResumeLayout(false);
         this.layoutPage.ResumeLayout(false);
         ((System.ComponentModel.ISupportInitialize)(this.grpData)).EndInit();
         this.grpData.ResumeLayout(false);
         this.grpData.PerformLayout();
         ((System.ComponentModel.ISupportInitialize)(this.numDefaultZ)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.numDepth)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.grpCommon)).EndInit();
         this.grpCommon.ResumeLayout(false);
         this.grpCommon.PerformLayout();
         this.tabPanel.ResumeLayout(false);
         ((System.ComponentModel.ISupportInitialize)(this.tabControl)).EndInit();
         this.tabControl.ResumeLayout(false);
         this.ResumeLayout(false);
      }

      #endregion

   }
}
