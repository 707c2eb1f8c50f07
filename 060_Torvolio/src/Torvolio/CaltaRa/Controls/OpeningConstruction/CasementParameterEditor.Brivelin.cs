/*
 * Lays out CasementParameterEditor as a drop-down-only button with a popup container; the
 * container's Opening and Opened events go to handlers that build, fill and focus the parameter
 * popup.
 */
namespace Torvolio.CaltaRa.Controls.OpeningConstruction
{
    partial class CasementParameterEditor
    {
        private Infragistics.Win.Misc.UltraDropDownButton dropDownButton;
        private Infragistics.Win.Misc.UltraPopupControlContainer ultraPopupControlContainer;

        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        #region Vom Komponenten-Designer generierter Code

        /// <summary> 
        /// Erforderliche Methode für die Designerunterstützung. 
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
          this.components = new System.ComponentModel.Container();
          System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CasementParameterEditor));
          this.dropDownButton = new Infragistics.Win.Misc.UltraDropDownButton();
          this.ultraPopupControlContainer = new Infragistics.Win.Misc.UltraPopupControlContainer(this.components);
          this.SuspendLayout();
          // 
          // dropDownButton
          // 
          this.dropDownButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Button;
          resources.ApplyResources(this.dropDownButton, "dropDownButton");
          this.dropDownButton.Name = "dropDownButton";
          this.dropDownButton.Style = Infragistics.Win.Misc.SplitButtonDisplayStyle.DropDownButtonOnly;
          this.dropDownButton.WrapText = false;
          // 
          // ultraPopupControlContainer
          // 
          this.ultraPopupControlContainer.Opened += new System.EventHandler(this.ultraPopupControlContainer_PopupControlOpened);
          this.ultraPopupControlContainer.Opening += new System.ComponentModel.CancelEventHandler(this.ultraPopupControlContainer_PopupControlOpening);
          // 
          // $this
          // 
          this.Controls.Add(this.dropDownButton);
          this.Name = "CasementParameterEditor";
          resources.ApplyResources(this, "$this");
          this.ResumeLayout(false);
        }

        #endregion
    }
}
