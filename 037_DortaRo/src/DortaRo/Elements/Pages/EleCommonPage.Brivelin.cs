/*
 * Moves a bar element's name, three free-text remarks and a manual-material flag between Data and
 * the page controls, and builds those controls. UpdateDialogData(false) fills the controls and
 * UpdateDialogData(true) writes them back; both then refresh the checkbox caption. On Load, the
 * name combo box gets a fixed list of localized terms. On InitDialogPage, the material and texture
 * selectors are set from Data.
 */
using System;
using ResourceHelper = FenviVan.MelvaTix.ResourceHelper;
using System.Text;
using Torvolio.CyMath;
using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.CyNcStruct;

using Torvolio.CyGUI.Base;

using System.Windows.Forms;
using DortaRo.Elements.BarElements;
using Torvolio.CyCore.Graphics3D;
using FenviVan.MelvaTix;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.Elements;

namespace DortaRo.Elements.Pages
{
  partial class EleCommonPage
  {
    #region private EleCommonPage Members
    private System.ComponentModel.IContainer components = null;

    #endregion

    #region Accessing interface
    /// <summary>
    /// Data must be both an IBarNcBaseProperties and a ComponentBaseProperties, or the call returns
    /// Failed. The updatingDialogData flag makes a nested call return NotUpdated.
    /// </summary>
    protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
    {
      if(updatingDialogData)
        return UpdateDialogDataResult.NotUpdated;
      IBarNcBaseProperties nc = Data as IBarNcBaseProperties;
      if(nc == null)
        return UpdateDialogDataResult.Failed;
      ComponentBaseProperties component = Data as ComponentBaseProperties;
      if(component == null)
        return UpdateDialogDataResult.Failed;
      updatingDialogData = true;
      UpdateDialogDataResult result = UpdateDialogDataResult.Updated;
      if(updateDialogData == false)
      {
        cbTerm.Text = nc.Name;
        // The bit with value 2 in ManuelStatus is the manual-material state shown by the checkbox.
        chkFreezeMat.Checked = FlagSet.AnyFlagsSet(component.ManuelStatus, 2);
        String remark = "";
        nc.Bough.Attributes.GetValue("Remark1", ref remark);
        textBoxRemark1.Text = remark;
        // remark is reset before each read, so a read that leaves it untouched cannot show the
        // previous remark in the next box.
        remark = "";
        nc.Bough.Attributes.GetValue("Remark2", ref remark);
        textBoxRemark2.Text = remark;
        remark = "";
        nc.Bough.Attributes.GetValue("Remark3", ref remark);
        textBoxRemark3.Text = remark;
        result = UpdateDialogDataResult.DialogUpdated;
      }
      else
      {
        nc.Name = cbTerm.Text;
        nc.Bough.Attributes.SetValue("Remark1", textBoxRemark1.Text, true);
        nc.Bough.Attributes.SetValue("Remark2", textBoxRemark2.Text, true);
        nc.Bough.Attributes.SetValue("Remark3", textBoxRemark3.Text, true);
        // Checking ORs in 2, so a status of 1 becomes 3. Unchecking clears flag 2 through
        // FlagSet.RemoveFlag, and is skipped when the status is already 0.
        if(chkFreezeMat.Checked)
          component.ManuelStatus |= 2;
        else if(component.ManuelStatus != 0)
        {
          int status = component.ManuelStatus;
          FlagSet.RemoveFlag(ref status, 2);
          component.ManuelStatus = status;
        }

        result = UpdateDialogDataResult.Updated;
      }
      // The caption follows the checkbox in both directions, so after a save it matches the flag
      // just written.
      ChangeChkText();
      updatingDialogData = false;
      return result;
    }

