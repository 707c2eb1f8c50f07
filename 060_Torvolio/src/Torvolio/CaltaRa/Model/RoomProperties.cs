using System;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyVisu;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinEditors;

namespace Torvolio.CaltaRa.Model
{
  /// <summary>
  ///     An instance of this class represents <i>Room</i> data.
  /// </summary>
  [Serializable]
  [ClassVersion(2)]
  public class RoomProperties : BaseProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
  {
                #region "members"
    #region "private"
    /// <summary>
    ///     The <i>Apartment</i> this <i>Room</i> belongs to.
    /// </summary>
    private BApartment apartment;

    /// <summary>
    ///     The 'Guid' of the <i>Apartment</i> associated with this <i>Room</i>.
    /// </summary>
    private readonly Guid apartmentGuid;
    
    /// <summary>
    ///     A notice text.
    /// </summary>
    private string notice;
    #endregion
    #endregion

    #region "construction"
    
    /// <summary>
    /// Parameterless constructor for a new room. The owner type is BRoom and the second base
    /// argument is zero. New instances start at data version 2, so an unassigned apartment and a
    /// null notice are their initial state.
    /// </summary>
    public RoomProperties() : base(typeof (BRoom), 0)
    {
      // Must match the version written by GetObjectData. The deserialization constructor reads
      // ApartmentGuid from version 1 and Notice from version 2.
      DataVersion = 2;
    }

    /// <summary>
    ///     Initializes a new instance of the <see cref="RoomProperties" /> class by copying values from another
    ///     <see cref="RoomProperties" /> object.
    /// </summary>
    /// <param name="source">The source object from which to copy values.</param>
    /// <exception cref="CyUtil.BaseArgumentNullException">Thrown if the specified parameter is a null reference.</exception>
    public RoomProperties(RoomProperties source) : base(source)
    {
      // The null check only runs after base(source) has already received the argument. Whether the
      // base constructor throws first on null depends on BaseProperties.
      if (source == null)
      {
        throw new BaseArgumentNullException(nameof(source), "Trying to initialize a 'RoomProperties' object using a null reference.");
      }
      // Copies name, apartment reference and notice. The apartment reference is shared, not
      // cloned, so the copy points at the same BApartment instance.
      source.CopyIntoRoomProperties(this);
    }

    /// <summary>
    ///     Used internally by deserialization. No accedd to be public.
    /// </summary>
    /// <param name="info">Serialization data.</param>
    /// <param name="context">Serialization context.</param>
    protected RoomProperties(System.Runtime.Serialization.SerializationInfo info, 
                             System.Runtime.Serialization.StreamingContext context) : base(info, context)
    {
      // Version 0 streams hold no ApartmentGuid. In that case the readonly field keeps Guid.Empty,
      // and OnReconstructReferences then clears the apartment.
      if (DataVersion >= 1)
      {
        apartmentGuid = (Guid)info.GetValue("ApartmentGuid", typeof(Guid));
      }
      // Notice is only present from version 2. For older data it stays null, not an empty string.
      if (DataVersion >= 2)
      {
        notice = info.GetString("Notice");
      }
    }
    #endregion

    #region "properties"

    /// <summary>
    ///     Gets or sets the object's name.
    /// </summary>
    /// <value>The object's name.</value>
    [AssignableProperty(typeof (ResourceHelper), "strObjectName", AssignablePropertyType.Name)]
    public override string ObjectName
    {
      get
      {
        return base.ObjectName;
      }
      set
      {
        base.ObjectName = value;
      }
    }

    /// <summary>
    ///     Gets or sets the <i>Apartment</i> this <i>Room</i> belongs to.
    /// </summary>
    /// <value>The <i>Apartment</i> this <i>Room</i> belongs to.</value>
    public BApartment Apartment
    {
      get
      {
        return apartment;
      }
      set
      {
        apartment = value;
      }
    }

