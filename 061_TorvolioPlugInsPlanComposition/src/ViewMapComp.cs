/*
 * Shows one plan child as a 2D view map that keeps a world-coordinate viewport (vpMin, vpMax) in
 * step with its inherited coordinate transform. Zoom and pan methods change coordTrans and then
 * recompute the viewport from the corners of drawRect. DrawChild later rebuilds the transform from
 * that stored viewport when the child's size changes. Zoom in, zoom out, zoom all, printing,
 * painting and repainting are handed to the plan child's PlanViewMap when it exists. Most view
 * changes are bracketed by a Wait update before the change and a Normal update after it.
 */
using System;

using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.PlanComposition.PlanChild;
using Torvolio.PlugIns.PlanComposition.Plan;

namespace Torvolio.PlugIns.PlanComposition {
   internal class ViewMapComp : ViewMap2D {
      private BPlanChild2D planChild;
      private System.Drawing.Rectangle drawRect = new System.Drawing.Rectangle();
      /// <summary>
      /// Default world viewport from (-1,-1) to (7,7), used until SetViewPort or a zoom or pan
      /// overwrites it.
      /// </summary>
      private Vector3 vpMin = new Vector3(-1.0, -1.0, 0.0);
      private Vector3 vpMax = new Vector3(7.0, 7.0, 0.0);


      /// <summary>
      /// Any back buffer and back graphics left by the base constructor are disposed and set to
      /// null, so this map keeps none of its own. Screen drawing goes through the temporary bitmap
      /// in DrawChild instead.
      /// </summary>
      public ViewMapComp( IView view, ViewMan2D viewMan, BPlanChild2D planChild, System.Drawing.Rectangle drawRect) : base(view, viewMan) {
         if (planChild == null)
            throw new BaseArgumentNullException("planChild");

         this.planChild = planChild;
         this.drawRect = drawRect;

         if (backBuffer != null)
            backBuffer.Dispose();

         if (backGraphics != null)
            backGraphics.Dispose();

         backBuffer = null;
         backGraphics = null;
      }

      public BPlanChild2D PlanChild {
         get { return planChild; }
      }

      internal CoordTrans CoordTrans {
         get { return coordTrans; }
      }

      public virtual void SetViewPort(Vector3 wcMin, Vector3 wcMax) {
         if (wcMin == null)
            throw new BaseArgumentNullException("wcMin");
         if (wcMax == null)
            throw new BaseArgumentNullException("wcMax");

         // Keeps the caller's vector objects rather than copies, so later CopyValuesFrom calls
         // during zoom and pan write into those same objects.
         this.vpMin = wcMin;
         this.vpMax = wcMax;
      }

      public virtual void GetViewPort(Vector3 wcMin, Vector3 wcMax) {
         if (wcMin == null)
            throw new BaseArgumentNullException("wcMin");
         if (wcMax == null)
            throw new BaseArgumentNullException("wcMax");

         // Fills the caller's vectors with the current values instead of handing out the stored
         // objects.
         wcMin.CopyValuesFrom(this.vpMin);
         wcMax.CopyValuesFrom(this.vpMax);
      }

      /// <summary>
      /// Device y grows downward, so the bottom-left pixel gives min and the top-right pixel gives
      /// max. For a 200x100 drawRect the points are (0,100) and (200,0). Only the size is used, not
      /// Left or Top.
      /// </summary>
      public override void ViewPortViewManC(out Vector2 min, out Vector2 max) {
         min = DCtoViewManC( new System.Drawing.Point( 0, drawRect.Height));
         max = DCtoViewManC( new System.Drawing.Point( drawRect.Width, 0));
      }

        public override void ZoomIn() {
            ViewMapPlan pViewMap = this.planChild.PlanViewMap;

            if (pViewMap != null) {
                pViewMap.ZoomIn();
            }
        }


        public override void ZoomOut() {
            ViewMapPlan pViewMap = this.planChild.PlanViewMap;

            if (pViewMap != null) {
                pViewMap.ZoomOut();
            }
        }


