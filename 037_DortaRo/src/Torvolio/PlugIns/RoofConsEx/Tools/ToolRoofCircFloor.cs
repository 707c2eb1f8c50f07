/*
 * Inserts a roof over a circular plan, optionally with walls along its outline, from two picked
 * points. The constructor loads the default roof properties and creates them and their materials
 * if they are absent. The first TransferPoint fixes the centre. While the cursor moves,
 * ModifyCursorOnReplace draws a preview made of the centre, the cursor point and a ring of points
 * around the centre. The second point opens RoofCircFloorForm. On OK, CreateTmpWalls builds walls
 * from the form's polygon if they were requested, and CreateAndInsertRoof constructs the roof,
 * inserts the walls, adds an undo entry for the roof and inserts the roof tree.
 */
using System;

using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;

using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Collections;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.Layer;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

using FenviVan.MelvaTix;
using FenviVan.MelvaTix.Elements.Roof;

using Torvolio.PlugIns.RoofConsEx.DortaRo.Elements.RoofEdit;

namespace Torvolio.PlugIns.RoofConsEx.Tools {
  public class ToolRoofCircFloor : ToolPolygon {
    /// <summary>
    /// Default roof properties handed to the dialog, loaded or created in the constructor.
    /// </summary>
    private RoofShapeProperties _roofProperties;
    /// <summary>
    /// Stays null until the first point is taken. Once it is set, the preview runs and the next
    /// point becomes the last one.
    /// </summary>
    private Vector3 _center = null;
    /// <summary>
    /// Angle step of the preview ring: 32 points at steps of π/16 go round the full 2π circle, the
    /// last point one step short of the start.
    /// </summary>
    private double _angle = Math.PI / 16;

    public ToolRoofCircFloor(
      Document doc, BFoil foil, string undoText,
      Cursor cursor, ExclusiveMode exclusiveMode,
      PolyType polyType) :
      base(doc, foil, undoText, cursor, exclusiveMode, polyType) {

      _roofProperties = (RoofShapeProperties)Application.BaseProps.
        FindBaseProperties(typeof(BaseRoofShape), 0);

      #region Default-Dach-Eigenschaften setzen falls keine da sind

      if (_roofProperties == null) {
        _roofProperties = new RoofShapeProperties();
      }

      // Materials are created only when the list exists but is empty. InstantiateVisuMaterials is
      // then called in every case.
      if (_roofProperties.Materials != null && _roofProperties.Materials.Count <= 0) {
        _roofProperties.CreateDefaultMaterials();
      }

      _roofProperties.Materials.InstantiateVisuMaterials(true);

      #endregion

      if (cursor == null) {
        CreateDefaultCursor(true);
      }
    }

    public override void ModifyCursorOnReplace(IViewMapGeo viewMap) {
      base.ModifyCursorOnReplace(viewMap);

      if (_center != null) {
        // The polygon is rebuilt on each cursor move: centre, cursor point, then 32 ring points at
        // z 0.
        Poly.Points.Clear();
        Poly.Points.Add(_center);
        Poly.Points.Add(CurrentPoint);

        // The centre takes the cursor's height, and CreateTmpWalls later uses that height as the
        // wall height.
        _center.z = CurrentPoint.z;

        // Radius and start angle are both measured from the centre to the cursor, so the first
        // ring point lands under the cursor. A cursor at centre + (2, 0) gives a radius of 2 and
        // pAngle 0, with points at 0, π/16, … 31π/16.
        double rad = _center.GetDistanceTo(CurrentPoint);

        Vector3 vector = CurrentPoint - _center;

        double pAngle = Util.Atan2(vector.y, vector.x);

        for (int i = 0; i < 32; i++) {
          double tmpAngle = pAngle + i * _angle;
          Poly.Points.Add(
            new Vector3(_center.x + rad * Util.Cos(tmpAngle),
                        _center.y + rad * Util.Sin(tmpAngle), 0)
          );
        }
      }
    }

