/*
 * A dialog that links a measured length, a new length and a scale factor, keeping the factor equal
 * to the new length divided by the measured length. The constructor fills both length boxes with
 * the given value, so the factor starts at 1. Leaving the new-length box recomputes the factor,
 * and leaving the factor box recomputes the new length. ScalFactor exposes the last factor, and
 * m_dMeasuredLen holds the new length after construction.
 */
using System;
using System.Windows.Forms;

using Brivelin.CyCore;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Enumerations;

using Brivelin.CyCore.Graphics2D;
using Brivelin.CyCore.V2D;

using Brivelin.CyMath;
using Brivelin.PrilaZo;

using Brivelin.CyGUI.Base;

using Brivelin.CyCore.UndoRedo;

using Brivelin.CyCore.Tools;
using Brivelin.CyCore.Tools.ToolSteps;

using Brivelin.CyCore.DxfDwg;
using MelviZa.Dxf;

using Brivelin.CyGUI.CPL;

using Brivelin.CyCore.GUI.Toolbars;
using Brivelin.PrilaZo.DesignUtilsUI;

using Brivelin.CyAEC;
namespace Brivelin.Plugins.C1DxfDwg
{
    public class ScaleDlg : CyDialog
    {

        #region ToolParameters
        /// <summary>
        /// Holds the value last set as the new length, which Recalc_ScalFactor divides by the
        /// measured box.
        /// </summary>
        private double m_dMeasuredLen = 0;
        private double m_dScalFactor = 1.0;
        public double ScalFactor
        {
            get { return m_dScalFactor; }
        }
        #endregion

        #region Controls
        private System.ComponentModel.IContainer components = null;
        private Infragistics.Win.Misc.UltraLabel lblMeasuredLen;
        private Brivelin.AECPlus.Tools.BatiNumericBox uneMeasuredLen;
        private Brivelin.AECPlus.Tools.BatiNumericBox uneNewLen;
        private Infragistics.Win.Misc.UltraLabel lblNewLen;
        private Brivelin.AECPlus.Tools.BatiNumericBox uneScalFactor;
        private Infragistics.Win.Misc.UltraLabel lblScalFactor;
        #endregion

        #region Ctor
        public ScaleDlg(double dMeasuredLen)
        {
            InitializeComponent();
            m_dMeasuredLen = dMeasuredLen;

            uneMeasuredLen.Value = uneNewLen.Value = m_dMeasuredLen;
            bool bRes = Recalc_ScalFactor();
        }
        #endregion

        #region Locals
        private bool Recalc_ScalFactor()
        {
            try
            {
                // A measured length within 1e-05 of zero leaves the factor unchanged and returns
                // false, which avoids dividing by zero; for example, measured 2.5 and new 5 give a
                // factor of 2.
                if (Math.Abs(uneMeasuredLen.Value) > 1e-05)
                {
                    double dLen = uneMeasuredLen.Value;
                    uneScalFactor.Value = m_dScalFactor = m_dMeasuredLen / dLen;
                    return true;
                }
                else
                    return false;
            }
            catch (Exception exception)
            {
                Logging.Log(this, exception.StackTrace, LoggingType.Error);
                return false;
            }
        }
        private bool Recalc_ScalLen()
        {
            try
            {
                // A factor within 1e-05 of zero leaves the new length unchanged; for example,
                // measured 4 with factor 0.5 gives a new length of 2, written to both the box and
                // m_dMeasuredLen.
                if (Math.Abs(m_dScalFactor) > 1e-05)
                {
                    uneNewLen.Value = m_dMeasuredLen = uneMeasuredLen.Value * m_dScalFactor;
                    return true;
                }
                else
                    return false;
            }
            catch (Exception exception)
            {
                Logging.Log(this, exception.StackTrace, LoggingType.Error);
                return false;
            }
        }
        #endregion

        private void OnMeagurement_LeaveField(object aSender, EventArgs aEvents)
        {
            try
            {
                // Recalculates only when the value changed, so leaving the box untouched keeps the
                // current factor.
                if (!uneNewLen.Value.Equals(m_dMeasuredLen))
                {
                    m_dMeasuredLen = uneNewLen.Value;
                    Recalc_ScalFactor();
                }
            }
            catch (Exception execption)
            {
                Logging.Log(this, execption.StackTrace, LoggingType.Error);
            }
        }
        private void OnScalFactor_LeaveField(object aSender, EventArgs aEvents)
        {
            try
            {
                // Only a changed factor recomputes the new length from the measured box.
                if (!uneScalFactor.Value.Equals(m_dScalFactor))
                {
                    m_dScalFactor = uneScalFactor.Value;
                    bool bRes = Recalc_ScalLen();
                }
            }
            catch (Exception execption)
            {
                Logging.Log(this, execption.StackTrace, LoggingType.Error);
            }
        }

        protected override void Dispose(bool disposing)
        {
            // The container is released only on an explicit dispose.
            if (disposing && components != null)
                components.Dispose();

            base.Dispose(disposing);
        }