      /// <summary>
      /// Zoom à tous les éléments au WP pour afficher l'ensemble du dessin.
      /// </summary>
      public override void ZoomAll() {
         ViewMapPlan pViewMap = this.planChild.PlanViewMap;

         if (pViewMap != null) {
            pViewMap.ZoomAll();
         }
      }


      /// <summary>
      /// Does nothing when the plan child has a fixed scale. If coordTrans refuses the zoom, the
      /// Normal update is still sent and the viewport is left unchanged. immediateUpdate only
      /// decides whether Update follows Invalidate.
      /// </summary>
      public override void ZoomFactor(double factor, bool immediateUpdate) {
         if (this.planChild.FixedScale)
            return;

         UpdateView(ViewUpdateReason.Wait, this);
         if (coordTrans.ZoomFactor(factor, drawRect) == false) {
            UpdateView(ViewUpdateReason.Normal, this);
            return;
         }
         Vector2 min;
         Vector2 max;
         ViewPortViewManC(out min, out max);

         vpMin.CopyValuesFrom(ViewMan2D.ViewManCtoWC(new Vector3(min)));
         vpMax.CopyValuesFrom(ViewMan2D.ViewManCtoWC(new Vector3(max)));
         viewForm.Invalidate(drawRect);
         if (immediateUpdate)
            viewForm.Update();
         UpdateView(ViewUpdateReason.Normal, this);
      }

      public override void ZoomRect(BBox2 zoomBox) {
         if (this.planChild.FixedScale)
            return;

         System.Drawing.Point ulCorner = new System.Drawing.Point(drawRect.Left, drawRect.Top);
         System.Drawing.Point lrCorner = new System.Drawing.Point(drawRect.Right, drawRect.Bottom);
         Vector2 ul = coordTrans.DCtoViewManC(ulCorner);
         Vector2 lr = coordTrans.DCtoViewManC(lrCorner);

         // ul.y minus lr.y is the vertical extent in view-manager units, taken as positive because
         // the top corner maps to the larger y.
         double dcViewWidth = ul.y - lr.y;
         double dcViewLength = lr.x - ul.x;
         double factor = 1.0;

         // The factor is taken from the box's longer side. With a view 400 units long and a 100x50
         // box, width wins and the factor is 400/100 = 4.
         if (zoomBox.Height < zoomBox.Width)
            factor = dcViewLength / zoomBox.Width;
         else
            factor = dcViewWidth / zoomBox.Height;

         this.ZoomFactor(factor, false);

         // The box centre is converted only after the zoom, so the pan offsets below use the new
         // scale.
         System.Drawing.Point dcViewCenter = coordTrans.ViewManCtoDC(zoomBox.GetCenter());

         // Half of the rectangle's width and height, measured from the rectangle's own origin.
         int drawWidth = (drawRect.Right - drawRect.Left) / 2;
         int drawLength = (drawRect.Bottom - drawRect.Top) / 2;

         System.Drawing.Point drawCenter = new System.Drawing.Point(drawWidth, drawLength);

         this.PanStepX(dcViewCenter.X - drawCenter.X, false);
         this.PanStepY(dcViewCenter.Y - drawCenter.Y, false);
      }

      /// <summary>
      /// Records the world point under the cursor before zooming. After the zoom, it pans by that
      /// point's device shift so the same point stays under the cursor. For example, if the cursor
      /// is at (100,50) and the point moves to (130,70), the pan is (30,20). PanStepXY also resyncs
      /// vpMin and vpMax.
      /// </summary>
      public override void ZoomFactorAtCursorPos( Vector3 p, double factor) {
         if (this.planChild.FixedScale)
            return;

         Vector3 mousePos = DCtoWC(currentMousePos);
         UpdateView(ViewUpdateReason.Wait, this);
         coordTrans.ZoomFactor(factor, drawRect);

         System.Drawing.Point dcPoint = WCtoDC(mousePos);
         PanStepXY(dcPoint.X - currentMousePos.X, dcPoint.Y - currentMousePos.Y);

         viewForm.Invalidate(drawRect);
         viewForm.Update();
         UpdateView(ViewUpdateReason.Normal, this);
      }


