using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Elements.Roof;

namespace Torvolio.PlugIns.RoofConstruction
{
  /// <summary> 
  /// Clase parcial de página de diálogo para introducción de propiedades de cubierta de los revestimientos de cubierta.
  /// </summary>
  public partial class RoofCladdingPropertiesPage : CyUserDialogPage
  {
    #region Constructores
    /// <summary>
    /// The default constructor builds the controls at once.
    /// </summary>
    public RoofCladdingPropertiesPage() : this(false) { }

    /// <summary>
    /// Clase parcial de página de diálogo para introducción de propiedades de cubierta de los revestimientos de cubierta. Constructor con preinicialización. Inicializa componentes de página.
    /// </summary>
    /// <param name="preInitialize"> Preinicialización.</param>
    public RoofCladdingPropertiesPage(bool preInitialize)
    {
      // A pre-initialized page only reads its size and caption from the resources and builds no
      // controls, so PostInitialize must run before the page is shown or any data is exchanged.
      if (preInitialize)
      {
        // El objeto está siendo creado para usar sus parámetros preinicializados,
        // por lo que el resto de la inicialización no debería ser ejecutada en el
        // constructor.
        preInitialized = true;

        // Preinicialización de parámetros.
        System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(RoofCladdingPropertiesPage));
        // These resource keys must match the ones InitializeComponent applies through "$this", so
        // the reserved size and text equal the real page.
        preInitSize = ((System.Drawing.Size)(resources.GetObject("$this.Size")));
        preInitText = resources.GetString("$this.Text");
      }
      else
      {
        // Creación de componentes de interfaz.
        InitializeComponent();
      }
    }
    #endregion Constructores

