/*
 * Edits the batten and eaves-board settings of one crease in a roof or dormer section, and shows
 * the result in a live profile preview. The constructors clone the chosen section into
 * m_profileBuffer, or clone the default section when the side index is negative, so every edit
 * changes only that copy. m_currCrease is pointed at the crease at m_creaseIndex of the copy. On
 * load, a ProfileDrawManager is built on the copy, the preview is drawn, the eaves-type list is
 * filled and the controls are loaded from the crease. Value handlers write all controls into the
 * crease with UpdateDialogData(true), redraw the preview and usually read the controls back;
 * focus-entry handlers draw red dimension lines for the focused value. The static EditRoofBattens
 * methods show the dialog and, on OK, copy the Battens and EavesBoard values of each crease back
 * into the live section.
 */
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyMath;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;

using FenviVan.MelvaTix.IxreTia;
using Torvolio.CyCore.Measurement;
using Torvolio.CyCore;
using Torvolio.PlugIns.RoofConsEx.RoofProfile.Preview;
using Torvolio.RoofDrawing;
using Infragistics.Win;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinTabControl;
using Torvolio.PrilaZo;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Base;



namespace Torvolio.PlugIns.RoofConsEx.RoofProfile
{
  /// <summary>
  /// Modal dialog over a cloned section. m_lockEvents keeps the handlers that check it from acting
  /// while code writes to the controls. m_measures tracks the dimension drawings that the Enter
  /// handlers add to the preview.
  /// </summary>
  public class RoofBattensForm : CyBaseDialog
  {

    #region Constructor

    /// <summary>
    /// Builds the dialog for a roof side. With roofSide &gt;= 0 it clones the section at that
    /// index, and its opposite section if there is one, and takes m_roofBuffer from the shape
    /// properties for the preview. With a negative roofSide it clones the default section, forces
    /// side and crease index to 0, sets the first crease's SectionWidth to 4.0 and sets
    /// m_setStandards. Any exception during this setup is caught and ignored, so InitGUI runs in
    /// every case.
    /// </summary>
    public RoofBattensForm(BaseRoofSurface currSurface, RoofShapeProperties roofProps, int roofSide, int creaseIndex) {
      try
      {
        m_currSurface = currSurface;
        m_roofSide = roofSide;
        m_creaseIndex = creaseIndex;

        if (m_roofSide >= 0) {   // Das Dachteil existiert
          m_roofBuffer = roofProps.TheRoofBuffer;
          // RoofSections is indexed by roof side. If the entry is not a Section, the as cast
          // yields null and the Clone call throws into the catch below.
          var sec = roofProps.RoofSections[m_roofSide] as Section;
          // The clone is what the dialog edits. The source section stays as it is until
          // EditRoofBattens copies values back after OK.
          m_profileBuffer = sec.Clone() as Section; 
          if (sec.OppoSection != null)
            m_OppoProfileBuffer = sec.OppoSection.Clone() as Section;
        }
        else
        {
          // No existing side: the default section is edited, so the crease index argument is
          // replaced by 0 below and m_roofBuffer stays null.
          m_profileBuffer = roofProps.DefaultSection.Clone() as Section;
          m_roofSide = 0;
          m_setStandards = true;
          m_currCrease = m_profileBuffer.RoofCreases[0] as Crease;
          // SectionWidth is set only on the clone in this default case. EditRoofBattens copies
          // back only battens and eaves board, so this width never reaches the live section.
          m_currCrease.SectionWidth = 4.0;
          m_creaseIndex = 0;
        }
        // Points m_currCrease at crease m_creaseIndex of the clone. In the default branch this is
        // the same first crease that was just set.
        LinkCreaseFromBuffer();
      }
      catch
      { }

      // Controls are built after the buffers and outside the try, so the form exists even when
      // setup failed. Values reach the controls only later, in the Load handler.
      InitGUI();
    }

    /// <summary>
    /// Same flow as the roof constructor, except that sections come from the dormer properties
    /// while the roof buffer for the preview comes from the enclosing roof shape, found through the
    /// surface's parents.
    /// </summary>
    public RoofBattensForm(BaseRoofSurface currSurface, DormerShapeProperties dormerProps, int roofSide, int creaseIndex) {
      try
      {
        m_currSurface = currSurface;
        m_roofSide = roofSide;
        m_creaseIndex = creaseIndex;

        BaseDormerShape baseDormer = currSurface.FindParent(typeof(BaseDormerShape)) as BaseDormerShape;

        // FindParent walks up from the surface to a BaseRoofShape. If none is found the as cast
        // gives null, and reading its ShapeProps below throws into the catch.
        BaseRoofShape roofShape = currSurface.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;

        if (m_roofSide >= 0) {   // Das Dachteil existiert
          // The preview is drawn against the whole roof shape even though the sections come from
          // the dormer.
          m_roofBuffer = roofShape.ShapeProps.TheRoofBuffer;
          var sec = dormerProps.RoofSections[m_roofSide] as Section;
          m_profileBuffer = sec.Clone() as Section;
          if (sec.OppoSection != null)
            m_OppoProfileBuffer = sec.OppoSection.Clone() as Section;
        }
        else {
          // Default branch for dormers: the same replacements of side, crease index and
          // SectionWidth as in the roof constructor.
          m_profileBuffer = dormerProps.DefaultSection.Clone() as Section;
          m_roofSide = 0;
          m_setStandards = true;
          m_currCrease = m_profileBuffer.RoofCreases[0] as Crease;
          m_currCrease.SectionWidth = 4.0;
          m_creaseIndex = 0;
        }
        // Links the crease before InitGUI, so m_currCrease is set when the Load handler runs.
        LinkCreaseFromBuffer();
      }
      catch
      { }

      InitGUI();
    }
    #endregion


    #region Eigenschaften

    /// <summary>
    /// Sets m_currCrease to the crease at m_creaseIndex of the copy. Returns false when there is no
    /// copy or when the index lookup throws, for example on an index past the end; m_currCrease
    /// then keeps its previous value. A non-Crease entry makes the as cast give null, and the
    /// method still returns true.
    /// </summary>
    bool LinkCreaseFromBuffer()
    {
      try
      {
        if (m_profileBuffer == null) return false;
        m_currCrease = m_profileBuffer.RoofCreases[m_creaseIndex] as Crease;
        return true;
      }
      catch
      {
        return false;
      }
    }

    /// <summary>
    /// Gives access to the edited copy. EditRoofBattens reads it after OK, and assigning it
    /// replaces the copy that the next UpdateDialogData links to.
    /// </summary>
    public Section ChangedProfil
    {
      get { return m_profileBuffer; }
      set { m_profileBuffer = value; }
    }
    #endregion


    #region Ereignisse  

    /// <summary>
    /// Runs when the form loads. It builds the draw manager on the copy and its opposite section,
    /// turns on the eaves-height, ground and profile measure lines, and sets the preview scale to
    /// 20. For an existing side the view area comes from the surface moved into the section's
    /// reference-edge frame; otherwise the preview chooses its own area. Last, it fills the
    /// eaves-type list and loads the controls from the crease.
    /// </summary>
    private void RoofDetailForm_Load(object sender, EventArgs e) {
      try {
        LinkCreaseFromBuffer();
        Section sect = this.m_profileBuffer;
        // The opposite section given to the preview is the one referenced by the copied section.
        Section oppoSect = sect.OppoSection;
        ProfileDrawManager dm = new ProfileDrawManager(sect, oppoSect, m_roofBuffer);
        dm.WithMeasureEavesHeight = true;
        dm.WithGroundMeasureLine = true;
        dm.WithProfileMeasureLine = true;
        dm.SetStandards = m_setStandards;
        // The hip profile width is taken from the surface only when a real side is edited. In the
        // default case the manager draws standard values.
        dm.GetHipProfileWidthFromSurface = !dm.SetStandards;

        // The scale is set before the draw manager is handed over and before the first drawing.
        m_profilePreview.PreviewCrtl.GraphicsScale = 20.0;

        // Hands the draw manager and the index of the edited crease to the preview.
        m_profilePreview.SetDrawManager(dm, m_creaseIndex, -1);
        if (!m_setStandards) {
          // Reads the reference edge of the enclosing roof section. If there is no such parent, or
          // the surface is not an AECRoofSurface, this throws and the catch logs it, so the list
          // fill and the control load are skipped.
          Line3 reflSurf = (m_currSurface.FindParent(typeof(BaseRoofSection)) as BaseRoofSection).SectionProperties.Data.ReferenceEdge;
          // A matrix built from the edge's two end points is applied to the surface polygon, so
          // its bounding box is measured in the section's own frame.
          Matrix4 rotMX = new Matrix4(Matrix34.FromTwoPointsInvers(reflSurf.p1, reflSurf.p2));
          Poly3 surfTrafo = new Poly3((m_currSurface as AECRoofSurface).RoofSurface);
          surfTrafo.Transform(rotMX);
          BBox3 surfBox = surfTrafo.GetBBox();
          // The view area takes the transformed y as horizontal and z as vertical; x is left out.
          // Example: a box from (0, -3, 1) to (2, 5, 6) gives an area from (-3, 1) to (5, 6).
          Torvolio.CyMath.Geo2D.BBox2 viewArea = new Torvolio.CyMath.Geo2D.BBox2(
            surfBox.min.y, surfBox.min.z, surfBox.max.y, surfBox.max.z);

          // Adds 0.5 on every side, so the example area becomes (-3.5, 0.5) to (5.5, 6.5).
          viewArea.min.x -= 0.5; viewArea.min.y -= 0.5;
          viewArea.max.x += 0.5; viewArea.max.y += 0.5;
          m_profilePreview.CreateDrawing(viewArea);
        }
        else {
          // Only this call passes true; every redraw after an edit passes false.
          m_profilePreview.CreateDrawing(true);
        }

        // The list is filled before UpdateDialogData sets SelectedIndex from the eaves type, so
        // that index points at an existing item.
        FillEavesTypes();
        // false copies from the crease into the controls.
        UpdateDialogData(false);
      }
      catch (Exception ex) {
        // A failure anywhere in loading is logged. The form still opens, with the values InitGUI
        // gave the controls.
        Logging.Log(this, ex);
      }
    }

    /// <summary>
    /// ResizeEnd, ClientSizeChanged and the two Paint events are hooked in InitGUI to these
    /// handlers, which have no body, so resizing and painting do not redraw the profile from here.
    /// </summary>
    private void RoofDetailForm_ResizeEnd(object sender, EventArgs e) {
    }

    private void RoofBattensForm_ClientSizeChanged(object sender, EventArgs e) {

    }

    private void RoofBattensForm_Paint(object sender, PaintEventArgs e) {
    }

    private void ultraTabPageControl5_Paint(object sender, PaintEventArgs e) {
    }

    #region Common

    /// <summary>
    /// The check box has a value only in the dialog, so the handler acts only when it differs from
    /// CreateBattens. It writes all controls into the crease, redraws, then reads back so that
    /// values adjusted by the model show in the controls.
    /// </summary>
    private void chkWithBattens_CheckedChanged(object sender, EventArgs e) {
      if (m_lockEvents) return;
      if (chkWithBattens.Checked != m_currCrease.Battens.CreateBattens) {
        UpdateDialogData(true);
        m_profilePreview.CreateDrawing(false);
        UpdateDialogData(false);
      }
    }


    /// <summary>
    /// Acts on every value change rather than on Leave. The 0.0001 tolerance ignores differences
    /// that come only from floating-point noise. It stores and redraws but does not read back.
    /// </summary>
    private void numRoofDistance_ValueChanged(object sender, EventArgs e) {
      if (m_lockEvents) return;
      if (Math.Abs(numRoofDistance.Value - m_currCrease.Battens.RoofDistance) > 0.0001) {
        UpdateDialogData(true);
        m_profilePreview.CreateDrawing(false);
      }
    }

    /// <summary>
    /// On focus, draws a dimension for the roof distance. It starts at the first point of polygon 1
    /// in the preview and steps back by RoofDistance across the slope, by (sin(pitch)·d,
    /// -cos(pitch)·d), with x mirrored for a mirrored section. Example: sine 0.5, cosine 0.866 and
    /// d = 0.1 give a start 0.05 to the side and 0.0866 below. It returns quietly if the preview
    /// has no such polygon.
    /// </summary>
    private void numRoofDistance_Enter(object sender, EventArgs e) {
      if (m_lockEvents) return;
      var lathingLine = PreviewGeometry.FindPolygonInPreview(m_profilePreview.PreviewCrtl, CurrCrease.Battens, 1);
      if (lathingLine == null) return;
      var rafterLine = CurrCrease.GetRafterLine();

      var startP = lathingLine.Points[0];

      double xOffsetProf = Util.Sin(m_currCrease.Pitch) * CurrBattens.RoofDistance;
      // MirroringHor flips the horizontal offset of a mirrored section, reflecting about 0 as
      // passed here, so the dimension follows the mirrored profile.
      xOffsetProf = PreviewGeometry.MirroringHor(CurrSection.Mirroring, 0, xOffsetProf);
      double zOffsetProf = -Util.Cos(m_currCrease.Pitch) * CurrBattens.RoofDistance;
      // The line runs from the offset point to the lath point, so its length equals RoofDistance.
      var dimension = new Line2(startP.x + xOffsetProf, startP.y + zOffsetProf, startP.x, startP.y);

      // roughFactor 2.5 gives a ratio of 0.625: text height 2.5 and guide length 0.125. The offset
      // of -0.1 puts the dimension on the side opposite to the positive offsets used elsewhere.
      AddMeasure(dimension, 2.5, -0.1);
    }