      public override void PanStepX(int panStep, bool immediateUpdate) {
         UpdateView(ViewUpdateReason.Wait, this);
         // After the transform moves, the viewport is recomputed from the drawRect corners so that
         // DrawChild can rebuild the same view when the child is resized.
         coordTrans.PanStepX(panStep);

         Vector2 min;
         Vector2 max;
         ViewPortViewManC(out min, out max);

         vpMin.CopyValuesFrom(ViewMan2D.ViewManCtoWC(new Vector3(min)));
         vpMax.CopyValuesFrom(ViewMan2D.ViewManCtoWC(new Vector3(max)));
         viewForm.Invalidate(drawRect);                                   
         viewForm.Update();
         UpdateView(ViewUpdateReason.Normal, this);
      }

      public override void PanStepY(int panStep, bool immediateUpdate) {
         UpdateView(ViewUpdateReason.Wait, this);
         coordTrans.PanStepY(panStep);

         Vector2 min;
         Vector2 max;
         ViewPortViewManC(out min, out max);

         vpMin.CopyValuesFrom(ViewMan2D.ViewManCtoWC(new Vector3(min)));
         vpMax.CopyValuesFrom(ViewMan2D.ViewManCtoWC(new Vector3(max)));
         viewForm.Invalidate(drawRect);                                   
         viewForm.Update();
         UpdateView(ViewUpdateReason.Normal, this);
      }

      /// <summary>
      /// Like the single-axis pans, this one resyncs vpMin and vpMax from the new transform.
      /// </summary>
      public override void PanStepXY(int PanStepX, int PanStepY) {
         UpdateView(ViewUpdateReason.Wait, this);
         // Both axes are moved before a single resync and repaint, instead of one of each per
         // axis.
         coordTrans.PanStepX(PanStepX);
         coordTrans.PanStepY(PanStepY);
         Vector2 min;
         Vector2 max;
         ViewPortViewManC(out min, out max);
         vpMin.CopyValuesFrom(ViewMan2D.ViewManCtoWC(new Vector3(min)));
         vpMax.CopyValuesFrom(ViewMan2D.ViewManCtoWC(new Vector3(max)));

         viewForm.Invalidate(drawRect);                                   
         viewForm.Update();
         UpdateView(ViewUpdateReason.Normal, this);
      }

      public override void Print() {
         ViewMapPlan pViewMap = this.planChild.PlanViewMap;

         if (pViewMap != null) {
            pViewMap.Print();
         }
      }

