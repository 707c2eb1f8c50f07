/*
 * Builds a hidden, borderless, minimized form whose only visible part is a tray icon, with a
 * two-item context menu for status and exit, and wires their events to handlers in the other half
 * of the class.
 */
using System.Windows.Forms;

namespace Brivelin.UpdateTray
{
  partial class TrayIcon
  {
    /// <summary>
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.IContainer components = null;
    /// <summary>
    /// Owned by the components container, so the Dispose override releases it along with the menu.
    /// </summary>
    private System.Windows.Forms.NotifyIcon notifyIcon;
    private System.Windows.Forms.ContextMenuStrip contextMenuStrip;
    private System.Windows.Forms.ToolStripMenuItem toolStripMenuStatus;
    private System.Windows.Forms.ToolStripMenuItem toolStripMenuExit;

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
          components.Dispose();
      }
      base.Dispose(disposing);
    }

    #region Windows Form Designer generated code

    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
        this.components = new System.ComponentModel.Container();
        System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TrayIcon));
        this.notifyIcon = new System.Windows.Forms.NotifyIcon(this.components);
        this.contextMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
        this.toolStripMenuStatus = new System.Windows.Forms.ToolStripMenuItem();
        this.toolStripMenuExit = new System.Windows.Forms.ToolStripMenuItem();
        this.contextMenuStrip.SuspendLayout();
        this.SuspendLayout();
        // 
        // notifyIcon
        // 
        this.notifyIcon.BalloonTipIcon = System.Windows.Forms.ToolTipIcon.Info;
        resources.ApplyResources(this.notifyIcon, "notifyIcon");
        this.notifyIcon.ContextMenuStrip = this.contextMenuStrip;
        this.notifyIcon.DoubleClick += new System.EventHandler(this.notifyIcon_DoubleClick);
        // 
        // contextMenuStrip
        // 
        this.contextMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripMenuStatus,
            this.toolStripMenuExit});
        this.contextMenuStrip.Name = "contextMenuStrip";
        resources.ApplyResources(this.contextMenuStrip, "contextMenuStrip");
        // 
        // toolStripMenuStatus
        // 
        this.toolStripMenuStatus.Name = "toolStripMenuStatus";
        resources.ApplyResources(this.toolStripMenuStatus, "toolStripMenuStatus");
        this.toolStripMenuStatus.Click += new System.EventHandler(this.toolStripMenuStatus_Click);
        // 
        // toolStripMenuExit
        // 
        this.toolStripMenuExit.Name = "toolStripMenuExit";
        resources.ApplyResources(this.toolStripMenuExit, "toolStripMenuExit");
        this.toolStripMenuExit.Click += new System.EventHandler(this.toolStripMenuExit_Click);
        // 
        // TrayIcon
        // 
        resources.ApplyResources(this, "$this");
        this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
        this.Name = "TrayIcon";
        this.ShowIcon = false;
        this.ShowInTaskbar = false;
        this.WindowState = System.Windows.Forms.FormWindowState.Minimized;
        this.Load += new System.EventHandler(this.TrayIcon_Load);
        this.VisibleChanged += new System.EventHandler(this.TrayIcon_VisibleChanged);
        this.contextMenuStrip.ResumeLayout(false);
        this.ResumeLayout(false);

    }

    #endregion
  }
}