    void OnLoad(Object sender, EventArgs e)
    {
      // The list is cleared first so that repeated Load events do not add the terms twice.
      this.cbTerm.Items.Clear();
      this.cbTerm.Items.Add(ResourceHelper.GetString("strBeam"));
      this.cbTerm.Items.Add(Torvolio.PlugIns.RoofConsEx.ResourceHelper.GetString("strTruss"));
      this.cbTerm.Items.Add(ResourceHelper.GetString("strCboBlockbatten"));
      this.cbTerm.Items.Add(ResourceHelper.GetString("strCboRoofbatten"));
      this.cbTerm.Items.Add(ResourceHelper.GetString("strCboRidgefishplate"));
      this.cbTerm.Items.Add(ResourceHelper.GetString("strCboPackingPiece"));
      this.cbTerm.Items.Add(ResourceHelper.GetString("strCboAngleRidge"));
      this.cbTerm.Items.Add(ResourceHelper.GetString("strCboCollarBeam"));
      this.cbTerm.Items.Add(ResourceHelper.GetString("strCboCollarSlab"));
      this.cbTerm.Items.Add(ResourceHelper.GetString("strCboCollarRafter"));
      this.cbTerm.Items.Add(ResourceHelper.GetString("strCboBracket"));
      this.cbTerm.Items.Add(ResourceHelper.GetString("strCboAngleBrace"));
      this.cbTerm.Items.Add(ResourceHelper.GetString("strCboPurlin"));
      this.cbTerm.Items.Add(ResourceHelper.GetString("strCboMount"));
      this.cbTerm.Items.Add(ResourceHelper.GetString("strCboGirt"));
      this.cbTerm.Items.Add(ResourceHelper.GetString("strCboGroundPlate"));
      this.cbTerm.Items.Add(ResourceHelper.GetString("strCboRafter"));
      this.cbTerm.Items.Add(ResourceHelper.GetString("strCboSheetSteel"));
      this.cbTerm.Items.Add(ResourceHelper.GetString("strCboLeg"));
      this.cbTerm.Items.Add(ResourceHelper.GetString("strCboEavesBoard"));
      this.cbTerm.Items.Add(ResourceHelper.GetString("strCboTrimmerJoist"));

      this.cbTerm.Items.Add(ResourceHelper.GetString("strCboTieBack"));
      this.cbTerm.Items.Add(ResourceHelper.GetString("strCboTiePiece"));
    }

    private void ChangeChkText()
    {
      if(chkFreezeMat.Checked)
        chkFreezeMat.Text = Torvolio.PlugIns.RoofConsEx.ResourceHelper.GetString("strMaterialManuel1");
      else
        chkFreezeMat.Text = Torvolio.PlugIns.RoofConsEx.ResourceHelper.GetString("strMaterialManuel2");
    }

    /// <summary>
    /// Hooked to InitDialogPage. The material selector starts at index 0 only when Data has at
    /// least one material. The texture transform is set whenever Data is a ComponentBaseProperties.
    /// </summary>
    private void EleSheetPage_InitDialogPage(object sender, CyInitDialogEventArgs e)
    {
      ComponentBaseProperties base1 = Data as ComponentBaseProperties;
      if(base1 != null)
      {
        if(base1.Materials.Count > 0)
        {
          selMaterial.InitializeSelection(base1.Materials, 0);
        }

        selTexture.TextureTransform = base1.TextureTransform;
      }
    }

    #endregion

    #region Dispose
    protected override void Dispose(bool disposing)
    {
      if(disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    #endregion
    #region Initialization and deactivation events
    /// <summary>
    /// Builds the controls with layout suspended and hooks EleSheetPage_InitDialogPage to
    /// InitDialogPage and OnLoad to Load. Without these two hooks, the term list and the material
    /// and texture selectors would stay empty.
    /// </summary>
    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(EleCommonPage));
      this.lbTerm = new System.Windows.Forms.Label();
      this.cbTerm = new System.Windows.Forms.ComboBox();
      this.lbRemark = new System.Windows.Forms.Label();
      this.groupBox1 = new System.Windows.Forms.GroupBox();
      this.chkFreezeMat = new System.Windows.Forms.CheckBox();
      this.selTexture = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
      this.lbMatChose = new System.Windows.Forms.Label();
      this.selMaterial = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
      this.textBoxRemark1 = new System.Windows.Forms.TextBox();
      this.textBoxRemark2 = new System.Windows.Forms.TextBox();
      this.textBoxRemark3 = new System.Windows.Forms.TextBox();
      this.groupBox1.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.selMaterial)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
      this.SuspendLayout();
      // 
      // lbTerm
      // 
      resources.ApplyResources(this.lbTerm, "lbTerm");
      this.lbTerm.Name = "lbTerm";
      // 
      // cbTerm
      // 
      this.cbTerm.FormattingEnabled = true;
      resources.ApplyResources(this.cbTerm, "cbTerm");
      this.cbTerm.Name = "cbTerm";
      // 
      // lbRemark
      // 
      resources.ApplyResources(this.lbRemark, "lbRemark");
      this.lbRemark.Name = "lbRemark";
      // 
      // groupBox1
      // 
      this.groupBox1.Controls.Add(this.chkFreezeMat);
      this.groupBox1.Controls.Add(this.selTexture);
      this.groupBox1.Controls.Add(this.lbMatChose);
      this.groupBox1.Controls.Add(this.selMaterial);
      resources.ApplyResources(this.groupBox1, "groupBox1");
      this.groupBox1.Name = "groupBox1";
      this.groupBox1.TabStop = false;
      