      /// <summary>
      /// Returns at once for a null graphics or an empty rectangle. Everything after that runs
      /// inside a catch-all, so a failure while drawing leaves the child undrawn without raising an
      /// error.
      /// </summary>
      public void DrawChild(System.Drawing.Graphics graphics, System.Drawing.Rectangle childRect) {
         if (graphics == null || childRect.Width == 0 || childRect.Height == 0)
            return;

         try {
            // When the size changes, a new transform is built that maps the stored world viewport
            // onto the new rectangle, so the same area stays visible. A move alone keeps the
            // current transform.
            if (this.drawRect.Width != childRect.Width || this.drawRect.Height != childRect.Height) {
               Vector3 min = this.ViewMan2D.WCtoViewManC(vpMin);
               Vector3 max = this.ViewMan2D.WCtoViewManC(vpMax);
                coordTrans = new CoordTrans(childRect, min, max);
            }

            this.drawRect = childRect;

            // On screen, the child is drawn into a bitmap cut to the form's visible client area
            // and then copied. When printing or drawing to an image, it is drawn directly with a
            // clip and a translation.
            if (!Torvolio.CyCore.Application.IsPrinting && this.planChild.PlanViewMap.DrawingToImage == false) {

               System.Drawing.Rectangle clientRect = planChild.PlanViewMap.ViewForm.ClientRectangle;
               System.Drawing.Color backColor = planChild.PlanViewMap.ViewForm.BackColor;
               System.Drawing.Rectangle r = this.drawRect;

               if (r.IntersectsWith(clientRect)) {
                  // r is trimmed to the part of the child inside the client area, and the bitmap
                  // is sized to that part.
                  if (clientRect.Contains(r) == false)
                     r.Intersect( clientRect);

                  System.Drawing.Bitmap b = new System.Drawing.Bitmap( r.Width, r.Height, graphics);
                  System.Drawing.Graphics g = System.Drawing.Graphics.FromImage(b);
                  g.PageUnit = System.Drawing.GraphicsUnit.Pixel;
                  // This local rectangle hides the field. It starts at (0,0) because drawing
                  // happens in bitmap coordinates.
                  System.Drawing.Rectangle drawRect = new System.Drawing.Rectangle(0, 0, this.drawRect.Width, this.drawRect.Height);

                  // For a child that starts left of or above the client area, content is shifted
                  // by the offset minus one. For example, X = -20 gives trX = -21, so the hidden
                  // strip falls outside the bitmap.
                  if (this.drawRect.X < 0 || this.drawRect.Y < 0) {
                     int trX = 0;
                     int trY = 0;
                     if (this.drawRect.X < 0) {
                        drawRect.X = this.drawRect.X;
                        drawRect.Width = this.drawRect.Width;

                        trX = this.drawRect.X - 1;
                     }
                     if (this.drawRect.Y < 0) {
                        drawRect.Y = this.drawRect.Y;
                        drawRect.Height = this.drawRect.Height;

                        trY = this.drawRect.Y - 1;
                     }

                     System.Drawing.Drawing2D.Matrix m = new System.Drawing.Drawing2D.Matrix();
                     m.Translate(trX, trY, System.Drawing.Drawing2D.MatrixOrder.Append);

                     g.Transform = m;
                     g.RenderingOrigin = new System.Drawing.Point(trX, trY);
                  }

                  DrawAll(g, drawRect, false);

                  // The visible area is first filled with the form's background colour, and the
                  // bitmap is then copied on top at the same position.
                  using (System.Drawing.SolidBrush backBrush = new System.Drawing.SolidBrush( backColor))
                     graphics.FillRectangle(backBrush, r);
                  graphics.DrawImageUnscaled( b, r.Left, r.Top);

                  g.Dispose();
                  b.Dispose();
               }
            } else {
               // The state is saved so the clip and transform set here are undone for the caller
               // by Restore.
               System.Drawing.Drawing2D.GraphicsState state = graphics.Save();
               System.Drawing.Rectangle r = this.drawRect;
               graphics.SetClip(r);

               // Translation to the rectangle's top-left corner lets DrawAll work in coordinates
               // relative to the child.
               System.Drawing.Drawing2D.Matrix m = new System.Drawing.Drawing2D.Matrix();
               m.Translate(r.Left, r.Top, System.Drawing.Drawing2D.MatrixOrder.Append);

               graphics.Transform = m;
               graphics.RenderingOrigin = r.Location;
               this.DrawAll(graphics, r, false);
               graphics.Restore(state);
            }
         } catch { }
      }

      public override void OnMouseUp(object sender, System.Windows.Forms.MouseEventArgs e, System.Windows.Forms.ContextMenu contextMenu) {
         // On a middle-button release, the viewport is refreshed from the current transform before
         // the base class handles the event.
         if (e.Button == System.Windows.Forms.MouseButtons.Middle)
         {
            Vector2 min, max;
            ViewPortViewManC(out min, out max);
            vpMin.CopyValuesFrom(ViewMan2D.ViewManCtoWC(new Vector3(min)));
            vpMax.CopyValuesFrom(ViewMan2D.ViewManCtoWC(new Vector3(max)))
                ;
         }
         base.OnMouseUp(sender, e, contextMenu);
      }

      public override void OnPaint(object sender, System.Windows.Forms.PaintEventArgs e) {
         ViewMapPlan pViewMap = this.planChild.PlanViewMap;

         if (pViewMap != null) {
            pViewMap.OnPaint(sender, e);
         }
      }