        #region Designer
        /// <summary>
        /// Only the new-length and factor boxes get Leave handlers, so an edit to the measured box
        /// takes effect only when one of them is left again. All three boxes accept -9999 to 9999
        /// and start at 1, and the factor box shows six decimals.
        /// </summary>
        private void InitializeComponent()
        {
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ScaleDlg));
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
            this.lblMeasuredLen = new Infragistics.Win.Misc.UltraLabel();
            this.uneMeasuredLen = new Brivelin.AECPlus.Tools.BatiNumericBox();
            this.uneNewLen = new Brivelin.AECPlus.Tools.BatiNumericBox();
            this.lblNewLen = new Infragistics.Win.Misc.UltraLabel();
            this.uneScalFactor = new Brivelin.AECPlus.Tools.BatiNumericBox();
            this.lblScalFactor = new Infragistics.Win.Misc.UltraLabel();
            ((System.ComponentModel.ISupportInitialize)(this.uneMeasuredLen)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.uneNewLen)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.uneScalFactor)).BeginInit();
            this.SuspendLayout();
            // 
            // lblMeasuredLen
            // 
            resources.ApplyResources(appearance1, "appearance1");
            this.lblMeasuredLen.Appearance = appearance1;
            resources.ApplyResources(this.lblMeasuredLen, "lblMeasuredLen");
            this.lblMeasuredLen.Name = "lblMeasuredLen";
            // 
            // uneMeasuredLen
            // 
            this.uneMeasuredLen.BackColor = System.Drawing.SystemColors.Control;
            this.uneMeasuredLen.BatiValueType = Brivelin.AECPlus.Tools.eBatiNumericValueType.Length;
            resources.ApplyResources(this.uneMeasuredLen, "uneMeasuredLen");
            this.uneMeasuredLen.MaxValue = 9999D;
            this.uneMeasuredLen.MinValue = -9999D;
            this.uneMeasuredLen.Name = "uneMeasuredLen";
            this.uneMeasuredLen.Value = 1D;
            this.uneMeasuredLen.ValueType = Brivelin.CyGUI.Controls.NumericValueType.Length;
            // 
            // uneNewLen
            // 
            this.uneNewLen.BackColor = System.Drawing.SystemColors.Control;
            this.uneNewLen.BatiValueType = Brivelin.AECPlus.Tools.eBatiNumericValueType.Length;
            resources.ApplyResources(this.uneNewLen, "uneNewLen");
            this.uneNewLen.MaxValue = 9999D;
            this.uneNewLen.MinValue = -9999D;
            this.uneNewLen.Name = "uneNewLen";
            this.uneNewLen.Value = 1D;
            this.uneNewLen.ValueType = Brivelin.CyGUI.Controls.NumericValueType.Length;
            this.uneNewLen.Leave += new System.EventHandler(this.OnMeagurement_LeaveField);
            // 
            // lblNewLen
            // 
            resources.ApplyResources(appearance2, "appearance2");
            this.lblNewLen.Appearance = appearance2;
            resources.ApplyResources(this.lblNewLen, "lblNewLen");
            this.lblNewLen.Name = "lblNewLen";
            // 
            // uneScalFactor
            // 
            this.uneScalFactor.BackColor = System.Drawing.SystemColors.Control;
            this.uneScalFactor.BatiValueType = Brivelin.AECPlus.Tools.eBatiNumericValueType.None;
            this.uneScalFactor.DecimalPlaces = 6;
            resources.ApplyResources(this.uneScalFactor, "uneScalFactor");
            this.uneScalFactor.MaxValue = 9999D;
            this.uneScalFactor.MinValue = -9999D;
            this.uneScalFactor.Name = "uneScalFactor";
            this.uneScalFactor.Value = 1D;
            this.uneScalFactor.Leave += new System.EventHandler(this.OnScalFactor_LeaveField);
            // 
            // lblScalFactor
            // 
            resources.ApplyResources(appearance3, "appearance3");
            this.lblScalFactor.Appearance = appearance3;
            resources.ApplyResources(this.lblScalFactor, "lblScalFactor");
            this.lblScalFactor.Name = "lblScalFactor";
            // 
            // ScaleDlg
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.uneScalFactor);
            this.Controls.Add(this.lblScalFactor);
            this.Controls.Add(this.uneNewLen);
            this.Controls.Add(this.lblNewLen);
            this.Controls.Add(this.uneMeasuredLen);
            this.Controls.Add(this.lblMeasuredLen);
            this.Name = "ScaleDlg";
            this.Controls.SetChildIndex(this.lblMeasuredLen, 0);
            this.Controls.SetChildIndex(this.uneMeasuredLen, 0);
            this.Controls.SetChildIndex(this.lblNewLen, 0);
            this.Controls.SetChildIndex(this.uneNewLen, 0);
            this.Controls.SetChildIndex(this.lblScalFactor, 0);
            this.Controls.SetChildIndex(this.uneScalFactor, 0);
            ((System.ComponentModel.ISupportInitialize)(this.uneMeasuredLen)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.uneNewLen)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.uneScalFactor)).EndInit();
            this.ResumeLayout(false);
        }
        #endregion
    }
}
