/*
 * Designer-built layout for the links settings page: a group box holding a folder list box, with
 * localized resources applied by control name while layout is suspended, and a component container
 * released in Dispose.
 */
using System;
using System.Collections.Concurrent;
using System.ComponentModel;
// ReSharper disable UnusedMember.Local
#pragma warning disable 1591
namespace Torvolio.PlugIns.Converter.Online3DObjects
{
    partial class Object3DWebSettingsPage
    {
        private System.ComponentModel.IContainer components;

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Object3DWebSettingsPage));
            this.grpObjectPaths = new Infragistics.Win.Misc.UltraGroupBox();
            this.flbLinks = new Torvolio.CyGUI.Controls.FolderListBox();
            ((System.ComponentModel.ISupportInitialize)(this.grpObjectPaths)).BeginInit();
            this.grpObjectPaths.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // grpObjectPaths
            // 
            resources.ApplyResources(this.grpObjectPaths, "grpObjectPaths");
            this.grpObjectPaths.Controls.Add(this.flbLinks);
            this.grpObjectPaths.Name = "grpObjectPaths";
            // 
            // flbLinks
            // 
            resources.ApplyResources(this.flbLinks, "flbLinks");
            this.flbLinks.Name = "flbLinks";
            // 
            // Object3DWebSettingsPage
            // 
            this.Controls.Add(this.grpObjectPaths);
            this.Name = "Object3DWebSettingsPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.grpObjectPaths)).EndInit();
            this.grpObjectPaths.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private Infragistics.Win.Misc.UltraGroupBox grpObjectPaths;
        private Torvolio.CyGUI.Controls.FolderListBox flbLinks;
    }
}
