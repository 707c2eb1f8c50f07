/*
 * Builds the cladding properties page's controls: a settings group box holding a cladding type
 * dropdown, four check boxes and panels of length editors, each given a minimum, maximum and
 * starting value, with text and placement read from the page's resources. Layout is suspended and
 * each editor's initialization opened before configuration, then closed, with layout resumed, at
 * the end. InitializeComponent runs either from the constructor or, for a pre-initialized page,
 * from PostInitialize, so the fields below stay null until then.
 */
using Torvolio.CyGUI.Controls;
namespace Torvolio.PlugIns.RoofConstruction
{
  /// <summary> 
  /// Clase parcial para RoofCladdingPropertiesPage. 
  /// Clase parcial de página de diálogo para introducción de propiedades de cubierta de los revestimientos de cubierta.
  /// </summary> 
  public partial class RoofCladdingPropertiesPage
  {
    #region Declaración de variables

    /// <summary> 
    /// Variable del diseñador requerida.
    /// </summary>
    private System.ComponentModel.IContainer components;

    #endregion Declaración de variables
    
    #region InitializeComponent

    /// <summary> 
    /// Clase parcial de página de diálogo para introducción de propiedades de cubierta de los revestimientos de cubierta. Método inicializa componentes.
    /// </summary>
    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RoofCladdingPropertiesPage));
      this.grpSettings = new Infragistics.Win.Misc.UltraGroupBox();
      this.lblCladdingType = new System.Windows.Forms.Label();
      this.cboCladdingTypes = new System.Windows.Forms.ComboBox();
      this.cboWithValleyFlashing = new System.Windows.Forms.CheckBox();
      this.cboWithVergeTiles = new System.Windows.Forms.CheckBox();
      this.cboWithRidgeTiles = new System.Windows.Forms.CheckBox();
      this.cboWithGutter = new System.Windows.Forms.CheckBox();
      this.lblTileOverhang = new System.Windows.Forms.Label();
      this.lblThickness = new System.Windows.Forms.Label();
      this.numCladdingThickness = new Torvolio.CyGUI.Controls.NumericEditor();
      this.pnlValleyFlash = new System.Windows.Forms.Panel();
      this.lblDeeping = new System.Windows.Forms.Label();
      this.numValleyFlushingThickness = new Torvolio.CyGUI.Controls.NumericEditor();
      this.lblValleyflashingCutOutWidth = new System.Windows.Forms.Label();
      this.numValleyFlushingWidth = new Torvolio.CyGUI.Controls.NumericEditor();
      this.lblDepthValleyFlashin = new System.Windows.Forms.Label();
      this.numValleyFlushingOffset = new Torvolio.CyGUI.Controls.NumericEditor();
      this.pnlVergeTiles = new System.Windows.Forms.Panel();
      this.numVergeTilesHeight = new Torvolio.CyGUI.Controls.NumericEditor();
      this.lblHeightVergeTiles = new System.Windows.Forms.Label();
      this.lblWidthVergeTiles = new System.Windows.Forms.Label();
      this.numVergeTilesWidth = new Torvolio.CyGUI.Controls.NumericEditor();
      this.panel1 = new System.Windows.Forms.Panel();
      this.numGutterOverhang = new Torvolio.CyGUI.Controls.NumericEditor();
      this.lblVerge = new System.Windows.Forms.Label();
      this.lblGutter = new System.Windows.Forms.Label();
      this.numVergeOverhang = new Torvolio.CyGUI.Controls.NumericEditor();
      this.pnlGuttering = new System.Windows.Forms.Panel();
      this.lblGutterOffset = new System.Windows.Forms.Label();
      this.numGutterOffset = new Torvolio.CyGUI.Controls.NumericEditor();
      this.lblGutterDiameter = new System.Windows.Forms.Label();
      this.numGutterDiameter = new Torvolio.CyGUI.Controls.NumericEditor();
      this.pnlRidgeTiles = new System.Windows.Forms.Panel();
      this.lblRidgeTilesDiameter = new System.Windows.Forms.Label();
      this.numRidgeTilesDiameter = new Torvolio.CyGUI.Controls.NumericEditor();
      ((System.ComponentModel.ISupportInitialize)(this.grpSettings)).BeginInit();
      this.grpSettings.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.numCladdingThickness)).BeginInit();
      this.pnlValleyFlash.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.numValleyFlushingThickness)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numValleyFlushingWidth)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numValleyFlushingOffset)).BeginInit();
      this.pnlVergeTiles.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.numVergeTilesHeight)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numVergeTilesWidth)).BeginInit();
      this.panel1.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.numGutterOverhang)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numVergeOverhang)).BeginInit();
      this.pnlGuttering.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.numGutterOffset)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numGutterDiameter)).BeginInit();
      this.pnlRidgeTiles.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.numRidgeTilesDiameter)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
      this.SuspendLayout();
      // 
      // grpSettings
      // 
      this.grpSettings.Controls.Add(this.lblCladdingType);
      this.grpSettings.Controls.Add(this.cboCladdingTypes);
      this.grpSettings.Controls.Add(this.cboWithValleyFlashing);
      this.grpSettings.Controls.Add(this.cboWithVergeTiles);
      this.grpSettings.Controls.Add(this.cboWithRidgeTiles);
      this.grpSettings.Controls.Add(this.cboWithGutter);
      this.grpSettings.Controls.Add(this.lblTileOverhang);
      this.grpSettings.Controls.Add(this.lblThickness);
      this.grpSettings.Controls.Add(this.numCladdingThickness);
      this.grpSettings.Controls.Add(this.pnlValleyFlash);
      this.grpSettings.Controls.Add(this.pnlVergeTiles);
      this.grpSettings.Controls.Add(this.panel1);
      this.grpSettings.Controls.Add(this.pnlGuttering);
      this.grpSettings.Controls.Add(this.pnlRidgeTiles);
      resources.ApplyResources(this.grpSettings, "grpSettings");
      this.grpSettings.Name = "grpSettings";
      // 
      // lblCladdingType
      // 
      resources.ApplyResources(this.lblCladdingType, "lblCladdingType");
      this.lblCladdingType.Name = "lblCladdingType";
      // 
      // cboCladdingTypes
      // 
      this.cboCladdingTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.cboCladdingTypes.FormattingEnabled = true;
      resources.ApplyResources(this.cboCladdingTypes, "cboCladdingTypes");
      this.cboCladdingTypes.Name = "cboCladdingTypes";
      // 
      // cboWithValleyFlashing
      // 
      resources.ApplyResources(this.cboWithValleyFlashing, "cboWithValleyFlashing");
      this.cboWithValleyFlashing.Name = "cboWithValleyFlashing";
      // 
      // cboWithVergeTiles
      // 
      resources.ApplyResources(this.cboWithVergeTiles, "cboWithVergeTiles");
      this.cboWithVergeTiles.Name = "cboWithVergeTiles";
      // 
      // cboWithRidgeTiles
      // 
      resources.ApplyResources(this.cboWithRidgeTiles, "cboWithRidgeTiles");
      this.cboWithRidgeTiles.Name = "cboWithRidgeTiles";
      // 
      // cboWithGutter
      // 
      resources.ApplyResources(this.cboWithGutter, "cboWithGutter");
      this.cboWithGutter.Name = "cboWithGutter";
      // 
      // lblTileOverhang
      // 
      resources.ApplyResources(this.lblTileOverhang, "lblTileOverhang");
      this.lblTileOverhang.Name = "lblTileOverhang";
      // 
      // lblThickness
      // 
      resources.ApplyResources(this.lblThickness, "lblThickness");
      this.lblThickness.Name = "lblThickness";
      // 
      // numCladdingThickness
      // 
      this.numCladdingThickness.BackColor = System.Drawing.Color.Transparent;
      this.numCladdingThickness.DecimalPlaces = -4;
      resources.ApplyResources(this.numCladdingThickness, "numCladdingThickness");
      this.numCladdingThickness.MaxValue = 1D;
      this.numCladdingThickness.MinValue = 0.001D;
      this.numCladdingThickness.Name = "numCladdingThickness";
      this.numCladdingThickness.Value = 0.01D;
      this.numCladdingThickness.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // 
      // pnlValleyFlash
      // 
      this.pnlValleyFlash.Controls.Add(this.lblDeeping);
      this.pnlValleyFlash.Controls.Add(this.numValleyFlushingThickness);
      this.pnlValleyFlash.Controls.Add(this.lblValleyflashingCutOutWidth);
      this.pnlValleyFlash.Controls.Add(this.numValleyFlushingWidth);
      this.pnlValleyFlash.Controls.Add(this.lblDepthValleyFlashin);
      this.pnlValleyFlash.Controls.Add(this.numValleyFlushingOffset);
      resources.ApplyResources(this.pnlValleyFlash, "pnlValleyFlash");
      this.pnlValleyFlash.Name = "pnlValleyFlash";
      // 
      // lblDeeping
      // 
      resources.ApplyResources(this.lblDeeping, "lblDeeping");
      this.lblDeeping.Name = "lblDeeping";
      // 
      // numValleyFlushingThickness
      // 
      this.numValleyFlushingThickness.BackColor = System.Drawing.Color.Transparent;
      this.numValleyFlushingThickness.DecimalPlaces = -4;
      resources.ApplyResources(this.numValleyFlushingThickness, "numValleyFlushingThickness");
      this.numValleyFlushingThickness.MaxValue = 0.05D;
      this.numValleyFlushingThickness.MinValue = 0.001D;
      this.numValleyFlushingThickness.Name = "numValleyFlushingThickness";
      this.numValleyFlushingThickness.Value = 0.01D;
      this.numValleyFlushingThickness.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // 
      // lblValleyflashingCutOutWidth
      // 
      resources.ApplyResources(this.lblValleyflashingCutOutWidth, "lblValleyflashingCutOutWidth");
      this.lblValleyflashingCutOutWidth.Name = "lblValleyflashingCutOutWidth";
      // 
      // numValleyFlushingWidth
      // 
      this.numValleyFlushingWidth.BackColor = System.Drawing.Color.Transparent;
      this.numValleyFlushingWidth.DecimalPlaces = -4;
      resources.ApplyResources(this.numValleyFlushingWidth, "numValleyFlushingWidth");
      this.numValleyFlushingWidth.MaxValue = 0.5D;
      this.numValleyFlushingWidth.MinValue = 0.01D;
      this.numValleyFlushingWidth.Name = "numValleyFlushingWidth";
      this.numValleyFlushingWidth.Value = 0.5D;
      this.numValleyFlushingWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // 
      // lblDepthValleyFlashin
      // 
      resources.ApplyResources(this.lblDepthValleyFlashin, "lblDepthValleyFlashin");
      this.lblDepthValleyFlashin.Name = "lblDepthValleyFlashin";
      // 
      // numValleyFlushingOffset
      // 
      this.numValleyFlushingOffset.BackColor = System.Drawing.Color.Transparent;
      this.numValleyFlushingOffset.DecimalPlaces = -4;
      resources.ApplyResources(this.numValleyFlushingOffset, "numValleyFlushingOffset");
      this.numValleyFlushingOffset.MaxValue = 0.1D;
      this.numValleyFlushingOffset.Name = "numValleyFlushingOffset";
      this.numValleyFlushingOffset.Value = 0.1D;
      this.numValleyFlushingOffset.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // 
      // pnlVergeTiles
      // 
      this.pnlVergeTiles.Controls.Add(this.numVergeTilesHeight);
      this.pnlVergeTiles.Controls.Add(this.lblHeightVergeTiles);
      this.pnlVergeTiles.Controls.Add(this.lblWidthVergeTiles);
      this.pnlVergeTiles.Controls.Add(this.numVergeTilesWidth);
      resources.ApplyResources(this.pnlVergeTiles, "pnlVergeTiles");
      this.pnlVergeTiles.Name = "pnlVergeTiles";
      // 
      // numVergeTilesHeight
      // 
      this.numVergeTilesHeight.BackColor = System.Drawing.Color.Transparent;
      this.numVergeTilesHeight.DecimalPlaces = -4;
      resources.ApplyResources(this.numVergeTilesHeight, "numVergeTilesHeight");
      this.numVergeTilesHeight.MaxValue = 1.5D;
      this.numVergeTilesHeight.MinValue = 0.01D;
      this.numVergeTilesHeight.Name = "numVergeTilesHeight";
      this.numVergeTilesHeight.Value = 0.1D;
      this.numVergeTilesHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // 
      // lblHeightVergeTiles
      // 
      resources.ApplyResources(this.lblHeightVergeTiles, "lblHeightVergeTiles");
      this.lblHeightVergeTiles.Name = "lblHeightVergeTiles";
      // 
      // lblWidthVergeTiles
      // 
      resources.ApplyResources(this.lblWidthVergeTiles, "lblWidthVergeTiles");
      this.lblWidthVergeTiles.Name = "lblWidthVergeTiles";
      // 
      // numVergeTilesWidth
      // 
      this.numVergeTilesWidth.BackColor = System.Drawing.Color.Transparent;
      this.numVergeTilesWidth.DecimalPlaces = -4;
      resources.ApplyResources(this.numVergeTilesWidth, "numVergeTilesWidth");
      this.numVergeTilesWidth.MaxValue = 0.5D;
      this.numVergeTilesWidth.MinValue = 0.01D;
      this.numVergeTilesWidth.Name = "numVergeTilesWidth";
      this.numVergeTilesWidth.Value = 0.1D;
      this.numVergeTilesWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // 
      // panel1
      // 
      this.panel1.Controls.Add(this.numGutterOverhang);
      this.panel1.Controls.Add(this.lblVerge);
      this.panel1.Controls.Add(this.lblGutter);
      this.panel1.Controls.Add(this.numVergeOverhang);
      resources.ApplyResources(this.panel1, "panel1");
      this.panel1.Name = "panel1";
      // 
      // numGutterOverhang
      // 
      this.numGutterOverhang.BackColor = System.Drawing.Color.Transparent;
      this.numGutterOverhang.DecimalPlaces = -4;
      resources.ApplyResources(this.numGutterOverhang, "numGutterOverhang");
      this.numGutterOverhang.MaxValue = 0.15D;
      this.numGutterOverhang.Name = "numGutterOverhang";
      this.numGutterOverhang.Value = 0.1D;
      this.numGutterOverhang.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // 
      // lblVerge
      // 
      resources.ApplyResources(this.lblVerge, "lblVerge");
      this.lblVerge.Name = "lblVerge";
      // 
      // lblGutter
      // 
      resources.ApplyResources(this.lblGutter, "lblGutter");
      this.lblGutter.Name = "lblGutter";
      // 
      // numVergeOverhang
      // 
      this.numVergeOverhang.BackColor = System.Drawing.Color.Transparent;
      this.numVergeOverhang.DecimalPlaces = -4;
      resources.ApplyResources(this.numVergeOverhang, "numVergeOverhang");
      this.numVergeOverhang.MaxValue = 0.15D;
      this.numVergeOverhang.Name = "numVergeOverhang";
      this.numVergeOverhang.Value = 0.15D;
      this.numVergeOverhang.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // 
      // pnlGuttering
      // 
      this.pnlGuttering.Controls.Add(this.lblGutterOffset);
      this.pnlGuttering.Controls.Add(this.numGutterOffset);
      this.pnlGuttering.Controls.Add(this.lblGutterDiameter);
      this.pnlGuttering.Controls.Add(this.numGutterDiameter);
      resources.ApplyResources(this.pnlGuttering, "pnlGuttering");
      this.pnlGuttering.Name = "pnlGuttering";
      // 
      // lblGutterOffset
      // 
      resources.ApplyResources(this.lblGutterOffset, "lblGutterOffset");
      this.lblGutterOffset.Name = "lblGutterOffset";
      // 
      // numGutterOffset
      // 
      this.numGutterOffset.BackColor = System.Drawing.Color.Transparent;
      this.numGutterOffset.DecimalPlaces = -4;
      resources.ApplyResources(this.numGutterOffset, "numGutterOffset");
      this.numGutterOffset.MaxValue = 0.5D;
      this.numGutterOffset.Name = "numGutterOffset";
      this.numGutterOffset.Value = 0.15D;
      this.numGutterOffset.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // 
      // lblGutterDiameter
      // 
      resources.ApplyResources(this.lblGutterDiameter, "lblGutterDiameter");
      this.lblGutterDiameter.Name = "lblGutterDiameter";
      // 
      // numGutterDiameter
      // 
      this.numGutterDiameter.BackColor = System.Drawing.Color.Transparent;
      this.numGutterDiameter.DecimalPlaces = -4;
      resources.ApplyResources(this.numGutterDiameter, "numGutterDiameter");
      this.numGutterDiameter.MaxValue = 0.5D;
      this.numGutterDiameter.MinValue = 0.01D;
      this.numGutterDiameter.Name = "numGutterDiameter";
      this.numGutterDiameter.Value = 0.15D;
      this.numGutterDiameter.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // 
      // pnlRidgeTiles
      // 
      this.pnlRidgeTiles.Controls.Add(this.lblRidgeTilesDiameter);
      this.pnlRidgeTiles.Controls.Add(this.numRidgeTilesDiameter);
      resources.ApplyResources(this.pnlRidgeTiles, "pnlRidgeTiles");
      this.pnlRidgeTiles.Name = "pnlRidgeTiles";
      // 
      // lblRidgeTilesDiameter
      // 
      resources.ApplyResources(this.lblRidgeTilesDiameter, "lblRidgeTilesDiameter");
      this.lblRidgeTilesDiameter.Name = "lblRidgeTilesDiameter";
      // 
      // numRidgeTilesDiameter
      // 
      this.numRidgeTilesDiameter.BackColor = System.Drawing.Color.Transparent;
      this.numRidgeTilesDiameter.DecimalPlaces = -4;
      resources.ApplyResources(this.numRidgeTilesDiameter, "numRidgeTilesDiameter");
      this.numRidgeTilesDiameter.MaxValue = 0.5D;
      this.numRidgeTilesDiameter.MinValue = 0.01D;
      this.numRidgeTilesDiameter.Name = "numRidgeTilesDiameter";
      this.numRidgeTilesDiameter.Value = 0.1D;
      this.numRidgeTilesDiameter.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // 
      // RoofCladdingPropertiesPage
      // 
      this.Controls.Add(this.grpSettings);
      this.Name = "RoofCladdingPropertiesPage";
      resources.ApplyResources(this, "$this");
      ((System.ComponentModel.ISupportInitialize)(this.grpSettings)).EndInit();
      this.grpSettings.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.numCladdingThickness)).EndInit();
      this.pnlValleyFlash.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.numValleyFlushingThickness)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numValleyFlushingWidth)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numValleyFlushingOffset)).EndInit();
      this.pnlVergeTiles.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.numVergeTilesHeight)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numVergeTilesWidth)).EndInit();
      this.panel1.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.numGutterOverhang)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numVergeOverhang)).EndInit();
      this.pnlGuttering.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.numGutterOffset)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numGutterDiameter)).EndInit();
      this.pnlRidgeTiles.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.numRidgeTilesDiameter)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
      this.ResumeLayout(false);
    }
    #endregion InitializeComponent
    
    #region Declaración de variables privadas

    /// <summary>
    /// The only control added directly to the page; every other control sits inside it or its
    /// panels.
    /// </summary>
    private Infragistics.Win.Misc.UltraGroupBox grpSettings;

    private System.Windows.Forms.Label lblThickness;
    private System.Windows.Forms.Label lblTileOverhang;
    /// <summary>
    /// A check box despite its prefix; after each data update its state enables or disables
    /// pnlGuttering.
    /// </summary>
    private System.Windows.Forms.CheckBox cboWithGutter;
    private System.Windows.Forms.CheckBox cboWithRidgeTiles;
    private System.Windows.Forms.CheckBox cboWithVergeTiles;
    private System.Windows.Forms.CheckBox cboWithValleyFlashing;
    private System.Windows.Forms.Label lblVerge;
    private System.Windows.Forms.Label lblGutter;
    private System.Windows.Forms.Panel pnlGuttering;
    private System.Windows.Forms.Panel pnlVergeTiles;
    private System.Windows.Forms.Panel pnlValleyFlash;
    private System.Windows.Forms.Panel pnlRidgeTiles;
    /// <summary>
    /// Sits in panel1 with numVergeOverhang; both cap at 0.15 and, unlike the other panels, no
    /// check box disables them.
    /// </summary>
    private Torvolio.CyGUI.Controls.NumericEditor numGutterOverhang;
    private System.Windows.Forms.Label lblGutterOffset;
    private System.Windows.Forms.Label lblRidgeTilesDiameter;
    private System.Windows.Forms.Label lblGutterDiameter;
    private Torvolio.CyGUI.Controls.NumericEditor numVergeOverhang;
    private Torvolio.CyGUI.Controls.NumericEditor numGutterDiameter;
    private Torvolio.CyGUI.Controls.NumericEditor numGutterOffset;
    /// <summary>
    /// Accepts 0.001 to 1 and starts at 0.01; for dormer data it shows the parent roof's thickness
    /// and is disabled.
    /// </summary>
    private Torvolio.CyGUI.Controls.NumericEditor numCladdingThickness;
    private Torvolio.CyGUI.Controls.NumericEditor numRidgeTilesDiameter;
    private Torvolio.CyGUI.Controls.NumericEditor numVergeTilesWidth;
    private Torvolio.CyGUI.Controls.NumericEditor numVergeTilesHeight;
    private System.Windows.Forms.Label lblDepthValleyFlashin;
    private Torvolio.CyGUI.Controls.NumericEditor numValleyFlushingOffset;
    private Torvolio.CyGUI.Controls.NumericEditor numValleyFlushingWidth;
    private System.Windows.Forms.Label lblValleyflashingCutOutWidth;
    private System.Windows.Forms.Label lblDeeping;
    private System.Windows.Forms.Label lblHeightVergeTiles;
    private System.Windows.Forms.Label lblWidthVergeTiles;
    private Torvolio.CyGUI.Controls.NumericEditor numValleyFlushingThickness;
    private System.Windows.Forms.Panel panel1;
    private System.Windows.Forms.ComboBox cboCladdingTypes;
    private System.Windows.Forms.Label lblCladdingType;

    #endregion Declaración de variables privadas
  }
}