      // 
      // chkFreezeMat
      // 
      resources.ApplyResources(this.chkFreezeMat, "chkFreezeMat");
      this.chkFreezeMat.Name = "chkFreezeMat";
      this.chkFreezeMat.UseVisualStyleBackColor = true;
      // 
      // selTexture
      // 
      resources.ApplyResources(this.selTexture, "selTexture");
      this.selTexture.Name = "selTexture";
      this.selTexture.TextureTransform = null;
      // 
      // lbMatChose
      // 
      resources.ApplyResources(this.lbMatChose, "lbMatChose");
      this.lbMatChose.Name = "lbMatChose";
      // 
      // selMaterial
      // 
      resources.ApplyResources(this.selMaterial, "selMaterial");
      this.selMaterial.Name = "selMaterial";
      // 
      // textBoxRemark1
      // 
      resources.ApplyResources(this.textBoxRemark1, "textBoxRemark1");
      this.textBoxRemark1.Name = "textBoxRemark1";
      // 
      // textBoxRemark2
      // 
      resources.ApplyResources(this.textBoxRemark2, "textBoxRemark2");
      this.textBoxRemark2.Name = "textBoxRemark2";
      // 
      // textBoxRemark3
      // 
      resources.ApplyResources(this.textBoxRemark3, "textBoxRemark3");
      this.textBoxRemark3.Name = "textBoxRemark3";
      // 
      // EleCommonPage
      // 
      resources.ApplyResources(this, "$this");
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add(this.textBoxRemark3);
      this.Controls.Add(this.textBoxRemark2);
      this.Controls.Add(this.textBoxRemark1);
      this.Controls.Add(this.groupBox1);
      this.Controls.Add(this.lbRemark);
      this.Controls.Add(this.cbTerm);
      this.Controls.Add(this.lbTerm);
      this.Name = "EleCommonPage";
      this.InitDialogPage += new Torvolio.CyGUI.Base.CyInitDialogEventHandler(this.EleSheetPage_InitDialogPage);
      this.Load += new System.EventHandler(this.OnLoad);
      this.groupBox1.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.selMaterial)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
      this.ResumeLayout(false);
      this.PerformLayout();

    }
    #endregion
    private System.Windows.Forms.Label lbTerm;
    /// <summary>
    /// Shows and edits the element's Name; OnLoad fills it with preset terms.
    /// </summary>
    private System.Windows.Forms.ComboBox cbTerm;
    private System.Windows.Forms.Label lbRemark;
    private System.Windows.Forms.GroupBox groupBox1;
    private System.Windows.Forms.Label lbMatChose;
    private System.Windows.Forms.TextBox textBoxRemark1;
    private System.Windows.Forms.TextBox textBoxRemark2;
    private System.Windows.Forms.TextBox textBoxRemark3;
    private Torvolio.CaltaRa.Materials.AECMaterialSelector selMaterial;
    private Torvolio.CyCore.Graphics3D.TextureTransformSelector selTexture;
    /// <summary>
    /// Mirrors the flag with value 2 in ManuelStatus. ChangeChkText sets its caption from its
    /// checked state.
    /// </summary>
    private System.Windows.Forms.CheckBox chkFreezeMat;
  }
}
