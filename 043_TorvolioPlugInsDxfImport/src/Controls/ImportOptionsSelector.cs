using System;
using System.ComponentModel;
using System.Windows.Forms;

using Torvolio.PrilaZo;

using Torvolio.CyGUI.Drawing;

using Infragistics.Win.Misc;


namespace Torvolio.PlugIns.DxfImport.Controls
{
  /// <summary>
  /// A control used to specify the import options.
  /// </summary>
  [ToolboxItem( true )]
  [DefaultEvent( "ImportOptionsChanged" )]
  public class ImportOptionsSelector : UserControl
  {
    #region Private members
    // ---------------------------------------------------------

    /// <summary>
    /// Stores the actual import options.
    /// </summary>
    private ImportOptions importOptions;

    /// <summary>
    /// Stores the actual sub-control 'ImportOptionsControl'.
    /// </summary>
    private ImportOptionsControl popupControl;

    /// <summary>
    /// Required by Windows.Forms.Designer.Support - Do not modify the following code.
    /// </summary>
    private System.ComponentModel.IContainer components;
    private UltraDropDownButton dropDownButton;
    private UltraPopupControlContainer popupControlContainer;
    // ---------------------------------------------------------
    #endregion Private members

    #region Construction/Destruction
    // ---------------------------------------------------------

    /// <summary>
    /// Creates a new instance of the <see cref="ImportOptionsSelector"/> class.
    /// </summary>
    public ImportOptionsSelector()
    {
      InitializeComponent();
      // Links the popup container to the button; the designer code does not set this.
      dropDownButton.PopupItem = popupControlContainer;
    }

    /// <summary>
    /// Releases all resources used by this instance.
    /// </summary>
    /// <param name="disposing">A value indicating whether this method was called by System.ComponentModel.Component.Dispose().</param>
    protected override void Dispose( bool disposing )
    {
      if ( disposing && ( components != null ) )
        components.Dispose();
      base.Dispose( disposing );
    }
    // ---------------------------------------------------------
    #endregion Construction/Destruction

    /// <summary>
    /// Occurs when the user changed the text settings.
    /// </summary>
    [Description( "Occurs when the user changed the text settings." )]
    public event ImportOptionsChangedEventHandler ImportOptionsChanged;

    /// <summary>
    /// Gets or sets the import options represented by this control.
    /// </summary>
    [DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ), Browsable( false )]
    public ImportOptions ImportOptions
    {
      get
      {
        return importOptions;
      }
      set
      {
        // The event is raised only once the popup exists. The popup's controls are not updated
        // here; that happens on the next Opening.
        importOptions = value;
        if ( popupControl != null )
          FireImportOptionsChanged( new ImportOptionsChangedEventArgs( importOptions ) );
      }
    }

    #region Event handling methods
    // ---------------------------------------------------------

    /// <summary>
    /// Occurs when the popup control is about to be displayed.
    /// </summary>
    private void popupControlContainer_Opening( Object sender, CancelEventArgs e )
    {
      // The popup is built on first open. Later opens reload Data, so the popup shows options that
      // were replaced in the meantime.
      if ( popupControl == null )
      {
        popupControl = new ImportOptionsControl();
        popupControl.Data = importOptions;
        popupControl.BorderStyle = BorderStyle.FixedSingle;
        // Lets Escape close the popup.
        popupControl.KeyDown += this.popupControl_KeyDown;
        popupControl.DataChanged += this.popupControl_TextOptionsChanged;
        popupControlContainer.PopupControl = popupControl;
      }
      else
        popupControl.Data = importOptions;
    }

    /// <summary>
    /// Occurs when the drop-down has been opened.
    /// </summary>
    private void popupControlContainer_Opened( Object sender, EventArgs e )
    {
      UltraPopupControlContainer otherContainer = sender as UltraPopupControlContainer;
      if ( ( otherContainer != null ) && ( otherContainer.PopupControl != null ) )
      {
        // Gives the popup keyboard focus if none of its children already has it.
        if ( !otherContainer.PopupControl.ContainsFocus )
          otherContainer.PopupControl.Focus();
        // Repaints once more when desktop composition is enabled.
        if ( SystemConfig.IsDwmCompositionEnabled )
          otherContainer.PopupControl.Refresh();
      }
    }

    private void popupControl_TextOptionsChanged( Object sender, ImportOptionsChangedEventArgs e )
    {
      // Forwards the same event data, so listeners receive the ImportOptions instance that the
      // popup edits.
      FireImportOptionsChanged( e );
    }

    private void popupControl_KeyDown( Object sender, KeyEventArgs e )
    {
      if ( e.KeyCode == Keys.Escape )
        popupControlContainer.Close();
    }
    // ---------------------------------------------------------
    #endregion Event handling methods

    #region Auxiliary methods
    // ---------------------------------------------------------

    /// <summary>
    /// Raises the 'ImportOptionsChanged' event handler.
    /// </summary>
    /// <param name="e">The data to pass to an event handler.</param>
    protected virtual void FireImportOptionsChanged( ImportOptionsChangedEventArgs e )
    {
      if ( ImportOptionsChanged != null )
        ImportOptionsChanged( this, e );
    }
    // ---------------------------------------------------------
    #endregion Auxiliary methods

    #region Component Designer generated code
    // ---------------------------------------------------------

    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      this.components = new System.ComponentModel.Container();
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager( typeof( ImportOptionsSelector ) );
      this.dropDownButton = new Infragistics.Win.Misc.UltraDropDownButton();
      this.popupControlContainer = new UltraPopupControlContainer( this.components );
      this.SuspendLayout();
      // 
      // dropDownButton
      // 
      this.dropDownButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Button;
      resources.ApplyResources( this.dropDownButton, "dropDownButton" );
      this.dropDownButton.Name = "dropDownButton";
      this.dropDownButton.Style = Infragistics.Win.Misc.SplitButtonDisplayStyle.DropDownButtonOnly;
      this.dropDownButton.WrapText = false;
      // 
      // popupControlContainer
      // 
      this.popupControlContainer.Opened += new System.EventHandler( this.popupControlContainer_Opened );
      this.popupControlContainer.Opening += new CancelEventHandler( this.popupControlContainer_Opening );
      // 
      // ImportOptionsSelector
      // 
      this.Controls.Add( this.dropDownButton );
      this.Name = "ImportOptionsSelector";
      resources.ApplyResources( this, "$this" );
      this.ResumeLayout( false );
    }
    // ---------------------------------------------------------
    #endregion Component Designer generated code
  }
}
