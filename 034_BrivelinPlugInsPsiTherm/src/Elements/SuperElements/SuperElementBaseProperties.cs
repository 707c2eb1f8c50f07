using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Materials;
using Torvolio.PrilaZo;

namespace Brivelin.PlugIns.PsiTherm.Elements.SuperElements
{
  /// <summary>
  /// The material properties of a material area (super element): its material (and so its
  /// lambda), its fill, mesh density, hole and window flags.
  /// </summary>
  [Serializable]
  public class SuperElementBaseProperties : AECProperties, ICloneable, ISerializable, ICyDialogPageProvider
  {
    #region Member variables

    private eSuperEleMeshDensity meshDensity = eSuperEleMeshDensity.tenuous;
    private Filled2DType filled2DType = Filled2DType.Poly;
    private FillProperties fillProps = new FillProperties();
    private int materialIndex = 0;
    private bool isHole = false;
    private bool isWindow4108 = false;
    private int drawingPriority = 7;
    private bool isModule = false;
    private bool isOrthotropic = false;
    private double lambdaX = 0.0;
    private double lambdaY = 0.0;
    private double maxElementSize = 0.0;
    private List<FemEleCoords> fixElements = new List<FemEleCoords>();
    #endregion

    #region Constructors

    /// <summary>
    /// Constructor; the area starts with one material of its own.
    /// </summary>
    public SuperElementBaseProperties(Type baseObjectType, int subType)
      : base(baseObjectType, subType)
    {
      CreateDefaultMaterials();
    }

    /// <summary>
    /// Copy constructor.
    /// </summary>
    public SuperElementBaseProperties(SuperElementBaseProperties source)
      : base(source)
    {
      CopyValues(this, source);
    }

    /// <summary>
    /// Deserialization constructor.
    /// </summary>
    protected SuperElementBaseProperties(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
      meshDensity = (eSuperEleMeshDensity)info.GetValue("meshDensity", typeof(eSuperEleMeshDensity));
      filled2DType = (Filled2DType)info.GetValue("filled2DType", typeof(Filled2DType));
      fillProps = (FillProperties)info.GetValue("fillProps", typeof(FillProperties));
      materialIndex = info.GetInt32("materialIndex");
      isHole = info.GetBoolean("isHole");
      try
      {
        isWindow4108 = info.GetBoolean("isWindow4108");
        isModule = info.GetBoolean("isModule");
        isOrthotropic = info.GetBoolean("isOrthotropic");
        lambdaX = info.GetDouble("lambdaX");
        lambdaY = info.GetDouble("lambdaY");
        maxElementSize = info.GetDouble("maxElementSize");
        fixElements = (List<FemEleCoords>)info.GetValue("fixElements", typeof(List<FemEleCoords>));
      }
      catch
      {
      }
      if (Materials.Count < 1)
      {
        CreateDefaultMaterials();
      }
    }
    #endregion

    #region Properties

    /// <summary>
    /// The mesh density of the area.
    /// </summary>
    public eSuperEleMeshDensity MeshDensity
    {
      get { return meshDensity; }
      set { meshDensity = value; }
    }

    /// <summary>
    /// The kind of fill outline.
    /// </summary>
    public Filled2DType Filled2DType
    {
      get { return filled2DType; }
      set { filled2DType = value; }
    }

    /// <summary>
    /// The fill of the area in the schematic representation.
    /// </summary>
    public FillProperties FillProps
    {
      get { return fillProps; }
    }

    /// <summary>
    /// The material of the area (the first of the material list).
    /// </summary>
    public IAECMaterial Material
    {
      get { return Materials.Count > 0 ? Materials[0] : null; }
    }

    /// <summary>
    /// The index written into gap material areas; 0 for none.
    /// </summary>
    public int MaterialIndex
    {
      get { return materialIndex; }
      set { materialIndex = value; }
    }

    /// <summary>
    /// The thermal conductivity of the material [W/(mK)].
    /// </summary>
    public double LambdaMaterial
    {
      get { return Material != null ? Material.ThermalConductivity : 0.0; }
    }

    /// <summary>
    /// The thermal conductivity in x [W/(mK)]: its own value for an orthotropic area, else the
    /// material's.
    /// </summary>
    public double Lambda
    {
      get { return isOrthotropic ? lambdaX : LambdaMaterial; }
      set { lambdaX = value; }
    }

    /// <summary>
    /// The thermal conductivity in y [W/(mK)]: its own value for an orthotropic area, else the
    /// material's.
    /// </summary>
    public double LambdaY
    {
      get { return isOrthotropic ? lambdaY : LambdaMaterial; }
      set { lambdaY = value; }
    }

    /// <summary>
    /// True, if the area conducts heat differently in x and y.
    /// </summary>
    public bool IsOrthotropic
    {
      get { return isOrthotropic; }
      set { isOrthotropic = value; }
    }

