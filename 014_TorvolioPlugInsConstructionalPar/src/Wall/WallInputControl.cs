/*
 * A Windows Forms options panel that lets the user type a distance and an angle for the next point
 * of the parent wall tool instead of picking it. The constructor seeds both editors from the tool
 * and stores three reference values that the later conversions depend on. Every edit in either
 * editor calls UpdatePreview, which computes a point with CalculatePoint and copies it into the
 * tool's LastTransferPoint so the views redraw. Enter in an editor or the enter button runs
 * ApplyInput, which commits the point through TransferPoint and closes the hosting form.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;

namespace Torvolio.PlugIns.ConstructionalParts.Wall
{
	public class WallInputControl : ToolOptionsControl
	{
		private Label lblDistance;
		private Label lblAngle;
		private Button btnDetails;
		private Button btnEnter;

		private bool detailsExpanded = false;
		private NumericEditor numDistance;
		private NumericEditor numAngle;
		private Button btnFocus;
		private Label lblTab;

		/// <summary>
		/// With a null tool the WallTool casts fail, so the distance editor keeps its default value
		/// and the tool angle falls back to 0.
		/// </summary>
		public WallInputControl() : this(null as INextPointTool)
		{
		}

		public WallInputControl(INextPointTool parentTool) : base(parentTool as Tool, true)
		{
			this.InitializeComponent();
			this.numDistance.LostFocus += new EventHandler(this.OnEditorLostFocus);
			this.numAngle.LostFocus += new EventHandler(this.OnEditorLostFocus);
			WallTool wallTool = parentTool as WallTool;
			if (wallTool != null)
			{
				this.numDistance.Value = wallTool.CurrentWallSideLength;
				// The offset is the gap between the tool's side length and the plain distance from
				// start point to current point. It is subtracted before any point is computed. For
				// example, with a side length of 5.2 and a distance of 5.0 the offset is 0.2, so
				// typing 6.2 places the point 6.0 away.
				this.distanceOffset = wallTool.CurrentWallSideLength - new Vector2(wallTool.CurrentPoint).GetDistanceTo(new Vector2(wallTool.StartPoint));
			}
			WallTool wallTool2 = parentTool as WallTool;
			double num;
			if (wallTool2 != null && wallTool2.AffectedWall != null)
			{
				// With an affected wall the shown angle is relative to that wall's center line;
				// otherwise it is relative to 0.
				num = Util.NormalizeAngle(wallTool2.AffectedWall.CenterLine.Angle);
			}
			else
			{
				num = 0.0;
			}
			INextPointTool nextPointTool = this.NextPointTool;
			double toolAngle = nextPointTool != null ? nextPointTool.CurrentAngle : 0.0;
			this.numAngle.Value = Util.NormalizeAngle(Util.NormalizeAngle(toolAngle) - num);
			this.initialToolAngle = toolAngle;
			// These two steps fold the shown angle into [0, π). For example, a tool angle of 4.0
			// against a wall at 0 is shown as 4.0 − π ≈ 0.858.
			if (this.numAngle.Value < 0.0)
			{
				this.numAngle.Value += 6.2831853071795862;
			}
			if (this.numAngle.Value >= 3.1415926535897931)
			{
				this.numAngle.Value -= 3.1415926535897931;
			}
			// CalculatePoint uses only the change from this folded value and adds it to
			// initialToolAngle, so the folding cancels out. Typing 1.0 in the example above gives
			// a direction of 4.0 + (1.0 − 0.858) ≈ 4.142.
			this.initialAngle = this.numAngle.Value;
			this.numAngle.EnterPressed += new EventHandler(this.OnEditorEnterPressed);
			this.numDistance.EnterPressed += new EventHandler(this.OnEditorEnterPressed);
		}

		private void OnEditorEnterPressed(Object sender, EventArgs e)
		{
			this.ApplyInput(sender, e);
		}

		private void OnEditorLostFocus(Object sender, EventArgs e)
		{
			// Remembers which editor was left last, so btnFocus_Click knows which editor to move
			// to.
			this.lastFocusedControl = (sender as Control);
		}

		public double CurrentDistance
		{
			get
			{
				return this.numDistance.Value;
			}
			set
			{
				this.numDistance.Value = value;
			}
		}

		public double CurrentAngle
		{
			get
			{
				return this.numAngle.Value;
			}
			set
			{
				this.numAngle.Value = value;
			}
		}

		private INextPointTool NextPointTool
		{
			get
			{
				return base.ParentTool as INextPointTool;
			}
		}

		private void numDistance_ValueChanging(Object sender, EventArgs e)
		{
			this.UpdatePreview(this.numDistance.Value, false);
		}

		private void numDistance_ValueChanged(Object sender, EventArgs e)
		{
			this.UpdatePreview(this.numDistance.Value, false);
		}

		private void numAngle_ValueChanging(Object sender, EventArgs e)
		{
			// The distance is passed here too, because CalculatePoint reads the angle editor
			// itself.
			this.UpdatePreview(this.numDistance.Value, false);
		}

		private void numAngle_ValueChanged(Object sender, EventArgs e)
		{
			this.UpdatePreview(this.numDistance.Value, false);
		}

		private void ApplyInput(Object sender, EventArgs e)
		{
			double num = this.numDistance.Value - this.distanceOffset;
			Vector3 vector = this.CalculatePoint(num);
			if (vector != null)
			{
				base.ParentTool.CurrentTransferPoint = vector;
				// Only x and y come from the typed input; the height stays at the tool's current
				// point.
				base.ParentTool.CurrentTransferPoint.z = base.ParentTool.CurrentPoint.z;
				base.ParentTool.TransferPoint();
				base.ParentTool.UpdateAllViews(ViewUpdateReason.PluginPaint);
			}
			// The form is closed even when no point could be computed.
			Form form = base.ParentForm;
			if (form != null)
			{
				form.Close();
			}
		}

		private void btnDetails_Click(object sender, EventArgs e)
		{
			this.detailsExpanded = !this.detailsExpanded;
			if (this.detailsExpanded)
			{
				// The height change must match the shrink done in WallInputControl_Load, or the
				// parent keeps growing or shrinking with each toggle.
				base.Parent.Height += this.panelTips.Height + 10;
				this.btnDetails.Image = ResourceHelper.LoadBitmap("btnExpandUpSmall");
				return;
			}
			base.Parent.Height -= this.panelTips.Height + 10;
			this.btnDetails.Image = ResourceHelper.LoadBitmap("btnExpandDownSmall");
		}

		/// <summary>
		/// Returns null when the tool is not a WallTool, has no previous point, or its view map is
		/// neither 2D nor 3D. In 2D the offset is applied in view-manager coordinates and the
		/// result is converted back to world coordinates. In 3D the offset is applied in x and y,
		/// and z comes from the working plane.
		/// </summary>
		private Vector3 CalculatePoint(double distance)
		{
			WallTool wallTool = base.ParentTool as WallTool;
			if (wallTool != null)
			{
				double num = this.numAngle.Value - this.initialAngle;
				double num2 = this.initialToolAngle + num;
				Vector3 previousPoint = wallTool.PreviousPoint;
				if (previousPoint == null)
				{
					return null;
				}
				Vector2 vector = null;
				ViewMap2D viewMap2D = base.ParentTool.CurrentViewMap as ViewMap2D;
				if (viewMap2D != null)
				{
					vector = new Vector2(viewMap2D.ViewMan2D.WCtoViewManC(previousPoint));
				}
				ViewMap3D viewMap3D = base.ParentTool.CurrentViewMap as ViewMap3D;
				if (viewMap3D != null)
				{
					vector = new Vector2(previousPoint);
				}
				if (vector != null)
				{
					Vector2 vector2 = new Vector2(vector.x + Util.Cos(num2) * distance, vector.y + Util.Sin(num2) * distance);
					Vector3 vector3 = null;
					if (viewMap2D != null)
					{
						vector3 = viewMap2D.ViewMan2D.ViewManCtoWC(new Vector3(vector2));
					}
					if (viewMap3D != null)
					{
						vector3 = new Vector3(vector2.x, vector2.y, viewMap3D.WorkingPlane.PlanePoint.z);
					}
					// While input is frozen, the unit direction from the previous point to the new
					// point is written into the tool's InputDirection.
					if (wallTool.FreezeInput)
					{
						Vector2 vector4;
						if (viewMap3D != null)
						{
							vector4 = new Vector2(vector3);
						}
						else
						{
							vector4 = new Vector2(viewMap2D.ViewMan2D.WCtoViewManC(vector3));
						}
						if (viewMap3D != null)
						{
							vector2 = new Vector2(wallTool.PreviousPoint);
						}
						else
						{
							vector2 = new Vector2(viewMap2D.ViewMan2D.WCtoViewManC(wallTool.PreviousPoint));
						}
						CyMath.Geo2D.Line2 line = new CyMath.Geo2D.Line2(vector2, vector4);
						if (wallTool.InputDirection != null)
						{
							wallTool.InputDirection.CopyValuesFrom(line.p2.SubtractNormalized(line.p1));
						}
					}
					return vector3;
				}
			}
			return null;
		}

		private void UpdatePreview(double distance, bool forceTransferPoint = false)
		{
			distance -= this.distanceOffset;
			// This tests the raw editor value, not the offset-adjusted one, so a distance of 1e-5
			// or less updates no preview and triggers no redraw.
			if (this.numDistance.Value > 1E-05)
			{
				if (forceTransferPoint)
				{
					base.ParentTool.TransferPoint();
				}
				else
				{
					Vector3 vector = this.CalculatePoint(distance);
					if (vector != null)
					{
						base.ParentTool.LastTransferPoint.CopyValuesFrom(vector);
					}
				}
				base.ParentTool.UpdateAllViews(ViewUpdateReason.PluginPaint);
				base.ParentTool.UpdateAllViews(ViewUpdateReason.MoveLast3DPointCalculations);
			}
		}

		private void OnMouseEnterControl(object sender, EventArgs e)
		{
			base.ParentTool.UpdateAllViews(ViewUpdateReason.MoveLast3DPointCalculations);
		}

		private void btnFocus_Click(object sender, EventArgs e)
		{
			// Toggles the focus between the two editors and selects the text of the one that
			// receives it.
			if (this.lastFocusedControl == this.numDistance)
			{
				this.numAngle.Focus();
				this.numAngle.SelectText();
				return;
			}
			this.numDistance.Focus();
			this.numDistance.SelectText();
		}

		public override void SetFocus()
		{
			this.Focus();
			this.numDistance.Focus();
			this.numDistance.SelectText();
			// Recording the distance editor here makes the first btnFocus click go to the angle
			// editor.
			this.lastFocusedControl = this.numDistance;
		}

		public override void ParentClosing(FormClosingEventArgs e)
		{
			// Only a user close resets the tool: its count goes to 0 and its start point is
			// transferred.
			if (e.CloseReason == CloseReason.UserClosing)
			{
				WallTool wallTool = base.ParentTool as WallTool;
				if (wallTool != null)
				{
					wallTool.Count = 0;
					base.ParentTool.CurrentTransferPoint = wallTool.StartPoint;
					base.ParentTool.TransferPoint();
				}
			}
		}

		private void WallInputControl_Load(Object sender, EventArgs e)
		{
			// Starts with the tips panel collapsed, which matches detailsExpanded being false.
			this.Parent.Height -= this.panelTips.Height + 10;
			this.SetFocus();
		}

		/// <summary>
		/// The angle editor is limited to ±2π; the distance editor uses the Length value type.
		/// </summary>
		private void InitializeComponent()
		{
			ComponentResourceManager componentResourceManager = new ComponentResourceManager(typeof(WallInputControl));
			this.btnEnter = new Button();
			this.lblDistance = new Label();
			this.lblAngle = new Label();
			this.btnDetails = new Button();
			this.btnFocus = new Button();
			this.lblTab = new Label();
			this.panelTips = new System.Windows.Forms.Panel();
			this.lbl3 = new Label();
			this.rTxtTip3 = new TextVariableRichTextBox();
			this.rTxtTip2 = new TextVariableRichTextBox();
			this.rTxtTip1 = new TextVariableRichTextBox();
			this.label2 = new Label();
			this.label1 = new Label();
			this.numAngle = new NumericEditor();
			this.numDistance = new NumericEditor();
			this.grpWallProperties = new System.Windows.Forms.GroupBox();
			this.panelTips.SuspendLayout();
			((ISupportInitialize)this.numAngle).BeginInit();
			((ISupportInitialize)this.numDistance).BeginInit();
			this.grpWallProperties.SuspendLayout();
			base.SuspendLayout();
			this.btnEnter.DialogResult = DialogResult.OK;
			componentResourceManager.ApplyResources(this.btnEnter, "btnEnter");
			this.btnEnter.Name = "btnEnter";
			this.btnEnter.Click += new EventHandler(this.ApplyInput);
			componentResourceManager.ApplyResources(this.lblDistance, "lblDistance");
			this.lblDistance.Name = "lblDistance";
			componentResourceManager.ApplyResources(this.lblAngle, "lblAngle");
			this.lblAngle.Name = "lblAngle";
			this.btnDetails.FlatAppearance.BorderSize = 0;
			componentResourceManager.ApplyResources(this.btnDetails, "btnDetails");
			this.btnDetails.Name = "btnDetails";
			this.btnDetails.UseVisualStyleBackColor = true;
			this.btnDetails.Click += new EventHandler(this.btnDetails_Click);
			this.btnFocus.FlatAppearance.BorderSize = 0;
			componentResourceManager.ApplyResources(this.btnFocus, "btnFocus");
			this.btnFocus.Name = "btnFocus";
			this.btnFocus.Click += new EventHandler(this.btnFocus_Click);
			componentResourceManager.ApplyResources(this.lblTab, "lblTab");
			this.lblTab.Name = "lblTab";
			this.panelTips.BackColor = Color.Beige;
			this.panelTips.BorderStyle = BorderStyle.Fixed3D;
			this.panelTips.Controls.Add(this.lbl3);
			this.panelTips.Controls.Add(this.rTxtTip3);
			this.panelTips.Controls.Add(this.rTxtTip2);
			this.panelTips.Controls.Add(this.rTxtTip1);
			this.panelTips.Controls.Add(this.label2);
			this.panelTips.Controls.Add(this.label1);
			componentResourceManager.ApplyResources(this.panelTips, "panelTips");
			this.panelTips.Name = "panelTips";
			componentResourceManager.ApplyResources(this.lbl3, "lbl3");
			this.lbl3.Name = "lbl3";
			this.rTxtTip3.BackColor = Color.Beige;
			this.rTxtTip3.BorderStyle = BorderStyle.None;
			componentResourceManager.ApplyResources(this.rTxtTip3, "rTxtTip3");
			this.rTxtTip3.Name = "rTxtTip3";
			this.rTxtTip3.ReadOnly = true;
			this.rTxtTip2.BackColor = Color.Beige;
			this.rTxtTip2.BorderStyle = BorderStyle.None;
			componentResourceManager.ApplyResources(this.rTxtTip2, "rTxtTip2");
			this.rTxtTip2.Name = "rTxtTip2";
			this.rTxtTip2.ReadOnly = true;
			this.rTxtTip1.BackColor = Color.Beige;
			this.rTxtTip1.BorderStyle = BorderStyle.None;
			componentResourceManager.ApplyResources(this.rTxtTip1, "rTxtTip1");
			this.rTxtTip1.Name = "rTxtTip1";
			this.rTxtTip1.ReadOnly = true;
			componentResourceManager.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			componentResourceManager.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			this.numAngle.BackColor = Color.Transparent;
			this.numAngle.LabelVisibility = LabelVisibility.Invisible;
			componentResourceManager.ApplyResources(this.numAngle, "numAngle");
			this.numAngle.MaxValue = 6.2831853071795862;
			this.numAngle.MinValue = -6.2831853071795862;
			this.numAngle.Name = "numAngle";
			this.numAngle.Value = 6.2831853071795862;
			this.numAngle.ValueType = NumericValueType.Double;
			this.numAngle.ValueChanging += new EventHandler(this.numAngle_ValueChanging);
			this.numAngle.ValueChanged += new EventHandler(this.numAngle_ValueChanged);
			this.numDistance.BackColor = Color.Transparent;
			this.numDistance.LabelVisibility = LabelVisibility.Invisible;
			componentResourceManager.ApplyResources(this.numDistance, "numDistance");
			this.numDistance.Name = "numDistance";
			this.numDistance.ValueType = NumericValueType.Length;
			this.numDistance.ValueChanging += new EventHandler(this.numDistance_ValueChanging);
			this.numDistance.ValueChanged += new EventHandler(this.numDistance_ValueChanged);
			this.grpWallProperties.Controls.Add(this.lblDistance);
			this.grpWallProperties.Controls.Add(this.lblAngle);
			this.grpWallProperties.Controls.Add(this.lblTab);
			this.grpWallProperties.Controls.Add(this.btnEnter);
			this.grpWallProperties.Controls.Add(this.numDistance);
			this.grpWallProperties.Controls.Add(this.btnFocus);
			this.grpWallProperties.Controls.Add(this.numAngle);
			componentResourceManager.ApplyResources(this.grpWallProperties, "grpWallProperties");
			this.grpWallProperties.Name = "grpWallProperties";
			this.grpWallProperties.TabStop = false;
			componentResourceManager.ApplyResources(this, "$this");
			base.Controls.Add(this.grpWallProperties);
			base.Controls.Add(this.panelTips);
			base.Controls.Add(this.btnDetails);
			base.Name = "WallInputControl";
			base.Load += new EventHandler(this.WallInputControl_Load);
			this.MouseEnter += new EventHandler(this.OnMouseEnterControl);
			this.panelTips.ResumeLayout(false);
			this.panelTips.PerformLayout();
			((ISupportInitialize)this.numAngle).EndInit();
			((ISupportInitialize)this.numDistance).EndInit();
			this.grpWallProperties.ResumeLayout(false);
			this.grpWallProperties.PerformLayout();
			base.ResumeLayout(false);
		}

		private Label lbl3;

		private TextVariableRichTextBox rTxtTip3;

		private TextVariableRichTextBox rTxtTip2;

		private TextVariableRichTextBox rTxtTip1;

		private Label label2;

		private Label label1;

		private GroupBox grpWallProperties;

		private System.Windows.Forms.Panel panelTips;

		private System.Windows.Forms.Control lastFocusedControl;

		/// <summary>
		/// The three reference values are set only in the constructor and stay fixed for the
		/// lifetime of the control.
		/// </summary>
		private readonly double distanceOffset;

		private readonly double initialAngle;

		private readonly double initialToolAngle;
	}
}
