/*
 * Interactive placement tool for solar plants on roof creases. Initialize must run before anything
 * else: it finds the plant, panel and mounting property objects and names the plant. It then
 * applies mounting defaults and optional module-file dimensions, and builds a non-inserted
 * cursoring BaseSolarPlant, its cursor and the options form. As the mouse moves, UpdateCursor
 * repositions and redraws the cursoring plant, its start corner follows the nearest side of the
 * plant area, and entering a crease copies pitch and cladding data into it. Crease entry, crease
 * leaving and cursor updates share mUpdateMode and mFixedTargetPoint. A click in TransferPoint
 * clones the cursoring plant and inserts the clone under the crease's roof inside one undo entry.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Windows.Forms;

using Torvolio.CySolid;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Windows.Forms;
using Torvolio.PrilaZo.Configuration;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;

using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;

using Torvolio.CyGUI.Base;

using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.UndoRedo;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CaltaRa.Collections;

using FenviVan.MelvaTix;

using Torvolio.PlugIns.SolarPlants.Plants;
using Torvolio.PlugIns.SolarPlants.Resources;
using Torvolio.PlugIns.SolarPlants.PartsList;


namespace Torvolio.PlugIns.SolarPlants.Tools
{
  public class SolarPlantTool : RoofElementTool, IFileBasedTool
  {
    /// <summary>
    /// Property list that Initialize finds for BaseSolarPlant; the cursoring plant is built from it
    /// and Properties returns it.
    /// </summary>
    BasePropertiesCollList mProperties;

    // update mode 
    private enum UpdateMode
    {
      /// <summary>
      /// Cursor follows the mouse on every update; this is the mode set whenever a roof crease is
      /// left.
      /// </summary>
      Always,
      // update position only once at the start of a new roof crease
      Once,
      // position updated once and no more updates required
      Done,
    }
    /// <summary>
    /// Set to Once on entering a crease with MaxModules, switched to Done after the first complete
    /// cursor draw, and reset to Always in OnLeavingRoofCrease.
    /// </summary>
    private UpdateMode mUpdateMode;
    /// <summary>
    /// Center of the entered crease surface, or the current point when that center lies outside the
    /// surface; only set with MaxModules and null after leaving a crease.
    /// </summary>
    private Vector3 mFixedTargetPoint;
    /// <summary>
    /// World point under the mouse, refreshed on each mouse move and used to choose the start edge.
    /// </summary>
    private Vector3 mCurrentPoint;



    /// <summary>
    /// Passes the localized plural panel label and 1 to the base tool; Initialize must follow,
    /// because the cursoring object, cursor and options form are only created there.
    /// </summary>
    public SolarPlantTool (Document doc, BFoil foil)
      : base(doc, foil, Torvolio.CaltaRa.ResourceHelper.GetString("strSolarPanelPlural"), null, default(Tool.ExclusiveMode), 1) { }

    /// <summary>
    /// A null or empty fileName makes the panel reuse its previous module file.
    /// </summary>
    public void Initialize (string fileName)
    {
      mProperties = Torvolio.CyCore.Application.BaseProps
        .FindBasePropertiesList(typeof(BaseSolarPlant), 0);
      BaseSolarPlantProperties plantProps = mProperties.GetTypedObject(typeof(BaseSolarPlantProperties))
        as BaseSolarPlantProperties;
      BaseSolarPanelProperties panelProps = mProperties.GetTypedObject(typeof(BaseSolarPanelProperties))
        as BaseSolarPanelProperties;
      RoofMountingProfileSystemProperties spsProps = mProperties.GetTypedObject(typeof(RoofMountingProfileSystemProperties))
        as RoofMountingProfileSystemProperties;

      // If any of the three property objects is missing, the tool is left without cursoring
      // object, cursor or options form.
      if (plantProps == null || panelProps == null || spsProps == null)
      {
        return;
      }

      List<BaseSolarPlant> iPlantsList = document.FindBaseObjectsByType<BaseSolarPlant>(false, null);
      string defName = Resources.Guids.strOnRoofPlant;
      // Picks the lowest free number from Count+1 up: each hit bumps the number and resets i to
      // -1, so the scan restarts at the first plant. Example: two plants named with 3 and 4 give 3
      // (hit), 4 (hit), 5 (free), so the name ends in 5.
      int iPlantCnt = iPlantsList.Count + 1;
      for (int i = 0; i < iPlantsList.Count; i++)
      {
        if (iPlantsList[i].PlantProps.ObjectName == defName + iPlantCnt)
        {
          iPlantCnt++;
          i = -1;
        }
      }
      plantProps.ObjectName = defName + iPlantCnt;

      // The fixed values below are written after UpdateProperties and so override whatever it
      // derived: 40 degree pitch, 0.75 rafter distance, tile cladding, horizontal profiles, no
      // cross profiles.
      spsProps.UpdateProperties(panelProps, plantProps, true);
      spsProps.RoofPitch = 40;
      spsProps.RafterDistance = 0.75;
      spsProps.SystemSettings.RoofCladdingType = RoofCladdingType.Tile;
      spsProps.ProfileDirection = MountingDirection.Horizontal;
      spsProps.CrossProfileDirection = MountingDirection.None;

      // Controls whether module-file extents may overwrite the panel size; with an explicit file
      // name it stays true.
      bool respectModuleFile = true;
      if (String.IsNullOrEmpty(fileName))
      {
        // no ModuleFile was exptetd by NormelinRoofPlugIn -> use the one from last time
        fileName = panelProps.ObjectFile;
        // only respect ModuleFile if the panel size is still the dummy (1x1, fileName="")
        respectModuleFile = Util.NearEqual(panelProps.Width, 1.0) && Util.NearEqual(panelProps.Height, 1.0);
      }
      else
      {
        // ModuleFile was expected by NormelinRoofPlugIn -> set it
        panelProps.ObjectFile = fileName;
      }
      // Nothing is read unless a module is configured and a file name is known; a file that does
      // not exist is skipped.
      if (spsProps.SystemSettings.Module != null && !String.IsNullOrEmpty(fileName))
      {
        if (File.Exists(fileName))
        {
          SolarPlantPartsListProperties plProps = mProperties.GetTypedObject(typeof(SolarPlantPartsListProperties))
            as SolarPlantPartsListProperties;
          // The parts-list properties are created and added on first use, so the price defaults
          // can be read from the general config category.
          if (plProps == null)
          {
            plProps = new SolarPlantPartsListProperties(typeof(BaseSolarPlant), 0);
            mProperties.Add(plProps);
          }
          // transfer price and modulecount defaults
          CyDialogDefaultsEventArgs ed = new CyDialogDefaultsEventArgs();
          ed.ConfigCategory = GlobalConfig.Categories[
            GlobalConfig.GetCategoryName(CyConfigCategoryType.General, plProps), true];
          plProps.ReadDefaults(ed);
          spsProps.SystemSettings.Module.Price = plProps.ModulePrice;

          // transfer Width/Height/Depth from ModuleFile if non-zero
          ISceneNode moduleNode = SceneManager.LoadSceneNode(fileName);
          if (moduleNode != null)
          {
            Vector3 extends = moduleNode.GetWorldExtends();
            // Extents replace the panel size only when allowed and both x and z are non-zero; x
            // becomes Width, y Height and z Depth, each rounded to four decimals.
            if (respectModuleFile && extends != null && !Util.NearZero(extends.x) && !Util.NearZero(extends.z))
            {
              panelProps.Width = Util.Round(extends.x, 4);
              panelProps.Height = Util.Round(extends.y, 4);
              panelProps.Depth = Util.Round(extends.z, 4);
            }

            // try to read the panel chunk
            BaseRoofPanelContour panelContour = BaseRoofPanel.ReadRoofPanelChunkFromSceneNode(moduleNode);
            // Panel type, peak power and position type are only taken over when the scene node
            // carries a panel chunk.
            if (panelContour != null)
            {
              panelProps.PanelType = panelContour.PanelType;
              panelProps.PeakPower = panelContour.PeakPower;
              panelProps.PositionType = panelContour.PositionType;
            }
            panelProps.UpdateObjectFileInfoFromSceneNode(moduleNode);
            // The loaded node is disposed once all values are copied from it.
            SceneManager.DisposeSceneNode(moduleNode);
          }
        }
      }

      // create the BaseRoofPanel as a cursoring object, it won't be inserted this way
      BaseSolarPlant plant = new BaseSolarPlant(document, null, null, Vector3.zeroVector, mProperties, true);
      // Roof crease validation stays off for this cursor copy; the clone inserted in TransferPoint
      // switches it on.
      plant.AutoValidateRoofCrease = false;
      cursoringObject = plant;

      // Offsets are computed before the first cursor update; that update also needs the cursor
      // created next, since UpdateCursor returns early without a SolarPlantCursor.
      UpdateToggleOffsets();

      // create the tool cursor by using SolarPlantCursor class
      cursor = new SolarPlantCursor(this);

      // update the screen
      UpdateSolarModuleChange(false);

      // create the options form
      optionsControl = new SolarPlantOptionsControl(this);
    }
    public override CyCore.Collections.BasePropertiesCollList Properties
    {
      get { return mProperties; }
    }
    public override Vector3 FixedTargetPoint
    {
      get { return mFixedTargetPoint; }
    }
    public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
    {
      // On a change of view map only a 3D target refreshes the 3D cursor; within the same view the
      // cursor is rebuilt for it.
      if (viewMap != currentViewMap)
      {
        if (viewMap != null && viewMap is ViewMap3D)
        {
          UpdateCursor3D();
        }
      }
      else
      {
        UpdateCursor(viewMap);
      }
    }
    public override Tool.Result OnMouseMove(object sender, MouseEventArgs e, IViewMapGeo viewMap)
    {
      // Mouse position is converted to world coordinates before the plant's inverse transform is
      // applied below.
      mCurrentPoint = viewMap.DCtoWC(new System.Drawing.Point(e.X, e.Y));

      BaseSolarPlant plant = cursoringObject as BaseSolarPlant;
      if (plant != null && plant.PlantArea != null)
      {

        // world the Matrix Transformation of BaseObject relative global mat
        Matrix4 worldToCurPlantMat = plant.Transformation.InverseMatrix;

        // the plant area bounding box in the local coordinates of the plant BaseObject
        BBox3 plantBox3 = plant.PlantArea.GetBBox();
        // Area box and mouse point are both moved into the plant's local frame, so the side tests
        // below do not depend on roof rotation.
        plantBox3.Transform(worldToCurPlantMat);
        BBox2 bbox = new BBox2(plantBox3.min.x, plantBox3.min.y, plantBox3.max.x, plantBox3.max.y);

        // the current point
        Vector3 curPoint = new Vector3(mCurrentPoint);
        curPoint.Transform(worldToCurPlantMat);
        Vector2 curPoint2 = new Vector2(curPoint);

        // Ties count as right and upper. Example: local box x 0..4, y 0..2, point (1, 1.5): 1 < 3
        // gives left and 0.5 < 1.5 gives lower, so StartEdge becomes LowerLeft; the side at max y
        // counts as lower.
        bool nearerLeftSide = Util.Abs(bbox.min.x - curPoint2.x) <  Util.Abs(curPoint2.x - bbox.max.x);
        bool nearerLowerSide = Util.Abs(bbox.max.y - curPoint2.y) < Util.Abs(curPoint2.y - bbox.min.y);

        StartEdge oldStart =  plant.PlantProps.StartEdge;

        if (nearerLeftSide)
        {
          plant.PlantProps.StartEdge = nearerLowerSide ? StartEdge.LowerLeft : StartEdge.UpperLeft;
        }
        else
        {
          plant.PlantProps.StartEdge = nearerLowerSide ? StartEdge.LowerRight : StartEdge.UpperRight;
        }
        // Only with MaxModules does a changed start corner force a rebuild of visualization and
        // offsets.
        if (plant.PlantProps.MaxModules && oldStart != plant.PlantProps.StartEdge)
        {
          UpdateSolarModuleChange(true);
        }

      }
      return base.OnMouseMove(sender, e, viewMap);
    }
    
    protected override void OnEnteringRoofCrease()
    {
      base.OnEnteringRoofCrease();

      BaseSolarPlant plant = cursoringObject as BaseSolarPlant;
      if (plant == null)
      {
        return;
      }
      AECManager.GetEnvironment(document);

      BaseSolarPlantProperties plantProps = plant.PlantProps;
      // With MaxModules the plant is placed once per crease at a fixed target instead of following
      // the mouse.
      if (plantProps != null && plantProps.MaxModules)
      {
        mUpdateMode = UpdateMode.Once;
        Poly3 rivSurface = InsertionRoofCreaseSurface;
        if (rivSurface != null)
        {
          mFixedTargetPoint = rivSurface.GetCenter();

          // The center of a non-convex surface can fall outside it; the current point is then used
          // as target.
          if (!rivSurface.IsPointInside(mFixedTargetPoint))
          {
            mFixedTargetPoint = currentPoint;
          }
          else
          {
            mFixedTargetPoint = rivSurface.GetCenter();
          }
        }
      }

      BaseRoofSolarPlantProperties brsProps = plant.ExtendedProps as BaseRoofSolarPlantProperties;
      if (brsProps != null)
      {
        // Crease pitch is in radians; e.g. 0.6981 rad rounds to 40 degrees.
        brsProps.RoofPitch = Util.RoundToInt(Util.RadiansToDegrees(
          InsertionRoofCrease.Pitch));

        FenviVan.MelvaTix.IxreTia.Crease creaseTrapez = InsertionRoofCrease as FenviVan.MelvaTix.IxreTia.Crease;
        if (creaseTrapez != null && creaseTrapez.ParentRoof != null)
        {
          FenviVan.MelvaTix.IxreTia.Crease BatiDefaultCrease = creaseTrapez.ParentRoof.RoofProps.DefaultCrease as FenviVan.MelvaTix.IxreTia.Crease;
          // The parent roof's default crease decides trapeze mode, while sizes come from this
          // crease. Example: ledge height 0.04 and cladding thickness 0.01 give OffsetZ 0.03;
          // segment width 0.25 and top ledge width 0.05 give ClearWidth 0.20.
          if (BatiDefaultCrease != null && BatiDefaultCrease.TrapezCladding.Create)
          {
            brsProps.SystemSettings.RoofCladdingType = RoofCladdingType.Trapeze;
            brsProps.OffsetZ = creaseTrapez.TrapezCladding.LedgeHeight -
              creaseTrapez.ParentRoof.RoofProps.CladdingProps.CladdingThickness;
            brsProps.SystemSettings.LedgeWidth = creaseTrapez.TrapezCladding.SegmentWidth;
            brsProps.SystemSettings.ClearWidth = creaseTrapez.TrapezCladding.SegmentWidth -
              creaseTrapez.TrapezCladding.LedgeWidthTop;
          }
          else
          {
            brsProps.SystemSettings.RoofCladdingType = RoofCladdingType.Tile;
          }
          // show mounting configuration depending on roof cladding
          (optionsControl as Plants.SolarPlantOptionsControl).
            CladdingRoofType(creaseTrapez.StandingSeamCladding.Create || 
                             creaseTrapez.TrapezCladding.Create);

        }

        // Plant direction is recalculated after pitch and cladding are set, and the 3D cursor is
        // refreshed after that.
        brsProps.CalculatePlantDirection(plant);
      }
      UpdateCursor3D();
    }
    protected override void OnLeavingRoofCrease(Torvolio.CaltaRa.Elements.Roof.RoofCrease lastInsertionRoofCrease)
    {
      if (!(cursoringObject is BaseSolarPlant))
      {
        return;
      }
      // Resetting mode and target lets the next crease place the plant afresh.
      mUpdateMode = UpdateMode.Always;
      mFixedTargetPoint = null;
      base.OnLeavingRoofCrease(lastInsertionRoofCrease);
    }

    protected override void UpdateCursor(IViewMapGeo viewMap)
    {
      SolarPlantCursor sCursor = cursor as SolarPlantCursor;
      if (sCursor == null)
      {
        return;
      }

      // update the cursor cross to be the default cursor, if there is nothing to shape
      if (InsertionRoofCrease == null || !ValidPosition)
      {
        sCursor.Lines3DClear();
        sCursor.TypeOfCursor = CursorStandard.CursorType.Curs_Standard;
        // Over a crease but at an invalid position the form shows the No cursor; off any crease it
        // shows the default one.
        if (InsertionRoofCrease != null)
        {
          FormCursor = Cursors.No;
        }
        else
        {
          FormCursor = Cursors.Default;
        }

        return;
      }

      FormCursor = Cursors.Default;

      BaseSolarPlant plant = cursoringObject as BaseSolarPlant;
      if (plant == null || plant.PlantArea == null)
      {
        return;
      }

      // In Done the plant stays where the first draw put it until the crease is left.
      if (mUpdateMode == UpdateMode.Done)
      {
        return;
      }

      if (!plant.PlantProps.MaxModules)
      {
        // calc the upper left module position by mouse cursor as center along the current roof creage
        AdjustCurrentPoint(plant);
      }

      // Placement is rebuilt from scratch each time: reset, rotate about Z to the roof normal,
      // then move to the current point plus the active toggle offset.
      plant.Transformation.Reset();
      plant.Transformation.RotateZ(plant.RefNormalRotationZ);
      plant.Transformation.Move(currentPoint + this.ToggleOffset);

      plant.UpdateSolarPlant(true, true, true, false);
      Poly3 iArea = new Poly3(plant.PlantArea);
      Matrix4 trans = plant.GetFinalTransformation(plant.PanelProps, true, true);
      iArea.Transform(trans.Inverse());
      Vector3 posPoint = new Vector3(this.currentPoint);
      posPoint.Transform(trans.Inverse());

      SolarPlantOptionsControl options = optionsControl as SolarPlantOptionsControl;
      if (options != null)
      {
        options.InvokeUpdateDialog(true, false, false, true);
      }

      // create a polyList for the cursor lines3D and transform it to the corrrect rotation
      Poly3ExList polyList = new Poly3ExList(plant.ElementRep.Count);
      // Polygons are cloned so the rotations change only the cursor lines, not the plant; the X
      // rotation is applied before the Z rotation.
      foreach (Poly3Ex ply in plant.ElementRep)
      {
        polyList.Add((Poly3Ex)ply.Clone());
      }
      polyList.Rotate(Vector3.zeroVector, Vector3.unitX,  plant.RefNormalRotationXY );
      polyList.Rotate(Vector3.zeroVector, Vector3.unitZ, plant.RefNormalRotationZ);

      sCursor.TypeOfCursor = default(CursorStandard.CursorType);
      sCursor.Lines3DClear();
      sCursor.Lines3DAddPolys(polyList);
      // Once turns into Done only after a complete draw, so the early returns above leave it
      // retrying.
      if (mUpdateMode == UpdateMode.Once)
      {
        mUpdateMode = UpdateMode.Done;
      }
      // A given non-3D view skips the 3D refresh; a null view, as passed from
      // UpdateSolarModuleChange, gets it.
      if (viewMap != null && !(viewMap is ViewMap3D)) return;

      UpdateCursor3D();
    }
    /// <summary>
    /// Changes currentPoint in place: a point outside the plant area snaps to the nearest area
    /// vertex, then shifts in the plant's final frame by half the width in x and minus half the
    /// height in y. The frame comes from the plant's existing transformation, so this runs before
    /// that is reset. Example: width 4, height 2, local (1, 1) becomes (3, 0).
    /// </summary>
    private void AdjustCurrentPoint(BaseSolarPlant plant)
    {
      Matrix4 trans = plant.GetFinalTransformation(plant.PanelProps, true, true);
      double plantWidth = plant.PlantProps.GetPlantWidth(plant.PanelProps, false);
      double plantHeight = plant.PlantProps.GetPlantHeight(plant.PanelProps, false);

      Poly3 iArea = new Poly3(plant.PlantArea);

      if (!iArea.IsPointInside(currentPoint))
      {
        double minDistance = Double.MaxValue;
        int idx = 0;
        for (int i = 0; i < iArea.Points.Count; i++)
        {
          double distance = iArea.Points[i].GetDistanceTo(currentPoint);
          if (distance < minDistance)
          {
            minDistance = distance;
            idx = i;
          }
        }
        currentPoint.CopyValuesFrom(iArea.Points[idx]);
      }

      currentPoint.Transform(trans.Inverse());
      currentPoint.x += plantWidth / 2.0;
      currentPoint.y -= plantHeight / 2.0;
      currentPoint.Transform(trans);
    }
    protected override void UpdateCursor3D()
    {
      cursor.Cursor3D = cursoringObject.GetVisualizationObject();
    }

    /// <summary>
    /// Offsets are cleared first and stay empty for MaxModules or a zero-sized plant; otherwise one
    /// width to -x, one height to +z, and both are added. Example: width 3.4 and height 2 give
    /// (-3.4,0,0), (-3.4,0,2) and (0,0,2).
    /// </summary>
    protected override void UpdateToggleOffsets()
    {
      ResetToggleOffsets();

      BaseSolarPlant plant = cursoringObject as BaseSolarPlant;
      if (plant == null || plant.PlantProps.MaxModules) return;

      double plantWidth = plant.PlantProps.GetPlantWidth(plant.PanelProps, false);
      double plantHeight = plant.PlantProps.GetPlantHeight(plant.PanelProps, false);
      if (Util.NearZero(plantWidth) || Util.NearZero(plantHeight)) return;

      toggleOffsets.Add(new Vector3(-plantWidth, 0.0, 0.0));
      toggleOffsets.Add(new Vector3(-plantWidth, 0.0, plantHeight));
      toggleOffsets.Add(new Vector3(0.0, 0.0, plantHeight));
    }

    public override void OnPropertiesChanged(int caseID, DialogEventArgs e)
    {
      base.OnPropertiesChanged(caseID, e);

      // Only an OK dialog result refreshes the options form.
      if (e.DialogResult == System.Windows.Forms.DialogResult.OK)
      {
        Plants.SolarPlantOptionsControl options = optionsControl as Plants.SolarPlantOptionsControl;
        if (options != null)
        {
          options.InvokeUpdateDialog(true, true, false, true);
        }
      }
    }



    /// <summary>
    /// Does nothing while cursor updates are suppressed. A temporary-only view update comes first
    /// and a normal update last, around the cursor rebuild. updateAll also recreates the
    /// visualization object and toggle offsets, as needed after a size or module change.
    /// </summary>
    internal void UpdateSolarModuleChange(bool updateAll)
    {
      if (suppressCursorUpdates)
      {
        return;
      }
      UpdateAllViews(ViewUpdateReason.TemporaryOnly);

      if (updateAll)
      {
        cursoringObject.CreateVisualizationObject();
        UpdateToggleOffsets();
      }

      UpdateCursor(null);
      UpdateCursor3D();

      UpdateAllViews(ViewUpdateReason.Normal);
    }

    // --- IBaseTool override methods ---
    public override Result Finish(bool aborted)
    {
      Result res = base.Finish(aborted);
      // An aborted finish reports Discard whatever the base returned.
      return aborted ? Result.Discard : res;
    }

    protected override Result TransferPoint(Vector3 point)
    {
      base.TransferPoint(point);

      // A click off a crease or at an invalid position inserts nothing.
      if (InsertionRoofCrease == null || !ValidPosition)
        return Result.Nothing;

      BaseSolarPlant plant = cursoringObject as BaseSolarPlant;
      if (plant == null)
        return Result.Cancel;

      // View managers stay disabled during insertion; modified records whether finally must
      // re-enable them.
      bool modified = document.DisableAllViewMans(ViewManEnableToggleFlags.ProcessInvalidate);

      try
      {
        // check base object count first so we dont delete the roof if the
        // plant panels cant be inserted
        document.CheckBaseObjectLimit(typeof(BaseSolarPlant), true,
          (plant.PlantProps.CountX * plant.PlantProps.CountY));

        // No modules means nothing to insert; finally still re-enables the views.
        if (plant.PlantProps.GetNumberOfModules() == 0) return Result.Nothing;

        BaseRoofSolarPlantProperties brsProps = plant.ExtendedProps as BaseRoofSolarPlantProperties;

        // The offset is changed on the cursoring plant before cloning, so the clone carries it.
        if (brsProps != null && brsProps.CursorOffset != null)
        {
          brsProps.CursorOffset.y = 0.0;
        }


        // The roof leaves the view manager while its children change and is put back after
        // insertion.
        document.ViewManRemove(InsertionRoofCrease.ParentRoofElement, false);
        BaseSolarPlant newPlant = cursoringObject.Clone() as BaseSolarPlant;

        if (newPlant == null)
        {
          return Result.Cancel;
        }

        // Unlike the cursor copy, the clone has no insertion parent and validates its roof crease.
        newPlant.SetInsertionParent(null);
        newPlant.AutoValidateRoofCrease = true;

        // The clone is placed exactly as UpdateCursor places the cursor copy.
        if (!plant.PlantProps.MaxModules)
        {
          AdjustCurrentPoint(plant);
        }

        newPlant.Transformation.Reset();
        newPlant.Transformation.RotateZ(newPlant.RefNormalRotationZ);
        newPlant.Transformation.Move(currentPoint + ToggleOffset);

        InsertionRoofCrease.ParentRoofElement.AddChildElement(newPlant, false);
        // Insert runs inside one undo entry, so a single undo removes the plant.
        document.DocUndoManager.OpenEntry(UndoManager.UndoType.NormalUndo, undoText);
        document.Insert(newPlant, InsertionRoofCrease.ParentRoofElement.Foil, undoText);
        document.DocUndoManager.CloseEntry();

        document.ViewManInsert(InsertionRoofCrease.ParentRoofElement, false);
      }
      catch (BaseUserException e)
      {
        System.Windows.Forms.MessageBox.Show(e.LocalizedUserMessage, undoText,
          System.Windows.Forms.MessageBoxButtons.OK,
          System.Windows.Forms.MessageBoxIcon.Hand);
      }
      catch (Exception e)
      {
        // Other errors are logged and cancel the tool instead of showing a message.
        Logging.Log(this, e);
        return Result.Cancel;
      }
      finally
      {
        if (modified) document.EnableAllViewMans(true);
      }
      // Ok is returned even when insertion failed and a message was shown.
      return Result.Ok;
    }
   }
}