    /// <summary>
    /// True, if the area is a window module, left out of the heat conduction.
    /// </summary>
    public bool IsModule
    {
      get { return isModule; }
      set { isModule = value; }
    }

    /// <summary>
    /// True, if the area is a hole cut out of the other areas.
    /// </summary>
    public bool IsHole
    {
      get { return isHole; }
      set { isHole = value; }
    }

    /// <summary>
    /// True, if the area is a window of the DIN 4108 calculation.
    /// </summary>
    public bool IsWindow4108
    {
      get { return isWindow4108; }
      set { isWindow4108 = value; }
    }

    /// <summary>
    /// The largest mesh element size [m] of the area; 0 for no limit.
    /// </summary>
    public double MaxElementSize
    {
      get { return maxElementSize; }
      set { maxElementSize = value; }
    }

    /// <summary>
    /// The mesh elements a module area keeps from its module file; null or empty if it is meshed
    /// freely.
    /// </summary>
    public List<FemEleCoords> FixElements
    {
      get { return fixElements; }
      set { fixElements = value; }
    }

    /// <summary>
    /// The priority the area is clipped and drawn with (not stored).
    /// </summary>
    public int DrawingPriority
    {
      get { return drawingPriority; }
      set { drawingPriority = value; }
    }
    #endregion

    #region Methods

    /// <summary>
    /// Creates the area's own material.
    /// </summary>
    public override void CreateDefaultMaterials()
    {
      if (materials.Count > 0)
      {
        materials.DisposeVisuMaterials();
        materials.Clear();
      }
      materials.Add(new AECMaterial(string.Empty));
    }

    /// <summary>
    /// The base mesh element size [m] of the mesh density.
    /// </summary>
    public double GetElemSize()
    {
      switch (meshDensity)
      {
        case eSuperEleMeshDensity.veryTenuous:
          return 0.005;
        case eSuperEleMeshDensity.tenuous:
          return 0.01;
        case eSuperEleMeshDensity.middle:
          return 0.02;
        default:
          return 0.05;
      }
    }

    /// <summary>
    /// Moves the fixed mesh elements with their area.
    /// </summary>
    public void FixElementsTransform(Matrix4 matrix)
    {
      if (fixElements == null || matrix == null)
        return;
      foreach (FemEleCoords element in fixElements)
      {
        foreach (Vector2 corner in element.Coords)
        {
          corner.Transform(matrix);
        }
      }
    }

    private static void CopyValues(SuperElementBaseProperties target, SuperElementBaseProperties source)
    {
      target.meshDensity = source.meshDensity;
      target.filled2DType = source.filled2DType;
      target.fillProps = (FillProperties)source.fillProps.Clone();
      target.materialIndex = source.materialIndex;
      target.isHole = source.isHole;
      target.isWindow4108 = source.isWindow4108;
      target.drawingPriority = source.drawingPriority;
      target.isModule = source.isModule;
      target.isOrthotropic = source.isOrthotropic;
      target.lambdaX = source.lambdaX;
      target.lambdaY = source.lambdaY;
      target.maxElementSize = source.maxElementSize;
      target.fixElements = null;
      if (source.fixElements != null)
      {
        // the corners are copied, so moving the copy leaves the source's mesh in place
        target.fixElements = new List<FemEleCoords>();
        foreach (FemEleCoords element in source.fixElements)
        {
          Poly2 corners = new Poly2();
          foreach (Vector2 corner in element.Coords)
            corners.AddPoint(new Vector2(corner));
          target.fixElements.Add(new FemEleCoords(corners));
        }
      }
    }

    public override void CopyValuesTo(CyDialogData destination)
    {
      if (destination == null)
      {
        throw new BaseArgumentNullException("destination");
      }
      if (destination == this)
      {
        return;
      }
      SuperElementBaseProperties target = (SuperElementBaseProperties)destination;
      base.CopyValuesTo(destination);
      CopyValues(target, this);
    }

    public override object Clone()
    {
      return new SuperElementBaseProperties(this);
    }

    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      base.GetObjectData(info, context);
      info.AddValue("meshDensity", meshDensity);
      info.AddValue("filled2DType", filled2DType);
      info.AddValue("fillProps", fillProps);
      info.AddValue("materialIndex", materialIndex);
      info.AddValue("isHole", isHole);
      info.AddValue("isWindow4108", isWindow4108);
      info.AddValue("isModule", isModule);
      info.AddValue("isOrthotropic", isOrthotropic);
      info.AddValue("lambdaX", lambdaX);
      info.AddValue("lambdaY", lambdaY);
      info.AddValue("maxElementSize", maxElementSize);
      info.AddValue("fixElements", fixElements);
    }

    public bool AddDialogPages(CyDialogPageArgs args)
    {
      AddDialogPagesEventArgs addDialogPagesEventArgs = new AddDialogPagesEventArgs(args);
      this.FireAddingDialogPages(addDialogPagesEventArgs);
      this.FireAddedDialogPages(addDialogPagesEventArgs);
      return true;
    }
    #endregion
  }
}