    /// <summary>
    ///     Gets or sets a notice text.
    /// </summary>
    /// <value>A notice text.</value>
    public string Notice
    {
      get
      {
        return notice;
      }
      set
      {
        notice = value;
      }
    }
    #endregion
    #region Base class members

    
    /// <summary>
    /// Turns the stored apartmentGuid back into a live BApartment once the document is loaded.
    /// apartmentGuid is only ever set by deserialization. For rooms built with the copy constructor
    /// it is Guid.Empty, so this method then sets apartment to null.
    /// </summary>
    public override void OnReconstructReferences()
    {
      base.OnReconstructReferences();
      
      // if guid is not defined, return gracefully
      if (apartmentGuid == Guid.Empty)
      {
        apartment = null;
        return;
      }

      // otherwise try to reconstruct absolute reference
      var pMe = Parent as BaseObject;
      // With no BaseObject parent, the apartment is left as it was. The lookup needs the parent's
      // Document. If the GUID is not found or is not a BApartment, the "as" cast yields null.
      if (pMe != null)
      {
        apartment = pMe.Document.FindBaseObjectByGuid(apartmentGuid) as BApartment;
      }
    }
    #endregion
    #region Interface members
    #region ICyDialogData

    /// <summary>
    ///     Copies all values in this object to the specified destination object.
    /// </summary>
    /// <param name="destination">The destination object.</param>
    /// <exception cref="CyUtil.BaseArgumentNullException">Thrown if the specified parameter is a null reference.</exception>
    /// <exception cref="CyUtil.BaseArgumentException">Thrown if 'destination' is of different type.</exception>
    public override void CopyValuesTo(CyDialogData destination)
    {
      if (destination == null)
      {
        throw new BaseArgumentNullException(nameof(destination));
      }
      // Copying onto itself is a no-op, which avoids pointless field assignments.
      if (destination == this)
      {
        return;
      }
      var rp = destination as RoomProperties;
      if (rp == null)
      {
        throw new BaseArgumentException("Parameter 'destination' is not of type 'RoomProperties'.");
      }
      // Only name, apartment and notice are copied. Any further base state is handled, if at all,
      // by BaseProperties.
      CopyIntoRoomProperties(rp);
    }
    #endregion
    #region ICyDialogPageProvider
    /// <summary>
    ///     Adds <i>CyUserDialogPage</i> derived pages to a dialog tree.
    /// </summary>
    /// <param name="args">A <i>CyDialogPageArgs</i> class, containing the parent tree node and a reference to the dialog.</param>
    /// <returns><b>true</b> if the call was successful, otherwise <b>false</b>.</returns>
    public bool AddDialogPages(CyDialogPageArgs args)
    {
      if (args == null)
      {
        return false;
      }
      // The room page gets both a list image and a tree image.
      var dialogPage = new RoomPropertiesPage
                       {
                         ListImage = ResourceHelper.LoadBitmap("imgRoom32"),
                         TreeImage = ResourceHelper.LoadBitmap("imgRoom16")
                       };
      // The page reads and writes this instance through Data. Edits therefore go straight to this
      // object, not to a copy.
      dialogPage.SetDataReference(this);
      // With no parent node the page is added at the top level of the container. In that case
      // PageContainer is assumed non-null.
      if (args.ParentPageNode != null)
      {
        args.ParentPageNode.PageNodes.Add(dialogPage);
      }
      else
      {
        args.PageContainer.PageNodes.Add(dialogPage);
      }
      return true;
    }
    #endregion
    #region ICyDialogDefaultsProvider
    /// <summary>
    ///     Loads managed class defaults for the dialog pages and updates the options dialog.
    /// </summary>
    /// <param name="eventArgs">A <i>CyDialogDefaultsEventArgs</i> object, containing a default configuration category.</param>
    /// <returns>
    ///     <b>true</b>, if the operation succeeds, otherwise <b>false</b>.
    /// </returns>
    public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      // eventArgs itself is not null-checked. A null argument throws NullReferenceException here.
      // Rooms store no defaults, so only the presence of a category is tested.
      if (eventArgs.ConfigCategory == null)
      {
        return false;
      }
      return true;
    }