      public override void Repaint(System.Drawing.Graphics graphics) {
         ViewMapPlan pViewMap = this.planChild.PlanViewMap;
         if (pViewMap != null) {
            if (graphics != null) {
               // The transform is reset to identity while the plan map repaints in its own
               // coordinates, then the caller's transform is put back.
               System.Drawing.Drawing2D.Matrix origMatrix = graphics.Transform;
               System.Drawing.Drawing2D.Matrix newMatrix = new System.Drawing.Drawing2D.Matrix();
               graphics.Transform = newMatrix;
               pViewMap.Repaint(graphics);
               graphics.Transform = origMatrix;
            } else
               pViewMap.Repaint(graphics);
         }
      }


      /// <summary>
      /// Skipped when there is no form or the form is hidden. An Invalidate request invalidates the
      /// whole child rectangle and repaints it synchronously.
      /// </summary>
      public override void UpdateView(ViewUpdateReason reason, IViewMap viewMap) {
         if (viewForm == null || !viewForm.Visible) return;

         if (reason == ViewUpdateReason.Invalidate) {
            System.Drawing.Rectangle r = this.planChild.ChildRect;
            viewForm.Invalidate(r);
            viewForm.Update();
            return;
         }

         // obtenir un graphics pour dessiner
         using (System.Drawing.Graphics graphics = viewForm.CreateGraphics()) {
            // changer le clipping region
            graphics.SetClip(drawRect);

            // la matrice de transformation
            System.Drawing.Drawing2D.Matrix m = new System.Drawing.Drawing2D.Matrix();
            // Clipping to drawRect and translating to its top-left corner lets the three-argument
            // overload draw as if the child began at (0,0). The graphics is disposed by the using
            // block.
            m.Translate(drawRect.Left, drawRect.Top, System.Drawing.Drawing2D.MatrixOrder.Append);
            graphics.Transform = m;

            // dessiner
            this.UpdateView(reason, viewMap, graphics);
         }
      }

      public override void UpdateView(ViewUpdateReason reason, IViewMap viewMap, System.Drawing.Graphics graphics) {
         // Only Normal, New, Wait and Repaint reach the base class; any other reason, Invalidate
         // included, does nothing here.
         switch (reason) {
            case ViewUpdateReason.Normal:
               base.UpdateView(reason, viewMap, graphics);
               break;
            case ViewUpdateReason.New:
               base.UpdateView(reason, viewMap, graphics);
               break;
            case ViewUpdateReason.Wait:
               base.UpdateView(reason, viewMap, graphics);
               break;
            case ViewUpdateReason.Repaint:
               base.UpdateView(reason, viewMap, graphics);
               break;
            default:
               break;
         }
      }

      protected override void OnCmdViewVisibilities(object sender, EventArgs e) {
         base.OnCmdViewVisibilities(sender, e);
      }

      /// <summary>
      /// The two visibility pages are added to the child's own properties only for the length of
      /// the dialog. The finally block removes them even if the dialog throws.
      /// </summary>
      protected override void OnCmdViewProperties(object sender, EventArgs e) {
         Torvolio.CyCore.Settings.ViewVisibilitySettings visibilitySettings = new Torvolio.CyCore.Settings.ViewVisibilitySettings(ViewMan);

         if (planChild != null) {
            try {
               planChild.Properties.Add(visibilitySettings.VisibleCategories);
               planChild.Properties.Add(visibilitySettings.VisibleFoils);

               if (planChild.ShowDialog( Application.MDIWindow) == System.Windows.Forms.DialogResult.OK) {
                  // Changes are applied only after OK, and the result of InitializeUpdate is
                  // handed to FinalizeUpdate.
                  bool update = visibilitySettings.InitializeUpdate();
                  visibilitySettings.FinalizeUpdate(update);
               }
            } finally {
               planChild.Properties.Remove(visibilitySettings.VisibleCategories);
               planChild.Properties.Remove(visibilitySettings.VisibleFoils);
            }
         } else
            visibilitySettings.ShowDialog( Application.MDIWindow);
      }
   }
}