    private void numRoofDistance_Leave(object sender, EventArgs e) {
    }

    /// <summary>
    /// Same store, redraw and read-back sequence as the battens check box, triggered when Offset
    /// changes by more than 0.0001.
    /// </summary>
    private void numOffset_ValueChanged(object sender, EventArgs e) {
      if (m_lockEvents) return;
      if (Math.Abs(numOffset.Value - m_currCrease.Battens.Offset) > 0.0001) {
        UpdateDialogData(true);
        m_profilePreview.CreateDrawing(false);
        UpdateDialogData(false);
      }

    }

    /// <summary>
    /// Draws the Offset dimension. Its anchor depends on the eaves type, and it hangs 0.2 below the
    /// anchor. Parallel intersects the edge of polygon 0 from point 1 to point 2 with the rafter
    /// line and measures from that crossing; Vertical measures from point 1 and VerticalTop from
    /// point 2. The whole body, the lock check included, sits in a try, so a missing polygon or
    /// short point list ends the handler without an error.
    /// </summary>
    private void numOffset_Enter(object sender, EventArgs e) {
      try
      {
        if (m_lockEvents) return;
        var rafterLine = CurrCrease.GetRafterLine();
        var eavesPoly = PreviewGeometry.FindPolygonInPreview(m_profilePreview.PreviewCrtl, CurrCrease.Battens, 0);
        // All three cases hang the dimension and its guide this far below the anchor.
        double dropDist = 0.2;
        switch (CurrBattens.EavesType)
        {
          case eEavesType.Parallel:
          {
            var eavesPoint = new Vector2(eavesPoly.Points[1]);
            var cutPoint = new Vector2();
            var rafterStart = new Vector2(rafterLine.p1);
            var eavesLine = new Line2(eavesPoint, eavesPoly.Points[2]);
            var rafterCopy = new Line2(rafterLine);
            // IntersectLine fills cutPoint. The dashed guides below run from the eaves point to
            // that crossing and on to the rafter start.
            eavesLine.IntersectLine(rafterCopy, cutPoint);
            var toCutPoint = new Line2(eavesPoint, cutPoint);
            var toRafterStart = new Line2(cutPoint, rafterStart);
            // Dashed blue lines of width 0.1 tie the anchor to the measured point.
            var lp = new LineProperties(0.1f, Color.Blue);
            lp.PenStyle = PenStyle.Dash;
            // Guides of 0.0001 or shorter are skipped, for example when the eaves point already
            // lies on the rafter line.
            if (toCutPoint.Length > 0.0001)
              m_profilePreview.PreviewCrtl.AddLine(toCutPoint, lp);
            if (toRafterStart.Length > 0.0001)
              m_profilePreview.PreviewCrtl.AddLine(toRafterStart, lp);
            double offset = PreviewGeometry.MirroringHor(CurrSection.Mirroring, 0, CurrBattens.Offset);
            // The dimension runs horizontally by the mirrored Offset from a point 0.2 below the
            // crossing. Example: crossing (1.0, 2.0) and Offset 0.3 give a line from (1.0, 1.8) to
            // (1.3, 1.8).
            var dimension = new Line2(cutPoint.x, cutPoint.y - dropDist, cutPoint.x + offset, cutPoint.y - dropDist);
            var guide = new Line2(cutPoint, dimension.p1);
            m_profilePreview.PreviewCrtl.AddLine(guide, lp);
            AddMeasure(dimension, 2.5, 0.0);
            break;
          }
          // Anchored at point 1 of polygon 0 with a vertical dashed guide 0.2 long. roughFactor 3
          // gives text height 3, larger than in the Parallel case.
          case eEavesType.Vertical:
          {
            var eavesPoint = eavesPoly.Points[1];
            var lp = new LineProperties(0.1f, Color.Blue);
            lp.PenStyle = PenStyle.Dash;
            var guide = new Line2(eavesPoint, new Vector2(eavesPoint.x, eavesPoint.y - dropDist));
            m_profilePreview.PreviewCrtl.AddLine(guide, lp);
            double offset = PreviewGeometry.MirroringHor(CurrSection.Mirroring, 0, CurrBattens.Offset);
            var dimension = new Line2(eavesPoint.x, eavesPoint.y - dropDist, eavesPoint.x + offset, eavesPoint.y - dropDist);
            AddMeasure(dimension, 3.0, 0.0);
            break;
          }
          // Same as Vertical, but anchored at point 2 of polygon 0.
          case eEavesType.VerticalTop:
          {
            var eavesPoint = eavesPoly.Points[2];
            var lp = new LineProperties(0.1f, Color.Blue);
            lp.PenStyle = PenStyle.Dash;
            var guide = new Line2(eavesPoint, new Vector2(eavesPoint.x, eavesPoint.y - dropDist));
            m_profilePreview.PreviewCrtl.AddLine(guide, lp);
            double offset = PreviewGeometry.MirroringHor(CurrSection.Mirroring, 0, CurrBattens.Offset);
            var dimension = new Line2(eavesPoint.x, eavesPoint.y - dropDist, eavesPoint.x + offset, eavesPoint.y - dropDist);
            AddMeasure(dimension, 3.0, 0.0);
            break;
          }
        }
      }
      catch
      { }
    }

    private void numOffset_Leave(object sender, EventArgs e) {
    }

    /// <summary>
    /// Writes, redraws and reads back when the ridge lath distance changes by more than 0.0001.
    /// </summary>
    private void numRidgeLathDistance_ValueChanged(object sender, EventArgs e)
    {
      if (m_lockEvents) return;
      if (Math.Abs(numRidgeLathDistance.Value - m_currCrease.Battens.RidgeLathingDistance) > 0.0001)
      {
        UpdateDialogData(true);
        m_profilePreview.CreateDrawing(false);
        UpdateDialogData(false);
      }
  
    }

    /// <summary>
    /// Starts at the first point of polygon NumBricks+2 and steps RidgeLathingDistance along the
    /// slope by (cos·d, mirrored; sin·d). Example: cosine 0.8, sine 0.6 and d = 0.5 give a step of
    /// 0.4 across and 0.3 up. Nothing is drawn if the polygon is missing or the length is 0.0001 or
    /// less, as with a distance of 0.
    /// </summary>
    private void numRidgeLathDistance_Enter(object sender, EventArgs e)
    {
      if (m_lockEvents) return;
      var dimensionCP = PreviewGeometry.FindPolygonInPreview(m_profilePreview.PreviewCrtl, CurrCrease.Battens, m_currCrease.Battens.NumBricks+2);
      if (dimensionCP == null) return;
      var startP = new Vector2(dimensionCP.Points[0]);
      double hOffsetProf = PreviewGeometry.MirroringHor(CurrSection.Mirroring, 0, Util.Cos(m_currCrease.Pitch)*CurrBattens.RidgeLathingDistance);
      var rafterP2 = new Vector2();
      rafterP2.x = startP.x + hOffsetProf;
      rafterP2.y = startP.y + Util.Sin(m_currCrease.Pitch) * CurrBattens.RidgeLathingDistance;
      var dimension = new Line2(new Vector2(startP.x, startP.y), rafterP2);
      if (dimension.Length <= 0.0001) return;

      var lp = new LineProperties(0.1f, Color.Blue); 
      lp.PenStyle = PenStyle.Dash;
      // A vertical dashed tick, 1.0 long, is centred on the end point of the dimension.
      var p0 = new Line2(new Vector2(dimension.p2.x, dimension.p2.y + 0.5), new Vector2(dimension.p2.x, dimension.p2.y - 0.5));
      m_profilePreview.PreviewCrtl.AddLine(p0, lp);
      // A dashed line along the dimension is drawn 0.1 longer at each end, using the direction
      // from GetDirection(true) as the step.
      var dir = dimension.GetDirection(true);
      var p2 = new Line2(
        dimension.p1 - dir * 0.1,
        dimension.p2 + dir * 0.1);
      m_profilePreview.PreviewCrtl.AddLine(p2, lp);
      // roughFactor 3 gives text height 3 and guide 0.15, placed at offset 0.1.
      AddMeasure(dimension, 3.0, 0.1);



    }

    private void numRidgeLathDistance_Leave(object sender, EventArgs e)
    {
    }

    #endregion


    #region Battens

    /// <summary>
    /// Has no body: the spacing is taken over only in the Leave handler below.
    /// </summary>
    private void numLathingDistance_ValueChanged(object sender, EventArgs e) {
    }

    /// <summary>
    /// Applies a typed spacing when focus leaves. In projection mode only FixLathingDistance is set
    /// here; otherwise FixLathingDistance and LathingDistance both are. The UpdateDialogData(true)
    /// that follows writes every control into the crease, LathingDistance from this field included,
    /// then the preview is redrawn and the controls are read back.
    /// </summary>
    private void numLathingDistance_Leave(object sender, EventArgs e) {
      if (m_lockEvents) return;
      if (Math.Abs(numLathingDistance.Value - m_currCrease.Battens.LathingDistance) > 0.0001) {

        if (CurrCrease.Battens.IsProjectionAbout)
        {
          // This inner check uses 0.001, looser than the outer 0.0001. A change between the two
          // passes the outer test but leaves FixLathingDistance unchanged.
          if (Util.Abs(numLathingDistance.Value - CurrCrease.Battens.LathingDistance) > 0.001)
            CurrCrease.Battens.FixLathingDistance = numLathingDistance.Value;
        }
        else
          if (Util.Abs(numLathingDistance.Value - CurrCrease.Battens.LathingDistance) > 0.001) {
            CurrCrease.Battens.FixLathingDistance = numLathingDistance.Value;
            CurrCrease.Battens.LathingDistance = numLathingDistance.Value;
          }
        UpdateDialogData(true);
        m_profilePreview.CreateDrawing(false);
        UpdateDialogData(false);
      }
    }



    /// <summary>
    /// Draws two dimensions: one between the first points of polygons 1 and 2, and one between
    /// polygons NumBricks and NumBricks+1. The first passes first = true and clears earlier
    /// dimensions; the second passes false, so both stay visible. Example: NumBricks 12 measures
    /// polygon pairs 1–2 and 12–13.
    /// </summary>
    private void numLathingDistance_Enter(object sender, EventArgs e) {
      if (m_lockEvents) return;
      var line1 = PreviewGeometry.FindPolygonInPreview(m_profilePreview.PreviewCrtl, CurrCrease.Battens, 1);
      var line2 = PreviewGeometry.FindPolygonInPreview(m_profilePreview.PreviewCrtl, CurrCrease.Battens, 2);
      if (line1 != null && line2 != null) {
        Line2 line5 = new Line2(new Vector2(line1.Points[0]), new Vector2(line2.Points[0]));
        AddMeasure(line5, true);
      }
      int lastLathIndex = CurrCrease.Battens.NumBricks;
      line1 = PreviewGeometry.FindPolygonInPreview(m_profilePreview.PreviewCrtl, CurrCrease.Battens, lastLathIndex);
      line2 = PreviewGeometry.FindPolygonInPreview(m_profilePreview.PreviewCrtl, CurrCrease.Battens, lastLathIndex +1);
      if (line1 != null && line2 != null) {
        Line2 line6 = new Line2(new Vector2(line1.Points[0]), new Vector2(line2.Points[0]));
        AddMeasure(line6, false);
      }

    }

    /// <summary>
    /// Has no body: the first lath distance is applied on Leave.
    /// </summary>
    private void numFirstLathDistance_ValueChanged(object sender, EventArgs e) {
    }

    /// <summary>
    /// Stores, redraws and reads back once focus leaves with a change larger than 0.0001.
    /// </summary>
    private void numFirstLathDistance_Leave(object sender, EventArgs e) {
      if (m_lockEvents) return;
      if (Math.Abs(numFirstLathDistance.Value - m_currCrease.Battens.FirstLathingDistance) > 0.0001) {
        UpdateDialogData(true);
        m_profilePreview.CreateDrawing(false);
        UpdateDialogData(false);
      }
    }



    /// <summary>
    /// Measures back down the slope from the first point of polygon 1 by FirstLathingDistance,
    /// stepping by (-cos·d, mirrored; -sin·d). Example: cosine 0.8, sine 0.6 and d = 0.3 put the
    /// start 0.24 to the side before mirroring and 0.18 below.
    /// </summary>
    private void numFirstLathDistance_Enter(object sender, EventArgs e) {
      if (m_lockEvents) return;
      var line1 = PreviewGeometry.FindPolygonInPreview(m_profilePreview.PreviewCrtl, CurrCrease.Battens, 1);
      if (line1 != null) {
        double x = Util.Cos(m_currCrease.Pitch)*-CurrCrease.Battens.FirstLathingDistance;
        double y = Util.Sin(m_currCrease.Pitch)*-CurrCrease.Battens.FirstLathingDistance;
        var line5 = new Line2(new Vector2(line1.Points[0].x+ PreviewGeometry.MirroringHor(CurrSection.Mirroring, 0, x) , line1.Points[0].y + y), new Vector2(line1.Points[0]));
        // With the default roughFactor of 4: text height 4, guide 0.2 and offset 0.2. Earlier
        // dimensions are cleared.
        AddMeasure(line5);
      }
    }

