/*
 * Lets the user place the next point of an INextPointTool by typing a distance and an angle
 * measured from the tool's previous point. Every edit in either editor turns the polar pair into a
 * world point through polarToWC and moves the tool's CurrentPoint as a live preview. Accept copies
 * the same point into CurrentTransferPoint and transfers it. Done finishes the tool and pops it
 * from the document's tool stack. The editors start from the tool's CurrentDistance and
 * CurrentAngle. Nothing moves when there is no previous point or the current view map is neither
 * 2D nor 3D.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyGUI.Controls;
using Torvolio.CyCore.Collections;
using System.Resources;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// Summary description for NextPointOptionsControl.
	/// </summary>
	public class NextPointOptionsControl : ToolOptionsControl
	{
		private NumericEditor CtlDistance;
		private NumericEditor CtlAngle;
		private Label LblDistance;
		private Label LblAngle;
        private Button ButtonDone;
        private Button ButtonAccept;

		/// <summary>
		/// Null when the parent tool does not implement INextPointTool; the constructor checks this
		/// before reading the tool's values.
		/// </summary>
		private INextPointTool ParentToolNP
		{
			get
			{
				return this.ParentTool as INextPointTool;
			}
		}

		/// <summary>
		/// Parameterless constructor with no parent tool; the other constructor then skips reading
		/// ParentToolNP, so the editors keep their designer values.
		/// </summary>
		public NextPointOptionsControl()
			: this((INextPointTool)null)
		{
		}
		
		public NextPointOptionsControl(INextPointTool parentTool)
			: base(parentTool as Tool, true)
		{
			InitializeComponent();
			
			if (this.ParentToolNP != null)
			{
				this.CtlDistance.Value = this.ParentToolNP.CurrentDistance;
				this.CtlAngle.Value = this.ParentToolNP.CurrentAngle;
			}

            Tool tool = parentTool as Tool;

            if (tool != null)
            {
                // The Done button is shown only for tools whose IsDoneByEnter is true; without a
                // Tool parent it keeps its designer visibility.
                this.ButtonDone.Visible = tool.IsDoneByEnter;
            }
		}

		#region Control value handling
	
		public double CurrentDistance
		{
			set { this.CtlDistance.Value = value; }
		}

		public double CurrentAngle
		{
			set { this.CtlAngle.Value = value; }
		}

        /// <summary>
        /// The in-progress and the committed events of each editor both recompute from the current
        /// values of both editors, so the preview follows typing without waiting for the edit to
        /// end.
        /// </summary>
        private void CtlDistance_ValueChanging(object sender, System.EventArgs e)
        {
            doCalculations(CtlDistance.Value, CtlAngle.Value);
        }

		private void CtlDistance_ValueChanged(object sender, System.EventArgs e)
		{
            doCalculations(CtlDistance.Value, CtlAngle.Value);
		}

		private void CtlAngle_ValueChanging(object sender, System.EventArgs e)
		{
            doCalculations(CtlDistance.Value, CtlAngle.Value);
		}

		private void CtlAngle_ValueChanged(object sender, System.EventArgs e)
		{
            doCalculations(CtlDistance.Value, CtlAngle.Value);
		}

        private void CmdAccept_Click(object sender, EventArgs e)
        {
            double dist = CtlDistance.Value;
            double angle = CtlAngle.Value;

            // A null result leaves the tool untouched, because polarToWC returns null when there
            // is no previous point or the view map is neither 2D nor 3D.
            Vector3 v = polarToWC(dist, angle);

            if (v != null)
            {
                ParentTool.CurrentTransferPoint.CopyValuesFrom(v);
                Tool.Result result = ParentTool.TransferPoint();
                ParentTool.HandleToolResult(result);
				ParentTool.UpdateAllViews(ViewUpdateReason.DrawCursor);
            }

            // Focus goes back to the distance editor so the next value can be typed straight away.
            bool b = CtlDistance.Focus();
        }

        private void CmdDone_Click(object sender, EventArgs e)
        {
            Tool.Result result = ParentTool.Finish(false);

            // GoOn means the tool keeps running, so it is only popped from the tool stack once
            // it has finished.
            if (ToolStack.Kind(result) != ToolStack.Kind(Tool.Result.NotDone))
            {
                Tool tool = ParentTool.Document.ToolStack.Pop(result);
            }
        }

        #endregion

        /// <summary>
        /// Convert polar coordinates to a point in wc.
        /// </summary>
        private Vector3 polarToWC(double dist, double angle)
        {
            INextPointTool nTool = ParentTool as INextPointTool;

            if (nTool != null)
            {
                Vector3 previousPoint = nTool.PreviousPoint;

                if (previousPoint == null)
                    return null;

                Vector2 pointDC = null;

                ViewMap2D viewMap2D = ParentTool.CurrentViewMap as ViewMap2D;

                if (viewMap2D != null)
                {
                    // In a 2D view the previous point is moved into view-manager coordinates, so
                    // the offset is applied in the view's plane and mapped back to world
                    // coordinates afterwards.
                    pointDC = new Vector2(viewMap2D.ViewMan2D.WCtoViewManC(previousPoint));
                }

                ViewMap3D viewMap3D = ParentTool.CurrentViewMap as ViewMap3D;

                if (viewMap3D != null)
                {
                    // In a 3D view the previous point's x and y are used as they are.
                    pointDC = new Vector2(previousPoint);
                }

                if (pointDC != null)
                {
                    // Offsets the point by dist along angle; for example, previous (2, 3) with
                    // dist 5 and angle 0 gives (7, 3).
                    Vector2 vect = new Vector2((pointDC.x + Util.Cos(angle) * dist), (pointDC.y + Util.Sin(angle) * dist));

                    Vector3 wcPoint = null;

                    if (viewMap2D != null)
                    {
                        wcPoint = viewMap2D.ViewMan2D.ViewManCtoWC(new Vector3(vect));
                    }

                    if (viewMap3D != null)
                    {
                        // The z value comes from the working plane's point, not from the previous
                        // point.
                        wcPoint = new Vector3(vect.x, vect.y, viewMap3D.WorkingPlane.PlanePoint.z);
                    }
                    return wcPoint;
                }
            }

            return null;
        }

        /// <summary>
        /// Update the current point whenever the values of distance or angle change.
        /// </summary>
        private void doCalculations(double dist, double angle)
        {
            Vector3 point = polarToWC(dist, angle);
            
            if(point != null)
            {
                // Only the cursor is replaced here; the point is transferred only by Accept.
                ParentTool.CurrentPoint.CopyValuesFrom(point);
				ParentTool.UpdateAllViews(ViewUpdateReason.ReplaceCursor);
            }
        }

		#region Designer-Code

		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(NextPointOptionsControl));
            this.CtlDistance = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ButtonAccept = new System.Windows.Forms.Button();
            this.CtlAngle = new Torvolio.CyGUI.Controls.NumericEditor();
            this.LblDistance = new Label();
            this.LblAngle = new Label();
            this.ButtonDone = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.CtlDistance)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.CtlAngle)).BeginInit();
            this.SuspendLayout();

            // CtlDistance
            this.CtlDistance.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.CtlDistance, A.PP.L(36653));
            this.CtlDistance.MinValue = -100;
            this.CtlDistance.Name = A.PP.L(36653);
            this.CtlDistance.Value = 1D;
            this.CtlDistance.ValueType = NumericValueType.WorldLength;
            this.CtlDistance.ValueChanging += new EventHandler(this.CtlDistance_ValueChanging);
            this.CtlDistance.ValueChanged += new EventHandler(this.CtlDistance_ValueChanged);

            //
            // CmdAccept
            //
            resources.ApplyResources(this.ButtonAccept, A.PP.L(36676));
            this.ButtonAccept.Name = A.PP.L(36676);
            this.ButtonAccept.Click += new System.EventHandler(this.CmdAccept_Click);

            
            // CtlAngle
            this.CtlAngle.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.CtlAngle, A.PP.L(10311));
            this.CtlAngle.MinValue = -100;
            this.CtlAngle.Name = A.PP.L(10311);
            this.CtlAngle.Value = 1;
            this.CtlAngle.ValueType = NumericValueType.Angle;
            this.CtlAngle.ValueChanging += new EventHandler(this.CtlAngle_ValueChanging);
            this.CtlAngle.ValueChanged += new EventHandler(this.CtlAngle_ValueChanged);
            
            // LblDistance
            resources.ApplyResources(LblDistance, A.PP.L(22925));
            LblDistance.Name = A.PP.L(22925);

            // LblAngle
            resources.ApplyResources(LblAngle, A.PP.L(23588));
            LblAngle.Name = A.PP.L(23588);

            //
            // ButtonDone
            //
            resources.ApplyResources(this.ButtonDone, A.PP.L(36693));
            this.ButtonDone.Name = A.PP.L(36693);
            this.ButtonDone.UseVisualStyleBackColor = true;
            this.ButtonDone.Click += new System.EventHandler(this.CmdDone_Click);
            

            this.Controls.Add(this.ButtonDone);
            this.Controls.Add(this.LblAngle);
            this.Controls.Add(this.LblDistance);
            this.Controls.Add(this.CtlAngle);
            this.Controls.Add(this.ButtonAccept);
            this.Controls.Add(this.CtlDistance);
			this.Name = A.PP.L(36712);
            resources.ApplyResources(this, A.PP.L(8086));
            ((System.ComponentModel.ISupportInitialize)(this.CtlDistance)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.CtlAngle)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
		}

		#endregion
	}
}
