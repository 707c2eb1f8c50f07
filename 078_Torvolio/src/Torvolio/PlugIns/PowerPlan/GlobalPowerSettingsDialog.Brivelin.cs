/*
 * Builds the power settings dialog as a single group box of paired catalog selectors, one for the
 * symbol file and one for the 3D object of each power item, with a cancel button beside it. Each
 * symbol selector is tagged "Symbol" and wired to the symbol handler, and the others go to the
 * object handler. The constructor in the other half of the class reads those tags.
 */
namespace Torvolio.PlugIns.PowerPlan
{
    #region Using

    using System;
    using System.Drawing;
    using System.Windows.Forms;
    using System.Resources;

    #endregion

    public partial class GlobalPowerSettingsDialog : Torvolio.CyGUI.Base.CyBaseDialog
    {
        #region IDisposable Overrides

        /// <summary>
        /// Disposes the designer container only on an explicit dispose, then lets the base dialog
        /// release its own resources.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region IDialog Members

        /// <summary>
        /// Positions, sizes and texts come from the resource file through each ApplyResources call
        /// keyed by control name, so renaming a control also means renaming its resource keys.
        /// </summary>
        private void InitializeComponent()
        {
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(GlobalPowerSettingsDialog));
            this.grpRepresentation = new System.Windows.Forms.GroupBox();
            this.ctlObjectSwitch3 = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.ctlSymbolSwitch3 = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.label7 = new System.Windows.Forms.Label();
            this.ctlObjectSwitch2 = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.ctlSymbolSwitch2 = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.label6 = new System.Windows.Forms.Label();
            this.ctlObjectSocket2 = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.ctlSymbolSocket2 = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.label5 = new System.Windows.Forms.Label();
            this.ctlObjectSocket3 = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.ctlSymbolSocket3 = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.label4 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.ctlObjectSocketCommon = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.ctlObjectFanSocket = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.ctlObjectSwitch = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.ctlObjectCookingHoodSocket = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.ctlObjectLuk = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.ctlObjectRuk = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.ctlSymbolSocketCommen = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.ctlSymbolFanSocket = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.ctlSymbolSwitch = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.ctlSymbolCookingHoodSocket = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.ctlSymbolLuk = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.ctlSymbolRuk = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.label3 = new System.Windows.Forms.Label();
            this.lblFan = new System.Windows.Forms.Label();
            this.lblCookingHood = new System.Windows.Forms.Label();
            this.lblSocketsRuK = new System.Windows.Forms.Label();
            this.lblSocketsData = new System.Windows.Forms.Label();
            this.lblSockets1 = new System.Windows.Forms.Label();
            this.button1 = new System.Windows.Forms.Button();
            this.grpRepresentation.SuspendLayout();
            this.SuspendLayout();
            // 
            // grpRepresentation
            // 
            this.grpRepresentation.Controls.Add(this.ctlObjectSwitch3);
            this.grpRepresentation.Controls.Add(this.ctlSymbolSwitch3);
            this.grpRepresentation.Controls.Add(this.label7);
            this.grpRepresentation.Controls.Add(this.ctlObjectSwitch2);
            this.grpRepresentation.Controls.Add(this.ctlSymbolSwitch2);
            this.grpRepresentation.Controls.Add(this.label6);
            this.grpRepresentation.Controls.Add(this.ctlObjectSocket2);
            this.grpRepresentation.Controls.Add(this.ctlSymbolSocket2);
            this.grpRepresentation.Controls.Add(this.label5);
            this.grpRepresentation.Controls.Add(this.ctlObjectSocket3);
            this.grpRepresentation.Controls.Add(this.ctlSymbolSocket3);
            this.grpRepresentation.Controls.Add(this.label4);
            this.grpRepresentation.Controls.Add(this.label2);
            this.grpRepresentation.Controls.Add(this.label1);
            this.grpRepresentation.Controls.Add(this.ctlObjectSocketCommon);
            this.grpRepresentation.Controls.Add(this.ctlObjectFanSocket);
            this.grpRepresentation.Controls.Add(this.ctlObjectSwitch);
            this.grpRepresentation.Controls.Add(this.ctlObjectCookingHoodSocket);
            this.grpRepresentation.Controls.Add(this.ctlObjectLuk);
            this.grpRepresentation.Controls.Add(this.ctlObjectRuk);
            this.grpRepresentation.Controls.Add(this.ctlSymbolSocketCommen);
            this.grpRepresentation.Controls.Add(this.ctlSymbolFanSocket);
            this.grpRepresentation.Controls.Add(this.ctlSymbolSwitch);
            this.grpRepresentation.Controls.Add(this.ctlSymbolCookingHoodSocket);
            this.grpRepresentation.Controls.Add(this.ctlSymbolLuk);
            this.grpRepresentation.Controls.Add(this.ctlSymbolRuk);
            this.grpRepresentation.Controls.Add(this.label3);
            this.grpRepresentation.Controls.Add(this.lblFan);
            this.grpRepresentation.Controls.Add(this.lblCookingHood);
            this.grpRepresentation.Controls.Add(this.lblSocketsRuK);
            this.grpRepresentation.Controls.Add(this.lblSocketsData);
            this.grpRepresentation.Controls.Add(this.lblSockets1);
            resources.ApplyResources(this.grpRepresentation, "grpRepresentation");
            this.grpRepresentation.Name = "grpRepresentation";
            this.grpRepresentation.TabStop = false;
            // 
            // ctlObjectSwitch3
            // 
            this.ctlObjectSwitch3.AllowUseObjectSize = true;
            this.ctlObjectSwitch3.DisplayFilter = null;
            resources.ApplyResources(this.ctlObjectSwitch3, "ctlObjectSwitch3");
            this.ctlObjectSwitch3.Name = "ctlObjectSwitch3";
            this.ctlObjectSwitch3.SplitButton = false;
            this.ctlObjectSwitch3.UseVisualStyleBackColor = true;
            this.ctlObjectSwitch3.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.ctlObjectSelector_FileChanged);
            // 
            // ctlSymbolSwitch3
            // 
            this.ctlSymbolSwitch3.AllowUseObjectSize = true;
            this.ctlSymbolSwitch3.DisplayFilter = null;
            resources.ApplyResources(this.ctlSymbolSwitch3, "ctlSymbolSwitch3");
            this.ctlSymbolSwitch3.Name = "ctlSymbolSwitch3";
            this.ctlSymbolSwitch3.SplitButton = false;
            this.ctlSymbolSwitch3.Tag = "Symbol";
            this.ctlSymbolSwitch3.UseVisualStyleBackColor = true;
            this.ctlSymbolSwitch3.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.ctlSymbolSelector_FileChanged);
            // 
            // label7
            // 
            resources.ApplyResources(this.label7, "label7");
            this.label7.Name = "label7";
            // 
            // ctlObjectSwitch2
            // 
            this.ctlObjectSwitch2.AllowUseObjectSize = true;
            this.ctlObjectSwitch2.DisplayFilter = null;
            resources.ApplyResources(this.ctlObjectSwitch2, "ctlObjectSwitch2");
            this.ctlObjectSwitch2.Name = "ctlObjectSwitch2";
            this.ctlObjectSwitch2.SplitButton = false;
            this.ctlObjectSwitch2.UseVisualStyleBackColor = true;
            this.ctlObjectSwitch2.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.ctlObjectSelector_FileChanged);
            // 
            // ctlSymbolSwitch2
            // 
            this.ctlSymbolSwitch2.AllowUseObjectSize = true;
            this.ctlSymbolSwitch2.DisplayFilter = null;
            resources.ApplyResources(this.ctlSymbolSwitch2, "ctlSymbolSwitch2");
            this.ctlSymbolSwitch2.Name = "ctlSymbolSwitch2";
            this.ctlSymbolSwitch2.SplitButton = false;
            this.ctlSymbolSwitch2.Tag = "Symbol";
            this.ctlSymbolSwitch2.UseVisualStyleBackColor = true;
            this.ctlSymbolSwitch2.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.ctlSymbolSelector_FileChanged);
            // 
            // label6
            // 
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            // 
            // ctlObjectSocket2
            // 
            this.ctlObjectSocket2.AllowUseObjectSize = true;
            this.ctlObjectSocket2.DisplayFilter = null;
            resources.ApplyResources(this.ctlObjectSocket2, "ctlObjectSocket2");
            this.ctlObjectSocket2.Name = "ctlObjectSocket2";
            this.ctlObjectSocket2.SplitButton = false;
            this.ctlObjectSocket2.UseVisualStyleBackColor = true;
            this.ctlObjectSocket2.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.ctlObjectSelector_FileChanged);
            // 
            // ctlSymbolSocket2
            // 
            this.ctlSymbolSocket2.AllowUseObjectSize = true;
            this.ctlSymbolSocket2.DisplayFilter = null;
            resources.ApplyResources(this.ctlSymbolSocket2, "ctlSymbolSocket2");
            this.ctlSymbolSocket2.Name = "ctlSymbolSocket2";
            this.ctlSymbolSocket2.SplitButton = false;
            this.ctlSymbolSocket2.Tag = "Symbol";
            this.ctlSymbolSocket2.UseVisualStyleBackColor = true;
            this.ctlSymbolSocket2.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.ctlSymbolSelector_FileChanged);
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            // 
            // ctlObjectSocket3
            // 
            this.ctlObjectSocket3.AllowUseObjectSize = true;
            this.ctlObjectSocket3.DisplayFilter = null;
            resources.ApplyResources(this.ctlObjectSocket3, "ctlObjectSocket3");
            this.ctlObjectSocket3.Name = "ctlObjectSocket3";
            this.ctlObjectSocket3.SplitButton = false;
            this.ctlObjectSocket3.UseVisualStyleBackColor = true;
            this.ctlObjectSocket3.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.ctlObjectSelector_FileChanged);
            // 
            // ctlSymbolSocket3
            // 
            this.ctlSymbolSocket3.AllowUseObjectSize = true;
            this.ctlSymbolSocket3.DisplayFilter = null;
            resources.ApplyResources(this.ctlSymbolSocket3, "ctlSymbolSocket3");
            this.ctlSymbolSocket3.Name = "ctlSymbolSocket3";
            this.ctlSymbolSocket3.SplitButton = false;
            this.ctlSymbolSocket3.Tag = "Symbol";
            this.ctlSymbolSocket3.UseVisualStyleBackColor = true;
            this.ctlSymbolSocket3.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.ctlSymbolSelector_FileChanged);
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // ctlObjectSocketCommon
            // 
            this.ctlObjectSocketCommon.AllowUseObjectSize = true;
            this.ctlObjectSocketCommon.DisplayFilter = null;
            resources.ApplyResources(this.ctlObjectSocketCommon, "ctlObjectSocketCommon");
            this.ctlObjectSocketCommon.Name = "ctlObjectSocketCommon";
            this.ctlObjectSocketCommon.SplitButton = false;
            this.ctlObjectSocketCommon.UseVisualStyleBackColor = true;
            this.ctlObjectSocketCommon.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.ctlObjectSelector_FileChanged);
            // 
            // ctlObjectFanSocket
            // 
            this.ctlObjectFanSocket.AllowUseObjectSize = true;
            this.ctlObjectFanSocket.DisplayFilter = null;
            resources.ApplyResources(this.ctlObjectFanSocket, "ctlObjectFanSocket");
            this.ctlObjectFanSocket.Name = "ctlObjectFanSocket";
            this.ctlObjectFanSocket.SplitButton = false;
            this.ctlObjectFanSocket.UseVisualStyleBackColor = true;
            this.ctlObjectFanSocket.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.ctlObjectSelector_FileChanged);
            // 
            // ctlObjectSwitch
            // 
            this.ctlObjectSwitch.AllowUseObjectSize = true;
            this.ctlObjectSwitch.DisplayFilter = null;
            resources.ApplyResources(this.ctlObjectSwitch, "ctlObjectSwitch");
            this.ctlObjectSwitch.Name = "ctlObjectSwitch";
            this.ctlObjectSwitch.SplitButton = false;
            this.ctlObjectSwitch.UseVisualStyleBackColor = true;
            this.ctlObjectSwitch.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.ctlObjectSelector_FileChanged);
            // 
            // ctlObjectCookingHoodSocket
            // 
            this.ctlObjectCookingHoodSocket.AllowUseObjectSize = true;
            this.ctlObjectCookingHoodSocket.DisplayFilter = null;
            resources.ApplyResources(this.ctlObjectCookingHoodSocket, "ctlObjectCookingHoodSocket");
            this.ctlObjectCookingHoodSocket.Name = "ctlObjectCookingHoodSocket";
            this.ctlObjectCookingHoodSocket.SplitButton = false;
            this.ctlObjectCookingHoodSocket.UseVisualStyleBackColor = true;
            this.ctlObjectCookingHoodSocket.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.ctlObjectSelector_FileChanged);
            // 
            // ctlObjectLuk
            // 
            this.ctlObjectLuk.AllowUseObjectSize = true;
            this.ctlObjectLuk.DisplayFilter = null;
            resources.ApplyResources(this.ctlObjectLuk, "ctlObjectLuk");
            this.ctlObjectLuk.Name = "ctlObjectLuk";
            this.ctlObjectLuk.SplitButton = false;
            this.ctlObjectLuk.UseVisualStyleBackColor = true;
            this.ctlObjectLuk.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.ctlObjectSelector_FileChanged);
            // 
            // ctlObjectRuk
            // 
            this.ctlObjectRuk.AllowUseObjectSize = true;
            this.ctlObjectRuk.DisplayFilter = null;
            resources.ApplyResources(this.ctlObjectRuk, "ctlObjectRuk");
            this.ctlObjectRuk.Name = "ctlObjectRuk";
            this.ctlObjectRuk.SplitButton = false;
            this.ctlObjectRuk.UseVisualStyleBackColor = true;
            this.ctlObjectRuk.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.ctlObjectSelector_FileChanged);
            // 
            // ctlSymbolSocketCommen
            // 
            this.ctlSymbolSocketCommen.AllowUseObjectSize = true;
            this.ctlSymbolSocketCommen.DisplayFilter = null;
            resources.ApplyResources(this.ctlSymbolSocketCommen, "ctlSymbolSocketCommen");
            this.ctlSymbolSocketCommen.Name = "ctlSymbolSocketCommen";
            this.ctlSymbolSocketCommen.SplitButton = false;
            this.ctlSymbolSocketCommen.Tag = "Symbol";
            this.ctlSymbolSocketCommen.UseVisualStyleBackColor = true;
            this.ctlSymbolSocketCommen.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.ctlSymbolSelector_FileChanged);
            // 
            // ctlSymbolFanSocket
            // 
            this.ctlSymbolFanSocket.AllowUseObjectSize = true;
            this.ctlSymbolFanSocket.DisplayFilter = null;
            resources.ApplyResources(this.ctlSymbolFanSocket, "ctlSymbolFanSocket");
            this.ctlSymbolFanSocket.Name = "ctlSymbolFanSocket";
            this.ctlSymbolFanSocket.SplitButton = false;
            this.ctlSymbolFanSocket.Tag = "Symbol";
            this.ctlSymbolFanSocket.UseVisualStyleBackColor = true;
            this.ctlSymbolFanSocket.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.ctlSymbolSelector_FileChanged);
            // 
            // ctlSymbolSwitch
            // 
            this.ctlSymbolSwitch.AllowUseObjectSize = true;
            this.ctlSymbolSwitch.DisplayFilter = null;
            resources.ApplyResources(this.ctlSymbolSwitch, "ctlSymbolSwitch");
            this.ctlSymbolSwitch.Name = "ctlSymbolSwitch";
            this.ctlSymbolSwitch.SplitButton = false;
            this.ctlSymbolSwitch.Tag = "Symbol";
            this.ctlSymbolSwitch.UseVisualStyleBackColor = true;
            this.ctlSymbolSwitch.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.ctlSymbolSelector_FileChanged);
            // 
            // ctlSymbolCookingHoodSocket
            // 
            this.ctlSymbolCookingHoodSocket.AllowUseObjectSize = true;
            this.ctlSymbolCookingHoodSocket.DisplayFilter = null;
            resources.ApplyResources(this.ctlSymbolCookingHoodSocket, "ctlSymbolCookingHoodSocket");
            this.ctlSymbolCookingHoodSocket.Name = "ctlSymbolCookingHoodSocket";
            this.ctlSymbolCookingHoodSocket.SplitButton = false;
            this.ctlSymbolCookingHoodSocket.Tag = "Symbol";
            this.ctlSymbolCookingHoodSocket.UseVisualStyleBackColor = true;
            this.ctlSymbolCookingHoodSocket.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.ctlSymbolSelector_FileChanged);
            // 
            // ctlSymbolLuk
            // 
            this.ctlSymbolLuk.AllowUseObjectSize = true;
            this.ctlSymbolLuk.DisplayFilter = null;
            resources.ApplyResources(this.ctlSymbolLuk, "ctlSymbolLuk");
            this.ctlSymbolLuk.Name = "ctlSymbolLuk";
            this.ctlSymbolLuk.SplitButton = false;
            this.ctlSymbolLuk.Tag = "Symbol";
            this.ctlSymbolLuk.UseVisualStyleBackColor = true;
            this.ctlSymbolLuk.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.ctlSymbolSelector_FileChanged);
            // 
            // ctlSymbolRuk
            // 
            this.ctlSymbolRuk.AllowUseObjectSize = true;
            this.ctlSymbolRuk.DisplayFilter = null;
            resources.ApplyResources(this.ctlSymbolRuk, "ctlSymbolRuk");
            this.ctlSymbolRuk.Name = "ctlSymbolRuk";
            this.ctlSymbolRuk.SplitButton = false;
            this.ctlSymbolRuk.Tag = "Symbol";
            this.ctlSymbolRuk.UseVisualStyleBackColor = true;
            this.ctlSymbolRuk.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.ctlSymbolSelector_FileChanged);
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // lblFan
            // 
            resources.ApplyResources(this.lblFan, "lblFan");
            this.lblFan.Name = "lblFan";
            // 
            // lblCookingHood
            // 
            resources.ApplyResources(this.lblCookingHood, "lblCookingHood");
            this.lblCookingHood.Name = "lblCookingHood";
            // 
            // lblSocketsRuK
            // 
            resources.ApplyResources(this.lblSocketsRuK, "lblSocketsRuK");
            this.lblSocketsRuK.Name = "lblSocketsRuK";
            // 
            // lblSocketsData
            // 
            resources.ApplyResources(this.lblSocketsData, "lblSocketsData");
            this.lblSocketsData.Name = "lblSocketsData";
            // 
            // lblSockets1
            // 
            resources.ApplyResources(this.lblSockets1, "lblSockets1");
            this.lblSockets1.Name = "lblSockets1";
            // 
            // button1
            // 
            this.button1.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.button1, "button1");
            this.button1.Name = "button1";
            this.button1.UseVisualStyleBackColor = true;
            // 
            // $this
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.button1);
            this.Controls.Add(this.grpRepresentation);
            this.Name = "GlobalPowerSettingsDialog";
            this.Controls.SetChildIndex(this.grpRepresentation, 0);
            this.Controls.SetChildIndex(this.button1, 0);
            this.grpRepresentation.ResumeLayout(false);
            this.grpRepresentation.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        #region UI-Members

        /// <summary>
        /// No component is ever added to this container, so it stays null and the Dispose check
        /// skips it.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.GroupBox grpRepresentation;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label lblFan;
        private System.Windows.Forms.Label lblCookingHood;
        private System.Windows.Forms.Label lblSocketsRuK;
        private System.Windows.Forms.Label lblSocketsData;
        private System.Windows.Forms.Label lblSockets1;
        /// <summary>
        /// The constructor's AssignItem binds each Symbol/Object pair to one shared item, and edits
        /// flow back through the two FileChanged handlers.
        /// </summary>
        private CyGUI.Controls.CatalogFileSelector ctlObjectSocketCommon;
        private CyGUI.Controls.CatalogFileSelector ctlObjectFanSocket;
        private CyGUI.Controls.CatalogFileSelector ctlSymbolSocketCommen;
        private CyGUI.Controls.CatalogFileSelector ctlSymbolFanSocket;
        private CyGUI.Controls.CatalogFileSelector ctlSymbolSwitch;
        private CyGUI.Controls.CatalogFileSelector ctlObjectSwitch;
        private CyGUI.Controls.CatalogFileSelector ctlSymbolCookingHoodSocket;
        private CyGUI.Controls.CatalogFileSelector ctlObjectCookingHoodSocket;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private CyGUI.Controls.CatalogFileSelector ctlObjectSocket2;
        private CyGUI.Controls.CatalogFileSelector ctlObjectSocket3;
        private CyGUI.Controls.CatalogFileSelector ctlSymbolSocket2;
        private System.Windows.Forms.Label label4;
        private CyGUI.Controls.CatalogFileSelector ctlSymbolSocket3;
        private CyGUI.Controls.CatalogFileSelector ctlObjectLuk;
        private CyGUI.Controls.CatalogFileSelector ctlObjectRuk;
        private CyGUI.Controls.CatalogFileSelector ctlSymbolLuk;
        private CyGUI.Controls.CatalogFileSelector ctlSymbolRuk;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label label6;
        private CyGUI.Controls.CatalogFileSelector ctlObjectSwitch2;
        private CyGUI.Controls.CatalogFileSelector ctlObjectSwitch3;
        private CyGUI.Controls.CatalogFileSelector ctlSymbolSwitch2;
        private System.Windows.Forms.Label label7;
        private CyGUI.Controls.CatalogFileSelector ctlSymbolSwitch3;
        /// <summary>
        /// Its Cancel DialogResult closes the modal dialog, and there is no OK button, because
        /// selector changes have already been written into the items by then.
        /// </summary>
        private Button button1;

        #endregion

    }
}
