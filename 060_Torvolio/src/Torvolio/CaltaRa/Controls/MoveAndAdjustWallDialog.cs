/*
 * Edits a wall's length and, when the wall runs within about one degree of a horizontal or
 * vertical axis, offers to rotate it onto that axis. Initialize must run first: it stores the wall
 * and change-button index, fills the length box and sizes the form to show or hide the adjust
 * controls. The adjust button rotates the wall, reloads the length, sets Adjusted and closes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;

namespace Torvolio.CaltaRa.Controls
{
    public class MoveAndAdjustWallDialog : CyDialog
    {
        /// <summary>
        /// Set only by Initialize; btnAdjust_Click dereferences it.
        /// </summary>
        private BaseWall wall;
        private int buttonIndex;

        private IContainer components;
        private NumericEditor numLength;
        private Label lblChangeType;
        private Label lblAdjustMsg;
        private Button btnAdjust;
        private PictureBox pictureBox10;

        public MoveAndAdjustWallDialog()
        {
            InitializeComponent();
        }

        public void Initialize(BaseWall wall, double length, int buttonIndex)
        {
            this.numLength.Value = length;
            this.wall = wall;
            this.buttonIndex = buttonIndex;

            double[] baseAngles = new double[7]
            {
                -4.71238898038469,
                -3.141592653589793,
                -1.5707963267948966,
                0.0,
                1.5707963267948966,
                3.141592653589793,
                4.71238898038469
            };

            // An angle within 1e-8 radians of an axis needs no adjustment, so the search below is
            // skipped.
            bool canAdjust = !baseAngles.Any(b => Math.Abs(wall.Direction.Angle - b) < 1e-08);

            if (canAdjust)
            {
                canAdjust = false;
                for (int i = 0; i < baseAngles.Length; i++)
                {
                    Vector3 vector = new Vector3(Vector2.Vector2FromAngle(baseAngles[i]));
                    // A dot product near zero means the wall is nearly perpendicular to this axis,
                    // so nearly along the neighbouring one; |da| is shown in degrees as if it were
                    // the deviation in radians.
                    double da = Vector3.DotProduct(wall.Direction, vector);
                    if (Math.Abs(da) <= (Math.PI / 180.0))
                    {
                        canAdjust = true;
                        this.lblAdjustMsg.Text = string.Format(
                            this.lblAdjustMsg.Text,
                            Util.Round(Util.RadiansToDegrees(Util.Abs(da)), 2));
                        break;
                    }
                }
            }

            // The 90-pixel height hides the adjust controls; 270 shows them.
            base.Height = canAdjust ? 270 : 90;
        }

        public double Length => this.numLength.Value;

        private void btnAdjust_Click(object sender, EventArgs e)
        {
            double[] targetAngles = new double[7]
            {
                -270.0,
                -180.0,
                -90.0,
                0.0,
                90.0,
                180.0,
                270.0
            };

            double currentAngle = Util.RadiansToDegrees(this.wall.Direction.Angle);

            // One degree: a wall at 90.4° matches target 90, giving adjustAngle of 0.4° (about
            // 0.00698 rad).
            double epsilonDeg = Util.RadiansToDegrees(0.017453292519943295);
            // Angles at or below -359° are wrapped up by 360 so they can match a target.
            if (currentAngle <= -360.0 + epsilonDeg)
                currentAngle += 360.0;

            // Stays zero when no target is within one degree, so the rotation turns the wall by
            // nothing.
            double adjustAngle = 0.0;
            for (int i = 0; i < targetAngles.Length; i++)
            {
                if (targetAngles[i] + epsilonDeg >= currentAngle && targetAngles[i] - epsilonDeg <= currentAngle)
                {
                    double difference = (currentAngle - targetAngles[i]);
                    adjustAngle = Util.DegreesToRadians(difference);
                    break;
                }
            }

            this.lblAdjustMsg.Text = string.Format(
                this.lblAdjustMsg.Text,
                Util.RadiansToDegrees(adjustAngle));

            this.wall.Document.RotateObject(this.wall, this.wall.CenterLine.p1, Vector3.unitZ, adjustAngle, true);

            // The length box keeps its value unless the button exists and its Data is an
            // action-and-line pair.
            if (this.wall.ChangeButtons.Count > this.buttonIndex)
            {
                object buttonData = this.wall.ChangeButtons[this.buttonIndex].Data;
                if (buttonData is KeyValuePair<ButtonAction, Torvolio.CyMath.Geo2D.Line2> pair)
                    this.numLength.Value = pair.Value.Length;
            }

            this.lblAdjustMsg.Text = Resources.Strings.strWallAdjusted;

            this.btnAdjust.Enabled = false;
            this.Adjusted = true;
            this.Close();
        }

        public bool Adjusted { get; set; }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(MoveAndAdjustWallDialog));
            this.numLength = new NumericEditor();
            this.lblChangeType = new Label();
            this.lblAdjustMsg = new Label();
            this.btnAdjust = new Button();
            this.pictureBox10 = new PictureBox();
            ((ISupportInitialize)this.numLength).BeginInit();
            ((ISupportInitialize)this.pictureBox10).BeginInit();
            this.SuspendLayout();
            // 
            // numLength
            // 
            this.numLength.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numLength, "numLength");
            this.numLength.Name = "numLength";
            this.numLength.ValueType = NumericValueType.Length;
            // 
            // lblChangeType
            // 
            resources.ApplyResources(this.lblChangeType, "lblChangeType");
            this.lblChangeType.Name = "lblChangeType";
            // 
            // lblAdjustMsg
            // 
            resources.ApplyResources(this.lblAdjustMsg, "lblAdjustMsg");
            this.lblAdjustMsg.Name = "lblAdjustMsg";
            // 
            // btnAdjust
            // 
            resources.ApplyResources(this.btnAdjust, "btnAdjust");
            this.btnAdjust.Name = "btnAdjust";
            this.btnAdjust.UseVisualStyleBackColor = true;
            this.btnAdjust.Click += new EventHandler(this.btnAdjust_Click);
            // 
            // pictureBox10
            // 
            resources.ApplyResources(this.pictureBox10, "pictureBox10");
            this.pictureBox10.Name = "pictureBox10";
            this.pictureBox10.TabStop = false;
            // 
            // MoveAndAdjustWallDialog
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.pictureBox10);
            this.Controls.Add(this.btnAdjust);
            this.Controls.Add(this.lblAdjustMsg);
            this.Controls.Add(this.lblChangeType);
            this.Controls.Add(this.numLength);
            this.FormBorderStyle = FormBorderStyle.SizableToolWindow;
            this.Name = "MoveAndAdjustWallDialog";
            this.ShowIcon = false;
            this.Controls.SetChildIndex(this.numLength, 0);
            this.Controls.SetChildIndex(this.lblChangeType, 0);
            this.Controls.SetChildIndex(this.lblAdjustMsg, 0);
            this.Controls.SetChildIndex(this.btnAdjust, 0);
            this.Controls.SetChildIndex(this.pictureBox10, 0);
            ((ISupportInitialize)this.numLength).EndInit();
            ((ISupportInitialize)this.pictureBox10).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
