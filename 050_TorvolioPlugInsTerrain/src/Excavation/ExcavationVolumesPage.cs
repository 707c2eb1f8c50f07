/*
 * Builds a page that lists the excavation items with their areas and volumes in a grid of two
 * sections, each closed by a sum row, and can copy the grid to the clipboard. OnInitDialogPage
 * sets up the columns, fills the item lists of the ExcavationProperties in Data if needed, and
 * binds a list of VolumeGridItem rows through a BindingSource. Header and blank rows carry zero
 * values, which VolumeGridItem turns into empty cells.
 */
#region Using directives

using System;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;
using System.Collections.Generic;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using CyVisu = Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.Terrain.Excavation;
using System.Drawing.Design;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore.Export;
using Torvolio.PlugIns.Terrain.Resources;

#endregion

namespace Torvolio.PlugIns.Terrain.Excavation
{
  /// <summary>
  /// Dialog page listing the areas and volumes of the excavations in a grid.
  /// </summary>
  public class ExcavationVolumesPage : CyUserDialogPage
  {
    private System.ComponentModel.IContainer components;
    private System.Windows.Forms.GroupBox grpProjectVolume;
    private System.Windows.Forms.DataGridView volumeGrid;
    private System.Windows.Forms.Button btnCopyClipBoard;

    #region Constructors
    /// <summary>
    /// Creates an instance of ExcavationVolumesPage
    /// </summary>
		public ExcavationVolumesPage() : this(false)
    {
    }

