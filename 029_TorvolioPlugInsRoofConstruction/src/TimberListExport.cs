using Torvolio.CyCore;
using Torvolio.CyCore.Export;
using Torvolio.CyCore.Collections;
using Torvolio.PlugIns.RoofConstruction.Resources;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.PartsList;
using Torvolio.PrilaZo;
using System;
using System.Collections.Generic;
using System.Text;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa;
using Torvolio.CyGUI;

namespace Torvolio.PlugIns.RoofConstruction {
  #region classes of struct collecting wood parts
  /// <summary>
  /// classs of wood parts by story
  /// </summary>
  public class WoodenListStory {
    /// <summary>
    /// name of story
    /// </summary>
    public string name = "";
    /// <summary>
    /// list of wooden parts
    /// </summary>
    public List<WoodenListPart> parts = new List<WoodenListPart>();
    /// <summary>
    /// constructor
    /// </summary>
    /// <param name="name"></param>
    public WoodenListStory(string name) {
      this.name = name;
    }
  }

  /// <summary>
  /// class of wood part in a special story
  /// </summary>
  public class WoodenListPart {
    /// <summary>
    /// name of part
    /// </summary>
    public string name = "";
    /// <summary>
    /// name of story
    /// </summary>
    public string story = "";
    /// <summary>
    /// list of timber materials
    /// </summary>
    public List<WoodenListMaterial> materials = new List<WoodenListMaterial>();
    /// <summary>
    /// constructor
    /// </summary>
    /// <param name="name"></param>
    /// <param name="story"></param>
    public WoodenListPart(string name, string story) {
      this.name = name;
      this.story = story;
    }
    /// <summary>
    /// sorts whole timber
    /// </summary>
    public void SortWooden() {
      // Each material sorts its own beams; the order of the materials themselves stays as they
      // were added.
      foreach (WoodenListMaterial mat in materials) {
        mat.SortWooden();
      }
    }
  }
  /// <summary>
  /// class of a timber material
  /// </summary>
  public class WoodenListMaterial {
    /// <summary>
    /// total length for a material
    /// </summary>
    public double sumLen = 0.0;

    /// <summary>
    /// total surface for a material
    /// </summary>
    public double sumSur = 0.0;
    /// <summary>
    /// total volume for a material
    /// </summary>
    public double sumVol = 0.0;
    /// <summary>
    /// name of timber material
    /// </summary>
    public string name = "";
    /// <summary>
    /// list of beams with same timber material
    /// </summary>
    public List<WoodenListBeam> beams = new List<WoodenListBeam>();
    /// <summary>
    /// constructor
    /// </summary>
    /// <param name="name"></param>
    public WoodenListMaterial(string name) {
      this.name = name;
    }
    /// <summary>
    /// sorting wood materials
    /// </summary>
    public void SortWooden() {
      // Orders beams by name ignoring case; positions are renumbered from this order afterwards,
      // so sorting must come before renumbering.
      beams.Sort(delegate(WoodenListBeam first, WoodenListBeam second) {
        return string.Compare(first.name, second.name, true);
      }
      );
    }
  }

  /// <summary>
  /// class of a beam
  /// </summary>
  public class WoodenListBeam {
    /// <summary>
    /// number of beam 
    /// </summary>
    public int position = 0;
    /// <summary>
    /// count of a beam
    /// </summary>
    public int count = 0;
    /// <summary>
    /// width of a beam
    /// </summary>
    public double width = 0.0;
    /// <summary>
    /// thickness of a beam
    /// </summary>
    public double thickness = 0.0;
    /// <summary>
    /// length of a beam
    /// </summary>
    public double length = 0.0;
    /// <summary>
    /// toatal length of a beam
    /// </summary>
    public double totalLen = 0.0;
    /// <summary>
    /// surface of a beam
    /// </summary>
    public double surface = 0.0;
    /// <summary>
    /// volume of a beam
    /// </summary>
    public double volume = 0.0;
    /// <summary>
    /// name of a timber material
    /// </summary>
    public string name = "";
    /// <summary>
    /// constructor
    /// </summary>
    /// <param name="name"></param>
    public WoodenListBeam(string name) {
      this.name = name;
    }
  }
  #endregion

  /// <summary>
  /// Serializable because the dialog data can be saved; the deserialization constructor restores
  /// only what the base class stores.
  /// </summary>
  [Serializable]
  public class TimberListData : ReportData {
    #region Constructors & Destructor
    /// <summary> 
    /// The <b>TimberListData</b> class defines an object holding all necessary data which
    /// are need for the 'wood list' export of data.
    /// </summary>
    public TimberListData()
      : base() {
      // The template file name comes from the resources, so every new instance starts with the
      // same timber list template.
      InitializeTemplateFile(ResourceHelper.GetString("strTimberListTemplateFile"));
    }

