/*
 * Holds the infill between a railing's rails and posts, which is one of three alternatives: two
 * bar grids (vertical and horizontal) and a solid panel. FillingType picks which of them
 * RealOffset and FastenerWidth read from. CreateOrUpdateGrid builds both grids on first use and
 * keeps the active ones in step with the filling's size and profile, so it must run after the
 * profile exists. Copying, cloning and the serialization constructor all copy the grids and the
 * panel into new objects rather than sharing them.
 */
using System;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyVisu.Geometry;
using Torvolio.CyVisu.Public;
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;
using Torvolio.CyMath.Collections;
using Torvolio.CaltaRa.Collections;

namespace Torvolio.CaltaRa.Elements.Railing
{
  [System.Serializable]
  public class RailingFilling : RailingSubPart, System.ICloneable, ICyDialogDefaultsProvider
  {
    private FillingType mo_fillingType;
    private RailingBarGrid mo_verticalGrid;
    private RailingBarGrid mo_horizontalGrid;
    private PolePlaceOptions mo_poleOptions;
    private double mo_length;
    private SolidFilling mo_solidFilling;
    private double mo_offsetBottom;

    /// <summary>
    /// Reads fields by key as they appear in the stream, so absent keys keep their defaults. The
    /// empty catch stops at the first bad entry and keeps whatever was read up to then. Any grid
    /// still null afterwards is then built by CreateOrUpdateGrid.
    /// </summary>
    protected RailingFilling(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
      : base(info, context)
    {
      System.Runtime.Serialization.SerializationInfoEnumerator mo_Enum = info.GetEnumerator();
      try
      {
        while (mo_Enum.MoveNext())
        {
          switch (mo_Enum.Name)
          {
            case "fillingType":
              mo_fillingType = (FillingType)info.GetInt32(mo_Enum.Name);
              break;
            case "poleOptions":
              mo_poleOptions = (PolePlaceOptions)info.GetInt32(mo_Enum.Name);
              break;
            case "verticalGrid":
              mo_verticalGrid = (RailingBarGrid)info.GetValue(mo_Enum.Name, typeof(RailingBarGrid));
              break;
            case "horizontalGrid":
              mo_horizontalGrid = (RailingBarGrid)info.GetValue(mo_Enum.Name, typeof(RailingBarGrid));
              break;
            case "solidFilling":
              mo_solidFilling = (SolidFilling)info.GetValue(mo_Enum.Name, typeof(SolidFilling));
              break;
            case "size":
              // Writes the inherited size field directly, so the grids built below take their
              // dimensions from it.
              size = (Vector3)info.GetValue(mo_Enum.Name, typeof(Vector3));
              break;
            case "defaultLength":
              mo_length = info.GetDouble(mo_Enum.Name);
              break;
            case "offsetBottom":
              mo_offsetBottom = info.GetDouble(mo_Enum.Name);
              break;
          }
        }
      }
      catch
      {
      }
      CreateOrUpdateGrid();
    }
    public RailingFilling(RailingFilling source)
      : base(source)
    {
      // Overload resolution picks the private RailingFilling overload here, so only this class's
      // fields are copied; base(source) has already handled the inherited ones.
      source.CopyValuesTo(this);
    }
    public RailingFilling(Vector3 size, PolePlaceOptions poleOptions, double defaultLength)
    {
      mo_poleOptions = poleOptions;
      mo_length = defaultLength;
      Size = new Vector3(size);
      // Must come before CreateOrUpdateGrid, which reads the profile's bounding box to size the
      // grid frames.
      CreateDefaultProfiles(RailingSegment.DefaultBarWidth, RailingSegment.DefaultBarHeight);
      CreateOrUpdateGrid();
      BBox2 bBox = profile.GetBBox();
      // The depth (y) is forced to the profile width, and the solid panel created next uses the
      // same width. The panel is assigned after CreateOrUpdateGrid, so that first call skips the
      // solid-filling step.
      this.Size.y = bBox.Width;
      this.SolidFilling = new SolidFilling(new Vector3(size.x, bBox.Width, size.z), new Vector2(bBox.Width, bBox.Height));
    }
    /// <summary>
    /// Missing grids are created from the filling's x/z size and the profile box. An existing
    /// vertical grid is refreshed only for Grid or Horizontal filling, and an existing horizontal
    /// grid only for Grid or Vertical. The vertical grid gets length 0.0, while the horizontal one
    /// gets mo_length.
    /// </summary>
    public void CreateOrUpdateGrid()
    {
      BBox2 bBox = Profile.GetBBox();
      if (mo_verticalGrid == null)
      {
        mo_verticalGrid = new RailingBarGrid(new Vector2(size.x, size.z),
          new Vector2(bBox.Width, bBox.Height), mo_poleOptions, true, 0.0, mo_offsetBottom, true);
      }
      else if (mo_fillingType == FillingType.Grid || mo_fillingType == FillingType.Horizontal)
      {
        mo_verticalGrid.FrameSize.x = bBox.Width;
        mo_verticalGrid.FrameSize.y = bBox.Height;
        mo_verticalGrid.Size.x = size.x;
        mo_verticalGrid.Size.y = size.z;
        mo_verticalGrid.RebuildBars();
        mo_verticalGrid.FixedOffsetBottom = mo_offsetBottom;
      }
      if (mo_horizontalGrid == null)
      {
        mo_horizontalGrid = new RailingBarGrid(new Vector2(size.x, size.z),
          new Vector2(bBox.Width, bBox.Height), mo_poleOptions, true, mo_length, mo_offsetBottom, false);
      }
      else if (mo_fillingType == FillingType.Grid || mo_fillingType == FillingType.Vertical)
      {
        mo_horizontalGrid.FrameSize.x = bBox.Width;
        mo_horizontalGrid.FrameSize.y = bBox.Height;
        mo_horizontalGrid.Size.x = size.x;
        mo_horizontalGrid.Size.y = size.z;
        mo_horizontalGrid.RebuildBars();
      }
      // Only the height and frame of the panel follow the filling here; its width changes only
      // through UpdateLength or the constructor.
      if (mo_solidFilling != null)
      {
        BBox2 bbSize = profile.GetBBox();
        mo_solidFilling.Size.z = size.z;
        mo_solidFilling.FrameSize.x = bbSize.Width;
        mo_solidFilling.FrameSize.y = bbSize.Height;
      }
    }
    public FillingType FillingType
    {
      get
      {
        return mo_fillingType;
      }
      set
      {
        mo_fillingType = value;
      }
    }
    public RailingBarGrid VerticalGrid
    {
      get
      {
        return mo_verticalGrid;
      }
      set
      {
        mo_verticalGrid = value;
      }
    }
    public RailingBarGrid HorizontalGrid
    {
      get
      {
        return mo_horizontalGrid;
      }
      set
      {
        mo_horizontalGrid = value;
      }
    }
    public PolePlaceOptions PoleOptions
    {
      get
      {
        return mo_poleOptions;
      }
      set
      {
        mo_poleOptions = value;
      }
    }
    public SolidFilling SolidFilling
    {
      get
      {
        return mo_solidFilling;
      }
      set
      {
        mo_solidFilling = value;
      }
    }
    /// <summary>
    /// Horizontal filling reports the vertical grid's offset, while Vertical and Grid report the
    /// horizontal grid's. Solid reports the panel's offset, and any other type gives a zero vector.
    /// </summary>
    public Vector3 RealOffset
    {
      get
      {
        switch (mo_fillingType)
        {
          case FillingType.Horizontal:
            return mo_verticalGrid.RealOffset;
          case FillingType.Vertical:
          case FillingType.Grid:
            return mo_horizontalGrid.RealOffset;
          case FillingType.Solid:
            return mo_solidFilling.Offset;
          default:
            return new Vector3();
        }
      }
    }
    public double OffsetBottom
    {
      get
      {
        return mo_offsetBottom;
      }
      // Also pushes the value into both grids, which therefore must already exist.
      set
      {
        mo_offsetBottom = value;
        mo_verticalGrid.FixedOffsetBottom = mo_offsetBottom;
        mo_horizontalGrid.FixedOffsetBottom = mo_offsetBottom;
      }
    }
    /// <summary>
    /// Uses the same type-to-source mapping as RealOffset, and any other type returns 0.
    /// </summary>
    public double FastenerWidth
    {
      get
      {
        switch (mo_fillingType)
        {
          case FillingType.Horizontal:
            return mo_verticalGrid.FastenerWidth;
          case FillingType.Vertical:
          case FillingType.Grid:
            return mo_horizontalGrid.FastenerWidth;
          case FillingType.Solid:
            return mo_solidFilling.FastenerWidth;
          default:
            return 0;
        }
      }
    }
    #region ICloneable Members
    public object Clone()
    {
      return new RailingFilling(this);
    }
    #endregion
    #region ISerializable Members
    public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
    {
      base.GetObjectData(info, context);
      info.AddValue("fillingType", (int)mo_fillingType);
      info.AddValue("verticalGrid", mo_verticalGrid);
      info.AddValue("horizontalGrid", mo_horizontalGrid);
      info.AddValue("poleOptions", mo_poleOptions);
      info.AddValue("solidFilling", mo_solidFilling);
      info.AddValue("defaultLength", mo_length);
      info.AddValue("offsetBottom", mo_offsetBottom);
    }
    #endregion
    /// <summary>
    /// Base values are always copied, but the filling-specific fields are copied only when the
    /// destination is a RailingFilling.
    /// </summary>
    public override void CopyValuesTo(RailingSubPart destination)
    {
      base.CopyValuesTo(destination);
      RailingFilling dest = destination as RailingFilling;
      if (dest != null)
      {
        CopyValuesTo(dest);
      }
    }

    /// <summary>
    /// Grids and panel are copied with their copy constructors, so the two fillings share no
    /// sub-objects. If a source part is null, the destination keeps its own.
    /// </summary>
    void CopyValuesTo(RailingFilling dest)
    {
      dest.mo_fillingType = this.mo_fillingType;
      if (mo_verticalGrid != null)
        dest.mo_verticalGrid = new RailingBarGrid(mo_verticalGrid);
      if (mo_horizontalGrid != null)
        dest.mo_horizontalGrid = new RailingBarGrid(mo_horizontalGrid);
      if (mo_solidFilling != null)
        dest.mo_solidFilling = new SolidFilling(mo_solidFilling);
      dest.mo_poleOptions = this.mo_poleOptions;
      dest.mo_length = this.mo_length;
      dest.mo_offsetBottom = this.mo_offsetBottom;
    }
    /// <summary>
    /// With a config category, it reads the filling type (default Horizontal) and pole options
    /// (default Start|End). It then lets the panel and both grids read their own defaults, so all
    /// three must be non-null. It returns false either way.
    /// </summary>
    public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      CyConfigCategory cfg = eventArgs.ConfigCategory;
      if (cfg != null)
      {
        mo_fillingType = cfg.GetValue("fillingType", FillingType.Horizontal);
        mo_poleOptions = (PolePlaceOptions)cfg.GetValue("poleOptions", (int)PolePlaceOptions.Start | (int)PolePlaceOptions.End);
        mo_solidFilling.ReadDefaults(eventArgs);
        mo_verticalGrid.ReadDefaults(eventArgs);
        mo_horizontalGrid.ReadDefaults(eventArgs);
        mo_fillingType = cfg.GetValue("fillingType", FillingType.Horizontal);
        mo_poleOptions = cfg.GetValue("poleOptions", PolePlaceOptions.Start | PolePlaceOptions.End);
        mo_fillingType = cfg.GetValue("fillingType", FillingType.Horizontal);
        mo_fillingType = cfg.GetValue("fillingType", FillingType.Horizontal);
        return false;
      }
      return false;
    }