    /// <summary>
    /// Creates an instance of ExcavationVolumesPage
    /// </summary>
    /// <param name="preInitialize">If true, no dialog items will be initialized. 
    /// Instead only the size and the text of the page are read from the resources.</param>
		public ExcavationVolumesPage(bool preInitialize)
    {
      // A pre-initialised page only reports its size and caption from the resources;
      // PostInitialize builds its controls later.
      if (preInitialize)
      {
        preInitialized = true;
        System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ExcavationVolumesPage));
        preInitSize = (System.Drawing.Size)(resources.GetObject("$this.Size"));
        preInitText = resources.GetString("$this.Text");      
      }
      else
      {
        InitializeComponent();
 
      }
    }
    #endregion

    #region dispose

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }
  
    #endregion

    #region handler

    protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
    {
      // The columns are set up before any data is bound, and they are set up even when Data holds
      // no ExcavationProperties.
      ColumnInfo.InitDataGrid(GetColumnInfos(), volumeGrid);
      
      ExcavationProperties props = Data as ExcavationProperties;
      if (props!=null)
      {
        if (props.Excavationelements==null)
          { props.SetExcavationelements(); props.SetExcavationelements2(); }
        List<ExcavationItem> excavations = props.Excavationelements;
        double volume = 0;
        double area = 0;
        // Unit labels come from the global unit table: the size-2 unit labels the area and the
        // size-3 unit labels the volume.
        Unit areaUnit = GlobalConfig.Units[(int)UnitType.eUTSize2];
        Unit volumeUnit = GlobalConfig.Units[(int)UnitType.eUTSize3];
        List<VolumeGridItem> items = new List<VolumeGridItem>();
        // Header row of the first section; its zero values show as empty cells.
        items.Add(new VolumeGridItem(Resources.Strings.strGridBuildingExcavation, 0.0, 0.0, String.Empty, String.Empty));
        // Every item of the first list is listed, including items with zero volume, and each one
        // is added to the section totals.
        foreach (ExcavationItem excavation in excavations)
        {
          volume += excavation.Volume;
          area += excavation.Area;
          items.Add(new VolumeGridItem(excavation.NameAndVolume, excavation.Area, excavation.Volume, volumeUnit.DefaultDescription.Token, areaUnit.DefaultDescription.Token));          
        }
        items.Add(new VolumeGridItem("", 0.0, 0.0, String.Empty, String.Empty));
        // Sum row for the first section. For example, items with areas 10 and 15 and volumes 30
        // and 45 give a row of 25 and 75.
        items.Add(new VolumeGridItem(Resources.Strings.strSum, area, volume, volumeUnit.DefaultDescription.Token, areaUnit.DefaultDescription.Token));

        items.Add(new VolumeGridItem("", 0.0, 0.0, String.Empty, String.Empty));
        // The totals restart for the second section.
        volume = 0;
        area = 0;
        items.Add(new VolumeGridItem(Resources.Strings.strGridTerrainExcavation, 0.0, 0.0, String.Empty, String.Empty));
        foreach (ExcavationItem excavation in props.Excavationelements2)
        {
          // Only items with a volume above 0.00001 are listed and summed here, so empty entries
          // are left out of this section.
          if (excavation.Volume>0.00001)
          {
            volume += excavation.Volume;
            area += excavation.Area;
            items.Add(new VolumeGridItem(excavation.NameAndVolume, excavation.Area, excavation.Volume, volumeUnit.DefaultDescription.Token, areaUnit.DefaultDescription.Token));
          }
        }
        items.Add(new VolumeGridItem("", 0.0, 0.0, String.Empty, String.Empty));
        items.Add(new VolumeGridItem(Resources.Strings.strSum, area, volume, volumeUnit.DefaultDescription.Token, areaUnit.DefaultDescription.Token));
        // The BindingSource wraps the row list, and the grid shows the properties of the row
        // objects.
        BindingSource bs = new BindingSource();    
        bs.DataSource = items;

        volumeGrid.DataSource = bs;
        // Indices 1 and 3 are right-aligned at 100 pixels and indices 2 and 4 are left-aligned at
        // 40. In the order GetColumnInfos lists the columns, these are the two value columns and
        // their unit columns, so reordering that list means changing these indices.
        volumeGrid.Columns[1].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
        volumeGrid.Columns[1].Width = 100;
        volumeGrid.Columns[2].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
        volumeGrid.Columns[2].Width = 40;
        volumeGrid.Columns[3].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
        volumeGrid.Columns[3].Width = 100;
        volumeGrid.Columns[4].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
        volumeGrid.Columns[4].Width = 40;
      }
      base.OnInitDialogPage (sender, e);
    }

    /// <summary>
    /// Defines the five grid columns by property name and caption, in display order; the two unit
    /// columns have empty captions.
    /// </summary>
    private List<ColumnInfo> GetColumnInfos()
    {
      List<ColumnInfo> ret = new List<ColumnInfo>();
      ret.Add(new ColumnInfo("Name", Resources.Strings.strElements, true));
      ret.Add(new ColumnInfo("Area", Resources.Strings.strArea, true));
      ret.Add(new ColumnInfo("AreaToken", String.Empty, true));
      ret.Add(new ColumnInfo("Volume", Resources.Strings.strVolume, false));
      ret.Add(new ColumnInfo("VolumeToken", String.Empty, true));

      return ret;
      
    }
    /// <summary>
    /// Writes nothing back. A re-entrant call gets NoChanges, and Data that is not
    /// ExcavationProperties gives IllegalData. Otherwise the result only echoes the request, and
    /// the guard flag is cleared before each of those two returns.
    /// </summary>
    protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
    {
      if (updatingDialogData) return UpdateDialogDataResult.NoChanges;
      
      updatingDialogData = true;
      
      if (!(Data is ExcavationProperties))
      {
        updatingDialogData = false;
        return UpdateDialogDataResult.IllegalData;
      }
      else
      {
        UpdateDialogDataResult retVal = (updateDialogData ? UpdateDialogDataResult.Updated :
                                                            UpdateDialogDataResult.Uptodate);
        updatingDialogData = false;
        return retVal;
      }
      
    }

    private void InitializeComponent()
    {
      InitializeDesignerComponents();
    }
    
    /// <summary>
    /// Builds the controls of a pre-initialised page after the base post-initialisation.
    /// </summary>
    public override void PostInitialize()
    {
      base.PostInitialize ();

      InitializeComponent();
    }

    /// <summary>
    /// Selects every cell so that GetClipboardContent covers the whole grid, then copies it with
    /// the data kept on the clipboard after the application exits. The selection is cleared again
    /// afterwards.
    /// </summary>
    private void btnCopyClipBoard_Click(object sender, EventArgs e)
    {      
      volumeGrid.SelectAll();
      Clipboard.SetDataObject(volumeGrid.GetClipboardContent(), true);
      volumeGrid.ClearSelection();
    }
    #endregion

    private void InitializeDesignerComponents()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ExcavationVolumesPage));
      grpProjectVolume = new System.Windows.Forms.GroupBox();
      volumeGrid = new System.Windows.Forms.DataGridView();
      btnCopyClipBoard = new System.Windows.Forms.Button();
      grpProjectVolume.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)volumeGrid).BeginInit();
      ((System.ComponentModel.ISupportInitialize)this).BeginInit();
      SuspendLayout();
      // 
      // grpProjectVolume
      // 
      resources.ApplyResources(grpProjectVolume, "grpProjectVolume");
      grpProjectVolume.Controls.Add(volumeGrid);
      grpProjectVolume.Name = "grpProjectVolume";
      grpProjectVolume.TabStop = false;
      // 
      // volumeGrid
      // 
      volumeGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
      // Copied content leaves out the header text.
      volumeGrid.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
      volumeGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
      resources.ApplyResources(volumeGrid, "volumeGrid");
      volumeGrid.Name = "volumeGrid";
      // Hides the row header column, so the grid shows only the bound columns.
      volumeGrid.RowHeadersVisible = false;
      // 
      // btnCopyClipBoard
      // 
      resources.ApplyResources(btnCopyClipBoard, "btnCopyClipBoard");
      btnCopyClipBoard.Name = "btnCopyClipBoard";
      btnCopyClipBoard.UseVisualStyleBackColor = true;
      btnCopyClipBoard.Click += new EventHandler(btnCopyClipBoard_Click);
      // 
      // ExcavationVolumesPage
      // 
      Controls.Add(btnCopyClipBoard);
      Controls.Add(grpProjectVolume);
      Name = "ExcavationVolumesPage";
      resources.ApplyResources(this, "$this");
      grpProjectVolume.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)volumeGrid).EndInit();
      ((System.ComponentModel.ISupportInitialize)this).EndInit();
      ResumeLayout(false);
    }
  }
}