    /// <summary>
    ///     Store managed class defaults from the dialog pages.
    /// </summary>
    /// <param name="eventArgs">A <i>CyDialogDefaultsEventArgs</i> object containing a default configuration category.</param>
    /// <returns>
    ///     <b>true</b>, if the operation succeeds, otherwise <b>false</b>.
    /// </returns>
    public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      // As in ReadDefaults, nothing is written and the configuration is not persisted. The method
      // only reports whether a category exists.
      if (eventArgs.ConfigCategory == null)
      {
        return false;
      }
      return true;
    }
    #endregion
    #region ICloneable

    /// <summary>
    ///     Creates and returns a copy of this object.
    /// </summary>
    /// <returns>An object that is a copy of this instance.</returns>
    public override object Clone()
    {
      // The copy goes through the copy constructor, so the clone shares the apartment reference.
      return new RoomProperties(this);
    }
    #endregion
    #region ISerializable

    
    /// <inheritdoc />
    public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, 
                                       System.Runtime.Serialization.StreamingContext context)
    {
      // The version is forced to the current layout before the base writes it, so readers know
      // ApartmentGuid and Notice follow.
      DataVersion = 2;
      base.GetObjectData(info, context);
      // Apartment reference
      info.AddValue("ApartmentGuid", apartment?.ObjectGuid ?? Guid.Empty);
      // add data version 2 data
      info.AddValue("Notice", notice);
    }
    #endregion
    #endregion

    #region "helpers"
    /// <summary>
    ///     Copies certain object values into another <i>RoomProperties</i> object.
    /// </summary>
    /// <param name="destination">The destination object.</param>
    private void CopyIntoRoomProperties(RoomProperties destination)
    {
      // Writes private fields directly on another instance. Setters and any logic in ObjectName
      // are bypassed.
      destination.objectName = objectName;
      destination.apartment = apartment;
      destination.notice = notice;
    }
    #endregion
  }

  /// <summary>
  ///     Implements basic building data support.
  /// </summary>
  public class RoomPropertiesPage : CyUserDialogPage
  {
    public RoomPropertiesPage()
    {
      InitializeComponent();
    }

    /// <summary>
    /// Control fields are created in InitializeComponent, which the constructor calls.
    /// </summary>
    private UltraGroupBox groupApartment;
    private ComboBox cboApartments;
    private Label lblApartmentName;
    private Label lblChangeApartment;
    private Label lblApartment;
    private Label lblName;
    private UltraTextEditor txtName;
    private UltraGroupBox grpStatistics;
    private Label lblVolume;
    private Label lblFloorArea;
    private NumericEditor numVolume;
    private NumericEditor numFloorArea;
    private Label lblnotice;
    private TextBox txtNotice;
    private System.ComponentModel.IContainer components;

    /// <summary>
    ///     Clean up any resources being used.
    /// </summary>
    /// <param name="disposing"><b>true</b> if managed resources should be disposed, otherwise <b>false</b>.</param>
    protected override void Dispose(bool disposing)
    {
      // components is never assigned in the code shown, so this branch only matters if designer
      // code sets it.
      if (disposing && components != null)
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    /// <summary>
    ///     Updates the data in the dialog to reflect the state of the underlying class, or vice versa.
    /// </summary>
    /// <param name="updateDialogData">
    ///     A boolean that indicates whether to update the underlying class with the data from the
    ///     dialog (<b>true</b>) or to update the dialog with the data from the underlying class
    ///     (<b>false</b>).
    /// </param>
    /// <returns><b>1</b> if the operation fails, 2 if the operation succeeds or 4 if the operation is in progress.</returns>
    protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
    {
      // prevent recursive calls coming into action from UI updating
      if (updatingDialogData)
      {
        // The Updating result tells the caller that a re-entrant call was ignored. Setting control
        // values below can raise events that call back in here.
        return UpdateDialogDataResult.Updating;
      }
      var data = Data as RoomProperties;
      if (data == null)
      {
        // A page without RoomProperties data cannot load or save, and the guard flag is left
        // unset.
        return UpdateDialogDataResult.Failure;
      }
      // The flag must be reset on every path after this point. The finally block below resets it
      // even when an exception is thrown.
      updatingDialogData = true;
      try
      {

      var pRoom = data.Parent as BRoom;
      var pBuilding = pRoom != null ? pRoom.Building : null;
      // The apartment combo only reflects real choices when the room sits under a building that
      // has at least one apartment.
      var bHasApartments = (pBuilding != null && pBuilding.Apartments != null && pBuilding.Apartments.Count > 0);

      UpdateDialogDataResult result;

      if (!updateDialogData)
      {
        // update controls from room data object
        txtName.Text = data.ObjectName;
        txtNotice.Text = data.Notice; 
        // Loading the controls reports InProgress, not Success. Only the save path reports
        // Success.
        result = UpdateDialogDataResult.InProgress;

        // setup apartment controls
        if (!bHasApartments)
        {
          cboApartments.Enabled = false;
        }
        else
        {
          cboApartments.Enabled = true;
          // Items are appended without clearing. Loading twice lists each apartment again. Save
          // maps SelectedIndex - 1 to Apartments, because index 0 is the "none" entry added here.
          cboApartments.Items.Add(ResourceHelper.GetString("strNoApartment"));
          foreach (BApartment apt in pBuilding.Apartments)
          {
            cboApartments.Items.Add(apt.Props.ObjectName);
          }
          if (data.Apartment != null)
          {
            // Selection is by name. With duplicate apartment names the first match is selected.
            cboApartments.SelectedItem = data.Apartment.Props.ObjectName;
            lblApartmentName.Text = data.Apartment.Props.ObjectName;
          }
          else
          {
            cboApartments.SelectedIndex = 0;
          }
        }
        // setup the statistics panel  
        if (pRoom != null)
        {
          // Area and volume are computed live from the room geometry and shown read-only.
          numFloorArea.Value = pRoom.GetArea(BRoom.AreaType.FloorArea);
          numVolume.Value = pRoom.GetVolume(BRoom.VolumeType.ContourVolume);
        }
        else
        {
          // Without a BRoom parent there is no geometry, so zero is shown.
          numFloorArea.Value = 0;
          numVolume.Value = 0;
        }
      }
      else // updateDialogData
      {
        // update room properties data from dialog
        data.ObjectName = txtName.Text;
        data.Notice = txtNotice.Text;

        if (bHasApartments)
        {
          // Index 0 means no apartment. The room is detached from the old apartment's room list
          // before the reference is cleared, which keeps both sides consistent.
          if (cboApartments.SelectedIndex <= 0)
          {
            // make sure room is removed from apartment list first
            if (data.Apartment != null && data.Parent != null &&
                data.Apartment.Props.Rooms.Contains((BRoom)data.Parent))
            {
              // The cast assumes Parent is a BRoom. A different parent type throws
              // InvalidCastException.
              data.Apartment.Props.Rooms.Remove((BRoom)data.Parent);
            }
            // unassign apartment
            data.Apartment = null;
            lblApartmentName.Text = ResourceHelper.GetString("strNoApartment");
          }
          else
          {
            BApartment newApartment = pBuilding.Apartments[cboApartments.SelectedIndex - 1];
            // remove room from the previous apartment's list
            if (data.Apartment != null && data.Apartment != newApartment && data.Parent != null &&
                data.Apartment.Props.Rooms.Contains((BRoom)data.Parent))
            {
              data.Apartment.Props.Rooms.Remove((BRoom)data.Parent);
            }
            // assign apartment reference
            data.Apartment = newApartment;
            // add to rooms list
            if (data.Parent != null && !data.Apartment.Props.Rooms.Contains((BRoom)data.Parent))
            {
              // The Contains check prevents adding the same room twice. Moving to another
              // apartment removes it from the previous apartment's list above.
              data.Apartment.Props.Rooms.Add((BRoom)data.Parent);
            }
            // Example: SelectedIndex 2 maps to Apartments[1].
            lblApartmentName.Text = pBuilding.Apartments[cboApartments.SelectedIndex - 1].Props.ObjectName;
          }
        }
        // Success is only reported from the save branch.
        result = UpdateDialogDataResult.Success;
      }
      return result;
      }
      finally
      {
        // Resetting here re-enables later calls from outside the UI refresh.
        updatingDialogData = false;
      }
    }

    /// <summary>
    ///     Sets up the page's controls.
    /// </summary>
    private void InitializeComponent()
    {
      var resources = new System.ComponentModel.ComponentResourceManager(typeof(RoomPropertiesPage));
      groupApartment = new UltraGroupBox();
      cboApartments = new ComboBox();
      lblApartmentName = new Label();
      lblChangeApartment = new Label();
      lblApartment = new Label();
      lblName = new Label();
      txtName = new UltraTextEditor();
      grpStatistics = new UltraGroupBox();
      numVolume = new NumericEditor();
      numFloorArea = new NumericEditor();
      lblVolume = new Label();
      lblFloorArea = new Label();
      lblnotice = new Label();
      txtNotice = new TextBox();
      ((System.ComponentModel.ISupportInitialize)(groupApartment)).BeginInit();
      groupApartment.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(txtName)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(grpStatistics)).BeginInit();
      grpStatistics.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(numVolume)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(numFloorArea)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
      SuspendLayout();
      //
      // groupApartment
      //
      groupApartment.Controls.Add(cboApartments);
      groupApartment.Controls.Add(lblApartmentName);
      groupApartment.Controls.Add(lblChangeApartment);
      groupApartment.Controls.Add(lblApartment);
      resources.ApplyResources(groupApartment, "groupApartment");
      groupApartment.Name = "groupApartment";
      //
      // cboApartments
      //
      cboApartments.DropDownStyle = ComboBoxStyle.DropDownList;
      resources.ApplyResources(cboApartments, "cboApartments");
      cboApartments.Name = "cboApartments";
      //
      // lblApartmentName
      //
      resources.ApplyResources(lblApartmentName, "lblApartmentName");
      lblApartmentName.Name = "lblApartmentName";
      //
      // lblChangeApartment
      //
      resources.ApplyResources(lblChangeApartment, "lblChangeApartment");
      lblChangeApartment.Name = "lblChangeApartment";
      //
      // lblApartment
      //
      resources.ApplyResources(lblApartment, "lblApartment");
      lblApartment.Name = "lblApartment";
      //
      // lblName
      //
      resources.ApplyResources(lblName, "lblName");
      lblName.Name = "lblName";
      //
      // txtName
      //
      resources.ApplyResources(txtName, "txtName");
      txtName.Name = "txtName";
      //
      // grpStatistics
      //
      grpStatistics.Controls.Add(numVolume);
      grpStatistics.Controls.Add(numFloorArea);
      grpStatistics.Controls.Add(lblVolume);
      grpStatistics.Controls.Add(lblFloorArea);
      resources.ApplyResources(grpStatistics, "grpStatistics");
      grpStatistics.Name = "grpStatistics";
      //
      // numVolume
      //
      numVolume.BackColor = System.Drawing.Color.Transparent;
      numVolume.Editable = false;
      resources.ApplyResources(numVolume, "numVolume");
      numVolume.MaxValue = 100000d;
      numVolume.Name = "numVolume";
      numVolume.ValueType = NumericValueType.Volume;
      //
      // numFloorArea
      //
      numFloorArea.BackColor = System.Drawing.Color.Transparent;
      numFloorArea.Editable = false;
      resources.ApplyResources(numFloorArea, "numFloorArea");
      numFloorArea.MaxValue = 100000d;
      numFloorArea.Name = "numFloorArea";
      numFloorArea.ValueType = NumericValueType.Area;
      //
      // lblVolume
      //
      resources.ApplyResources(lblVolume, "lblVolume");
      lblVolume.Name = "lblVolume";
      //
      // lblFloorArea
      //
      resources.ApplyResources(lblFloorArea, "lblFloorArea");
      lblFloorArea.Name = "lblFloorArea";
      //
      // lblnotice
      //
      resources.ApplyResources(lblnotice, "lblnotice");
      lblnotice.Name = "lblnotice";
      //
      // txtNotice
      //
      txtNotice.AcceptsReturn = true;
      txtNotice.AcceptsTab = true;
      resources.ApplyResources(txtNotice, "txtNotice");
      txtNotice.Name = "txtNotice";
      //
      // RoomPropertiesPage
      //
      Controls.Add(txtNotice);
      Controls.Add(lblnotice);
      Controls.Add(groupApartment);
      Controls.Add(lblName);
      Controls.Add(txtName);
      Controls.Add(grpStatistics);
      Name = "RoomPropertiesPage";
      resources.ApplyResources(this, "$this");
      ((System.ComponentModel.ISupportInitialize)(groupApartment)).EndInit();
      groupApartment.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(txtName)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(grpStatistics)).EndInit();
      grpStatistics.ResumeLayout(false);
      grpStatistics.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(numVolume)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(numFloorArea)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
      ResumeLayout(false);
      PerformLayout();
    }
  }
}