    /// <summary> 
    /// Copy constructor performing a deep copy of the given object. 
    /// </summary>
    public TimberListData(TimberListData source)
      : base(source) {
      if (source == null)
        throw new BaseArgumentNullException("source", "Trying to initialize a 'TimberListData' object using a null reference.");
      // The collections are shared with the source, not copied: changing a list through either
      // object changes it for both.
      mRoofs = source.mRoofs;
      mBeamPurlinCollection = source.mBeamPurlinCollection;
      mBeamTiePieceCollection = source.mBeamTiePieceCollection;
      mBeamRafterCollection = source.mBeamRafterCollection;
      mBeamAngleValleyCollection = source.mBeamAngleValleyCollection;
    }

    /// <summary>
    /// Constructor for deserialization.
    /// </summary>
    protected TimberListData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
      : base(info, context) {
    }

    #endregion

    #region methods
    public override void CopyValuesTo(CyDialogData destination) {
      if (destination == null)
        throw new BaseArgumentNullException("destination");

      // nothing todo if referenced objects are identical
      if (destination == this)
        return;

      TimberListData typedDestination = destination as TimberListData;
      // Only a TimberListData or a subclass passes; any other dialog data type is rejected before
      // the base class is touched.
      if (!(destination is TimberListData))
        throw new BaseArgumentException("Parameter 'destination' is not of type 'TimberListData'.");

      // copy member variables
      // propagate copying to the base class
      base.CopyValuesTo(destination);
      // Assigns references only, so source and destination share the same roof and beam lists
      // after the copy.
      typedDestination.mRoofs = mRoofs;
      typedDestination.mBeamPurlinCollection = mBeamPurlinCollection;
      typedDestination.mBeamTiePieceCollection = mBeamTiePieceCollection;
      typedDestination.mBeamRafterCollection = mBeamRafterCollection;
      typedDestination.mBeamAngleValleyCollection = mBeamAngleValleyCollection;
    }

    /// <summary>
    /// Add own property pages to given args page container.
    /// </summary>
    /// <param name="args">pagecontainer and parent data object to add pages</param>
    /// <returns>true if adding was corectly</returns>
    public override bool AddDialogPages(CyDialogPageArgs args) {
      if (args == null)
        return false;

      // The page gets a data reference to this object, so edits on the page act on this instance.
      ReportDataPage newPage = new ReportDataPage();
      newPage.ListImage = ResourceHelper.LoadBitmap("imgExport32");
      newPage.TreeImage = ResourceHelper.LoadBitmap("imgExport16");

      newPage.SetDataReference(this);

      // Without a parent node the page goes at the top level of the container.
      if (args.ParentPageNode != null)
        args.ParentPageNode.PageNodes.Add(newPage);
      else
        args.PageContainer.PageNodes.Add(newPage);

      return true;
    }

    public override object Clone() {
      TimberListData clone = new TimberListData(this);
      return clone;
    }

    #endregion //methods

    #region properties createn for export specification
    public BaseObjectCollList RoofCollection {
      get { return mRoofs; }
      set { this.mRoofs = value; }
    }
    public List<BeamPurlin> BeamPurlins {
      get { return mBeamPurlinCollection; }
      set { this.mBeamPurlinCollection = value; }
    }
    public List<BeamTiePiece> BeamTiePieces {
      get { return mBeamTiePieceCollection; }
      set { this.mBeamTiePieceCollection = value; }
    }
    public List<BeamRafter> BeamRafters {
      get { return mBeamRafterCollection; }
      set { this.mBeamRafterCollection = value; }
    }
    public List<BeamAngleValley> BeamAngleValleys {
      get { return mBeamAngleValleyCollection; }
      set { this.mBeamAngleValleyCollection = value; }
    }
    #endregion

    #region private member variables for export
    private Torvolio.CyCore.Collections.BaseObjectCollList mRoofs = new Torvolio.CyCore.Collections.BaseObjectCollList();
    private List<BeamPurlin> mBeamPurlinCollection = new List<BeamPurlin>();
    private List<BeamTiePiece> mBeamTiePieceCollection = new List<BeamTiePiece>();
    private List<BeamRafter> mBeamRafterCollection = new List<BeamRafter>();
    private List<BeamAngleValley> mBeamAngleValleyCollection = new List<BeamAngleValley>();

    #endregion
  }

}