    /// <summary>
    /// Has no body: the last lath distance is applied on Leave.
    /// </summary>
    private void numLastLathDistance_ValueChanged(object sender, EventArgs e) {
    }

    /// <summary>
    /// Same Leave pattern as the first lath distance, for LastLathingDistance.
    /// </summary>
    private void numLastLathDistance_Leave(object sender, EventArgs e) {
      if (m_lockEvents) return;
      if (Math.Abs(numLastLathDistance.Value - m_currCrease.Battens.LastLathingDistance) > 0.0001) {
        UpdateDialogData(true);
        m_profilePreview.CreateDrawing(false);
        UpdateDialogData(false);
      }
    }

    /// <summary>
    /// Measures between polygons NumBricks+1 and NumBricks+2. With NumBricks 12 these are 13 and
    /// 14, the pair after the last spacing measured by the lathing-distance handler.
    /// </summary>
    private void numLastLathDistance_Enter(object sender, EventArgs e) {
      if (m_lockEvents) return;
      int lastLathIndex = CurrCrease.Battens.NumBricks;
      var line1 = PreviewGeometry.FindPolygonInPreview(m_profilePreview.PreviewCrtl, CurrCrease.Battens, lastLathIndex + 1);
      var line2 = PreviewGeometry.FindPolygonInPreview(m_profilePreview.PreviewCrtl, CurrCrease.Battens, lastLathIndex + 2);
      if (line1 != null && line2 != null) {
        var line5 = new Line2(line1.Points[0], line2.Points[0]);
        AddMeasure(line5);
      }
    }

    /// <summary>
    /// Switches the lath mode. Turning it on loads FixLathingDistance into the spacing field, shows
    /// the crease Overhang as projection and disables the count field. Turning it off shows the
    /// Battens' ProjectionAbout and enables the count. The flag is set in the model first, then the
    /// whole dialog is stored, redrawn and read back.
    /// </summary>
    private void chkIsProjectionAbout_CheckedChanged(object sender, EventArgs e) {
      if (m_lockEvents) return;
      if (chkIsProjectionAbout.Checked != m_currCrease.Battens.IsProjectionAbout) {
        m_currCrease.Battens.IsProjectionAbout = chkIsProjectionAbout.Checked;
        if (m_currCrease.Battens.IsProjectionAbout) {
          // The lock is off here, so these writes fire the fields' handlers. numLathingDistance's
          // ValueChanged has no body and numProjection has no handler hooked, so they cause no
          // extra model update.
          numLathingDistance.Value = m_currCrease.Battens.FixLathingDistance;
          numProjection.Value = m_currCrease.Overhang;
          numNumBricks.Enabled = false;
        }
        else {
          numProjection.Value = m_currCrease.Battens.ProjectionAbout;
          numNumBricks.Enabled = true;
        }
        UpdateDialogData(true);
        m_profilePreview.CreateDrawing(false);
        UpdateDialogData(false);
      }
    }

    /// <summary>
    /// The count field shows NumBricks + 2, so an entry of 14 means 12. The handler acts only when
    /// the entry minus 2 differs from the stored NumBricks. The lath-mode check box decides whether
    /// the count changes the overhang or the spacing.
    /// </summary>
    private void numNumBricks_Leave(object sender, EventArgs e) {
      if (m_lockEvents) return;
      if ((int)numNumBricks.Value - 2 != m_currCrease.Battens.NumBricks) {
        if (chkIsProjectionAbout.Checked) {   // Lattenabstand mit konstantem Überstand
          // Counts the whole spacings at the fixed spacing that fit the division length. The
          // +0.0051 lets a quotient just below a whole number count as that number: 4.199 / 0.35 =
          // 11.997 becomes 12.
          long latsAnz = (long)((m_currCrease.Battens.ComputeDivisionLenght() / m_currCrease.Battens.FixLathingDistance) + 0.0051);  // Berechnung ohne Dachüberstand

          double addDist = 0;                                               // Berechnung der Dachüberstandsdifferenz  
          // Each lath beyond the fitted count adds cos(pitch)·spacing to the overhang, and each
          // lath below it takes the same amount away. Example: an entry of 15 with 12 fitted gives
          // n = 1, and cosine 0.8 with spacing 0.35 adds 0.28.
          if ((long)(numNumBricks.Value - 2) != latsAnz) {
            long n = (long)numNumBricks.Value - latsAnz - 2;              // Differenz ohne Dachüberstand
            addDist = Util.Cos(m_currCrease.Pitch) * numLathingDistance.Value * n;  // mit Überstand entlang Dachneigung
            m_currCrease.Overhang = m_currCrease.Overhang + addDist;          // Dachüberstand verändern



            // The count and the projection field change only when the entry differs from the
            // fitted count; otherwise the reload below restores the stored count in the field.
            m_currCrease.Battens.NumBricks = (int)(numNumBricks.Value - 2);
            numProjection.Value = m_currCrease.Overhang;
          }
        }
        else {                                          // fixer Lattenabstand
          // With a fixed spacing the count sets the spacing instead: LathingDistance =
          // ComputeDivisionLenght() / NumBricks. Example: 4.2 / 12 = 0.35. The entry is only taken
          // while the stored NumBricks and the entered count are both above zero. Otherwise the
          // reload below puts the stored count back into the field.
          if ((long)(numNumBricks.Value - 2) != m_currCrease.Battens.NumBricks)
            if (m_currCrease.Battens.NumBricks > 0 && (long)(numNumBricks.Value - 2) > 0) {
              m_currCrease.Battens.NumBricks = (int)(numNumBricks.Value - 2);
              m_currCrease.Battens.LathingDistance = m_currCrease.Battens.ComputeDivisionLenght() / (double)m_currCrease.Battens.NumBricks;
              // The fixed spacing becomes the rounded division result. Writing it to the field
              // fires only that field's empty ValueChanged handler.
              m_currCrease.Battens.FixLathingDistance = Torvolio.CyMath.Util.Round(m_currCrease.Battens.LathingDistance);
              numLathingDistance.Value = m_currCrease.Battens.FixLathingDistance;
            }


        }
        // Redraws and reloads without first writing the dialog into the crease, so only the values
        // set above reach the model.
        m_profilePreview.CreateDrawing(false);
        UpdateDialogData(false);
      }
    }

        /// <summary>
        /// Has no body: focusing the count draws no dimension.
        /// </summary>
        private void numNumBricks_Enter(object sender, EventArgs e)
        {

        }

    #endregion

    #region Eaves


    /// <summary>
    /// Measures the edge of polygon 0 from point 2 to point 1. As in the other eaves handlers, a
    /// missing polygon throws inside the try and nothing is drawn.
    /// </summary>
    private void numEavesboardWidth_Enter(object sender, EventArgs e) {
      try
      {
        if (m_lockEvents) return;
        var line5 = PreviewGeometry.FindPolygonInPreview(m_profilePreview.PreviewCrtl, CurrCrease.Battens, 0);
        var dim = new Line2(line5.Points[2], line5.Points[1]);
        AddMeasure(dim, 3.0, -0.15);
      }
      catch
      { }
    }

    private void numEavesboardWidth_Leave(object sender, EventArgs e) {
    }


    /// <summary>
    /// Measures polygon 0 from point 1 to point 0, with the dimension offset by 0.2.
    /// </summary>
    private void numEavesbordHeight_Enter(object sender, EventArgs e) {
      try
      {
        if (m_lockEvents) return;
        var line5 = PreviewGeometry.FindPolygonInPreview(m_profilePreview.PreviewCrtl, CurrCrease.Battens, 0);
        var dim = new Line2(line5.Points[1], line5.Points[0]);
        AddMeasure(dim, 3.0, 0.2);
      }
      catch
      { }
    }

    private void numEavesbordHeight_Leave(object sender, EventArgs e) {
    }

    /// <summary>
    /// Measures polygon 0 from point 3 to point 2, with the dimension offset by -0.1.
    /// </summary>
    private void numEavesBoardTopMeasure_Enter(object sender, EventArgs e) {
      try
      {
        if (m_lockEvents) return;
        var line5 = PreviewGeometry.FindPolygonInPreview(m_profilePreview.PreviewCrtl, CurrCrease.Battens, 0);
        var dim = new Line2(line5.Points[3], line5.Points[2]);
        AddMeasure(dim, 3.0, -0.1);
      }
      catch
      { }
    }

    private void numEavesBoardTopMeasure_Leave(object sender, EventArgs e) {
    }

    /// <summary>
    /// Measures from point 1 of polygon 0 to the point that PerpendicularPoint returns for it on
    /// the rafter line.
    /// </summary>
    private void numEavesboardRoofDistance_Enter(object sender, EventArgs e) {
      try
      {
        if (m_lockEvents) return;
        var rafterLine = CurrCrease.GetRafterLine();
        var line5 = PreviewGeometry.FindPolygonInPreview(m_profilePreview.PreviewCrtl, CurrCrease.Battens, 0);
        var cp = line5.Points[1];
        var meassurPoint = rafterLine.PerpendicularPoint(cp);
        var meassure = new Line2(cp, meassurPoint);

        AddMeasure(meassure, 3.0, -0.15);
      }
      catch
      { }
    }

    private void numEavesboardRoofDistance_Leave(object sender, EventArgs e) {
    }

    /// <summary>
    /// The lath width and height fields draw no dimension on Enter or Leave; their values are
    /// stored through Values_ValueChanged.
    /// </summary>
    private void numLathWidth_Enter(object sender, EventArgs e) {
    }

    private void numLathWidth_Leave(object sender, EventArgs e) {
    }

    private void numLathHeight_Enter(object sender, EventArgs e) {
    }

    private void numLathHeight_Leave(object sender, EventArgs e) {
    }


    #endregion


    #region ValuesChanged by the User

    /// <summary>
    /// Shared ValueChanged handler of the eaves-board measures, the lath size fields and the
    /// first-lath option set, as hooked in InitGUI. It stores and redraws without reading back.
    /// </summary>
    private void Values_ValueChanged(object sender, EventArgs e) {
      if (m_lockEvents) return;
      UpdateDialogData(true);
      m_profilePreview.CreateDrawing(false);
    }

    /// <summary>
    /// Also hooked to the eaves-board check box. The first UpdateDialogData call already sets which
    /// board fields are editable; the read-back then shows any values the model changed.
    /// </summary>
    private void cboEavesType_SelectedIndexChanged(object sender, EventArgs e) {
      if (m_lockEvents) return;
      UpdateDialogData(true);
      m_profilePreview.CreateDrawing(false);
      UpdateDialogData(false);
    }

    #endregion
    #endregion


    #region private Member  

    /// <summary>
    /// Set while UpdateDialogData or FillEavesTypes writes to controls. The handlers that check it
    /// return at once, so those writes are not stored back into the model.
    /// </summary>
    bool m_lockEvents;
    /// <summary>
    /// Index into the sections list. The constructors set it, replacing a negative argument with 0.
    /// </summary>
    int m_roofSide = -1;
    /// <summary>
    /// Index of the edited crease within the copy's RoofCreases.
    /// </summary>
    int m_creaseIndex;
    /// <summary>
    /// Cloned section that all edits go to; ChangedProfil exposes it.
    /// </summary>
    Section m_profileBuffer;
    /// <summary>
    /// Clone of the source section's opposite section, set only when one exists.
    /// </summary>
    Section m_OppoProfileBuffer;
    /// <summary>
    /// The crease at m_creaseIndex of the copy, renewed by each LinkCreaseFromBuffer call.
    /// </summary>
    Crease m_currCrease;
    /// <summary>
    /// Dimension drawings added to the preview, kept so that ResetSelectionDraw can remove them
    /// before new ones are shown.
    /// </summary>
    List<BMeasure> m_measures = new List<BMeasure>();
    /// <summary>
    /// Roof shape handed to the preview draw manager; it stays null in the default-section case.
    /// </summary>
    BaseRoofShape m_roofBuffer;
    /// <summary>
    /// True when the default section is edited. It selects the standard drawing mode and the
    /// preview's own view area.
    /// </summary>
    bool m_setStandards;
    /// <summary>
    /// Surface the dialog was opened for; on load it supplies the reference edge and the outline
    /// for the view area.
    /// </summary>
    BaseRoofSurface m_currSurface;

    #endregion

    #region Properties
    /// <summary>
    /// Shortcuts to the copy, its current crease and that crease's Battens. CurrBattens throws a
    /// NullReferenceException when no crease is linked.
    /// </summary>
    Section CurrSection { get { return m_profileBuffer; } }
    Crease CurrCrease { get { return m_currCrease; } }
    Battens CurrBattens { get { return m_currCrease.Battens; } }

