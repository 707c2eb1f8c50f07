/*
 * Provides a dialog page for editing a bar's start and end point, plus four flags that each fix a
 * single coordinate. The page works on a BaseBarProperties object supplied as Data.
 * UpdateDialogData(false) copies Bar's positions and flags into the numeric editors and check
 * boxes, and UpdateDialogData(true) writes them back. The parameterless constructor builds every
 * control, while the preInitialize path only reads the page size and caption from the resources. A
 * flag set for the length of each copy stops copies from nesting.
 */
using System;
using System.Resources;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CaltaRa.Controls.OpeningConstruction;

namespace Torvolio.CaltaRa.Controls
{
	/// <summary>
	/// Dialogseite zur Eingabe von Start- und Endpunkt eines Stabes.
	/// </summary>
	public partial class BaseBarPropertiesPage : Torvolio.CyGUI.Base.CyUserDialogPage
	{
    // ------------------------------
    #region Controls
		private Infragistics.Win.Misc.UltraGroupBox grpStart;
		/// <summary>
		/// Editors for the start coordinates; InitializeControls gives them double values, a
		/// minimum of -100 and an initial value of 1 before any data is loaded.
		/// </summary>
		private	NumericEditor	numStartX;
		private System.Windows.Forms.Label lblStartX;
		private	NumericEditor	numStartY;
		/// <summary>
		/// Mirror Bar.FixStartPosX and FixStartPosY; UpdateDialogData copies the checked state in
		/// both directions without further checks.
		/// </summary>
		private System.Windows.Forms.CheckBox chkStartXFix;
		private System.Windows.Forms.Label lblStartY;
		private System.Windows.Forms.CheckBox chkStartYFix;
		/// <summary>
		/// End-point counterparts of the start controls, mapped to Bar.EndPos and the FixEndPos
		/// flags.
		/// </summary>
		private Infragistics.Win.Misc.UltraGroupBox grpEnd;
		private System.Windows.Forms.CheckBox chkEndYFix;
		private System.Windows.Forms.CheckBox chkEndXFix;
		private System.Windows.Forms.Label lblEndY;
		private	NumericEditor	numEndY;
		private	NumericEditor	numEndX;
		private System.Windows.Forms.Label lblEndX;
		/// <summary>
		/// Released by Dispose(true) only when it holds a container.
		/// </summary>
		private readonly System.ComponentModel.Container components;
		#endregion
    // ------------------------------
    #region Construction
    public BaseBarPropertiesPage(): this(false){
		}
		/// <summary>
		/// With preInitialize true, no child control is created; only preInitialized, preInitSize
		/// and preInitText are set, so every control field stays null.
		/// </summary>
		public BaseBarPropertiesPage(bool preInitialize) {
			if (preInitialize) {
				// The designer can not handle derived classes of CyUserDialogPage.
				// Therefore, the constructor can be instructed to only set the size of
				// the control from the resources.
				base.preInitialized=true;
				ResourceManager rm=new ResourceManager(typeof(BaseBarPropertiesPage));
				// GetObject returns object and the cast unboxes it to Size, so a missing
				// "$this.Size" entry yields null and the cast throws a NullReferenceException.
				preInitSize=(System.Drawing.Size)rm.GetObject("$this.Size");	// make the page big enough for all controls
				preInitText=rm.GetString("$this.Text");
				// Returning here skips InitializeControls.
				return;
			}
			
			InitializeControls();
		}
		#endregion
    // ------------------------------
    #region Clean up

