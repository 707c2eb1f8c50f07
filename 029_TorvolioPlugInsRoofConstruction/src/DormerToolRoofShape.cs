/*
 * Places a shape dormer on a roof section in two clicks. OnMouseDown records the pressed view and
 * device point. The first TransferPoint picks the roof section at that point and stores the click
 * in the section's local frame. The second turns the distance along the reference edge between the
 * clicks into the dormer width. UpdateCursor builds a live preview from the same mStep,
 * mCurrentSection, mPickPoint and mFirstPoint. After the properties dialog is confirmed, the
 * dormer is inserted into the roof and the document, and the surface buffer used for picking is
 * rebuilt.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Linq;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Cursor = Torvolio.CyCore.Cursors.Cursor;

namespace Torvolio.PlugIns.RoofConstruction
{
  /// <summary>
  /// tool for create Dormers
  /// </summary>
  internal class DormerToolRoofShape : DormerToolBase
  {
    /// <summary>
    /// World-space hit point on the roof from the latest section pick; it anchors the preview
    /// cursor in step 1.
    /// </summary>
    Vector3 mPickPoint = null;
    /// <summary>
    /// Click stage: 1 waits for the first point (section pick), 2 for the second point (width).
    /// TransferPoint moves from 1 to 2 only when a section was found.
    /// </summary>
    int mStep = 1;
    readonly BasePropertiesCollList
    mPropertiesList = null;



    /// <summary>
    /// 
    /// </summary>
    /// <param name="doc"></param>
    /// <param name="foil"></param>
    /// <param name="undoText"></param>
    /// <param name="cursor"></param>
    /// <param name="exclusiveMode"></param>
    public DormerToolRoofShape(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode,
      eDormerTypes dtyp
      )
    : base(doc, foil, undoText, cursor, exclusiveMode, dtyp)
    {
      // Runs before the list is built, so dormerProps for this type exists, either loaded or
      // created with defaults.
      this.OnInitProperties();

      this.mPropertiesList = new BasePropertiesCollList();
      // Stored property set for BaseDormerShape and this dormer type. When none is found, the list
      // stays empty and no WallProps or LayoutProps entries are added either.
      BasePropertiesCollList props = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BaseDormerShape), (int)dtyp);
      if (props != null)
      {
        // Each entry is added as a clone, so values changed by the tool or its dialog go to these
        // copies and not to the stored set.
        foreach (BaseProperties prop in props)
          this.mPropertiesList.Add((prop as CyDialogData).Clone() as BaseProperties);

        foreach (BaseProperties prop in this.WallProps)
          this.mPropertiesList.Add((prop as CyDialogData).Clone() as BaseProperties);

        foreach (BaseProperties prop in this.LayoutProps)
          this.mPropertiesList.Add((prop as CyDialogData).Clone() as BaseProperties);

      }

    }



    /// <summary>
    /// override from TransferPoint
    /// </summary>
    /// <param name="point"></param>
    protected override Tool.Result TransferPoint(Vector3 point)
    {
      try
      {
        BaseDormer obj = null;

        switch (this.mStep)
        {
          case 1:
            // Picks at the mouse-down position recorded in OnMouseDown rather than at point; this
            // also refreshes mPickPoint.
            this.mCurrentSection = this.PickRoofSection(this.mDownViewMap, this.mDownPoint, ref this.mPickPoint);
            if (this.mCurrentSection != null)
            {
              // The click is converted into the section's local frame, so the width in step 2 is
              // measured along the reference edge.
              Vector2 vectorUV = GetReferencedVector2(point);
              DormerProps.ParentSection = this.mCurrentSection;
              DormerProps.LocalPosition = vectorUV;
              this.mFirstPoint = vectorUV;
              // Stays at step 1 when the click hit no roof section, so the user can simply click
              // again.
              ++this.mStep;
            }
            break;
          case 2:
            this.mSecondPoint = GetReferencedVector2(point);
            // Signed distance along the reference edge. For example, first x 3.0 and second x 1.5
            // give -1.5, so the position becomes the second point and Width becomes 1.5; the
            // position always ends up at the lower-x end.
            double width = this.mSecondPoint.x - this.mFirstPoint.x;
            DormerProps.LocalPosition = (width < 0) ? this.mSecondPoint : this.mFirstPoint;
            DormerProps.Width = Math.Abs(width);
     
            // create
            BasePropertiesCollList props = this.Properties;
            // false builds a real dormer rather than a cursor preview, from the tool's own cloned
            // property list.
            obj = this.NewDormer(DormerProps.LocalPosition, this.mCurrentSection, props, false);
            break;
        }


        // obj is only set in step 2, so step 1 falls through to Result.OK and the tool continues.
        if (obj != null)
        {
          Form parent = this.CurrentViewMap.View as Form;

          CyTreeDialog dialog = new CyTreeDialog(DialogCreateFlags.Standard);

          // Cancelling the dialog disposes the dormer and still finishes the tool.
          if (DialogResult.OK == dialog.ShowDialog(parent, obj))
          {
            // DISABLE
            bool enabledLastState = document.DisableAllViewMans(ViewManEnableToggleFlags.Both);
            // View managers and clipping are switched off during insertion and restored in the
            // finally block, each one only if this call reported turning it off.
            bool disabledClip = AECManager.DisableClipping();

            try
            {
              AECElement sectionElem = obj.GetSectionElement(this.mCurrentSection);
              if (sectionElem != null)
              {
                // If the dormer already has a parent element other than the section element, it is
                // detached from that parent before InsertIntoRoof.
                AECElement dormerStore = (obj.Parent as AECElement);
                if ((dormerStore != null) && !(sectionElem == dormerStore))
                  dormerStore.RemoveChildElement(obj, false);

                obj.InsertIntoRoof(sectionElem);


                this.document.Insert(obj, this.foil, this.undoText);
                // Rebuilds the pick buffer so later picks see the roof as changed by the new
                // dormer.
                this.CreateSufaceBuffer();
              }
              else
                obj.Dispose();

              // Finished even when no section element was found; the dormer is then disposed
              // without being inserted.
              return Tool.Result.Finished;
            }
            finally
            {
              // ENABLE
              if (disabledClip)
                AECManager.EnableClipping();
              // Clipping is updated on every exit, even when the call above did not disable it.
              AECManager.UpdateClipping(document);

              if (enabledLastState)
                document.EnableAllViewMans(true);
            }

          }
          else
          {
            obj.Dispose();
          }
          return Tool.Result.Finished;
        }

        return Tool.Result.OK;

      }
      catch (Exception ex)
      {
        // Any failure is logged with its stack trace and ends the tool with Result.Error.
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
        return Tool.Result.Error;
      }
    }



    /// <summary>
    /// 
    /// </summary>
    /// <param name="v1"></param>
    /// <returns></returns>
    Vector3 GetReferencedVector3(Vector3 v1)
    {
      try
      {
        if (this.mCurrentSection != null)
        {
          // Local frame: the origin is the edge's p1 and the x axis runs along p1→p2 in plan. The
          // input z is replaced by 0.
          Line3 refEdge = this.mCurrentSection.ReferenceEdge;

          Vector3 dir = refEdge.p2 - refEdge.p1;

          // Inverse of the matrix in GetReferencedVector2, so it maps a local point back to world
          // coordinates; UpdateCursor uses it to place the preview anchor.
          Matrix34 matrix =
            Matrix34.Invert(Matrix34.Translation(-refEdge.p1.x, -refEdge.p1.y, -refEdge.p1.z)
            * Matrix34.RotationZ(Util.Atan2(dir.y, dir.x)));
          Vector3 pw2 = matrix.MultPoint(v1.x, v1.y, 0);

          return pw2;
        }
        // Without a section, or on error, the zero vector is returned.
        return new Vector3();
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
        return new Vector3();
      }
    }



    /// <summary>
    /// 
    /// </summary>
    /// <param name="v1"></param>
    /// <returns></returns>
    Vector2 GetReferencedVector2(Vector3 v1)
    {
      try
      {
        if (this.mCurrentSection != null)
        {
          Line3 refEdge = this.mCurrentSection.ReferenceEdge;

          Vector3 dir = refEdge.p2 - refEdge.p1;

          // Combines a translation by minus p1 with a rotation about Z by the edge's plan angle.
          // For example, an edge from (2,3,0) pointing along +x has angle 0, so world (5,4) maps
          // to local (3,1).
          Matrix34 matrix =
            (Matrix34.Translation(-refEdge.p1.x, -refEdge.p1.y, -refEdge.p1.z)
            * Matrix34.RotationZ(Util.Atan2(dir.y, dir.x)));
          Vector2 pw2 = matrix.MultPointUV(v1.x, v1.y, 0);
          return pw2;
        }
        // Without a section, or on error, callers get the zero vector as the local point.
        return new Vector2();
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
        return new Vector2();
      }
    }




    #region IMPLEMENT Abstract Dormer overrides

    /// <summary>
    /// implement abstract
    /// </summary>
    protected override Type DormerObjectType
    {
      get {return typeof(BaseDormerShape);}
    }
    /// <summary>
    /// implement abstract
    /// </summary>
    protected override Type DormerPropertiesType
    {
      get {return typeof(DormerShapeProperties);}
    }

    /// <summary>
    /// implement abstract
    /// </summary>
    public override BasePropertiesCollList Properties
    {
      get {return this.mPropertiesList;}
    }

    /// <summary>
    /// implement abstract
    /// </summary>
    public override DormerBaseProperties DormerProps
    {
      // Read from the tool's own cloned list, so these are the values edited here and passed to
      // NewDormer. Returns null when the list holds no DormerShapeProperties.
      get {return this.mPropertiesList.GetTypedObject(typeof(DormerShapeProperties)) as DormerBaseProperties;}
    }
    #endregion





    #region Attributes

    /// <summary>
    /// Both clicks are stored in the section's local frame; the second is set only in step 2.
    /// </summary>
    Vector2 mFirstPoint = null;
    Vector2 mSecondPoint = null;
    /// <summary>
    /// View and device point of the last left mouse-down, read by the step-1 pick in TransferPoint.
    /// </summary>
    IViewMapGeo mDownViewMap= null;
    Point mDownPoint = Point.Empty;

    #endregion



    /// <summary>
    /// 
    /// </summary>
    public override void SetStatusbarText()
    {
      try
      {
        string statLine = this.undoText;
        switch (this.mStep)
        {
          case 1:
            // The prompt for the current step is appended to the undo text; other step values show
            // only the undo text.
            statLine += (" : " + ResourceHelper.GetString("strDormerToolPoint1"));
            break;
          case 2:
            statLine += (" : " + ResourceHelper.GetString("strDormerToolPoint2"));
            break;
        }
        Torvolio.CyCore.Application.StatusbarText = statLine;
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
      }
    }


    /// <summary>
    /// 
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    /// <param name="viewMap"></param>
    /// <returns></returns>
    public override Tool.Result OnMouseMove(object sender, MouseEventArgs e, IViewMapGeo viewMap)
    {
      try
      {
        base.OnMouseMove(sender, e, viewMap);
        //
        if (this.currentPoint != lastCurrentPoint)
        {
          Point currentApp;
          ViewMap2D viewMap2D = viewMap as ViewMap2D;
          if (viewMap2D != null)
          {
            // In 2D views the current world point is converted back to device coordinates; other
            // views use the raw mouse position.
            currentApp = viewMap.WCtoDC(this.currentPoint);
          }
          else currentApp = new Point(e.X, e.Y);
          UpdateCursor(viewMap, currentApp);
          //
          CursorDormer curDorm = this.cursor as CursorDormer;
          if (curDorm != null)
          {
            // The erase, rebuild and redraw order removes the old preview before the new one is
            // drawn.
            this.UpdateAllViews(ViewUpdateReason.CursorErase);
            curDorm.UpdateCursor();
            this.UpdateAllViews(ViewUpdateReason.CursorDraw);
          }
        }
        return Tool.Result.OK;
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
        return Tool.Result.OK;
      }
    }


    /// <summary>
    /// 
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    /// <param name="viewMap"></param>
    /// <returns></returns>
    public override Tool.Result OnMouseDown(object sender, MouseEventArgs e, IViewMapGeo viewMap)
    {
      try
      {
        if (e.Button == MouseButtons.Left)
        {
          // Only the left button records the press; TransferPoint's step-1 pick reads these two
          // fields.
          this.mDownPoint = new Point(e.X, e.Y);
          this.mDownViewMap = viewMap;
        }
        return base.OnMouseDown(sender, e, viewMap);
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
        return Tool.Result.OK;
      }
    }


    /// <summary>
    /// UpdateCursor
    /// </summary>
    /// <param name="viewMap"></param>
    /// <param name="client"></param>
    void UpdateCursor(IViewMapGeo viewMap, Point client)
    {
      try
      {
        // Cleared first, so a failed pick or an exception leaves no stale preview.
        this.CursorFaces = null;

        // pick view pt
        switch (this.mStep)
        {
          case 1:
            // The step-1 preview follows the section under the cursor and updates mCurrentSection
            // and mPickPoint. TransferPoint later repeats the pick at the mouse-down point.
            this.mCurrentSection = base.PickRoofSection(viewMap, client, ref this.mPickPoint); 
            if (this.mCurrentSection!= null)
            {
              System.Diagnostics.Trace.WriteLine("DormerToolOnePoint.OnMouseDown: " + this.mPickPoint);
              this.CursorFaces = base.CreateTheCursor(base.mCurrentSection, this.mPickPoint);
            }
            break;
          case 2:
            if (this.mCurrentSection != null)
            {
              // Step 2 preview: the width is measured from the first point to the cursor's local
              // x. Moving to a lower x moves the anchor to the world point at the cursor's x and
              // the first point's y, which matches the position chosen in TransferPoint.
              Vector2 v1 = this.GetReferencedVector2(this.CurrentPoint);
              Vector3 mouseView_p1v = this.mPickPoint;
              double width = v1.x - this.mFirstPoint.x;
              if (width < 0)
                mouseView_p1v = GetReferencedVector3(new Vector3(v1.x, this.mFirstPoint.y, 0.0));
              // Width is written into DormerProps here already, so the preview reflects the live
              // width.
              this.DormerProps.Width = Math.Abs(width);
              System.Diagnostics.Trace.WriteLine("DormerToolOnePoint.OnMouseDown: " + mouseView_p1v);
              this.CursorFaces = base.CreateTheCursor(base.mCurrentSection, mouseView_p1v);
            }
            break;
        }
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
      }
     
    }

    /// <summary>
    /// implement 
    /// </summary>
    protected override BaseDormer NewDormer(Vector2 refPoint, RoofSection pickedSection, BasePropertiesCollList propsList,
      bool cursorring
      )
    {
      // Sets the cursoring flag on every DormerShapeProperties entry, so the same list can serve
      // previews (true) and real dormers (false).
      foreach (DormerShapeProperties dsProps in propsList.OfType<DormerShapeProperties>())
        dsProps.IsCursoring = cursorring;

      return new BaseDormerShape(document, pickedSection, cursorring, propsList);
    }


    /// <summary>
    /// implement 
    /// </summary>
    protected override void CreateSufaceBuffer()
    {
      try
      {
        mSurfaces = new List<AECRoofSurface>();

        // get list of normal RoofSurface
        System.Type tDormerO = typeof(BaseDormerShape);
        // Keeps only the roof surfaces on this foil that belong to no BaseDormerShape and have a
        // RoofSurface, so dormer surfaces cannot be picked as a host.
        foreach (BaseRoofSurface surface in this.foil.BaseObjectList.OfType<BaseRoofSurface>())
        {
          AECElement parent = (AECElement)surface.FindParent(tDormerO);

          if (((parent == null) && (surface.RoofSurface != null)))
            mSurfaces.Add(surface);
        }
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
      }
    }


    #region PROTECTED METHODS

    protected void OnInitProperties()
    {
      // Stored properties for this dormer type are preferred over new defaults.
      this.dormerProps = (DormerShapeProperties)Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof(BaseDormerShape), (int)mType, typeof(DormerShapeProperties));

      // if not stored create default props
      if (this.dormerProps == null)
      {
        // Create props
        this.dormerProps = new DormerShapeProperties(this.mType);
        // Default without GlobalConfig category is not available.
        CyDialogDefaultsEventArgs defaultEventArg = new CyDialogDefaultsEventArgs();
        // Defaults are read from the General configuration category that matches these properties.
        defaultEventArg.ConfigCategory = GlobalConfig.Categories[GlobalConfig.GetCategoryName(Torvolio.PrilaZo.Configuration.CyConfigCategoryType.General, this.dormerProps)];
        this.dormerProps.ReadDefaults(defaultEventArg);
      }
      // Makes sure default materials exist, including when stored properties have an empty
      // material list.
      if (this.dormerProps.Materials.Count == 0)
        this.dormerProps.CreateDefaultMaterials();
    }

    /// <summary>
    /// 
    /// </summary>
    /// <param name="viewRay"></param>
    /// <param name="outInterPt"></param>
    /// <returns></returns>
    protected override AECRoofSurface PickRoofSurface(Ray viewRay, ref Vector3 outInterPt)
    {
      base.PickRoofSurface(viewRay, ref outInterPt);

      // The returned surface and outInterPt come from the buffered surfaces built by
      // CreateSufaceBuffer.
      return BaseRoofShape.PickRoofSurface(mSurfaces, viewRay, ref outInterPt);
    }
    #endregion




  }

}