    #region Destructores
    /// <summary> 
    /// Limpiar los recursos que se estén usando.
    /// Clase parcial de página de diálogo para introducción de propiedades de cubierta de los revestimientos de cubierta. Destructor. Elimina componentes.
    /// </summary>
    /// <param name="disposing"> true si los recursos administrados se deben eliminar; false en caso contrario.</param>
    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }
    #endregion Destructores


    #region Métodos
    /// <summary>
    /// Clase parcial de página de diálogo para introducción de propiedades de cubierta de los revestimientos de cubierta. Responde a la activación de página. Actualiza valores de interfaz de página con valores de propiedades de cubierta.
    /// </summary>
    /// <param name="sender">     Contenedor de páginas de diálogo.</param>
    /// <param name="psea">       Argumentos de selección de página.</param>
    public override void OnPageActivated(CyDialogPageContainer sender, CyPageSelectionEventArgs psea)
    {
      // The base runs first, then the controls are refilled from Data on every activation, so
      // edits not yet written back are replaced by the stored values.
      base.OnPageActivated(sender, psea);
      // Aprovecha la activación para actualizar los valores de los controles con los datos
      UpdateDialogData(false);
    }

    /// <summary>
    /// Clase parcial de página de diálogo para introducción de propiedades de cubierta de los revestimientos de cubierta. Actualizar datos de página de diálogo.
    /// </summary>
    /// <param name="updateDialogData"> Indica si se debe actualizar el control con los datos de los objetos (false) o actualizar los objetos con los valores del control (true)</param>
    /// <returns>UpdateDialogDataResult result</returns>
    protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
    {
      // Re-entry guard: setting control values can raise change handlers that call back in here; a
      // nested call returns None without touching controls or data.
      if (updatingDialogData)
        return UpdateDialogDataResult.None;
      updatingDialogData = true;

      // Comprueba que el origen de datos sea del tipo correcto.
      RoofStyleBaseProperties roofCladdProps = Data as RoofStyleBaseProperties;
      // Every early return must clear the flag first, or all later updates would be skipped as
      // re-entrant.
      if (roofCladdProps == null)
      {
        updatingDialogData = false;
        return UpdateDialogDataResult.Error;
      }

      // Comprueba que el origen de datos tiene propiedades de cubierta.
      RoofCladdingProperties props = roofCladdProps.CladdingProps;

      if (props == null)
      {
        updatingDialogData = false;
        return UpdateDialogDataResult.Error;
      }

      UpdateDialogDataResult result;
      // False copies data into the controls; true copies the controls into the data.
      if (!updateDialogData)
      {
        // Actualiza los valores de los controles con los datos

        numCladdingThickness.Value = props.CladdingThickness;

        numGutterOverhang.Value = props.GutterOverhang;
        numVergeOverhang.Value = props.VergeOverhang;
        cboWithGutter.Checked = props.WithGuttering;
        // This enables the ridge tile panel from the gutter check box, but the block after the
        // branch resets every panel from its own check box, so this value does not last.
        pnlRidgeTiles.Enabled = cboWithGutter.Checked;

        numGutterDiameter.Value = props.GutterDiameter;
        numGutterOffset.Value = props.GutterOffset;

        cboWithVergeTiles.Checked = props.WithVergeTiles;
        numVergeTilesWidth.Value = props.VergeTilesWidth;
        numVergeTilesHeight.Value = props.VergeTilesHeight;

        cboWithRidgeTiles.Checked = props.WithRidgeTiles;
        numRidgeTilesDiameter.Value = props.RidgeTilesDiameter;

        cboWithValleyFlashing.Checked = props.WithValleyFlashing;
        numValleyFlushingWidth.Value = props.ValleyFlushingWidth;
        numValleyFlushingOffset.Value = props.ValleyFlushingOffset;
        numValleyFlushingThickness.Value = props.ValleyFlushingThickness;

        DormerBaseProperties dormProps = roofCladdProps as DormerBaseProperties;
        if (dormProps != null)
        {
          RoofStyleProperties roofProps = dormProps.ParentRoofProperties;
          if (roofProps != null)
          {
            // For a dormer, the parent roof's thickness overwrites the value loaded from the
            // dormer's own properties and the editor is locked. The write-back branch still copies
            // this editor into the dormer's properties, so the dormer stores the parent value.
            numCladdingThickness.Value = roofProps.CladdingProps.CladdingThickness;
            numCladdingThickness.Enabled = false;
          }
        }

        result = UpdateDialogDataResult.FromDataObject;
      }
      else
      {
        // Actualiza los datos con valores del control

        props.CladdingThickness = numCladdingThickness.Value;

        props.GutterOverhang = numGutterOverhang.Value;
        props.VergeOverhang = numVergeOverhang.Value;
        props.WithGuttering = cboWithGutter.Checked;
        props.GutterDiameter = numGutterDiameter.Value;
        props.GutterOffset = numGutterOffset.Value;

        props.WithVergeTiles = cboWithVergeTiles.Checked;
        props.VergeTilesWidth = numVergeTilesWidth.Value;
        props.VergeTilesHeight = numVergeTilesHeight.Value;

        props.WithRidgeTiles = cboWithRidgeTiles.Checked;
        props.RidgeTilesDiameter = numRidgeTilesDiameter.Value;

        props.WithValleyFlashing = cboWithValleyFlashing.Checked;
        props.ValleyFlushingWidth = numValleyFlushingWidth.Value;
        props.ValleyFlushingOffset = numValleyFlushingOffset.Value;
        props.ValleyFlushingThickness = numValleyFlushingThickness.Value;

        result = UpdateDialogDataResult.ToDataObject;
      }

      // Panel enabling runs in both directions, so after a load or a save each detail panel is
      // editable only while its check box is ticked.
      pnlVergeTiles.Enabled = cboWithVergeTiles.Checked;
      pnlRidgeTiles.Enabled = cboWithRidgeTiles.Checked;
      pnlValleyFlash.Enabled = cboWithValleyFlashing.Checked;
      pnlGuttering.Enabled =  cboWithGutter.Checked;
      updatingDialogData = false;
      return result;
    }

    /// <summary>
    /// Clase parcial de página de diálogo para introducción de propiedades de cubierta de los revestimientos de cubierta. Postinicialización.
    /// </summary>
    public override void PostInitialize()
    {
      base.PostInitialize();
      // This builds the controls that the pre-initializing constructor skipped; on a page built
      // with preInitialize false the controls already exist.
      InitializeComponent();
    }
    #endregion

  }
}
