/*
 * Holds the settings of a tool that places power and communication symbols and builds the dialog
 * page for editing them: line color, 2D and 3D sizes, symbol file, 3D object name, fixed position,
 * placement and transfer flags, and orientation. Serialization writes each field under a string
 * key in GetObjectData, and the protected constructor reads the same keys back. Cloning and the
 * copy constructor both go through CopyValuesTo, which copies base values before DoCopyValuesTo
 * copies this class's fields. UsePowerItemInfo, SetDefaultPosZ and SetPlaceSettings fill fields
 * from other objects; SetPlaceSettings reads Object3D, so UsePowerItemInfo should run first. The
 * file also holds a user control that only lays out counters for sockets and lighting or
 * communication items.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Runtime.Serialization;
using System.Windows.Forms;

using Torvolio.PlugIns.PowerPlan.Properties;

using Torvolio.CyCore.Graphics2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.CyPlugIn;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.PowerPlan
{
  #region PowerSymbolProperties class

  /// <summary>
  /// Holds information about a tool to draw electrical and communication items and behaves as a factory to them.
  /// </summary>
  [Serializable()]
  public class PowerSymbolProperties : SymbolProperties, ICyDialogDefaultsProvider, ICyDialogPageProvider {
    #region Private Attributes
    /// <summary>
    /// Field initializers give the defaults; the constructors assign several of these again with
    /// the same values.
    /// </summary>
    private Color myLineColor = PowerPlanProperties.DefaultColor;
    /// <summary>
    /// Backs MaxWidth and is serialized under the key "MaxWidth", despite the field name.
    /// </summary>
    private double myWidth3D = PowerPlanProperties.DefaultSymbolWidth;
    /// <summary>
    /// Backs MaxHeight and is serialized under "MaxHeight"; the 3D height itself lives in myHeight.
    /// </summary>
    private double myHeight3D = PowerPlanProperties.DefaultSymbolHeight;
    /// <summary>
    /// Backs Height3D and is serialized under "height3D"; the names of myHeight and myHeight3D are
    /// crossed.
    /// </summary>
    private double myHeight = 0.0;
    private string myObject3D = null;
    private string mySymbolFile = null;
    /// <summary>
    /// Starts as a fresh vector because SetDefaultPosZ writes FixedPosition.z without a null check.
    /// </summary>
    private Vector3 myFixedPosition = new Vector3();
    /// <summary>
    /// Stays null until set; DoCopyValuesTo copies it only when it is non-null.
    /// </summary>
    private Vector3 myObject3DSize = null;
    /// <summary>
    /// Holds zero flags until SetPlaceSettings or a setter assigns it.
    /// </summary>
    private PowerItemPlaceSettings myPlaceSettings;
    private PowerRepTransferSettings myTransferSettings;
    private bool myIsHorizontal = true;
    private bool myScaleDistorted;
    #endregion

    #region Constructor
    /// <summary>
    /// Creates a new instance of a PowerSymbolProperties class.
    /// </summary>
    public PowerSymbolProperties() : base(typeof(PowerSymbol), 0,
                                          PowerPlanProperties.DefaultSymbolWidth,
                                          PowerPlanProperties.DefaultSymbolHeight) {
      // Set base properties
      KeepAspectRatio = true;
      // Aspect ratio is kept while width is not; the other constructors set the same pair.
      KeepWidth = false;
    }
    /// <summary>
    /// Creates a new instance of a PowerSymbolProperties class.
    /// </summary>
    /// <param name="baseObjectType">The base type of the item.</param>
    /// <param name="subType">The concrete sub type of the base type.</param>
    /// <param name="width">The width of the symbol.</param>
    /// <param name="height">The height of the symbol.</param>
    public PowerSymbolProperties(Type baseObjectType, int subType, double width, double height) : base(baseObjectType, subType, width, height) {
      // Set an aspect ratio
      myLineColor = PowerPlanProperties.DefaultColor;
      // Repeats the field initializer defaults for this constructor path.
      myWidth3D = PowerPlanProperties.DefaultSymbolWidth;
      myHeight3D = PowerPlanProperties.DefaultSymbolHeight;
      myFixedPosition = new Vector3();
      KeepAspectRatio = true;
      KeepWidth = false;
      myIsHorizontal = true;
    }
    /// <summary>
    /// Copy constructor
    /// </summary>
    /// <param name="source">The item to copy the information from.</param>
    public PowerSymbolProperties(PowerSymbolProperties source) : base(source) {
      // Set an aspect ratio
      myLineColor = PowerPlanProperties.DefaultColor;
      myWidth3D = PowerPlanProperties.DefaultSymbolWidth;
      myHeight3D = PowerPlanProperties.DefaultSymbolHeight;
      // Resets to defaults first; CopyValuesTo then overwrites every field from source, but
      // myObject3DSize stays null when the source's is null.
      myFixedPosition = new Vector3();
      ((CyDialogData)source).CopyValuesTo((CyDialogData)this);
    }
    /// <summary>
    /// Deserialization constructor.
    /// </summary>
    /// <param name="info">Contains the data.</param>
    /// <param name="context">Contains the source of the serialized stream associated with the object.</param>
    protected PowerSymbolProperties(SerializationInfo info, StreamingContext context) : base(info, context) {
      // Set a default value
      myLineColor = PowerPlanProperties.DefaultColor;
      myWidth3D = PowerPlanProperties.DefaultSymbolWidth;
      myHeight3D = PowerPlanProperties.DefaultSymbolHeight;
      myFixedPosition = new Vector3();
      // Keys are read in order inside one try, so if a key is missing, the fields read before it
      // keep their stored values and the rest keep the defaults above. For example, a stream
      // without "scaleDistorted" restores all fields but that one, which stays false.
      try {
        // Get the information from the store
        if (info.GetValue("lineColor", typeof(Color)) is Color) {
          myLineColor = (Color)info.GetValue("lineColor", typeof(Color));
        } else
          myLineColor = PowerPlanProperties.DefaultColor;
        // "height3D" feeds myHeight (Height3D), while "MaxHeight" and "MaxWidth" feed the 2D
        // maxima.
        myHeight = info.GetDouble("height3D");
        myHeight3D = info.GetDouble("MaxHeight");
        myWidth3D = info.GetDouble("MaxWidth");
        myObject3D = info.GetString("Object3D");
        mySymbolFile = info.GetString("symbolFile");
        // The as cast yields null if the stored object is not a Vector3, replacing the default
        // vector.
        myFixedPosition = info.GetValue("fixedPosition", typeof(Vector3)) as Vector3;
        myObject3DSize = info.GetValue("object3DSize", typeof(Vector3)) as Vector3;
        // Placing properties.
        myPlaceSettings = (PowerItemPlaceSettings)info.GetValue("placeSettings", typeof(PowerItemPlaceSettings));
        myTransferSettings = (PowerRepTransferSettings)info.GetValue("transferSettings", typeof(PowerRepTransferSettings));
        myIsHorizontal = info.GetBoolean("isHorizontal");
        myScaleDistorted = info.GetBoolean("scaleDistorted");
      } catch {
      }
    }
    #endregion

    #region Public Properties

    /// <summary>
    /// Gets or sets the line color.
    /// </summary>
    public Color LineColor {
      get { return myLineColor; }
      set { myLineColor = value; }
    }
    /// <summary>
    /// Gets or sets the 3D object(.dll).
    /// </summary>
    public string Object3D {
      get { return myObject3D; }
      set { myObject3D = value; }
    }
    /// <summary>
    /// Gets or sets the symbol's width.
    /// </summary>
    public double MaxWidth {
      // Reads and writes myWidth3D.
      get { return myWidth3D; }
      set { myWidth3D = value; }
    }
    /// <summary>
    /// Gets or sets the symbol's height.
    /// </summary>
    public double MaxHeight {
      // Reads and writes myHeight3D.
      get { return myHeight3D; }
      set { myHeight3D = value; }
    }
    /// <summary>
    /// Gets or sets the symbol's 3D height.
    /// </summary>
    public double Height3D {
      // Reads and writes myHeight.
      get { return myHeight; }
      set { myHeight = value; }
    }
    /// <summary>
    /// Path of the symbol file, set from PowerItemInfo.File by UsePowerItemInfo.
    /// </summary>
    public string SymbolFile {
      get { return mySymbolFile; }
      set { mySymbolFile = value; }
    }
    /// <summary>
    /// Vector3 is a reference type here, so callers that change components of the returned vector
    /// change this object's position directly, as SetDefaultPosZ does.
    /// </summary>
    public Vector3 FixedPosition {
      get { return myFixedPosition; }
      set { myFixedPosition = value; }
    }
    public Vector3 Object3DSize {
      get { return myObject3DSize; }
      set { myObject3DSize = value; }
    }
    /// <summary>
    /// Flag set built by SetPlaceSettings; callers may combine further flags with |=.
    /// </summary>
    public PowerItemPlaceSettings PlaceSettings {
      get { return myPlaceSettings; }
      set { myPlaceSettings = value; }
    }
    public PowerRepTransferSettings TransferSettings {
      get { return myTransferSettings; }
      set { myTransferSettings = value; }
    }
    public bool IsHorizontal {
      get { return myIsHorizontal; }
      set { myIsHorizontal = value; }
    }

    public bool ScaleDistorted {
      get { return myScaleDistorted; }
      set { myScaleDistorted = value; }
    }
    #endregion

    #region Public Methods
    /// <summary>
    /// Copies only File and Object3D; every other field is left unchanged.
    /// </summary>
    public void UsePowerItemInfo(PowerItemInfo powerItemInfo) {
      SymbolFile = powerItemInfo.File;
      Object3D = powerItemInfo.Object3D;
    }
    /// <summary>
    /// Changes only the z component of FixedPosition, taking the height from the room equipment by
    /// symbol type. For example, Switch, Switch2 and Switch3 all get HeightSwitches, Lamp and
    /// LampWall both get HeightLampWall, Microwave keeps its current z, and any unlisted type gets
    /// HeightSockets.
    /// </summary>
    public void SetDefaultPosZ(PowerSymbolType powerSymbolType, RoomPowerEquipment roomPowerEquipment) {
      switch (powerSymbolType) {
        case PowerSymbolType.SocketCookingHood:
          FixedPosition.z = roomPowerEquipment.SocketCookingHood;
          break;
        case PowerSymbolType.LampWall:
          FixedPosition.z = roomPowerEquipment.HeightLampWall;
          break;
        case PowerSymbolType.Switch:
          FixedPosition.z = roomPowerEquipment.HeightSwitches;
          break;
        case PowerSymbolType.Switch2:
          FixedPosition.z = roomPowerEquipment.HeightSwitches;
          break;
        case PowerSymbolType.Switch3:
          FixedPosition.z = roomPowerEquipment.HeightSwitches;
          break;
        case PowerSymbolType.Lamp:
          FixedPosition.z = roomPowerEquipment.HeightLampWall;
          break;
        case PowerSymbolType.Microwave:
          break;
        default:
          FixedPosition.z = roomPowerEquipment.HeightSockets;
          break;
      }
    }
    public void SetPlaceSettings(PowerSymbolType powerSymbolType) {
      // Default for types not listed below: snap to other items and walls, and place only on
      // walls.
      PowerItemPlaceSettings powerItemPlaceSettings = PowerItemPlaceSettings.SnapOnOther | PowerItemPlaceSettings.SnapOnWall | PowerItemPlaceSettings.OnlyOnWall;
      switch (powerSymbolType) {
        // Lamps and common devices snap nowhere; wall lamps may only go on walls, without
        // snapping.
        case PowerSymbolType.Lamp:
        case PowerSymbolType.CommonDevice:
          PlaceSettings = PowerItemPlaceSettings.SnapNowhere;
          break;
        case PowerSymbolType.LampWall:
          PlaceSettings = PowerItemPlaceSettings.OnlyOnWall;
          break;
        default:
          PlaceSettings = powerItemPlaceSettings;
          break;
      }
      // Runs after the switch, so it adds to whichever flags were chosen. For example, LampWall
      // with an empty Object3D ends as OnlyOnWall | NoObject3D.
      if (string.IsNullOrEmpty(Object3D)) {
        PlaceSettings |= PowerItemPlaceSettings.NoObject3D;
      }
    }
    #endregion
   
    #region Overridden CyCoreProperties members
    /// <summary>
    /// Overridden. Clones this object.
    /// </summary>
    /// <returns>Returns a new instance with the values of this object.</returns>
    public override object Clone() {
      // The copy constructor copies base and own values through CopyValuesTo.
      return new PowerSymbolProperties(this);
    }
    /// <summary>
    /// Overridden. Populates a System.Runtime.Serialization.SerializationInfo with the data needed to deserialize the target object.
    /// </summary>
    /// <param name="info">The System.Runtime.Serialization.SerializationInfo to populate with data.</param>
    /// <param name="context">The destination for this serialization.</param>
    public override void GetObjectData(SerializationInfo info, StreamingContext context) {
      // Base
      base.GetObjectData(info, context);
      // ours
      info.AddValue("lineColor", myLineColor);
      // Each key written here must match the key read in the deserialization constructor.
      info.AddValue("height3D", myHeight);
      info.AddValue("Object3D", myObject3D);
      info.AddValue("MaxHeight", myHeight3D);
      info.AddValue("MaxWidth", myWidth3D);
      info.AddValue("symbolFile", mySymbolFile);
      info.AddValue("fixedPosition", myFixedPosition);
      info.AddValue("object3DSize", myObject3DSize);
      info.AddValue("placeSettings", myPlaceSettings);
      info.AddValue("transferSettings", myTransferSettings);
      info.AddValue("isHorizontal", myIsHorizontal);
      info.AddValue("scaleDistorted", myScaleDistorted);
    }
    /// <summary>
    /// Overridden. Copies the values of the current object into the specified destination.
    /// </summary>
    /// <param name="destination">The object to copy the values into.</param>
    /// <exception cref="ArgumentNullException" />
    /// <exception cref="ArgumentException" />
    public override void CopyValuesTo(CyDialogData destination) {
      // check the input
      if (destination == null) throw new BaseArgumentNullException("destination");
      // source and destination are equal.
      if (destination == this) return;
      // Destination must be a PowerSymbolProperties, checked after the self-copy shortcut.
      PowerSymbolProperties pss = destination as PowerSymbolProperties;
      if (pss == null) throw new BaseArgumentException("Parameter 'destination' is not of type 'PowerSymbolProperties'.");
      // Call our base
      base.CopyValuesTo(destination);
      // Copy object's members
      DoCopyValuesTo(pss);
    }
    /// <summary>
    /// Copies the current values of this object into the specified PowerSymbolProperties object.
    /// </summary>
    /// <param name="destination">The object to copy the values into.</param>
    private void DoCopyValuesTo(PowerSymbolProperties destination) {
      // Private fields of the destination are reachable because both objects share this class.
      destination.myLineColor = myLineColor;
      destination.myHeight = myHeight;
      destination.Object3D = myObject3D;
      destination.MaxHeight = myHeight3D;
      destination.MaxWidth = myWidth3D;
      destination.mySymbolFile = mySymbolFile;
      // A new vector is made so source and destination do not share one position object.
      destination.FixedPosition = new Vector3(myFixedPosition);
      if (myObject3DSize != null) {
        // When this size is null, the destination keeps its own previous size.
        destination.myObject3DSize = new Vector3((Vector3)myObject3DSize);
      }
      destination.myPlaceSettings = myPlaceSettings;
      destination.myTransferSettings = myTransferSettings;
      destination.myIsHorizontal = myIsHorizontal;
      destination.myScaleDistorted = myScaleDistorted;
    }
    #endregion

    #region ICyDialogPageProvider Members
    /// <summary>
    /// Adds pages info to the passed <see cref="CyDialogPageProvider"/>.
    /// </summary>
    /// <param name="args">The information needed to add the pages.</param>
    /// <returns>Returns true if the pages are successfully added.</returns>
    public bool AddDialogPages(CyDialogPageArgs args) {
      // A null argument adds nothing and reports failure instead of throwing.
      if (args == null) return false;
      // Events
      AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
      // The same event args object is passed to the adding and added events around page creation.
      FireAddingDialogPages(eventArgs);
      // Create the page
      PowerSymbolPropertiesPage page = new PowerSymbolPropertiesPage();
      page.TreeImage = Resources.imgFlash16;
      page.ListImage = Resources.imgSocket32;
      // Set our data object
      page.SetDataReference(this);
      // Add the page to the page parent
      if (args.ParentPageNode != null) {
        args.ParentPageNode.PageNodes.Add(page);
      } else {
        args.PageContainer.PageNodes.Add(page);
      }
      // Events
      FireAddedDialogPages(eventArgs);
      // Done
      return true;
    }
    #endregion
    #region ICyDialogDefaultsProvider Members
    /// <summary>
    /// Reads the default values from where they are stored.
    /// </summary>
    /// <param name="eventArgs">Information about the defaults.</param>
    /// <returns>Returns a value indicating whether the defaults could be read.</returns>
    public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs) {
      // No defaults are read; the method always returns false.
      return false;
    }
    /// <summary>
    /// Writes the current values to the persistent store.
    /// </summary>
    /// <param name="eventArgs">Information about the defaults.</param>
    /// <returns>Returns a value indicating whether the data could be written.</returns>
    public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs) {
      // No defaults are written; the method always returns false.
      return false;
    }
    #endregion
  }

  #endregion

  /// <summary>
  /// Panel with two group boxes of numeric editors: socket counts for 2-, 3- and 4-way sockets, and
  /// counts for telephone/data, radio/data and lighting items. Each editor has zero decimal places
  /// and a maximum of 10000.
  /// </summary>
  public class RoomDataSummarizedControl : UserControl {

    private System.Windows.Forms.GroupBox grpOthers;
    private System.Windows.Forms.Label lblLuKCount;
    private Torvolio.CyGUI.Controls.NumericEditor numLights;
    private Torvolio.CyGUI.Controls.NumericEditor numRuKCount;
    private System.Windows.Forms.Label lblRuKCount;
    private Torvolio.CyGUI.Controls.NumericEditor numLuKCount;
    private System.Windows.Forms.Label lblLights;
    private System.Windows.Forms.GroupBox grpSocketDivision;
    private System.Windows.Forms.Label lblTwiceSockets;
    private Torvolio.CyGUI.Controls.NumericEditor numSockets4;
    private System.Windows.Forms.Label lblnumSockets3;
    private System.Windows.Forms.Label lblSockets4;
    private Torvolio.CyGUI.Controls.NumericEditor numSockets2;
    private Torvolio.CyGUI.Controls.NumericEditor numSockets3;

    /// <summary>
    /// Builds the child controls and their layout; no values are loaded here.
    /// </summary>
    public RoomDataSummarizedControl() {
      InitializeComponent();
    }

    #region Designer generated code
    /// <summary> 
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.IContainer components = null;
    /// <summary>
    /// Disposes the designer component container when disposing managed resources, then lets the
    /// base dispose the controls.
    /// </summary>
    protected override void Dispose(bool disposing) {
      if (disposing) {
        if (components != null) {
          components.Dispose();
        }
      }
      base.Dispose(disposing);
    }
    #region Component Designer generated code
    /// <summary> 
    /// Required method for Designer support - do not modify 
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent() {
            this.grpOthers = new System.Windows.Forms.GroupBox();
            this.lblLuKCount = new System.Windows.Forms.Label();
            this.numLights = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numRuKCount = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblRuKCount = new System.Windows.Forms.Label();
            this.numLuKCount = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblLights = new System.Windows.Forms.Label();
            this.grpSocketDivision = new System.Windows.Forms.GroupBox();
            this.lblTwiceSockets = new System.Windows.Forms.Label();
            this.numSockets4 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblnumSockets3 = new System.Windows.Forms.Label();
            this.lblSockets4 = new System.Windows.Forms.Label();
            this.numSockets2 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numSockets3 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.grpOthers.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numLights)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRuKCount)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numLuKCount)).BeginInit();
            this.grpSocketDivision.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numSockets4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSockets2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSockets3)).BeginInit();
            this.SuspendLayout();
            // 
            // grpOthers
            // 
            this.grpOthers.Controls.Add(this.lblLuKCount);
            this.grpOthers.Controls.Add(this.numLights);
            this.grpOthers.Controls.Add(this.numRuKCount);
            this.grpOthers.Controls.Add(this.lblRuKCount);
            this.grpOthers.Controls.Add(this.numLuKCount);
            this.grpOthers.Controls.Add(this.lblLights);
            this.grpOthers.Location = new System.Drawing.Point(115, 186);
            this.grpOthers.Name = "grpOthers";
            this.grpOthers.Size = new System.Drawing.Size(248, 82);
            this.grpOthers.TabIndex = 3;
            this.grpOthers.TabStop = false;
            this.grpOthers.Text = "Beleuchtung/Kommunikaton";
            // 
            // lblLuKCount
            // 
            this.lblLuKCount.AutoSize = true;
            this.lblLuKCount.Location = new System.Drawing.Point(7, 18);
            this.lblLuKCount.Name = "lblLuKCount";
            this.lblLuKCount.Size = new System.Drawing.Size(104, 13);
            this.lblLuKCount.TabIndex = 25;
            this.lblLuKCount.Text = "Telefon-/Daten (luK)";
            // 
            // numLights
            // 
            this.numLights.BackColor = System.Drawing.Color.Transparent;
            this.numLights.DecimalPlaces = 0;
            this.numLights.Location = new System.Drawing.Point(208, 57);
            this.numLights.MaxValue = 10000;
            this.numLights.Name = "numLights";
            this.numLights.Size = new System.Drawing.Size(38, 21);
            this.numLights.TabIndex = 2;
            // 
            // numRuKCount
            // 
            this.numRuKCount.BackColor = System.Drawing.Color.Transparent;
            this.numRuKCount.DecimalPlaces = 0;
            this.numRuKCount.Location = new System.Drawing.Point(208, 36);
            this.numRuKCount.MaxValue = 10000;
            this.numRuKCount.Name = "numRuKCount";
            this.numRuKCount.Size = new System.Drawing.Size(38, 21);
            this.numRuKCount.TabIndex = 1;
            // 
            // lblRuKCount
            // 
            this.lblRuKCount.AutoSize = true;
            this.lblRuKCount.Location = new System.Drawing.Point(7, 39);
            this.lblRuKCount.Name = "lblRuKCount";
            this.lblRuKCount.Size = new System.Drawing.Size(118, 13);
            this.lblRuKCount.TabIndex = 26;
            this.lblRuKCount.Text = "Radio/luK/Daten (RuK)";
            // 
            // numLuKCount
            // 
            this.numLuKCount.BackColor = System.Drawing.Color.Transparent;
            this.numLuKCount.DecimalPlaces = 0;
            this.numLuKCount.Location = new System.Drawing.Point(208, 15);
            this.numLuKCount.MaxValue = 10000;
            this.numLuKCount.Name = "numLuKCount";
            this.numLuKCount.Size = new System.Drawing.Size(38, 21);
            this.numLuKCount.TabIndex = 0;
            // 
            // lblLights
            // 
            this.lblLights.AutoSize = true;
            this.lblLights.Location = new System.Drawing.Point(7, 60);
            this.lblLights.Name = "lblLights";
            this.lblLights.Size = new System.Drawing.Size(67, 13);
            this.lblLights.TabIndex = 29;
            this.lblLights.Text = "Beleuchtung";
            // 
            // grpSocketDivision
            // 
            this.grpSocketDivision.Controls.Add(this.lblTwiceSockets);
            this.grpSocketDivision.Controls.Add(this.numSockets4);
            this.grpSocketDivision.Controls.Add(this.lblnumSockets3);
            this.grpSocketDivision.Controls.Add(this.lblSockets4);
            this.grpSocketDivision.Controls.Add(this.numSockets2);
            this.grpSocketDivision.Controls.Add(this.numSockets3);
            this.grpSocketDivision.Location = new System.Drawing.Point(125, 93);
            this.grpSocketDivision.Name = "grpSocketDivision";
            this.grpSocketDivision.Size = new System.Drawing.Size(235, 87);
            this.grpSocketDivision.TabIndex = 26;
            this.grpSocketDivision.TabStop = false;
            this.grpSocketDivision.Text = "Aufteilung Steckdosen";
            // 
            // lblTwiceSockets
            // 
            this.lblTwiceSockets.AutoSize = true;
            this.lblTwiceSockets.Location = new System.Drawing.Point(7, 20);
            this.lblTwiceSockets.Name = "lblTwiceSockets";
            this.lblTwiceSockets.Size = new System.Drawing.Size(37, 13);
            this.lblTwiceSockets.TabIndex = 17;
            this.lblTwiceSockets.Text = "2-fach";
            // 
            // numSockets4
            // 
            this.numSockets4.BackColor = System.Drawing.Color.Transparent;
            this.numSockets4.DecimalPlaces = 0;
            this.numSockets4.Location = new System.Drawing.Point(192, 57);
            this.numSockets4.MaxValue = 10000;
            this.numSockets4.Name = "numSockets4";
            this.numSockets4.Size = new System.Drawing.Size(38, 21);
            this.numSockets4.TabIndex = 2;
            // 
            // lblnumSockets3
            // 
            this.lblnumSockets3.AutoSize = true;
            this.lblnumSockets3.Location = new System.Drawing.Point(7, 41);
            this.lblnumSockets3.Name = "lblnumSockets3";
            this.lblnumSockets3.Size = new System.Drawing.Size(37, 13);
            this.lblnumSockets3.TabIndex = 18;
            this.lblnumSockets3.Text = "3-fach";
            // 
            // lblSockets4
            // 
            this.lblSockets4.AutoSize = true;
            this.lblSockets4.Location = new System.Drawing.Point(7, 62);
            this.lblSockets4.Name = "lblSockets4";
            this.lblSockets4.Size = new System.Drawing.Size(37, 13);
            this.lblSockets4.TabIndex = 23;
            this.lblSockets4.Text = "4-fach";
            // 
            // numSockets2
            // 
            this.numSockets2.BackColor = System.Drawing.Color.Transparent;
            this.numSockets2.DecimalPlaces = 0;
            this.numSockets2.Location = new System.Drawing.Point(192, 15);
            this.numSockets2.MaxValue = 10000;
            this.numSockets2.Name = "numSockets2";
            this.numSockets2.Size = new System.Drawing.Size(38, 21);
            this.numSockets2.TabIndex = 0;
            // 
            // numSockets3
            // 
            this.numSockets3.BackColor = System.Drawing.Color.Transparent;
            this.numSockets3.DecimalPlaces = 0;
            this.numSockets3.Location = new System.Drawing.Point(192, 36);
            this.numSockets3.MaxValue = 10000;
            this.numSockets3.Name = "numSockets3";
            this.numSockets3.Size = new System.Drawing.Size(38, 21);
            this.numSockets3.TabIndex = 1;
            // 
            // RoomDataSummarizedControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.grpSocketDivision);
            this.Controls.Add(this.grpOthers);
            this.Name = "RoomDataSummarizedControl";
            this.Size = new System.Drawing.Size(478, 455);
            this.grpOthers.ResumeLayout(false);
            this.grpOthers.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numLights)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRuKCount)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numLuKCount)).EndInit();
            this.grpSocketDivision.ResumeLayout(false);
            this.grpSocketDivision.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numSockets4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSockets2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSockets3)).EndInit();
            this.ResumeLayout(false);

    }
    #endregion
    #endregion
  }
}