		/// <summary>
		/// Bereinigung aller verwendeten Ressourcen.
		/// </summary>
		protected override void Dispose(bool disposing) {
			// Managed components are released only on a disposing call; the base call runs in both
			// cases.
			if (disposing) {
				if (components != null) {
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}
		#endregion

    // ------------------------------
    #region UpdateDialogData
		/// <summary>
		/// Schreibt Dialogdaten in die Control-Felder (updateDialogData==false)
		/// bzw. aus den Feldern raus (updateDialogData==true).
		/// </summary>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData) {
			// A call made while a copy is still running returns Cancel and leaves both the data
			// and the controls unchanged.
			if (updatingDialogData) return UpdateDialogDataResult.Cancel;
			// Any Data that is null or not a BaseBarProperties yields UnknownData before the guard
			// flag is touched.
			BaseBarProperties targetData=this.Data as BaseBarProperties;
			if (targetData==null) return UpdateDialogDataResult.UnknownData;
			
			updatingDialogData=true;

			UpdateDialogDataResult res;
			
			// false copies data into the controls; for example, StartPos (2.5, 0) shows 2.5 in
			// numStartX and 0 in numStartY.
			if (!updateDialogData) {
				// Daten => Eingabecontrol:
				this.numStartX.Value = targetData.Bar.StartPos.x;
				this.numStartY.Value = targetData.Bar.StartPos.y;
				this.numEndX.Value   = targetData.Bar.EndPos.x;
				this.numEndY.Value   = targetData.Bar.EndPos.y;
				this.chkStartXFix.Checked = targetData.Bar.FixStartPosX;
				this.chkStartYFix.Checked = targetData.Bar.FixStartPosY;
				this.chkEndXFix.Checked   = targetData.Bar.FixEndPosX;
				this.chkEndYFix.Checked   = targetData.Bar.FixEndPosY;
				
				res=UpdateDialogDataResult.UpdatedControl;
				
			} else {
				// Eingabecontrol => Daten:
				targetData.Bar.StartPos.x = numStartX.Value;
				targetData.Bar.StartPos.y = numStartY.Value;
				targetData.Bar.EndPos.x   = numEndX.Value;
				targetData.Bar.EndPos.y   = numEndY.Value;
				targetData.Bar.FixStartPosX = chkStartXFix.Checked;
				targetData.Bar.FixStartPosY = chkStartYFix.Checked;
				targetData.Bar.FixEndPosX   = chkEndXFix.Checked;
				targetData.Bar.FixEndPosY   = chkEndYFix.Checked;
				
				res=UpdateDialogDataResult.UpdatedDialoglData;
			}
			
			// Cleared only after all eight values are copied, so any nested call during the copy
			// still sees it set.
			updatingDialogData=false;
			
			return res;
		}
		#endregion
    
    // ------------------------------
    #region Windows Form Designer generated code
    /// <summary> 
    /// Erforderliche Methode für die Designerunterstützung. 
    /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
    /// </summary>
    private void InitializeControls()
    {
      // Layout and localized text are looked up by the names passed to ApplyResources, so each
      // name must match a resource key.
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BaseBarPropertiesPage));
      this.grpStart = new Infragistics.Win.Misc.UltraGroupBox();
      this.chkStartYFix = new System.Windows.Forms.CheckBox();
      this.chkStartXFix = new System.Windows.Forms.CheckBox();
      this.lblStartY = new System.Windows.Forms.Label();
      this.numStartY = new Torvolio.CyGUI.Controls.NumericEditor();
      this.numStartX = new Torvolio.CyGUI.Controls.NumericEditor();
      this.lblStartX = new System.Windows.Forms.Label();
      this.grpEnd = new Infragistics.Win.Misc.UltraGroupBox();
      this.chkEndYFix = new System.Windows.Forms.CheckBox();
      this.chkEndXFix = new System.Windows.Forms.CheckBox();
      this.lblEndY = new System.Windows.Forms.Label();
      this.numEndY = new Torvolio.CyGUI.Controls.NumericEditor();
      this.numEndX = new Torvolio.CyGUI.Controls.NumericEditor();
      this.lblEndX = new System.Windows.Forms.Label();
      ((System.ComponentModel.ISupportInitialize)(this.grpStart)).BeginInit();
      // Together with the BeginInit calls, this keeps the groups, the editors and the page in
      // initialization mode while children are added; EndInit and ResumeLayout undo it at the end.
      this.grpStart.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.numStartY)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numStartX)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.grpEnd)).BeginInit();
      this.grpEnd.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.numEndY)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numEndX)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
      this.SuspendLayout();
      // 
      // grpStart
      // 
      this.grpStart.Controls.Add(this.chkStartYFix);
      // The start group holds both check boxes, both labels and both editors for the start point.
      this.grpStart.Controls.Add(this.chkStartXFix);
      this.grpStart.Controls.Add(this.lblStartY);
      this.grpStart.Controls.Add(this.numStartY);
      this.grpStart.Controls.Add(this.numStartX);
      this.grpStart.Controls.Add(this.lblStartX);
      resources.ApplyResources(this.grpStart, "grpStart");
      this.grpStart.Name = "grpStart";
      // 
      // chkStartYFix
      // 
      resources.ApplyResources(this.chkStartYFix, "chkStartYFix");
      this.chkStartYFix.Name = "chkStartYFix";
      this.chkStartYFix.UseVisualStyleBackColor = true;
      // 
      // chkStartXFix
      // 
      resources.ApplyResources(this.chkStartXFix, "chkStartXFix");
      this.chkStartXFix.Name = "chkStartXFix";
      this.chkStartXFix.UseVisualStyleBackColor = true;
      // 
      // lblStartY
      // 
      resources.ApplyResources(this.lblStartY, "lblStartY");
      this.lblStartY.Name = "lblStartY";
      // 
      // numStartY
      // 
      this.numStartY.BackColor = System.Drawing.Color.Transparent;
      resources.ApplyResources(this.numStartY, "numStartY");
      // All four editors get the same settings: a transparent background, a minimum of -100, an
      // initial value of 1 and double values.
      this.numStartY.MinValue = -100;
      this.numStartY.Name = "numStartY";
      this.numStartY.Value = 1;
      this.numStartY.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
      // 
      // numStartX
      // 
      this.numStartX.BackColor = System.Drawing.Color.Transparent;
      resources.ApplyResources(this.numStartX, "numStartX");
      this.numStartX.MinValue = -100;
      this.numStartX.Name = "numStartX";
      this.numStartX.Value = 1;
      this.numStartX.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
      // 
      // lblStartX
      // 
      resources.ApplyResources(this.lblStartX, "lblStartX");
      this.lblStartX.Name = "lblStartX";
      // 
      // grpEnd
      // 
      this.grpEnd.Controls.Add(this.chkEndYFix);
      this.grpEnd.Controls.Add(this.chkEndXFix);
      this.grpEnd.Controls.Add(this.lblEndY);
      this.grpEnd.Controls.Add(this.numEndY);
      this.grpEnd.Controls.Add(this.numEndX);
      this.grpEnd.Controls.Add(this.lblEndX);
      resources.ApplyResources(this.grpEnd, "grpEnd");
      this.grpEnd.Name = "grpEnd";
      // 
      // chkEndYFix
      // 
      resources.ApplyResources(this.chkEndYFix, "chkEndYFix");
      this.chkEndYFix.Name = "chkEndYFix";
      this.chkEndYFix.UseVisualStyleBackColor = true;
      // 
      // chkEndXFix
      // 
      resources.ApplyResources(this.chkEndXFix, "chkEndXFix");
      this.chkEndXFix.Name = "chkEndXFix";
      this.chkEndXFix.UseVisualStyleBackColor = true;
      // 
      // lblEndY
      // 
      resources.ApplyResources(this.lblEndY, "lblEndY");
      this.lblEndY.Name = "lblEndY";
      // 
      // numEndY
      // 
      this.numEndY.BackColor = System.Drawing.Color.Transparent;
      resources.ApplyResources(this.numEndY, "numEndY");
      this.numEndY.MinValue = -100;
      this.numEndY.Name = "numEndY";
      this.numEndY.Value = 1;
      this.numEndY.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
      // 
      // numEndX
      // 
      this.numEndX.BackColor = System.Drawing.Color.Transparent;
      resources.ApplyResources(this.numEndX, "numEndX");
      this.numEndX.MinValue = -100;
      this.numEndX.Name = "numEndX";
      this.numEndX.Value = 1;
      this.numEndX.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
      // 
      // lblEndX
      // 
      resources.ApplyResources(this.lblEndX, "lblEndX");
      this.lblEndX.Name = "lblEndX";
      // 
      // BaseBarPropertiesPage
      // 
      this.Controls.Add(this.grpEnd);
      this.Controls.Add(this.grpStart);
      this.Name = "BaseBarPropertiesPage";
      // Applies the "$this" resources, the same entries the preInitialize path reads for the page
      // size and text.
      resources.ApplyResources(this, "$this");
      ((System.ComponentModel.ISupportInitialize)(this.grpStart)).EndInit();
      // ResumeLayout(false) defers layout, and PerformLayout then lays out each group once all its
      // children are in place.
      this.grpStart.ResumeLayout(false);
      this.grpStart.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.numStartY)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numStartX)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.grpEnd)).EndInit();
      this.grpEnd.ResumeLayout(false);
      this.grpEnd.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.numEndY)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numEndX)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
      this.ResumeLayout(false);

    }
     #endregion
	}
}