    /// <summary>
    /// Returns false only when there is no config category, and writes nothing itself.
    /// </summary>
    public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      if (eventArgs.ConfigCategory == null)
        return false;

      return true;
    }
    /// <summary>
    /// The width and height arguments are replaced by half the default frame dimensions. The result
    /// is a closed rectangle centred on the origin whose bounding box is DefaultFrameWidth by
    /// DefaultFrameHeight, and it overwrites whatever profile the base call produced.
    /// </summary>
    public sealed override void CreateDefaultProfiles(double initWidth, double initHeight)
    {
      base.CreateDefaultProfiles(initWidth, initHeight);

      Poly2 profile = new Poly2(4, true);
      initWidth = RailingSegment.DefaultFrameWidth / 2;
      initHeight = RailingSegment.DefaultFrameHeight / 2;
      profile.AddPoint(new Vector2(-initWidth, -initHeight));
      profile.AddPoint(new Vector2(initWidth, -initHeight));
      profile.AddPoint(new Vector2(initWidth, initHeight));
      profile.AddPoint(new Vector2(-initWidth, initHeight));
      this.profile = new Profile2(profile);
    }

    /// <summary>
    /// Stretches the filling and all of its parts along x by the same amount, rebuilding the grid
    /// bars. For example, a difference of -0.1 narrows the filling, both grids and the panel by 0.1
    /// each. Both grids must exist.
    /// </summary>
    public void UpdateLength(double difference)
    {
      size.x += difference;
      mo_verticalGrid.Size.x += difference;
      mo_verticalGrid.RebuildBars();
      mo_horizontalGrid.Size.x += difference;
      mo_horizontalGrid.RebuildBars();
      if (mo_solidFilling != null)
        mo_solidFilling.Size.x += difference;
    }
  }
}