    #endregion

    #region Dialog data

    /// <summary>
    /// Two-way transfer between the controls and the current crease. false copies the model into
    /// the controls; true copies every control into Battens, EavesBoard and EavesHeight, but not
    /// the projection field. It returns without work when the lock is already set, and otherwise
    /// holds the lock for the transfer. m_lockEvents is reset to false in finally on every exit
    /// from the try. Errors are logged with their stack trace.
    /// </summary>
    public void UpdateDialogData(bool updateDialogData) {
      try
      {
        if (m_lockEvents) return;
        m_lockEvents = true;
        // Links the crease again first, so a changed index or a replaced ChangedProfil is picked
        // up. If there is no crease, nothing is transferred.
        if (!LinkCreaseFromBuffer()) return;

        Crease crease = m_currCrease;
        EavesBoard eavesBoard = crease.EavesBoard;
        if (!updateDialogData) {
          chkWithBattens.Checked = crease.Battens.CreateBattens;
          numRoofDistance.Value = crease.Battens.RoofDistance;
          numOffset.Value = crease.Battens.Offset;
          numRidgeLathDistance.Value = crease.Battens.RidgeLathingDistance;
          numLathingDistance.Value = crease.Battens.LathingDistance;
          numFirstLathDistance.Value = crease.Battens.FirstLathingDistance;
          numLastLathDistance.Value = crease.Battens.LastLathingDistance;
          // The count field shows NumBricks + 2, and the store direction subtracts 2 again, so a
          // stored 12 appears as 14.
          numNumBricks.Value = crease.Battens.NumBricks + 2;
          chkIsProjectionAbout.Checked = crease.Battens.IsProjectionAbout;
          numEavesHeight.Value = crease.EavesHeight;
          // Matches the lath-mode handler: Overhang in projection mode, ProjectionAbout otherwise.
          if (crease.Battens.IsProjectionAbout)
            numProjection.Value = crease.Overhang;
          else
            numProjection.Value = crease.Battens.ProjectionAbout;
          // The eEavesType value is used as the combo index, so the three items added in
          // FillEavesTypes are matched by position.
          cboEavesType.SelectedIndex = (int)crease.Battens.EavesType;
          // Only Outside and Inside map to option items 0 and 1. Any other value leaves the option
          // set as it is.
          switch (crease.Battens.FirstLathLocation) {
            case eLathLocation.Outside:
              optFirstLathLocation.CheckedItem = optFirstLathLocation.Items[0];
              break;
            case eLathLocation.Inside:
              optFirstLathLocation.CheckedItem = optFirstLathLocation.Items[1];
              break;
          }
          chkEavesBoardWith.Checked = eavesBoard.WithCreateEavesBoard;
          numEavesboardWidth.Value = eavesBoard.Width;
          numEavesbordHeight.Value = eavesBoard.Height;
          numEavesBoardTopMeasure.Value = eavesBoard.TopMeasure;
          numEavesboardRoofDistance.Value = eavesBoard.RoofDistance;
          numLathWidth.Value = crease.Battens.LathWidth;
          numLathHeight.Value = crease.Battens.LathHeight;
        }
        else {
          crease.Battens.CreateBattens = chkWithBattens.Checked;
          crease.Battens.RoofDistance = numRoofDistance.Value;
          crease.Battens.Offset = numOffset.Value;
          crease.Battens.RidgeLathingDistance = numRidgeLathDistance.Value;
          crease.Battens.LathingDistance = numLathingDistance.Value;
          crease.Battens.FirstLathingDistance = numFirstLathDistance.Value;
          crease.Battens.LastLathingDistance = numLastLathDistance.Value;
          // The cast truncates before 2 is subtracted: an entry of 13.7 gives NumBricks 11.
          crease.Battens.NumBricks = (int)numNumBricks.Value - 2;
          crease.Battens.IsProjectionAbout = chkIsProjectionAbout.Checked;
          crease.EavesHeight = numEavesHeight.Value;
          crease.Battens.EavesType = (eEavesType)cboEavesType.SelectedIndex;
          // If neither option item is checked, FirstLathLocation keeps its previous value.
          if (optFirstLathLocation.Items[0] == optFirstLathLocation.CheckedItem)
            crease.Battens.FirstLathLocation = eLathLocation.Outside;
          if (optFirstLathLocation.Items[1] == optFirstLathLocation.CheckedItem)
            crease.Battens.FirstLathLocation = eLathLocation.Inside;
          eavesBoard.WithCreateEavesBoard = chkEavesBoardWith.Checked;
          eavesBoard.Width = numEavesboardWidth.Value;
          eavesBoard.Height = numEavesbordHeight.Value;
          eavesBoard.TopMeasure = numEavesBoardTopMeasure.Value;
          eavesBoard.RoofDistance = numEavesboardRoofDistance.Value;
          crease.Battens.LathWidth = numLathWidth.Value;
          crease.Battens.LathHeight = numLathHeight.Value;
        }
        // Runs in both directions. With an eaves board the first-lath option is disabled and the
        // four board measures are editable; without one it is the other way round.
        optFirstLathLocation.Enabled = !eavesBoard.WithCreateEavesBoard;
        numEavesboardWidth.Editable = eavesBoard.WithCreateEavesBoard;
        numEavesbordHeight.Editable = eavesBoard.WithCreateEavesBoard;
        numEavesBoardTopMeasure.Editable = eavesBoard.WithCreateEavesBoard;
        numEavesboardRoofDistance.Editable = eavesBoard.WithCreateEavesBoard;
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
      }
      finally
      {
        m_lockEvents = false;
      }
    }

    /// <summary>
    /// Fills the eaves-type combo with three image items, in the order UpdateDialogData maps by
    /// index, and selects the first. It sets the lock itself but clears it only if the lock was off
    /// on entry, so a caller that already holds the lock keeps it.
    /// </summary>
    void FillEavesTypes() {
      bool unlock = !m_lockEvents;
      try
      {
        m_lockEvents = true;
        cboEavesType.Items.Clear();
        // Each bitmap is loaded at the combo's item height so that it fits a row.
        int itemHeight = cboEavesType.ItemHeight;
        var parallel = new ImageComboBoxItem(ResourceHelper.GetString("strEavesTypeParallel"), ResourceHelper.LoadBitmap("Roof.EavesType01.png", itemHeight), "tag");
        var vertical = new ImageComboBoxItem(ResourceHelper.GetString("strEavesTypeVertical"), ResourceHelper.LoadBitmap("Roof.EavesType02.png", itemHeight), "tag");
        var verticalTop = new ImageComboBoxItem(ResourceHelper.GetString("strEavesTypeVerticalTop"), ResourceHelper.LoadBitmap("Roof.EavesType03.png", itemHeight), "tag");
        cboEavesType.Items.Add(parallel);
        cboEavesType.Items.Add(vertical);
        cboEavesType.Items.Add(verticalTop);
        // Selecting index 0 raises SelectedIndexChanged while the lock is set, so the crease is
        // not changed.
        cboEavesType.SelectedIndex = 0;
      }
      finally
      {
        if (unlock)
          m_lockEvents = false;
      }
    }

    #endregion

    #region private 

    /// <summary>
    /// Uses roughFactor 4: text height 4, guide 0.2 and offset 0.2.
    /// </summary>
    void AddMeasure(Line2 refLine, bool first = true) {
      AddMeasure(refLine, 4, first);
    }

    /// <summary>
    /// Derives the offset as 0.2·roughFactor/4. Example: roughFactor 3 gives offset 0.15.
    /// </summary>
    void AddMeasure(Line2 refLine, double roughFactor, bool first = true) {
      var factor = 4.0;
      double roughness = roughFactor / factor;
      var offset = 0.2 * roughness;
      AddMeasure(refLine, roughFactor, offset, first);
    }

    /// <summary>
    /// Adds one red length dimension to the preview, sized by the ratio roughFactor/4. The text
    /// height equals roughFactor, the guide length is 0.2 times the ratio, and the margin and
    /// extension are 0.075 times it. Example: 2.5 gives ratio 0.625, guide 0.125 and margin
    /// 0.046875. With first set, earlier dimensions are removed first, so one focus change shows
    /// only its own dimensions.
    /// </summary>
    void AddMeasure(Torvolio.CyMath.Geo2D.Line2 lineRef, double roughFactor, double wOffset, bool first = true) {
      double factor = 4.0;
      double roughness = roughFactor / factor;
      if (first) ResetSelectionDraw();

      var props = new MeasureProperties(MeasureType.Length);
      // factor · roughness equals roughFactor again.
      props.TextProps.TextData.Height = (float)(factor * roughness);
      props.TextProps.TextData.Color = System.Drawing.Color.Red;
      props.GuideLength = 0.2 * roughness;
      props.GuideLineProps.LineColor = System.Drawing.Color.Red;
      props.MarginLength = 0.075 * roughness;
      props.MarginLineProps.LineColor = System.Drawing.Color.Red;
      props.ExtensionLength = 0.075 * roughness;
      props.LineProps.LineColor = System.Drawing.Color.Red;
      props.GuideLineProps.Width = 0.13f;
      props.LineProps.Width = 0.13f;

      // A null result is not tracked, so nothing is left to remove for it later.
      BMeasure measure = m_profilePreview.PreviewCrtl.AddMeasure(lineRef, wOffset, props, null);
      if (measure != null)
        m_measures.Add(measure);
      // Refreshes after every add, so the removal in ResetSelectionDraw needs no refresh of its
      // own here.
      m_profilePreview.PreviewCrtl.Refresh();
    }

    /// <summary>
    /// Removes each tracked dimension from the preview and empties the list. It refreshes only when
    /// asked; AddMeasure, its caller here, refreshes after adding.
    /// </summary>
    void ResetSelectionDraw(bool refresh = false) {
      foreach (var m in m_measures)
        m_profilePreview.PreviewCrtl.RemoveDraw(m);
      m_measures.Clear();
      if (refresh)
        m_profilePreview.PreviewCrtl.Refresh();
    }


    #endregion

    #region Methods
    
    /// <summary>
    /// Zeigt den Dialog und übernimmt Latten und Traufbrett in den Dachschnitt
    /// </summary>
    internal static bool EditRoofBattens(BaseRoofSurface currSurface, RoofShapeProperties roofProps, int obj_index, int crease_index)
    {
      // Shows the dialog modally. On OK it copies the Battens and EavesBoard values from each
      // crease of the edited copy into the crease at the same index of the live section, which is
      // the default section for a negative index. Other data of the copy is not copied. Cancel
      // returns false, and so does any exception.
      try
      {
        // The using block disposes the form after ShowDialog returns; ChangedProfil is read inside
        // it, before disposal.
        using (var dlg = new RoofBattensForm(currSurface, roofProps, obj_index, crease_index))
        if (dlg.ShowDialog() == DialogResult.OK) {
          Section changedProfile = dlg.ChangedProfil;
          Section staProfile = null;
          if (obj_index < 0)
            staProfile = roofProps.DefaultSection;
          else
            staProfile = roofProps.RoofSections[obj_index] as Section;

          // Creases are matched by index. If the live section has fewer creases, the access throws
          // and false is returned, with the earlier creases already updated.
          for (int historyS = 0; historyS < changedProfile.RoofCreases.Count; historyS++) {
            Crease changedCrease = changedProfile.RoofCreases[historyS] as Crease;
            Crease staCrease = staProfile.RoofCreases[historyS] as Crease;

            // CopyValues moves only battens and eaves board; SectionWidth or other changes in the
            // copy stay behind.
            staCrease.Battens.CopyValues(changedCrease.Battens);
            staCrease.EavesBoard.CopyValues(changedCrease.EavesBoard);
          }

          return true;
        }
        return false;
      }
      catch
      {
        return false;
      }
    }

    internal static bool EditRoofBattens(BaseRoofSurface currSurface, DormerShapeProperties dormerProps, int obj_index, int crease_index)
    {
      // Same flow as the roof overload, reading and writing the dormer's sections.
      try
      {
        using (var dlg = new RoofBattensForm(currSurface, dormerProps, obj_index, crease_index))
        if (dlg.ShowDialog() == DialogResult.OK) {
          Section changedProfile = dlg.ChangedProfil;
          Section staProfile = null;
          if (obj_index < 0)
            staProfile = dormerProps.DefaultSection as Section;
          else
            staProfile = dormerProps.RoofSections[obj_index] as Section;

          // Crease-by-crease copy, matched by index as in the roof overload.
          for (int historyS = 0; historyS < changedProfile.RoofCreases.Count; historyS++) {
            Crease changedCrease = changedProfile.RoofCreases[historyS] as Crease;
            Crease staCrease = staProfile.RoofCreases[historyS] as Crease;

            staCrease.Battens.CopyValues(changedCrease.Battens);
            staCrease.EavesBoard.CopyValues(changedCrease.EavesBoard);
          }
          return true;
        }
        return false;
      }
      catch
      {
        return false;
      }
    }


    #endregion