    /// <summary>
    /// Builds the roof and inserts it together with the given walls, if any, with views disabled.
    /// Any failure is shown to the user, and a failed insert leaves the document without the roof.
    /// </summary>
    private static void CreateAndInsertRoof(
      Document doc, BFoil foil, Poly3 poly3,
      RoofShapeProperties props,
      BaseObjectCollList objColl,    // hier kommen die Wände rein
      string undoText) {
      bool viewMansEnabled = false;
      try {
        #region Disable-all-ViewMans beginnt

        viewMansEnabled = doc.DisableAllViewMans(ViewManEnableToggleFlags.AddShowFreezeAndFlip);

        #endregion

        #region constructing

        BStory story = AECManager.GetStoryFromFoil(doc, foil);

        BaseRoofShape roof = null;
        // The event decides the roof class: if returnedData comes back non-null, a BaseRoofShapeEx
        // is built, and otherwise a plain BaseRoofShape.
        AECEventArgs argsx = new AECEventArgs(null, eAECEventArgsDescription.CheckRoofConsExPlugin);
        AECEvents.FireOnInsertBaseObject(@"CreateAndInsertRoof.CheckRoofConsExPlugin", argsx);
        if (argsx.returnedData != null) {
          roof = new BaseRoofShapeEx(doc, story, poly3, props);
        }
        else {
          roof = new BaseRoofShape(doc, story, poly3, props);
        }
        if (roof != null) {
          roof.Document = doc;

          // Surfaces and solid geometry are built before anything is inserted, with
          // FireBeforeConstructGeometrie called between the two steps.
          roof.RebuildSurfaces(true);
          roof.FireBeforeConstructGeometrie();
          roof.ConstructSolidGeometryEx(true, true);

          // The walls are inserted into the document before the roof gets its undo entry and its
          // tree is inserted.
          if (objColl != null) {
            foreach (IBaseObject obj in objColl) {
              BaseWall wall = (BaseWall)obj;
              if (wall != null) {
                doc.Insert(wall, foil, null);
              }
            }
          }
          roof.AddUndoEntry(Document.UndoMode.addUndoRedoEntry, Torvolio.CyCore.UndoRedo.UndoManager.UndoType.normalUndoEntry);
          roof.InsertTreeToDocument(TreeArgs.defaultTreeArgs, foil, true);
        }

        #endregion
      }
      catch (Exception ex) {
        // Any exception is shown in a message box titled with the undo text, and the finally block
        // still restores the views.
        System.Windows.Forms.MessageBox.Show(ex.Message, undoText);
      }
      finally {
        #region Disable-all-ViewMans endet

        if (viewMansEnabled) {
          doc.EnableAllViewMans(true);
        }

        #endregion
      }
    }
    /// <summary>
    /// Returns continueCall after the first point, and finished after the second whether the dialog
    /// was accepted or cancelled.
    /// </summary>
    protected override Result TransferPoint(Vector3 point) {
      base.TransferPoint(point);

      if (_center == null) {
        _center = CurrentPoint;
      }
      else {

        RoofCircFloorForm prop = new RoofCircFloorForm(
          _roofProperties, _center, CurrentPoint);

        if (prop.ShowDialog() == System.Windows.Forms.DialogResult.OK) {
          BaseObjectCollList objColl = null;
          // If the box is unchecked, objColl stays null and CreateAndInsertRoof inserts no walls.
          if (prop.chkWithWalls.Checked) {
            objColl = CreateTmpWalls(prop.RoofPoly);
          }
          CreateAndInsertRoof(document, foil,
            prop.RoofPoly,
            prop.Props, objColl,
            undoText);
        }
        return Result.finished;
      }
      return Result.continueCall;
    }
    private BaseObjectCollList CreateTmpWalls(Poly3 poly) {
      BaseObjectCollList bColl = new BaseObjectCollList();

      // The walls sit at the centre's height, which the preview last set to the cursor's z.
      double height = _center.z;

      BFoil foilTmp = CurrentViewMap.ActiveFoil;

      // The foil where the tool started takes precedence over the current view's active foil, and
      // a missing story aborts with an exception.
      if (StartViewMap != null) {
        foilTmp = StartViewMap.ActiveFoil;
      }

      BStory story = AECManager.GetStoryFromFoil(document, foilTmp);

      if (story == null) {
        throw new BaseNullReferenceException(@"Walls cant create");
      }
      #region Wände

      BasePropertiesCollList bPropColl;
      bPropColl = Application.BaseProps.FindBasePropertiesList(typeof(BaseWall), 0);
      // When the found list is empty, a wall entry and a layout properties entry are added to it.
      if (bPropColl.Count == 0) {
        bPropColl.Add(new BaseWallProperties(typeof(BaseWall), 0, false));
        bPropColl.Add(new BaseLayoutProperties(typeof(BaseWall), 0, false));
      }

      BaseWallProperties wallProperties;
      wallProperties = bPropColl.GetTypedObject(typeof(BaseWallProperties)) as BaseWallProperties;

      BaseLayoutProperties layoutProperties;
      layoutProperties = bPropColl.GetTypedObject(typeof(BaseLayoutProperties)) as BaseLayoutProperties;

      // If no typed entry is found, a fresh one is made and filled from the story-element defaults
      // category in the global configuration.
      if (wallProperties == null) {
        wallProperties = new BaseWallProperties(typeof(BaseWall), 0, true);

        CyDialogDefaultsEventArgs args = new CyDialogDefaultsEventArgs();
        args.ConfigCategory = GlobalConfig.Categories[GlobalConfig.GetCategoryName(
            CyConfigCategoryType.storyElementPropertiesDefaults, wallProperties)];

        wallProperties.ReadDefaults(args);
      }
      if (wallProperties.Materials.Count == 0) {
        wallProperties.CreateDefaultMaterials();
      }

      wallProperties.Materials.InstantiateVisuMaterials(true);

      if (layoutProperties == null) {
        layoutProperties = new BaseLayoutProperties(typeof(BaseWall), 0, true);

        CyDialogDefaultsEventArgs args = new CyDialogDefaultsEventArgs();
        args.ConfigCategory = GlobalConfig.Categories[GlobalConfig.GetCategoryName(
            CyConfigCategoryType.storyElementPropertiesDefaults, layoutProperties)];

        layoutProperties.ReadDefaults(args);
      }

      layoutProperties.Materials.InstantiateVisuMaterials(true);

      #endregion

      // Each edge is shifted parallel by minus half the wall thickness; a thickness of 0.24 gives
      // -0.12. The first point is appended first, so the closing edge is shifted too.
      double halfThi = wallProperties.Thickness * 0.5;

      Poly3 local = new Poly3(poly);
      local.Points.Add(poly.Points[0]);
      local.MoveEdgesParallel(-halfThi);
      local.Closed = true;

      // One wall is made per consecutive pair of points, PointCount minus one walls in all. Each
      // point is flattened to 2D and placed at the common height.
      for (int i = 0; i < local.PointCount - 1; i++) {
        #region eine Wand erstellen von Punkt[i] zu Punkt[i+1]

        Vector2 pt1 = new Vector2(local.Points[i]);
        Vector2 pt2 = new Vector2(local.Points[i + 1]);

        BaseWall wall = new BaseWall(document, story, new Vector3(pt1, height),
          new Vector3(pt2, height), 0, 0, bPropColl);
        bColl.Add(wall);
      }
      #endregion

      return bColl;
    }
  }
}
