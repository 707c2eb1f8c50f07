/*
 * Builds a roof dragg: a flat outline set below a parent crease toward its eave, and a thin swept
 * solid made from that outline, drawn as an outline in top view and as a transparent node in 3D.
 * The static CreateAndInsert methods map picked points into the crease's local frame through the
 * inverse crease matrix, store their x values as start and end distances on a cloned properties
 * object, and insert the new element under the crease with an undo entry. ConstructSolidGeometry
 * asks GetContourPoly for a crease-local 2D contour, moves it into global coordinates with the
 * crease's global matrix, and sweeps it. GetContourPoly can snap those distances to tile rows
 * through NextTileRow. ComputeOverhang derives the overhang, tile row count and first distance
 * from batten spacing and crease pitch. When the element is edited, it replaces the owning roof
 * shape if it has one, and otherwise rebuilds only its own solid.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyRoof;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;
using FenviVan.MelvaTix.IxreTia;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.Tools;

namespace FenviVan.MelvaTix.Elements.Roof {
   [Serializable]
   public class BaseRoofDragg : AECRoofPartialElement, ISerializable, ICloneable {
      /// <summary>
      /// Global-space outline drawn by Insert2DRep, closed by repeating its first point. Only
      /// ConstructSolidGeometry and the copy constructor set it, and GetObjectData does not write
      /// it, so after deserialization it stays empty until the geometry is rebuilt.
      /// </summary>
      private Poly3 outlinePoly = new Poly3();

      /// <summary>
      /// The properties go into the objectProps collection, and DraggProps later finds them there
      /// by type.
      /// </summary>
      public BaseRoofDragg(Document doc, RoofDraggMainProperties props)
         : base(doc) {
         this.objectProps.Add(props);
      }

      /// <summary>
      /// Used by both Clone and CloneUndo; the outline is cloned rather than shared with the
      /// source.
      /// </summary>
      public BaseRoofDragg(BaseRoofDragg src)
         : base((AECRoofPartialElement)src) {
         if ((object)src.outlinePoly != null) {
            this.outlinePoly = src.outlinePoly.Clone() as Poly3;
         }
      }

      #region Serialization

      public BaseRoofDragg(SerializationInfo info, StreamingContext context)
         : base(info, context) {
      }

      public override void GetObjectData(SerializationInfo info, StreamingContext context) {
         base.GetObjectData(info, context);
      }

      #endregion

      #region AECRoofPartialElement methods

      /// <summary>
      /// After references are restored, the materials from the dragg properties are pushed into the
      /// visualization materials.
      /// </summary>
      public override void OnReconstructReferences() {
         base.OnReconstructReferences();
         DraggProps.Materials.UpdateVisuMaterials(this.visualizationMaterials);
      }

      public override void OnReconstructSolidGeometry() {
         base.OnReconstructSolidGeometry();
      }

      /// <summary>
      /// Solids are rebuilt only when none came back with the deserialized data.
      /// </summary>
      public override void OnDeserializationFinished() {
         base.OnDeserializationFinished();
         if ((object)this.Solids == null || this.Solids.Count < 1) {
            this.ConstructSolidGeometry();
         }
      }

      #endregion

      #region BaseObject methods

      /// <summary>
      /// A clone is a new object, so it gets a fresh GUID. CloneUndo keeps the GUID so that undo
      /// can restore the same identity.
      /// </summary>
      public override object Clone() {
         BaseRoofDragg ptr = new BaseRoofDragg(this);
         ptr.objectGuid = Guid.NewGuid();
         return ptr;
      }

      public override object CloneUndo() {
         return new BaseRoofDragg(this);
      }

      /// <summary>
      /// Under a roof shape, the undo entry records the whole owning shape rather than this
      /// element, which matches UpdateModified replacing that shape. No entry is opened when the
      /// document or its undo manager is missing.
      /// </summary>
      protected override void InitializeUpdateUndo() {
         BaseRoofShape owner = this.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
         if ((object)owner != null) {
            if ((object)this.objectDocument != null && (object)this.objectDocument.DocUndoManager != null) {
               string name = ResourceHelper.GetString("mnuSelectChangeRoofDragging");
               this.objectDocument.DocUndoManager.OpenEntry(UndoManager.UndoType.Update, name);
               this.objectDocument.DocUndoManager.AddElement(owner);
            }
         }
         else {
            base.InitializeUpdateUndo();
         }
      }
      #endregion

      #region IBaseObjectViewUI methods

      /// <summary>
      /// Data, defaults and preview event handling are switched off only after AddDialogPages has
      /// built the pages.
      /// </summary>
      public override IList PreparePageDialog(CyDialogPageArgs args) {
         args.PageDialog.Text = ResourceHelper.GetString("strRoofDragg");
         IList la = this.AddDialogPages(args);
         args.PageDialog.DataEventHandling = PageEventHandlingType.None;
         args.PageDialog.DefaultsEventHandling = PageEventHandlingType.None;
         args.PageDialog.PreviewEventHandling = PageEventHandlingType.None;
         return la;
      }

      #endregion

      #region BaseObjectNotification methods

      /// <summary>
      /// Exceptions are logged with their stack trace and swallowed, so a failed rebuild does not
      /// reach the caller.
      /// </summary>
      public override void UpdateModified(BaseObjectEventArgs eventArgs) {
         try {
            if (eventArgs.Description == BaseObjectEventDescription.Modified) {
               BaseRoofShape owner = this.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
               if ((object)owner != null) {
                  // The whole roof shape is replaced in the document so that it regenerates; a
                  // dragg with no owning shape rebuilds only its own solid.
                  owner.ReplaceRoofInDocument(true);
               }
               else {
                  this.ConstructSolidGeometry();
               }
            }
            base.UpdateModified(eventArgs);
         }
         catch (Exception eee) {
            Logging.Log(null, eee.StackTrace, LoggingType.Error);
         }
      }

      /// <summary>
      /// Visualization materials are refreshed only when BaseProps exists and holds at least one
      /// material.
      /// </summary>
      protected override void OnAppliedData(AppliedDataEventArgs eventArgs) {
         AECProperties bp = this.BaseProps;
         if ((object)bp != null && bp.Materials.Count > 0) {
            this.BaseProps.Materials.UpdateVisuMaterials(this.visualizationMaterials);
         }
      }

      #endregion

      #region BaseRoofCrease methods

      /// <summary>
      /// Starts by dropping the visualization and the old solids. If the contour has fewer than
      /// three points or the crease has no global matrix, the element is left with no solid.
      /// </summary>
      public override void ConstructSolidGeometry() {
         try {
            if ((object)this.visualizationObject != null) {
               this.DisposeVisualizationObject(false);
            }

            this.ClearSolidGeometry();

            RoofDraggMainProperties props = this.DraggProps;

            // A null crease is handled inside GetContourPoly, which then returns null, so
            // parentCrease is dereferenced only after a contour exists.
            BaseRoofCrease parentCrease = this.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;

            //
            // Polygon is neede in this method:
            //
            Poly2 polyDragg = GetContourPoly(props, parentCrease, true);
            // At least three points are needed to enclose an area.
            if ((object)polyDragg != null && polyDragg.Points.Count > 2) {
               //
               // child transformation is relativ to its parent transformation!
               //
               Matrix34 dgM34 = parentCrease.GetGlobalMatrix();
               if ((object)dgM34 == null) {
                  return;
               }
               // The element's own transformation takes the crease's global matrix, and the points
               // below are also multiplied into global coordinates.
               this.Transformation.Matrix.CopyValuesFrom(dgM34);

               Poly3 polyDragg3 = new Poly3(polyDragg, 0);

               //
               // Apply global transformation on all vectors:
               //
               foreach (Vector3 vEcap in polyDragg3.Points) {
                  vEcap.CopyValuesFrom(dgM34.MultPoint(vEcap));
               }
               // Order matters here. The sweep profile is taken from outlinePoly before
               // outlinePoly gets its first point re-added to close it for drawing. Only the
               // profile is then reversed.
               this.outlinePoly = new Poly3(polyDragg3);

               polyDragg3 = new Poly3(this.outlinePoly);
               this.outlinePoly.Points.Add(this.outlinePoly.Points[0]);
               polyDragg3.Revert();


               //
               // Create solid:
               //
               Vector3 vv = new Vector3(0, 0, 0.01);
               Torvolio.CySolid.Solid newSolid = new Torvolio.CySolid.Solid();
               newSolid.Sweep(polyDragg3, vv);
               this.solids.Add(newSolid);
            }
         }
         catch (Exception eeeee) {
            Logging.Log(this, eeeee.StackTrace, LoggingType.Error);
         }
      }
      #endregion

      #region IObjectView2D methods

      /// <summary>
      /// Only the top view gets a representation, and nothing is drawn without a solid or an
      /// outline.
      /// </summary>
      public override void Insert2DRep(ViewMan2D viewMan) {
         if ((object)this.solids == null || this.solids.Count < 1) {
            return;
         }
         if (this.outlinePoly.PointCount < 1) {
            return;
         }

         if ((object)viewMan != null && (object)viewMan is ViewManTopView) {
            viewMan.InsertPoly3(this, this.outlinePoly, new LineProperties(), new HatchFillProperties(), V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snappable);
         }
      }

      public override void Insert3DRep(ViewMan3D viewMan) {
         if ((object)this.solids == null || this.solids.Count < 1) {
            return;
         }
         base.Insert3DRep(viewMan);
      }

      /// <summary>
      /// Sets the node returned by the base class to transparent.
      /// </summary>
      public override Torvolio.CyVisu.Public.ISceneNode GetVisualizationObject() {
         ISceneNode result = base.GetVisualizationObject();
         result.Transparent = true;
         return result;
      }
      #endregion

      #region AECElement methods

      /// <summary>
      /// The roof is tried as the root first; the base setup runs only when that call returns
      /// false.
      /// </summary>
      public override void InitDelegates(TreeMutationReason reason) {
         if (BaseRoofShape.InitDelegatesWithRoofAsRoot(true, this, reason) == false) {
            base.InitDelegates(reason);
         }
      }
      #endregion

      #region Public static method
      /// <summary>
      /// Interactive creation. P3 and P1 are mapped into the crease's local frame, and their x
      /// values become DisToStart and DisToEnd. The dragg is inserted with an undo element only if
      /// the dialog returns OK; on cancel it is disposed and false is returned. View managers are
      /// re-enabled in the finally block whenever GetDisableAllViewMans reports they need it,
      /// including after a logged exception.
      /// </summary>
      public static bool CreateAndInsert(ToolMulti3D theTool, BaseRoofSurface surface, RoofDraggMainProperties properties) {
         Document doc = theTool.Document;
         bool needEnablAllVMs = BatiUtils.GetDisableAllViewMans(doc);

         try {
            RoofDraggMainProperties properties2 = properties.Clone() as RoofDraggMainProperties;
            BaseRoofCrease parentCrease = surface.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
            Matrix34 invMatrix = Matrix34.Invert(parentCrease.CreaseProperties.Data.GetMatrix());
            Vector3 origP1 = invMatrix.MultPoint(theTool.P1);
            Vector3 pointOverhang = invMatrix.MultPoint(theTool.P3);
            properties2.DisToStart = pointOverhang.x;
            properties2.DisToEnd = origP1.x;
            BaseRoofDragg dragg = new BaseRoofDragg(doc, properties2);
            if ((object)dragg != null) {
               dragg.multiTool3D = theTool;
               dragg.Parent = parentCrease;
               if (System.Windows.Forms.DialogResult.OK == dragg.ShowDialog(Torvolio.CyCore.Application.MDIParent as System.Windows.Forms.IWin32Window)) {
                  parentCrease.InitDelegates(TreeMutationReason.Fill);
                  parentCrease.InsertBough(dragg, Document.UndoMode.CreateUndoRedoElement);
                  return true;
               }
               else {
                  dragg.Dispose();
                  return false;
               }
            }
            else {
               return false;
            }
         }
         catch (Exception eeee) {
            Logging.Log(null, eeee.StackTrace, LoggingType.Error);
            return false;
         }
         finally {
            if (needEnablAllVMs) {
               doc.EnableAllViewMans(true);
            }
         }
      }

      /// <summary>
      /// Non-interactive creation from a reference line. The local x of refLineP1 becomes
      /// DisToStart and that of refLineP2 becomes DisToEnd; for example, local points at x=2 and
      /// x=5 give the distances 2 and 5. After insertion, UpdateTree runs on the roof shape above
      /// the crease.
      /// </summary>
      public static bool CreateAndInsert(Vector3 refLineP1, Vector3 refLineP2, Vector3 pointOverhang, Document doc, BFoil foil, string undoText, BaseRoofSurface surface, RoofDraggMainProperties properties) {
         bool needEnablAllVMs = BatiUtils.GetDisableAllViewMans(doc);

         try {
            RoofDraggMainProperties properties2 = properties.Clone() as RoofDraggMainProperties;
            BaseRoofCrease parentCrease = surface.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
            Matrix34 invMatrix = Matrix34.Invert(parentCrease.CreaseProperties.Data.GetMatrix());
            Vector3 origP1 = invMatrix.MultPoint(refLineP1);
            Vector3 origP2 = invMatrix.MultPoint(refLineP2);
            double num7 = origP1.x;
            double num8 = origP2.x;
            // The check uses the full 3D distance between the local points, so a line that differs
            // only in y or z still passes it.
            if (origP1.GetDistanceTo(origP2) < 0.001) {
               return false;
            }

            properties2.DisToStart = num7;
            properties2.DisToEnd = num8;
            BaseRoofDragg dragg = new BaseRoofDragg(doc, properties2);
            if ((object)dragg != null) {
               dragg.multiTool3D = null;
               dragg.Parent = parentCrease;
               parentCrease.InitDelegates(TreeMutationReason.Fill);
               parentCrease.InsertBough(dragg, Document.UndoMode.CreateUndoRedoElement);
               (parentCrease.FindParent(typeof(BaseRoofShape))as BaseRoofShape).UpdateTree();
               return true;
            }
            else {
               return false;
            }
         }
         catch (Exception eeee) {
            Logging.Log(null, eeee.StackTrace, LoggingType.Error);
            return false;
         }
         finally {
            if (needEnablAllVMs) {
               doc.EnableAllViewMans(true);
            }
         }
      }

      /// <summary>
      /// Returns the tile axis distance within 0.0001 of pos, or else the nearer of the last axis
      /// below pos and the first axis above it, with ties going to the one below. The first loop
      /// stops at the first value not below pos, so it relies on ascending order. Example: axes 0,
      /// 0.3, 0.6 with pos 0.5 gives 0.6, and pos 0.4 gives 0.3. distBack starts at 0, so an empty
      /// list returns 0.
      /// </summary>
      public static double NextTileRow(BaseRoofTileSeperate tileSep, double pos) {
         double eps = 0.0001;
         double distNext = 0;
         double distBack = 0;
         bool foundNext = false;

         DoubleCollection distList = tileSep.TileProperties.GetAxisDists();
         foreach (DoubleObject distItem in distList) {
            if (Util.Abs(distItem.Value - pos) < eps) {
               return distItem.Value;
            }
            if (distItem.Value < pos) {
               distBack = distItem.Value;
            }
            else {
               break;
            }
         }
         foreach (DoubleObject distItem in distList) {
            if (Util.Abs(distItem.Value - pos) < eps) {
               return distItem.Value;
            }
            else if (distItem.Value > pos) {
               distNext = distItem.Value;
               foundNext = true;
               break;
            }
         }
         double rc;
         if (foundNext && pos - distBack > distNext - pos) {
            rc = distNext;
         }
         else {
            rc = distBack;
         }
         return rc;
      }

      /// <summary>
      /// TempFirstDistance is reset to FirstDistance first. Horizontal lengths are divided by the
      /// cosine of the pitch to get slope lengths. Example: crease overhang 0.3, CircaOverhang 0.8,
      /// cos 0.5 and lathing 0.35 give a preferred length of 1.0. In circa mode that gives
      /// round(2.857)=3 rows and an overhang of 0.3+0.35*3*0.5=0.825. Otherwise it gives 2+1=3
      /// rows.
      /// </summary>
      public static void ComputeOverhang(FenviVan.MelvaTix.IxreTia.Crease parentCrease, RoofDraggMainProperties draggProps, eChangeType change) {
         draggProps.TempFirstDistance = draggProps.FirstDistance;

         // if no battens present, no overhang rules apply:
         if (!parentCrease.Battens.CreateBattens) {
            draggProps.Overhang = draggProps.CircaOverhang;
            return;
         }

         double cosPitch = Util.Cos(parentCrease.Pitch);

         double distanceEavespointToSecendBatten = parentCrease.Battens.GetDistanceEavespointToSecendBatten();

         //
         // compute raw-overhang (frp batten distance):
         //

         double prefferedlength = (draggProps.CircaOverhang - parentCrease.Overhang) / cosPitch;

         double useableLatingDist = prefferedlength + distanceEavespointToSecendBatten;

         if (draggProps.IsCircaOverhang) {
            // Adding and then subtracting the second-batten distance leaves prefferedlength
            // divided by the lathing distance.
            int countRows = RoundToNearest((useableLatingDist - distanceEavespointToSecendBatten) / parentCrease.Battens.LathingDistance);
            // When the row count itself is being edited, the user's value replaces the computed
            // one.
            if (change == eChangeType.TileRowCount) {
               countRows = draggProps.CountTileRows;
            }
            draggProps.CountTileRows = countRows;
            double circaSecondbattengDistance = (parentCrease.Battens.LathingDistance* countRows);
            circaSecondbattengDistance += distanceEavespointToSecendBatten;
            double compensateOverhang = parentCrease.Overhang / cosPitch - distanceEavespointToSecendBatten;
            // Algebraically, this is the crease overhang plus the horizontal length of the rows.
            draggProps.Overhang = (compensateOverhang + circaSecondbattengDistance) * cosPitch;
            draggProps.TempFirstDistance = draggProps.FirstDistance;
         }
         else {
            int countRows = (int)((useableLatingDist - distanceEavespointToSecendBatten) / parentCrease.Battens.LathingDistance)+1;
            //Check wether input dist first is changed in this iteration:
            if (change == eChangeType.TileRowCount) {
               countRows = draggProps.CountTileRows;
            }
            draggProps.CountTileRows = countRows;
            // With a second-batten distance of 0.4 in the example above, this gives
            // 1.0+0.4-1.05=0.35.
            double results2TempDist = useableLatingDist - (countRows* parentCrease.Battens.LathingDistance);
            draggProps.TempFirstDistance = results2TempDist;
         }
      }
      #endregion

      #region Helper Methods

      /// <summary>
      /// Truncates toward zero, then picks the closer of that integer and the next one up, with
      /// ties going down: 2.5 gives 2 and 2.6 gives 3. For negative values only those two integers
      /// are compared, so -1.6 gives -1.
      /// </summary>
      private static int RoundToNearest(double value) {
         int lower = (int)value;
         int upper = lower + 1;
         double lowerDistance = Util.Abs(lower - value);
         double upperDistance = Util.Abs(upper - value);
         if (lowerDistance < upperDistance) {
            return lower;
         }
         if (lowerDistance > upperDistance) {
            return upper;
         }
         return lower;
      }

      /// <summary>
      /// Builds the contour in crease-local 2D: x runs from the start distance to the end distance,
      /// and y runs from 0 down to the overhang, negated and scaled by 1/cos(pitch) when inPitch is
      /// set. Returns null for a missing crease or a logged exception.
      /// </summary>
      public static Poly2 GetContourPoly(RoofDraggMainProperties props, BaseRoofCrease creaseElement, bool inPitch) {
         try {
            if ((object)creaseElement == null) {
               return null;
            }

            Poly2 poly = new Poly2();

            //
            // check tile row after start and before end
            //
            double distStart = props.DisToStart;
            double distEnd = props.DisToEnd;
            // Only the first tile separator found in the crease's subtree is used for snapping.
            BaseObjectCollList tileSepList = creaseElement.FindChildren(typeof(BaseRoofTileSeperate), true);
            if (tileSepList.Count > 0) {
               BaseRoofTileSeperate theSeperator = tileSepList[0] as BaseRoofTileSeperate;
               if ((object)theSeperator != null) {
                  if (props.IsTileRowLeft) {
                     distStart = NextTileRow(theSeperator, props.DisToStart);
                     distStart += props.DisTileRowLeft;
                  }
                  if (props.IsTileRowRight) {
                     distEnd = NextTileRow(theSeperator, props.DisToEnd);
                     distEnd += props.DisTileRowRight;
                  }
               }
            }

            double overhang = 0;
            // In circa mode the computed Overhang is used; otherwise the requested CircaOverhang
            // is used.
            if (props.IsCircaOverhang) {
               overhang = props.Overhang;
            }
            else {
               overhang = props.CircaOverhang;
            }
            double preFactor = 1;
            double lowerSide = overhang;
            if (inPitch) {
               double thePitch = creaseElement.CreaseProperties.Data.Pitch;
               preFactor = 1 / Util.Cos(thePitch);
            }


            //
            // Modify dragg plate side dist if to big for dragg:
            //
            double dragLength = distEnd - distStart;
            // This writes back into props. factor is always one half, so the side cut becomes half
            // the dragg length; for example, a length of 0.6 with a side cut of 0.4 stores 0.3.
            if (dragLength < (props.DraggDistSide * 2)) {
               double testlenghth = (props.DraggDistSide * 2);
               double factor = ((1 / testlenghth) * props.DraggDistSide);
               props.DraggDistSide = dragLength * factor;
            }

            //
            // compute dragg
            //
            switch (props.DraggType) {
               // The lower corners are cut by DraggDistSide along x and by DraggDistFront along y.
               case eDraggType.trapezium:
                  poly.Points.Add(new Vector2(distStart, 0));
                  poly.Points.Add(new Vector2(distEnd, 0));
                  poly.Points.Add(new Vector2(distEnd, (-lowerSide + props.DraggDistFront) * preFactor));
                  poly.Points.Add(new Vector2(distEnd - props.DraggDistSide, -lowerSide * preFactor));
                  poly.Points.Add(new Vector2(distStart + props.DraggDistSide, -lowerSide * preFactor));
                  poly.Points.Add(new Vector2(distStart, (-lowerSide + props.DraggDistFront) * preFactor));
                  break;
               case eDraggType.triangle:
                  poly.Points.Add(new Vector2(distStart, 0));
                  poly.Points.Add(new Vector2(distEnd, 0));
                  // The apex sits midway between start and end at the full overhang depth.
                  poly.Points.Add(new Vector2(distStart + dragLength / 2, -lowerSide * preFactor));
                  break;
               default:
                  poly.Points.Add(new Vector2(distStart, 0));
                  poly.Points.Add(new Vector2(distEnd, 0));
                  poly.Points.Add(new Vector2(distEnd, -lowerSide * preFactor));
                  poly.Points.Add(new Vector2(distStart, -lowerSide * preFactor));
                  break;
            }

            // After the side clamp, both lower trapezium points fall at the midpoint, so one of
            // them is dropped here.
            poly.RemoveDuplicates();
            return poly;
         }
         catch (Exception e) {
            Logging.Log(null, e.StackTrace, LoggingType.Error);
            return null;
         }
      }
      #endregion

      /// <summary>
      /// Only the AssignProperties modification is accepted.
      /// </summary>
      public override bool IsMutableBy(Modifications modification) {
         if (FlagSet.AnyFlagsSet(modification, Modifications.AssignProperties)) {
            return true;
         }
         else {
            return false;
         }
      }

      /// <summary>
      /// Null when no RoofDraggMainProperties object is in objectProps.
      /// </summary>
      public RoofDraggMainProperties DraggProps {
         get {
            return this.objectProps.GetTypedObject(typeof(RoofDraggMainProperties)) as RoofDraggMainProperties;
         }
      }

   }
}