    /// <summary>
    /// Disposes the component container when disposing and it is set, then the base dialog.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      if (disposing && m_contrComponents != null) {
        m_contrComponents.Dispose();
      }
      base.Dispose(disposing);
    }

    #region Controls

    private System.ComponentModel.IContainer m_contrComponents;
    /// <summary>
    /// Preview that draws the profile; every handler draws into it through PreviewCrtl.
    /// </summary>
    private ProfilePreviewCrtl m_profilePreview;
    /// <summary>
    /// Tab control in ultraPanel1 whose five tabs show pages 1, 7, 5, 6 and 4, in that order.
    /// </summary>
    private Infragistics.Win.UltraWinTabControl.UltraTabControl tabCommon;
    private Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage ultraTabSharedControlsPage1;
    private Infragistics.Win.UltraWinTabControl.UltraTabPageControl ultraTabPageControl2;
    private Infragistics.Win.UltraWinTabControl.UltraTabPageControl ultraTabPageControl3;
    private Infragistics.Win.UltraWinTabControl.UltraTabPageControl ultraTabPageControl4;
    private Infragistics.Win.UltraWinTabControl.UltraTabPageControl ultraTabPageControl5;
    private Infragistics.Win.UltraWinTabControl.UltraTabPageControl ultraTabPageControl6;
    private System.Windows.Forms.GroupBox grpDimensions;
    private Torvolio.CyGUI.Controls.NumericEditor numLathHeight;
    private Torvolio.CyGUI.Controls.NumericEditor numLathWidth;
    private System.Windows.Forms.Label lblHeight;
    private System.Windows.Forms.Label lblWidth;
    private Torvolio.CyGUI.Controls.NumericEditor numLathingDistance;
    private Infragistics.Win.UltraWinTabControl.UltraTabPageControl ultraTabPageControl1;
    /// <summary>
    /// Shows NumBricks + 2 with no decimal places and is applied only on Leave.
    /// </summary>
    private Torvolio.CyGUI.Controls.NumericEditor numNumBricks;
    private Torvolio.CyGUI.Controls.NumericEditor numFirstLathDistance;
    private Infragistics.Win.UltraWinEditors.UltraCheckEditor chkWithBattens;
    private Torvolio.CyGUI.Controls.NumericEditor numRoofDistance;
    private Infragistics.Win.Misc.UltraLabel lbOffsetZ;
    private Infragistics.Win.Misc.UltraLabel ultraLabel3;
    private Infragistics.Win.Misc.UltraLabel ultraLabel2;
    private Infragistics.Win.Misc.UltraLabel ultraLabel1;
    private Torvolio.CyGUI.Controls.NumericEditor numLastLathDistance;
    private Infragistics.Win.Misc.UltraLabel ultraLabel5;
    private System.Windows.Forms.Panel ultraPanel1;
    /// <summary>
    /// Owner-drawn combo whose selected index is the eEavesType value.
    /// </summary>
    private Torvolio.CyGUI.Controls.ImageComboBox cboEavesType;
    private Infragistics.Win.Misc.UltraLabel chkBoxEavesType;
    private Infragistics.Win.UltraWinTabControl.UltraTabPageControl ultraTabPageControl7;
    private Infragistics.Win.UltraWinEditors.UltraCheckEditor chkIsProjectionAbout;
    private Infragistics.Win.Misc.UltraLabel lbConnectionDist;
    private Infragistics.Win.Misc.UltraLabel lbCoupleLeng;
    /// <summary>
    /// Set to not editable in InitGUI, yet UpdateDialogData(true) still writes its value into
    /// EavesHeight.
    /// </summary>
    private Torvolio.CyGUI.Controls.NumericEditor numEavesHeight;
    /// <summary>
    /// Set to not editable in InitGUI; it shows either Overhang or ProjectionAbout and is never
    /// read back.
    /// </summary>
    private Torvolio.CyGUI.Controls.NumericEditor numProjection;
    private Infragistics.Win.Misc.UltraLabel ultraLabel6;
    private Infragistics.Win.Misc.UltraLabel ultraLabel7;
    private Torvolio.CyGUI.Controls.NumericEditor numRidgeLathDistance;
    private Torvolio.CyGUI.Controls.NumericEditor numOffset;
    private Infragistics.Win.UltraWinEditors.UltraCheckEditor chkEavesBoardWith;
    private Torvolio.CyGUI.Controls.NumericEditor numericEditor3;
    private Infragistics.Win.Misc.UltraLabel ultraLabel4;
    private Infragistics.Win.Misc.UltraLabel ultraLabel8;
    private Infragistics.Win.Misc.UltraLabel ultraLabel9;
    private Infragistics.Win.UltraWinTabControl.UltraTabControl ultraTabControl1;
    private Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage ultraTabSharedControlsPage2;
    private Infragistics.Win.UltraWinTabControl.UltraTabPageControl ultraTabPageControl8;
    private Infragistics.Win.UltraWinTabControl.UltraTabPageControl ultraTabPageControl9;
    private Infragistics.Win.UltraWinTabControl.UltraTabPageControl ultraTabPageControl10;
    private System.Windows.Forms.GroupBox groupBox1;
    private Torvolio.CyGUI.Controls.NumericEditor numericEditor4;
    private Torvolio.CyGUI.Controls.NumericEditor numericEditor5;
    private System.Windows.Forms.Label label1;
    private System.Windows.Forms.Label label2;
    private Infragistics.Win.UltraWinTabControl.UltraTabPageControl ultraTabPageControl11;
    private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor3;
    private Infragistics.Win.Misc.UltraLabel ultraLabel10;
    private Infragistics.Win.Misc.UltraLabel ultraLabel11;
    private Torvolio.CyGUI.Controls.NumericEditor numericEditor6;
    private Torvolio.CyGUI.Controls.NumericEditor numericEditor7;
    private Infragistics.Win.Misc.UltraLabel ultraLabel12;
    private Torvolio.CyGUI.Controls.NumericEditor numericEditor8;
    private Torvolio.CyGUI.Controls.NumericEditor numericEditor9;
    private Torvolio.CyGUI.Controls.NumericEditor numericEditor10;
    private Infragistics.Win.UltraWinTabControl.UltraTabPageControl ultraTabPageControl12;
    private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor4;
    private Torvolio.CyGUI.Controls.ImageComboBox imageComboBox2;
    private Infragistics.Win.Misc.UltraLabel ultraLabel13;
    private Infragistics.Win.Misc.UltraLabel ultraLabel17;
    private Torvolio.CyGUI.Controls.NumericEditor numEavesboardRoofDistance;
    private Infragistics.Win.Misc.UltraLabel ultraLabel16;
    private Torvolio.CyGUI.Controls.NumericEditor numEavesBoardTopMeasure;
    private Infragistics.Win.Misc.UltraLabel ultraLabel15;
    private Torvolio.CyGUI.Controls.NumericEditor numEavesbordHeight;
    private Infragistics.Win.Misc.UltraLabel ultraLabel14;
    private Torvolio.CyGUI.Controls.NumericEditor numEavesboardWidth;
    private System.Windows.Forms.GroupBox groupBox2;
    /// <summary>
    /// Two items, matched by position to Outside and Inside.
    /// </summary>
    private Infragistics.Win.UltraWinEditors.UltraOptionSet optFirstLathLocation;

    /// <summary>
    /// Creates the controls, suspends their layout and begins their initialisation, sets each one's
    /// properties from the form's resources and hooks its handlers, then ends initialisation and
    /// resumes layout. Most length fields get a range of ±1000. The lath spacing, first and last
    /// distance and count fields set only MaxValue 1000, and the eaves-board and lath size fields
    /// set no range.
    /// </summary>
    private void InitGUI()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RoofBattensForm));
      Infragistics.Win.ValueListItem valueListItem1 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem2 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.UltraWinTabControl.UltraTab ultraTab1 = new Infragistics.Win.UltraWinTabControl.UltraTab();
      Infragistics.Win.UltraWinTabControl.UltraTab ultraTab2 = new Infragistics.Win.UltraWinTabControl.UltraTab();
      Infragistics.Win.UltraWinTabControl.UltraTab ultraTab3 = new Infragistics.Win.UltraWinTabControl.UltraTab();
      Infragistics.Win.UltraWinTabControl.UltraTab ultraTab4 = new Infragistics.Win.UltraWinTabControl.UltraTab();
      Infragistics.Win.UltraWinTabControl.UltraTab ultraTab5 = new Infragistics.Win.UltraWinTabControl.UltraTab();
      this.ultraTabPageControl1 = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
      this.numRoofDistance = new Torvolio.CyGUI.Controls.NumericEditor();
      this.lbOffsetZ = new Infragistics.Win.Misc.UltraLabel();
      this.chkWithBattens = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
      this.ultraTabPageControl7 = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
      this.ultraLabel6 = new Infragistics.Win.Misc.UltraLabel();
      this.ultraLabel7 = new Infragistics.Win.Misc.UltraLabel();
      this.numRidgeLathDistance = new Torvolio.CyGUI.Controls.NumericEditor();
      this.numOffset = new Torvolio.CyGUI.Controls.NumericEditor();
      this.ultraTabPageControl5 = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
      this.chkIsProjectionAbout = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
      this.lbConnectionDist = new Infragistics.Win.Misc.UltraLabel();
      this.lbCoupleLeng = new Infragistics.Win.Misc.UltraLabel();
      this.numEavesHeight = new Torvolio.CyGUI.Controls.NumericEditor();
      this.numProjection = new Torvolio.CyGUI.Controls.NumericEditor();
      this.numLastLathDistance = new Torvolio.CyGUI.Controls.NumericEditor();
      this.ultraLabel3 = new Infragistics.Win.Misc.UltraLabel();
      this.ultraLabel5 = new Infragistics.Win.Misc.UltraLabel();
      this.ultraLabel2 = new Infragistics.Win.Misc.UltraLabel();
      this.ultraLabel1 = new Infragistics.Win.Misc.UltraLabel();
      this.numNumBricks = new Torvolio.CyGUI.Controls.NumericEditor();
      this.numFirstLathDistance = new Torvolio.CyGUI.Controls.NumericEditor();
      this.numLathingDistance = new Torvolio.CyGUI.Controls.NumericEditor();
      this.ultraTabPageControl6 = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
      this.groupBox2 = new System.Windows.Forms.GroupBox();
      this.optFirstLathLocation = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
      this.cboEavesType = new Torvolio.CyGUI.Controls.ImageComboBox();
      this.chkBoxEavesType = new Infragistics.Win.Misc.UltraLabel();
      this.ultraLabel17 = new Infragistics.Win.Misc.UltraLabel();
      this.numEavesboardRoofDistance = new Torvolio.CyGUI.Controls.NumericEditor();
      this.ultraLabel16 = new Infragistics.Win.Misc.UltraLabel();
      this.numEavesBoardTopMeasure = new Torvolio.CyGUI.Controls.NumericEditor();
      this.ultraLabel15 = new Infragistics.Win.Misc.UltraLabel();
      this.numEavesbordHeight = new Torvolio.CyGUI.Controls.NumericEditor();
      this.ultraLabel14 = new Infragistics.Win.Misc.UltraLabel();
      this.numEavesboardWidth = new Torvolio.CyGUI.Controls.NumericEditor();
      this.chkEavesBoardWith = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
      this.ultraTabPageControl4 = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
      this.grpDimensions = new System.Windows.Forms.GroupBox();
      this.numLathHeight = new Torvolio.CyGUI.Controls.NumericEditor();
      this.numLathWidth = new Torvolio.CyGUI.Controls.NumericEditor();
      this.lblHeight = new System.Windows.Forms.Label();
      this.lblWidth = new System.Windows.Forms.Label();
      this.tabCommon = new Infragistics.Win.UltraWinTabControl.UltraTabControl();
      this.ultraTabSharedControlsPage1 = new Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage();
      this.ultraTabPageControl2 = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
      this.ultraTabPageControl3 = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
      this.ultraPanel1 = new System.Windows.Forms.Panel();
      this.m_profilePreview = new Torvolio.PlugIns.RoofConsEx.RoofProfile.Preview.ProfilePreviewCrtl();
      this.numericEditor3 = new Torvolio.CyGUI.Controls.NumericEditor();
      this.ultraLabel4 = new Infragistics.Win.Misc.UltraLabel();
      this.ultraLabel8 = new Infragistics.Win.Misc.UltraLabel();
      this.ultraLabel9 = new Infragistics.Win.Misc.UltraLabel();
      this.ultraTabControl1 = new Infragistics.Win.UltraWinTabControl.UltraTabControl();
      this.ultraTabSharedControlsPage2 = new Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage();
      this.ultraTabPageControl8 = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
      this.ultraTabPageControl9 = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
      this.ultraTabPageControl10 = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
      this.groupBox1 = new System.Windows.Forms.GroupBox();
      this.numericEditor4 = new Torvolio.CyGUI.Controls.NumericEditor();
      this.numericEditor5 = new Torvolio.CyGUI.Controls.NumericEditor();
      this.label1 = new System.Windows.Forms.Label();
      this.label2 = new System.Windows.Forms.Label();
      this.ultraTabPageControl11 = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
      this.ultraCheckEditor3 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
      this.ultraLabel10 = new Infragistics.Win.Misc.UltraLabel();
      this.ultraLabel11 = new Infragistics.Win.Misc.UltraLabel();
      this.numericEditor6 = new Torvolio.CyGUI.Controls.NumericEditor();
      this.numericEditor7 = new Torvolio.CyGUI.Controls.NumericEditor();
      this.ultraLabel12 = new Infragistics.Win.Misc.UltraLabel();
      this.numericEditor8 = new Torvolio.CyGUI.Controls.NumericEditor();
      this.numericEditor9 = new Torvolio.CyGUI.Controls.NumericEditor();
      this.numericEditor10 = new Torvolio.CyGUI.Controls.NumericEditor();
      this.ultraTabPageControl12 = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
      this.ultraCheckEditor4 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
      this.imageComboBox2 = new Torvolio.CyGUI.Controls.ImageComboBox();
      this.ultraLabel13 = new Infragistics.Win.Misc.UltraLabel();
      // Layout is suspended and ISupportInitialize begun before any property is set; the matching
      // EndInit and ResumeLayout calls come at the end of this method.
      this.ultraTabPageControl1.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.numRoofDistance)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.chkWithBattens)).BeginInit();
      this.ultraTabPageControl7.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.numRidgeLathDistance)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numOffset)).BeginInit();
      this.ultraTabPageControl5.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.chkIsProjectionAbout)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numEavesHeight)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numProjection)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numLastLathDistance)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numNumBricks)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numFirstLathDistance)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numLathingDistance)).BeginInit();
      this.ultraTabPageControl6.SuspendLayout();
      this.groupBox2.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.optFirstLathLocation)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numEavesboardRoofDistance)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numEavesBoardTopMeasure)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numEavesbordHeight)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numEavesboardWidth)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.chkEavesBoardWith)).BeginInit();
      this.ultraTabPageControl4.SuspendLayout();
      this.grpDimensions.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.numLathHeight)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numLathWidth)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.tabCommon)).BeginInit();
      this.tabCommon.SuspendLayout();
      this.ultraPanel1.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.numericEditor3)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.ultraTabControl1)).BeginInit();
      this.ultraTabControl1.SuspendLayout();
      this.ultraTabPageControl10.SuspendLayout();
      this.groupBox1.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.numericEditor4)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numericEditor5)).BeginInit();
      this.ultraTabPageControl11.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor3)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numericEditor6)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numericEditor7)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numericEditor8)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numericEditor9)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numericEditor10)).BeginInit();
      this.ultraTabPageControl12.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor4)).BeginInit();
      this.SuspendLayout();
      // 
      // ultraTabPageControl1
      // 
      this.ultraTabPageControl1.Controls.Add(this.numRoofDistance);
      this.ultraTabPageControl1.Controls.Add(this.lbOffsetZ);
      this.ultraTabPageControl1.Controls.Add(this.chkWithBattens);
      resources.ApplyResources(this.ultraTabPageControl1, "ultraTabPageControl1");
      this.ultraTabPageControl1.Name = "ultraTabPageControl1";
      // 
      // numRoofDistance
      // 
      this.numRoofDistance.BackColor = System.Drawing.Color.Transparent;
      this.numRoofDistance.LabelWidth = 24;
      resources.ApplyResources(this.numRoofDistance, "numRoofDistance");
      // The roof distance may be negative, down to -1000.
      this.numRoofDistance.MaxValue = 1000D;
      this.numRoofDistance.MinValue = -1000D;
      this.numRoofDistance.Name = "numRoofDistance";
      this.numRoofDistance.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // ValueChanged applies the value at once, Enter draws its dimension, and Leave has no body.
      this.numRoofDistance.ValueChanged += new System.EventHandler(this.numRoofDistance_ValueChanged);
      this.numRoofDistance.Enter += new System.EventHandler(this.numRoofDistance_Enter);
      this.numRoofDistance.Leave += new System.EventHandler(this.numRoofDistance_Leave);
      // 
      // lbOffsetZ
      // 
      resources.ApplyResources(this.lbOffsetZ, "lbOffsetZ");
      this.lbOffsetZ.Name = "lbOffsetZ";
      // 
      // chkWithBattens
      // 
      this.chkWithBattens.BackColor = System.Drawing.Color.Transparent;
      this.chkWithBattens.BackColorInternal = System.Drawing.Color.Transparent;
      resources.ApplyResources(this.chkWithBattens, "chkWithBattens");
      this.chkWithBattens.Name = "chkWithBattens";
      this.chkWithBattens.CheckedChanged += new System.EventHandler(this.chkWithBattens_CheckedChanged);
      // 
      // ultraTabPageControl7
      // 
      this.ultraTabPageControl7.Controls.Add(this.ultraLabel6);
      this.ultraTabPageControl7.Controls.Add(this.ultraLabel7);
      this.ultraTabPageControl7.Controls.Add(this.numRidgeLathDistance);
      this.ultraTabPageControl7.Controls.Add(this.numOffset);
      resources.ApplyResources(this.ultraTabPageControl7, "ultraTabPageControl7");
      this.ultraTabPageControl7.Name = "ultraTabPageControl7";
      // 
      // ultraLabel6
      // 
      resources.ApplyResources(this.ultraLabel6, "ultraLabel6");
      this.ultraLabel6.Name = "ultraLabel6";
      // 
      // ultraLabel7
      // 
      resources.ApplyResources(this.ultraLabel7, "ultraLabel7");
      this.ultraLabel7.Name = "ultraLabel7";
      // 
      // numRidgeLathDistance
      // 
      this.numRidgeLathDistance.BackColor = System.Drawing.Color.Transparent;
      this.numRidgeLathDistance.LabelWidth = 24;
      resources.ApplyResources(this.numRidgeLathDistance, "numRidgeLathDistance");
      this.numRidgeLathDistance.MaxValue = 1000D;
      this.numRidgeLathDistance.MinValue = -1000D;
      this.numRidgeLathDistance.Name = "numRidgeLathDistance";
      this.numRidgeLathDistance.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      this.numRidgeLathDistance.ValueChanged += new System.EventHandler(this.numRidgeLathDistance_ValueChanged);
      this.numRidgeLathDistance.Enter += new System.EventHandler(this.numRidgeLathDistance_Enter);
      this.numRidgeLathDistance.Leave += new System.EventHandler(this.numRidgeLathDistance_Leave);
      // 
      // numOffset
      // 
      this.numOffset.BackColor = System.Drawing.Color.Transparent;
      this.numOffset.LabelWidth = 24;
      resources.ApplyResources(this.numOffset, "numOffset");
      this.numOffset.MaxValue = 1000D;
      this.numOffset.MinValue = -1000D;
      this.numOffset.Name = "numOffset";
      this.numOffset.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      this.numOffset.ValueChanged += new System.EventHandler(this.numOffset_ValueChanged);
      this.numOffset.Enter += new System.EventHandler(this.numOffset_Enter);
      this.numOffset.Leave += new System.EventHandler(this.numOffset_Leave);
      // 
      // ultraTabPageControl5
      // 
      this.ultraTabPageControl5.Controls.Add(this.chkIsProjectionAbout);
      this.ultraTabPageControl5.Controls.Add(this.lbConnectionDist);
      this.ultraTabPageControl5.Controls.Add(this.lbCoupleLeng);
      this.ultraTabPageControl5.Controls.Add(this.numEavesHeight);
      this.ultraTabPageControl5.Controls.Add(this.numProjection);
      this.ultraTabPageControl5.Controls.Add(this.numLastLathDistance);
      this.ultraTabPageControl5.Controls.Add(this.ultraLabel3);
      this.ultraTabPageControl5.Controls.Add(this.ultraLabel5);
      this.ultraTabPageControl5.Controls.Add(this.ultraLabel2);
      this.ultraTabPageControl5.Controls.Add(this.ultraLabel1);
      this.ultraTabPageControl5.Controls.Add(this.numNumBricks);
      this.ultraTabPageControl5.Controls.Add(this.numFirstLathDistance);
      this.ultraTabPageControl5.Controls.Add(this.numLathingDistance);
      resources.ApplyResources(this.ultraTabPageControl5, "ultraTabPageControl5");
      this.ultraTabPageControl5.Name = "ultraTabPageControl5";
      this.ultraTabPageControl5.Paint += new System.Windows.Forms.PaintEventHandler(this.ultraTabPageControl5_Paint);
      // 
      // chkIsProjectionAbout
      // 
      this.chkIsProjectionAbout.BackColor = System.Drawing.Color.Transparent;
      this.chkIsProjectionAbout.BackColorInternal = System.Drawing.Color.Transparent;
      resources.ApplyResources(this.chkIsProjectionAbout, "chkIsProjectionAbout");
      this.chkIsProjectionAbout.Name = "chkIsProjectionAbout";
      this.chkIsProjectionAbout.CheckedChanged += new System.EventHandler(this.chkIsProjectionAbout_CheckedChanged);
      // 
      // lbConnectionDist
      // 
      resources.ApplyResources(this.lbConnectionDist, "lbConnectionDist");
      this.lbConnectionDist.Name = "lbConnectionDist";
      // 
      // lbCoupleLeng
      // 
      resources.ApplyResources(this.lbCoupleLeng, "lbCoupleLeng");
      this.lbCoupleLeng.Name = "lbCoupleLeng";
      // 
      // numEavesHeight
      // 
      this.numEavesHeight.BackColor = System.Drawing.Color.Transparent;
      // Display only: the user cannot edit eaves height in this dialog.
      this.numEavesHeight.Editable = false;
      this.numEavesHeight.LabelWidth = 24;
      resources.ApplyResources(this.numEavesHeight, "numEavesHeight");
      this.numEavesHeight.MaxValue = 1000D;
      this.numEavesHeight.MinValue = -1000D;
      this.numEavesHeight.Name = "numEavesHeight";
      this.numEavesHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // 
      // numProjection
      // 
      this.numProjection.BackColor = System.Drawing.Color.Transparent;
      // Display only: its content depends on the lath-mode check box.
      this.numProjection.Editable = false;
      this.numProjection.LabelWidth = 24;
      resources.ApplyResources(this.numProjection, "numProjection");
      this.numProjection.MaxValue = 1000D;
      this.numProjection.MinValue = -1000D;
      this.numProjection.Name = "numProjection";
      this.numProjection.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // 
      // numLastLathDistance
      // 
      this.numLastLathDistance.BackColor = System.Drawing.Color.Transparent;
      this.numLastLathDistance.LabelWidth = 24;
      resources.ApplyResources(this.numLastLathDistance, "numLastLathDistance");
      this.numLastLathDistance.MaxValue = 1000D;
      this.numLastLathDistance.Name = "numLastLathDistance";
      this.numLastLathDistance.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      this.numLastLathDistance.ValueChanged += new System.EventHandler(this.numLastLathDistance_ValueChanged);
      this.numLastLathDistance.Enter += new System.EventHandler(this.numLastLathDistance_Enter);
      this.numLastLathDistance.Leave += new System.EventHandler(this.numLastLathDistance_Leave);
      // 
      // ultraLabel3
      // 
      resources.ApplyResources(this.ultraLabel3, "ultraLabel3");
      this.ultraLabel3.Name = "ultraLabel3";
      // 
      // ultraLabel5
      // 
      resources.ApplyResources(this.ultraLabel5, "ultraLabel5");
      this.ultraLabel5.Name = "ultraLabel5";
      // 
      // ultraLabel2
      // 
      resources.ApplyResources(this.ultraLabel2, "ultraLabel2");
      this.ultraLabel2.Name = "ultraLabel2";
      // 
      // ultraLabel1
      // 
      resources.ApplyResources(this.ultraLabel1, "ultraLabel1");
      this.ultraLabel1.Name = "ultraLabel1";
      // 
      // numNumBricks
      // 
      this.numNumBricks.BackColor = System.Drawing.Color.Transparent;
      // Whole numbers only; no ValueType is set, so it is not treated as a length.
      this.numNumBricks.DecimalPlaces = 0;
      this.numNumBricks.LabelWidth = 24;
      resources.ApplyResources(this.numNumBricks, "numNumBricks");
      this.numNumBricks.MaxValue = 1000D;
      this.numNumBricks.Name = "numNumBricks";
      // Only Enter and Leave are hooked, so the count is applied on Leave alone.
      this.numNumBricks.Enter += new System.EventHandler(this.numNumBricks_Enter);
      this.numNumBricks.Leave += new System.EventHandler(this.numNumBricks_Leave);
      // 
      // numFirstLathDistance
      // 
      this.numFirstLathDistance.BackColor = System.Drawing.Color.Transparent;
      this.numFirstLathDistance.LabelWidth = 24;
      resources.ApplyResources(this.numFirstLathDistance, "numFirstLathDistance");
      this.numFirstLathDistance.MaxValue = 1000D;
      this.numFirstLathDistance.Name = "numFirstLathDistance";
      this.numFirstLathDistance.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      this.numFirstLathDistance.ValueChanged += new System.EventHandler(this.numFirstLathDistance_ValueChanged);
      this.numFirstLathDistance.Enter += new System.EventHandler(this.numFirstLathDistance_Enter);
      this.numFirstLathDistance.Leave += new System.EventHandler(this.numFirstLathDistance_Leave);
      // 
      // numLathingDistance
      // 
      this.numLathingDistance.BackColor = System.Drawing.Color.Transparent;
      this.numLathingDistance.LabelWidth = 24;
      // Resources and Name use the key numLathDistance for this field.
      resources.ApplyResources(this.numLathingDistance, "numLathDistance");
      this.numLathingDistance.MaxValue = 1000D;
      this.numLathingDistance.Name = "numLathDistance";
      this.numLathingDistance.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // Leave applies the spacing; ValueChanged and Enter are hooked too, for the empty handler
      // and the dimension drawing.
      this.numLathingDistance.ValueChanged += new System.EventHandler(this.numLathingDistance_ValueChanged);
      this.numLathingDistance.Enter += new System.EventHandler(this.numLathingDistance_Enter);
      this.numLathingDistance.Leave += new System.EventHandler(this.numLathingDistance_Leave);
      // 
      // ultraTabPageControl6
      // 
      this.ultraTabPageControl6.Controls.Add(this.groupBox2);
      this.ultraTabPageControl6.Controls.Add(this.ultraLabel17);
      this.ultraTabPageControl6.Controls.Add(this.numEavesboardRoofDistance);
      this.ultraTabPageControl6.Controls.Add(this.ultraLabel16);
      this.ultraTabPageControl6.Controls.Add(this.numEavesBoardTopMeasure);
      this.ultraTabPageControl6.Controls.Add(this.ultraLabel15);
      this.ultraTabPageControl6.Controls.Add(this.numEavesbordHeight);
      this.ultraTabPageControl6.Controls.Add(this.ultraLabel14);
      this.ultraTabPageControl6.Controls.Add(this.numEavesboardWidth);
      this.ultraTabPageControl6.Controls.Add(this.chkEavesBoardWith);
      resources.ApplyResources(this.ultraTabPageControl6, "ultraTabPageControl6");
      this.ultraTabPageControl6.Name = "ultraTabPageControl6";
      // 
      // groupBox2
      // 
      this.groupBox2.Controls.Add(this.optFirstLathLocation);
      this.groupBox2.Controls.Add(this.cboEavesType);
      this.groupBox2.Controls.Add(this.chkBoxEavesType);
      resources.ApplyResources(this.groupBox2, "groupBox2");
      this.groupBox2.Name = "groupBox2";
      this.groupBox2.TabStop = false;
      // 
      // optFirstLathLocation
      // 
      this.optFirstLathLocation.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
      // Option item 0 maps to Outside and item 1 to Inside in UpdateDialogData, by position rather
      // than by DataValue.
      valueListItem1.DataValue = "Default Item";
      resources.ApplyResources(valueListItem1, "valueListItem1");
      valueListItem1.ForceApplyResources = "";
      valueListItem2.DataValue = "ValueListItem1";
      resources.ApplyResources(valueListItem2, "valueListItem2");
      valueListItem2.ForceApplyResources = "";
      this.optFirstLathLocation.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem1,
            valueListItem2});
      this.optFirstLathLocation.ItemSpacingHorizontal = 60;
      resources.ApplyResources(this.optFirstLathLocation, "optFirstLathLocation");
      this.optFirstLathLocation.Name = "optFirstLathLocation";
      // The option set is stored through the shared Values_ValueChanged.
      this.optFirstLathLocation.ValueChanged += new System.EventHandler(this.Values_ValueChanged);
      // 
      // cboEavesType
      // 
      this.cboEavesType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
      this.cboEavesType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      resources.ApplyResources(this.cboEavesType, "cboEavesType");
      this.cboEavesType.Name = "cboEavesType";
      this.cboEavesType.SelectedIndexChanged += new System.EventHandler(this.cboEavesType_SelectedIndexChanged);
      // 
      // chkBoxEavesType
      // 
      resources.ApplyResources(this.chkBoxEavesType, "chkBoxEavesType");
      this.chkBoxEavesType.Name = "chkBoxEavesType";
      // 
      // ultraLabel17
      // 
      resources.ApplyResources(this.ultraLabel17, "ultraLabel17");
      this.ultraLabel17.Name = "ultraLabel17";
      // 
      // numEavesboardRoofDistance
      // 
      this.numEavesboardRoofDistance.BackColor = System.Drawing.Color.Transparent;
      this.numEavesboardRoofDistance.LabelWidth = 24;
      resources.ApplyResources(this.numEavesboardRoofDistance, "numEavesboardRoofDistance");
      this.numEavesboardRoofDistance.Name = "numEavesboardRoofDistance";
      this.numEavesboardRoofDistance.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // Each eaves-board measure is stored on every change through Values_ValueChanged and draws
      // its dimension on Enter.
      this.numEavesboardRoofDistance.ValueChanged += new System.EventHandler(this.Values_ValueChanged);
      this.numEavesboardRoofDistance.Enter += new System.EventHandler(this.numEavesboardRoofDistance_Enter);
      this.numEavesboardRoofDistance.Leave += new System.EventHandler(this.numEavesboardRoofDistance_Leave);
      // 
      // ultraLabel16
      // 
      resources.ApplyResources(this.ultraLabel16, "ultraLabel16");
      this.ultraLabel16.Name = "ultraLabel16";
      // 
      // numEavesBoardTopMeasure
      // 
      this.numEavesBoardTopMeasure.BackColor = System.Drawing.Color.Transparent;
      this.numEavesBoardTopMeasure.LabelWidth = 24;
      resources.ApplyResources(this.numEavesBoardTopMeasure, "numEavesBoardTopMeasure");
      this.numEavesBoardTopMeasure.Name = "numEavesBoardTopMeasure";
      this.numEavesBoardTopMeasure.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      this.numEavesBoardTopMeasure.ValueChanged += new System.EventHandler(this.Values_ValueChanged);
      this.numEavesBoardTopMeasure.Enter += new System.EventHandler(this.numEavesBoardTopMeasure_Enter);
      this.numEavesBoardTopMeasure.Leave += new System.EventHandler(this.numEavesBoardTopMeasure_Leave);
      // 
      // ultraLabel15
      // 
      resources.ApplyResources(this.ultraLabel15, "ultraLabel15");
      this.ultraLabel15.Name = "ultraLabel15";
      // 
      // numEavesbordHeight
      // 
      this.numEavesbordHeight.BackColor = System.Drawing.Color.Transparent;
      this.numEavesbordHeight.LabelWidth = 24;
      resources.ApplyResources(this.numEavesbordHeight, "numEavesbordHeight");
      this.numEavesbordHeight.Name = "numEavesbordHeight";
      this.numEavesbordHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      this.numEavesbordHeight.ValueChanged += new System.EventHandler(this.Values_ValueChanged);
      this.numEavesbordHeight.Enter += new System.EventHandler(this.numEavesbordHeight_Enter);
      this.numEavesbordHeight.Leave += new System.EventHandler(this.numEavesbordHeight_Leave);
      // 
      // ultraLabel14
      // 
      resources.ApplyResources(this.ultraLabel14, "ultraLabel14");
      this.ultraLabel14.Name = "ultraLabel14";
      // 
      // numEavesboardWidth
      // 
      this.numEavesboardWidth.BackColor = System.Drawing.Color.Transparent;
      this.numEavesboardWidth.LabelWidth = 24;
      resources.ApplyResources(this.numEavesboardWidth, "numEavesboardWidth");
      this.numEavesboardWidth.Name = "numEavesboardWidth";
      this.numEavesboardWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      this.numEavesboardWidth.ValueChanged += new System.EventHandler(this.Values_ValueChanged);
      this.numEavesboardWidth.Enter += new System.EventHandler(this.numEavesboardWidth_Enter);
      this.numEavesboardWidth.Leave += new System.EventHandler(this.numEavesboardWidth_Leave);
      // 
      // chkEavesBoardWith
      // 
      this.chkEavesBoardWith.BackColor = System.Drawing.Color.Transparent;
      this.chkEavesBoardWith.BackColorInternal = System.Drawing.Color.Transparent;
      resources.ApplyResources(this.chkEavesBoardWith, "chkEavesBoardWith");
      this.chkEavesBoardWith.Name = "chkEavesBoardWith";
      // The eaves-board check box shares the eaves-type handler, which stores, redraws and
      // reloads, updating which board fields are editable.
      this.chkEavesBoardWith.CheckedChanged += new System.EventHandler(this.cboEavesType_SelectedIndexChanged);
      // 
      // ultraTabPageControl4
      // 
      this.ultraTabPageControl4.Controls.Add(this.grpDimensions);
      resources.ApplyResources(this.ultraTabPageControl4, "ultraTabPageControl4");
      this.ultraTabPageControl4.Name = "ultraTabPageControl4";
      // 
      // grpDimensions
      // 
      this.grpDimensions.Controls.Add(this.numLathHeight);
      this.grpDimensions.Controls.Add(this.numLathWidth);
      this.grpDimensions.Controls.Add(this.lblHeight);
      this.grpDimensions.Controls.Add(this.lblWidth);
      resources.ApplyResources(this.grpDimensions, "grpDimensions");
      this.grpDimensions.Name = "grpDimensions";
      this.grpDimensions.TabStop = false;
      // 
      // numLathHeight
      // 
      this.numLathHeight.BackColor = System.Drawing.Color.Transparent;
      this.numLathHeight.LabelWidth = 24;
      resources.ApplyResources(this.numLathHeight, "numLathHeight");
      this.numLathHeight.Name = "numLathHeight";
      this.numLathHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      this.numLathHeight.ValueChanged += new System.EventHandler(this.Values_ValueChanged);
      this.numLathHeight.Enter += new System.EventHandler(this.numLathHeight_Enter);
      this.numLathHeight.Leave += new System.EventHandler(this.numLathHeight_Leave);
      // 
      // numLathWidth
      // 
      this.numLathWidth.BackColor = System.Drawing.Color.Transparent;
      this.numLathWidth.LabelWidth = 24;
      resources.ApplyResources(this.numLathWidth, "numLathWidth");
      this.numLathWidth.Name = "numLathWidth";
      this.numLathWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      this.numLathWidth.ValueChanged += new System.EventHandler(this.Values_ValueChanged);
      this.numLathWidth.Enter += new System.EventHandler(this.numLathWidth_Enter);
      this.numLathWidth.Leave += new System.EventHandler(this.numLathWidth_Leave);
      // 
      // lblHeight
      // 
      resources.ApplyResources(this.lblHeight, "lblHeight");
      this.lblHeight.Name = "lblHeight";
      // 
      // lblWidth
      // 
      resources.ApplyResources(this.lblWidth, "lblWidth");
      this.lblWidth.Name = "lblWidth";
      // 
      // tabCommon
      // 
      resources.ApplyResources(this.tabCommon, "tabCommon");
      this.tabCommon.Controls.Add(this.ultraTabSharedControlsPage1);
      this.tabCommon.Controls.Add(this.ultraTabPageControl2);
      this.tabCommon.Controls.Add(this.ultraTabPageControl3);
      this.tabCommon.Controls.Add(this.ultraTabPageControl4);
      this.tabCommon.Controls.Add(this.ultraTabPageControl5);
      this.tabCommon.Controls.Add(this.ultraTabPageControl6);
      this.tabCommon.Controls.Add(this.ultraTabPageControl1);
      this.tabCommon.Controls.Add(this.ultraTabPageControl7);
      this.tabCommon.Name = "tabCommon";
      this.tabCommon.SharedControlsPage = this.ultraTabSharedControlsPage1;
      // Tab 1 shows page 1, tab 2 page 7, tab 3 page 5, tab 4 page 6 and tab 5 page 4.
      ultraTab1.TabPage = this.ultraTabPageControl1;
      resources.ApplyResources(ultraTab1, "ultraTab1");
      ultraTab1.ForceApplyResources = "";
      ultraTab2.TabPage = this.ultraTabPageControl7;
      resources.ApplyResources(ultraTab2, "ultraTab2");
      ultraTab2.ForceApplyResources = "";
      ultraTab3.TabPage = this.ultraTabPageControl5;
      resources.ApplyResources(ultraTab3, "ultraTab3");
      ultraTab3.ForceApplyResources = "";
      ultraTab4.TabPage = this.ultraTabPageControl6;
      resources.ApplyResources(ultraTab4, "ultraTab4");
      ultraTab4.ForceApplyResources = "";
      ultraTab5.TabPage = this.ultraTabPageControl4;
      resources.ApplyResources(ultraTab5, "ultraTab5");
      ultraTab5.ForceApplyResources = "";
      this.tabCommon.Tabs.AddRange(new Infragistics.Win.UltraWinTabControl.UltraTab[] {
            ultraTab1,
            ultraTab2,
            ultraTab3,
            ultraTab4,
            ultraTab5});
      this.tabCommon.ViewStyle = Infragistics.Win.UltraWinTabControl.ViewStyle.Office2007;
      // 
      // ultraTabSharedControlsPage1
      // 
      resources.ApplyResources(this.ultraTabSharedControlsPage1, "ultraTabSharedControlsPage1");
      this.ultraTabSharedControlsPage1.Name = "ultraTabSharedControlsPage1";
      // 
      // ultraTabPageControl2
      // 
      resources.ApplyResources(this.ultraTabPageControl2, "ultraTabPageControl2");
      this.ultraTabPageControl2.Name = "ultraTabPageControl2";
      // 
      // ultraTabPageControl3
      // 
      resources.ApplyResources(this.ultraTabPageControl3, "ultraTabPageControl3");
      this.ultraTabPageControl3.Name = "ultraTabPageControl3";
      // 
      // ultraPanel1
      // 
      this.ultraPanel1.Controls.Add(this.m_profilePreview);
      this.ultraPanel1.Controls.Add(this.tabCommon);
      resources.ApplyResources(this.ultraPanel1, "ultraPanel1");
      this.ultraPanel1.Name = "ultraPanel1";
      // 
      // m_profilePreview
      // 
      resources.ApplyResources(this.m_profilePreview, "profilePreviewCrtl1");
      this.m_profilePreview.BackColor = System.Drawing.Color.White;
      this.m_profilePreview.ForeColor = System.Drawing.Color.Black;
      this.m_profilePreview.Name = "profilePreviewCrtl1";
      // 
      // numericEditor3
      // 
      this.numericEditor3.BackColor = System.Drawing.Color.Transparent;
      this.numericEditor3.LabelWidth = 24;
      resources.ApplyResources(this.numericEditor3, "numericEditor3");
      this.numericEditor3.Name = "numericEditor3";
      this.numericEditor3.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // 
      // ultraLabel4
      // 
      resources.ApplyResources(this.ultraLabel4, "ultraLabel4");
      this.ultraLabel4.Name = "ultraLabel4";
      // 
      // ultraLabel8
      // 
      resources.ApplyResources(this.ultraLabel8, "ultraLabel8");
      this.ultraLabel8.Name = "ultraLabel8";
      // 
      // ultraLabel9
      // 
      resources.ApplyResources(this.ultraLabel9, "ultraLabel9");
      this.ultraLabel9.Name = "ultraLabel9";
      // 
      // ultraTabControl1
      // 
      resources.ApplyResources(this.ultraTabControl1, "ultraTabControl1");
      this.ultraTabControl1.Controls.Add(this.ultraTabSharedControlsPage2);
      this.ultraTabControl1.Controls.Add(this.ultraTabPageControl8);
      this.ultraTabControl1.Controls.Add(this.ultraTabPageControl9);
      this.ultraTabControl1.Controls.Add(this.ultraTabPageControl10);
      this.ultraTabControl1.Controls.Add(this.ultraTabPageControl11);
      this.ultraTabControl1.Controls.Add(this.ultraTabPageControl12);
      this.ultraTabControl1.Name = "ultraTabControl1";
      this.ultraTabControl1.SharedControlsPage = this.ultraTabSharedControlsPage2;
      // 
      // ultraTabSharedControlsPage2
      // 
      resources.ApplyResources(this.ultraTabSharedControlsPage2, "ultraTabSharedControlsPage2");
      this.ultraTabSharedControlsPage2.Name = "ultraTabSharedControlsPage2";
      // 
      // ultraTabPageControl8
      // 
      resources.ApplyResources(this.ultraTabPageControl8, "ultraTabPageControl8");
      this.ultraTabPageControl8.Name = "ultraTabPageControl8";
      // 
      // ultraTabPageControl9
      // 
      resources.ApplyResources(this.ultraTabPageControl9, "ultraTabPageControl9");
      this.ultraTabPageControl9.Name = "ultraTabPageControl9";
      // 
      // ultraTabPageControl10
      // 
      this.ultraTabPageControl10.Controls.Add(this.groupBox1);
      resources.ApplyResources(this.ultraTabPageControl10, "ultraTabPageControl10");
      this.ultraTabPageControl10.Name = "ultraTabPageControl10";
      // 
      // groupBox1
      // 
      this.groupBox1.Controls.Add(this.numericEditor4);
      this.groupBox1.Controls.Add(this.numericEditor5);
      this.groupBox1.Controls.Add(this.label1);
      this.groupBox1.Controls.Add(this.label2);
      resources.ApplyResources(this.groupBox1, "groupBox1");
      this.groupBox1.Name = "groupBox1";
      this.groupBox1.TabStop = false;
      // 
      // numericEditor4
      // 
      this.numericEditor4.BackColor = System.Drawing.Color.Transparent;
      this.numericEditor4.LabelWidth = 24;
      resources.ApplyResources(this.numericEditor4, "numericEditor4");
      this.numericEditor4.Name = "numericEditor4";
      this.numericEditor4.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // 
      // numericEditor5
      // 
      this.numericEditor5.BackColor = System.Drawing.Color.Transparent;
      this.numericEditor5.LabelWidth = 24;
      resources.ApplyResources(this.numericEditor5, "numericEditor5");
      this.numericEditor5.Name = "numericEditor5";
      this.numericEditor5.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // 
      // label1
      // 
      resources.ApplyResources(this.label1, "label1");
      this.label1.Name = "label1";
      // 
      // label2
      // 
      resources.ApplyResources(this.label2, "label2");
      this.label2.Name = "label2";
      // 
      // ultraTabPageControl11
      // 
      this.ultraTabPageControl11.Controls.Add(this.ultraCheckEditor3);
      this.ultraTabPageControl11.Controls.Add(this.ultraLabel10);
      this.ultraTabPageControl11.Controls.Add(this.ultraLabel11);
      this.ultraTabPageControl11.Controls.Add(this.numericEditor6);
      this.ultraTabPageControl11.Controls.Add(this.numericEditor7);
      this.ultraTabPageControl11.Controls.Add(this.numericEditor3);
      this.ultraTabPageControl11.Controls.Add(this.ultraLabel4);
      this.ultraTabPageControl11.Controls.Add(this.ultraLabel8);
      this.ultraTabPageControl11.Controls.Add(this.ultraLabel12);
      this.ultraTabPageControl11.Controls.Add(this.ultraLabel9);
      this.ultraTabPageControl11.Controls.Add(this.numericEditor8);
      this.ultraTabPageControl11.Controls.Add(this.numericEditor9);
      this.ultraTabPageControl11.Controls.Add(this.numericEditor10);
      resources.ApplyResources(this.ultraTabPageControl11, "ultraTabPageControl11");
      this.ultraTabPageControl11.Name = "ultraTabPageControl11";
      // 
      // ultraCheckEditor3
      // 
      this.ultraCheckEditor3.BackColor = System.Drawing.Color.Transparent;
      this.ultraCheckEditor3.BackColorInternal = System.Drawing.Color.Transparent;
      resources.ApplyResources(this.ultraCheckEditor3, "ultraCheckEditor3");
      this.ultraCheckEditor3.Name = "ultraCheckEditor3";
      // 
      // ultraLabel10
      // 
      resources.ApplyResources(this.ultraLabel10, "ultraLabel10");
      this.ultraLabel10.Name = "ultraLabel10";
      // 
      // ultraLabel11
      // 
      resources.ApplyResources(this.ultraLabel11, "ultraLabel11");
      this.ultraLabel11.Name = "ultraLabel11";
      // 
      // numericEditor6
      // 
      this.numericEditor6.BackColor = System.Drawing.Color.Transparent;
      this.numericEditor6.LabelWidth = 24;
      resources.ApplyResources(this.numericEditor6, "numericEditor6");
      this.numericEditor6.Name = "numericEditor6";
      this.numericEditor6.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // 
      // numericEditor7
      // 
      this.numericEditor7.BackColor = System.Drawing.Color.Transparent;
      this.numericEditor7.LabelWidth = 24;
      resources.ApplyResources(this.numericEditor7, "numericEditor7");
      this.numericEditor7.Name = "numericEditor7";
      this.numericEditor7.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // 
      // ultraLabel12
      // 
      resources.ApplyResources(this.ultraLabel12, "ultraLabel12");
      this.ultraLabel12.Name = "ultraLabel12";
      // 
      // numericEditor8
      // 
      this.numericEditor8.BackColor = System.Drawing.Color.Transparent;
      this.numericEditor8.DecimalPlaces = 0;
      this.numericEditor8.LabelWidth = 24;
      resources.ApplyResources(this.numericEditor8, "numericEditor8");
      this.numericEditor8.Name = "numericEditor8";
      // 
      // numericEditor9
      // 
      this.numericEditor9.BackColor = System.Drawing.Color.Transparent;
      this.numericEditor9.LabelWidth = 24;
      resources.ApplyResources(this.numericEditor9, "numericEditor9");
      this.numericEditor9.Name = "numericEditor9";
      this.numericEditor9.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // 
      // numericEditor10
      // 
      this.numericEditor10.BackColor = System.Drawing.Color.Transparent;
      this.numericEditor10.LabelWidth = 24;
      resources.ApplyResources(this.numericEditor10, "numericEditor10");
      this.numericEditor10.Name = "numericEditor10";
      this.numericEditor10.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // 
      // ultraTabPageControl12
      // 
      this.ultraTabPageControl12.Controls.Add(this.ultraCheckEditor4);
      this.ultraTabPageControl12.Controls.Add(this.imageComboBox2);
      this.ultraTabPageControl12.Controls.Add(this.ultraLabel13);
      resources.ApplyResources(this.ultraTabPageControl12, "ultraTabPageControl12");
      this.ultraTabPageControl12.Name = "ultraTabPageControl12";
      // 
      // ultraCheckEditor4
      // 
      this.ultraCheckEditor4.BackColor = System.Drawing.Color.Transparent;
      this.ultraCheckEditor4.BackColorInternal = System.Drawing.Color.Transparent;
      resources.ApplyResources(this.ultraCheckEditor4, "ultraCheckEditor4");
      this.ultraCheckEditor4.Name = "ultraCheckEditor4";
      // 
      // imageComboBox2
      // 
      this.imageComboBox2.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
      this.imageComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      resources.ApplyResources(this.imageComboBox2, "imageComboBox2");
      this.imageComboBox2.Name = "imageComboBox2";
      // 
      // ultraLabel13
      // 
      resources.ApplyResources(this.ultraLabel13, "ultraLabel13");
      this.ultraLabel13.Name = "ultraLabel13";
      // 
      // RoofBattensForm
      // 
      this.AllowDrop = true;
      resources.ApplyResources(this, "$this");
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add(this.ultraPanel1);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable;
      this.MaximizeBox = true;
      this.MinimizeBox = true;
      this.Name = "RoofBattensForm";
      this.ShowIcon = false;
      // The Load handler performs the first model-to-controls transfer; before it runs, the
      // controls hold their resource values.
      this.Load += new System.EventHandler(this.RoofDetailForm_Load);
      this.ResizeEnd += new System.EventHandler(this.RoofDetailForm_ResizeEnd);
      this.ClientSizeChanged += new System.EventHandler(this.RoofBattensForm_ClientSizeChanged);
      this.Paint += new System.Windows.Forms.PaintEventHandler(this.RoofBattensForm_Paint);
      // Sets the panel's child index to 0, the front of the form's z-order.
      this.Controls.SetChildIndex(this.ultraPanel1, 0);
      // Layout resumes in the same order in which it was suspended, after all children are
      // configured.
      this.ultraTabPageControl1.ResumeLayout(false);
      this.ultraTabPageControl1.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.numRoofDistance)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.chkWithBattens)).EndInit();
      this.ultraTabPageControl7.ResumeLayout(false);
      this.ultraTabPageControl7.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.numRidgeLathDistance)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numOffset)).EndInit();
      this.ultraTabPageControl5.ResumeLayout(false);
      this.ultraTabPageControl5.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.chkIsProjectionAbout)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numEavesHeight)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numProjection)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numLastLathDistance)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numNumBricks)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numFirstLathDistance)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numLathingDistance)).EndInit();
      this.ultraTabPageControl6.ResumeLayout(false);
      this.ultraTabPageControl6.PerformLayout();
      this.groupBox2.ResumeLayout(false);
      this.groupBox2.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.optFirstLathLocation)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numEavesboardRoofDistance)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numEavesBoardTopMeasure)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numEavesbordHeight)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numEavesboardWidth)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.chkEavesBoardWith)).EndInit();
      this.ultraTabPageControl4.ResumeLayout(false);
      this.grpDimensions.ResumeLayout(false);
      this.grpDimensions.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.numLathHeight)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numLathWidth)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.tabCommon)).EndInit();
      this.tabCommon.ResumeLayout(false);
      this.ultraPanel1.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.numericEditor3)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.ultraTabControl1)).EndInit();
      this.ultraTabControl1.ResumeLayout(false);
      this.ultraTabPageControl10.ResumeLayout(false);
      this.groupBox1.ResumeLayout(false);
      this.groupBox1.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.numericEditor4)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numericEditor5)).EndInit();
      this.ultraTabPageControl11.ResumeLayout(false);
      this.ultraTabPageControl11.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor3)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numericEditor6)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numericEditor7)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numericEditor8)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numericEditor9)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numericEditor10)).EndInit();
      this.ultraTabPageControl12.ResumeLayout(false);
      this.ultraTabPageControl12.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor4)).EndInit();
      // Resumes the form's own layout last, after every child control has ended initialisation.
      this.ResumeLayout(false);
    }

    #endregion
  }
}
