/*
 * Builds the 3D and 2D representation of one row of a flat-roof plant whose modules stand in
 * back-to-back pairs. RebuildVisuObject reads the row's fields from the parent area's
 * GenericFlatOpposedGrid. For each field that holds a module, it adds two clones of the plant's
 * module scene node, one tilted as given and one turned half a turn to face the other way, plus
 * two transformed copies of the shared 2D outline. It then passes the row's axes to
 * actuateVisuComp, which adds two profile solids per axis, and finally moves the scene node and
 * the 2D outlines from grid coordinates into world coordinates. The static outline and cache names
 * are shared by all elements and cleared together by Reset.
 */
using System;
using System.Collections.Generic;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.SolarPlants.Flat.FlatBase;
using Torvolio.PlugIns.SolarPlants.Flat.Flex;
using Torvolio.PlugIns.SolarPlants.Flat.Internals;
using Torvolio.PlugIns.SolarPlants.Resources;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;

namespace Torvolio.PlugIns.SolarPlants.Flat.GenericFlatOpposed
{
  /// <summary> Das Modul besteht aus einer SolarmoduleProperties-Klasse
  /// (daraus wird die 3D-Visualisierung sowie die 2D-Begrenzung geholt)
  /// sowie dem GridRow, welches die Parameter zum Aufbau des Gitters enthält.
  /// Dieses Objekt muss nun einen 3D-Eintrag, einen 2D-Eintrag, einen
  /// Report und Export erhalten. </summary>
  [Serializable]
  public class GenericFlatOpposedElement : FlatRoofElementBase
  {
    /// <summary>
    /// Outline shared by all instances. RebuildVisuObject clones it for every placed module, so it
    /// must be filled before a rebuild, and Reset sets it to null.
    /// </summary>
    internal static V2DObjectList moduleOutline2D;
    internal static string moduleCacheName = "";
    internal static string profileCacheName = "";
    /// <summary>World matrix of the module last loaded into moduleCacheName.</summary>
    internal static Matrix4 m_objectMatrix;
    #region constructors
    /// <summary> Konstruktor </summary> 
    /// <param name="doc"> Dokument </param>
    /// <param name="props"> Owning Solarmodulreihe </param>
    public GenericFlatOpposedElement(Document doc,
      SolarModulRowProperties props)
      : base(doc, props)
    {
    }
    /// <summary> copy-Konstruktor (hand-knit Clone-Methode) </summary>    
    public GenericFlatOpposedElement(GenericFlatOpposedElement source)
      : base(source)
    {
    }
    /// <summary> Deserialisierungskonstrukor </summary>
    public GenericFlatOpposedElement(System.Runtime.Serialization.SerializationInfo info,
      System.Runtime.Serialization.StreamingContext context)
      : base(info, context)
    {
    }
    #endregion
    #region Clone-member
    /// <summary> Clone mit neuer Objekt-Guid.</summary>   
    public override object Clone()
    {
      GenericFlatOpposedElement clone = new GenericFlatOpposedElement(this);
      // Only Clone gets a new Guid; CloneUndo keeps the source's Guid, so the undo copy stands for
      // the same object.
      clone.objectGuid = Guid.NewGuid();
      return clone;
    }
    public override object CloneUndo()
    {      
      return new GenericFlatOpposedElement(this);
    }
    #endregion
    public override string GetTypeName(TypeNameCase nameCase)
    {
      switch (nameCase)
      {
        // Any case not listed falls through to the singular name.
        default:
        case TypeNameCase.Singular: return Strings.strGenericFlatRoofSingular;
        case TypeNameCase.Plural: return Strings.strGenericFlatRoofPlural;
        case TypeNameCase.Dative: return Strings.strGenericFlatRoofGenitive;
      }
    }
    /// <summary>
    /// Clears both cache names and the outline; m_objectMatrix is left as it is.
    /// </summary>
    internal static void Reset()
    {
      moduleCacheName = "";
      profileCacheName = "";
      moduleOutline2D = null;
    }
    private bool UsedForExportCheck(int type)
    {      
      // Only the first view whose ViewMan is a ViewMan3D is consulted; any later 3D views are
      // ignored.
      ViewMan3D vmToCheck = null; //default
      if (objectDocument != null)
        foreach (IView v in objectDocument.Views)
        {
          vmToCheck = v.ViewMap.ViewMan as ViewMan3D;
          if (vmToCheck != null)
            break;
        }
      //if no 3D ViewMan is present, the sub type counts as visible.
      return vmToCheck == null || vmToCheck.ViewVisibilities.IsObjectSubTypeVisible(this, type);
    } 
    /// <summary> Erzeugt die Profil-Visualisierung der Unterstellung
    /// fuer die gegebenen Achsen.</summary>     
    private void actuateVisuComp(GenericFlatOpposedProperties props, Line3[] axisCoords)
    {
      if (axisCoords == null)
      {
        return;
      }

      if (props == null || visualizationObject == null)
        return;
      // Profiles are skipped entirely when sub type 1 is hidden in that first 3D view.
      if (!UsedForExportCheck(1)) return;

      double domeAngle = 0.0;
      // Offset from the axis to the first profile's centre: half the profile height in y and half
      // the profile width in z.
      Vector3 unterpfaehlung = new Vector3( 
                                            0.0, props.ProfileHeightH / 2.0, props.ProfileWidthH / 2.0);
      // The second profile is FieldSize.y minus one profile height further in y, so the centres
      // lie half a profile height inside each end of the field depth; e.g. FieldSize.y 2.0 and
      // ProfileHeightH 0.04 put them at axis y + 0.02 and + 1.98.
      Vector3 pfaehlungsanteil = new Vector3(0.0, props.FieldSize.y - unterpfaehlung.y * 2.0, 0.0);

      SolidCollList solidList;         
      solidList = new SolidCollList();

      foreach (Line3 axe in axisCoords)
      {
        Line3List pfosten = new Line3List();
        Vector3 diff = axe.p2 - axe.p1;
        // The axis start's z is dropped and only its x and y plus the offset are kept; the axis
        // direction diff is reused unchanged for both profiles.
        Vector3 start = new Vector3(axe.p1.x, axe.p1.y, 0.0) + unterpfaehlung;
        Vector3 end = start + diff;
        Vector3 st = start + pfaehlungsanteil;
        Vector3 en = st + diff;
        Line3 t = new Line3(start, end);
        Line3 u = new Line3(st, en);
        pfosten.Add(t);
        pfosten.Add(u);

        foreach (Line3 j in pfosten)
        {
          // domeAngle is always 0 here; any null result from CreateProfileSolid is skipped.
          Solid sc = props.CreateProfileSolid(j, domeAngle);
          if (sc != null)
            solidList.Add(sc);
        } //for   
      } // foreach axis

      //// Visualisierung
      foreach (Solid sol in solidList)
      {
        ISceneNode unterHang = sol.VisualizationObject(visualizationMaterials);
        visualizationObject.AddChild(unterHang);
      }
    }
    protected override void RebuildVisuObject()
    {
      SolarModulRowProperties props = RowProps;
      // A node that already has children counts as built, so a rebuild needs those children
      // removed first.
      if (props == null || visualizationObject == null || visualizationObject.ChildCount > 0)
        return;
      BaseSolarArea spa = ParentAreaElement;
      if (spa == null)
        return;
      SolarAreaProperties area = spa.Props;
      if (area == null)
        return;
      GenericFlatOpposedProperties solarProp =
      spa.IPlantProperties as GenericFlatOpposedProperties;
      if (solarProp == null)
        return;
      GenericFlatOpposedGrid grid = area.Grid as GenericFlatOpposedGrid;
      if (grid == null)
        return;
      //Hier kann es zu Aufrufzeitpunkten kommen, an denen das Modul
      //im Gitter noch nicht gecompued ist. Dann aber fangen wir uns eine
      //IndexOutOfBounds-Exep ein.
      replacement2D.Clear();
      Int32 moduleNumX = grid.FieldCountX;
      Int32 moduleNumY = grid.FieldCountY;
      // The 2D outlines were cleared just before this, so an empty grid or an out-of-range row
      // leaves neither outlines nor module nodes.
      if (moduleNumX == 0 || moduleNumY == 0)
        return;
      // RowIndex is checked against FieldCountY before GridRows is indexed.
      if (props.RowIndex >= moduleNumY)
        return;
      GridRow gridRow = grid.GridRows[props.RowIndex];

      #region fuer einzelne Visu-Flaechen: Transform-Matrix berechnen.
      #region Transformation Horizontalwinkel / Vertikalwinkel
      double horizAngle = 0.0;
      ISceneNode rotM = solarProp.SolarModule;
      // rotLength is half the module's extent along y before tilting: box depth for the default
      // orientation, box width when the module is turned by 90° for horizontal orientation.
      double rotLength = rotM.WorldBounds.BoxDepth * 0.5;
      if (solarProp.ModuleOrientation == eModulOrientation.horizontal)
      {
        horizAngle = Math.PI / 2.0;
        rotLength = rotM.WorldBounds.BoxWidth * 0.5;
      }

      double zShift = solarProp.ProfileHeightH;//unterfusshöhe
      // Combines a lift by half the module box height, the orientation turn about Z, a shift of
      // rotLength in y and a tilt of ModuleSlope degrees (converted to radians and negated) about
      // X.
      Matrix4 mVisual = Matrix4.Translation(0, 0, 0.5 * rotM.WorldBounds.BoxHeight) *
                        Matrix4.RotationZ(horizAngle) *
                        Matrix4.Translation(0, rotLength, 0) *
                        Matrix4.RotationX((-solarProp.ModuleSlope * Math.PI) / 180.0);
      // Same as mVisual plus a half turn about the vertical axis through (0,
      // 2·rotLength·cos(slope) + RidgeDistance/2, 0), which gives the partner module the opposite
      // facing; e.g. rotLength 0.5, slope 10° and RidgeDistance 0.2 put that axis at y ≈ 0.985 +
      // 0.1 = 1.085.
      Matrix4 mVisual2 = Matrix4.Translation(0, 0, 0.5 * rotM.WorldBounds.BoxHeight) *
                         Matrix4.RotationZ(horizAngle) *
                         Matrix4.Translation(0, rotLength, 0) *
                         Matrix4.RotationX((-solarProp.ModuleSlope * Math.PI) / 180.0) *
                         Matrix4.Rotation(new Vector3(0,
                         (2.0 * rotLength) * Math.Cos((-solarProp.ModuleSlope * Math.PI) / 180.0) +
                         (solarProp.RidgeDistance / 2.0), 0.0), Vector3.unitZ, Math.PI);
      #endregion
      for (Int32 x = 0; x < moduleNumX; x++)
      {
        int moduleY = props.RowIndex;

        if (grid.Fields[x, moduleY].PlaceModule)
        {
          Vector2 localPoint = grid.GetGridFieldPoint(x, moduleY);
          // Moves the placement point back by half a field depth, the same y at which the grid
          // places the row's axis, so modules and profiles line up.
          localPoint.y -= 0.5 * solarProp.FieldSize.y;

          ISceneNode obj = (ISceneNode)solarProp.SolarModule.Clone();
          // zShift lifts every module by the profile height so it rests on the profiles.
          Matrix4 m = mVisual * Matrix4.Translation(localPoint.x, localPoint.y, zShift);
          obj.LocalTransform.Transform(m);
          // The 2D outline gets the same matrix as the 3D clone, so the plan view matches the
          // model.
          V2DObjectList moduleVertsV2d = (V2DObjectList)moduleOutline2D.Clone(); 

          moduleVertsV2d.Transform(m);
          foreach (V2DObject v in moduleVertsV2d)
          {
            // Assignable fields use the area's module line style; all others use the system line
            // style.
            v.LineProps = grid.Fields[x, props.RowIndex].IsAssignable ? 
                          area.ModuleLineProps : area.SystemLineProps;
          }
          visualizationObject.AddChild(obj);
          replacement2D.AddRange(moduleVertsV2d);

          // (2. Modul vorne - zweiflächig)
          ISceneNode obj2 = (ISceneNode)solarProp.SolarModule.Clone();
          Matrix4 m2 = mVisual2 * Matrix4.Translation(localPoint.x, localPoint.y, zShift);
          obj2.LocalTransform.Transform(m2);
          V2DObjectList moduleVertsV2d2 = (V2DObjectList)moduleOutline2D.Clone(); 
          moduleVertsV2d2.Transform(m2);
          foreach (V2DObject v in moduleVertsV2d2)
          {
            v.LineProps = grid.Fields[x, props.RowIndex].IsAssignable ?
                          area.ModuleLineProps : area.SystemLineProps;
          }
          visualizationObject.AddChild(obj2);
          replacement2D.AddRange(moduleVertsV2d2);
        } //if
      } //for module
      #endregion

      //// Unterstell-Stuetzen
      // props, gridRow.axe --> Pfähle
      actuateVisuComp(solarProp, gridRow.AxisCoords);      

      // Everything above is built in grid coordinates. The grid's local-to-world transform is
      // applied once here, to both the scene node and the 2D outlines.
      visualizationObject.TransformControl.SetTransform(
        grid.LocalToWorldTransformation);
      replacement2D.Transform(grid.LocalToWorldTransformation);      
    }    
  }
}
