using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

using Torvolio.CyCore;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI.Base;

namespace Torvolio.PlugIns.PlanComposition
{
  /// <summary>
  /// This custom control is needed as a preview for the <see cref="SelectViewDialog"/>
  /// </summary>
  public class ViewPreview : System.Windows.Forms.UserControl
  {
    #region Member
    /// <summary>
    /// The name of the assigned <see cref="IView"/> instance. By default, "ViewPreview" is returned
    /// </summary>
    private string viewName = "ViewPreview";
    /// <summary>
    /// The unique id of the <see cref="IView"/> instance.
    /// </summary>
    private System.Guid viewGuid = System.Guid.NewGuid();
    /// <summary>
    /// The <see cref="Document"/>.
    /// </summary>
    private Document doc;
    /// <summary>
    /// The active <see cref="BFoil"/>.
    /// </summary>
    private BFoil activeFoil;
    /// <summary>
    /// The <see cref="ViewMapGeo"/>.
    /// </summary>
    private ViewMapGeo viewMap;
    /// <summary>
    /// A custom <see cref="IView"/>.
    /// </summary>
    private ViewPreview.HostForm view;
    private System.ComponentModel.IContainer components;
    #endregion

    #region Construction and Destruction
    /// <summary>
    /// The standard constructor.
    /// </summary>
    public ViewPreview()
    {
      this.InitializeComponent();
    }
    #endregion

    #region IView members
    /// <summary>
    /// <inheritdoc cref="IView.ViewGuid"/>
    /// </summary>
    public Guid ViewGuid
    {
      get { return viewGuid; }
    }

    /// <summary>
    /// <inheritdoc cref="IView.IsGraphicView"/>
    /// </summary>
    public bool IsGraphicView
    {
      // Always reports a graphic view, whatever map is assigned.
      get
      {
        // we will support in all cases the drawing of a plan,
        // we need just insert all objects
        return true;
      }
    }

    /// <summary>
    /// <inheritdoc cref="IView.Document"/>
    /// </summary>
    public Document Document
    {
      get { return doc; }
      set { doc = value; }
    }

    /// <summary>
    /// <inheritdoc cref="IView.ActiveFoil"/>
    /// </summary>
    public BFoil ActiveFoil
    {
      get { return activeFoil; }
      set { activeFoil = value; }
    }

    /// <summary>
    /// <inheritdoc cref="IView.ViewMap"/>
    /// </summary>
    public IViewMap ViewMap
    {
      get { return viewMap; }
      set
      {
        // Only accept ViewMapGeo's.
        viewMap = value as ViewMapGeo;

        // Anything that is not a ViewMapGeo is stored as null. Document always follows the
        // assigned map's manager document, and is cleared to null when there is no map.
        if (viewMap != null)
        {
          Document = viewMap.ViewMan.ViewManDoc;
        }
        else
        {
          Document = null;
        }
      }
    }

    /// <summary>
    /// <inheritdoc cref="IView.ViewName"/>
    /// </summary>
    public string ViewName
    {
      get { return viewName; }
      set { viewName = value; }
    }

    /// <summary>
    /// <inheritdoc cref="IView.FormProps"/>
    /// </summary>
    public ICyPersistFormProps FormProps
    {
      // The preview persists no form properties and has no timer.
      get { return null; }
    }

    /// <summary>
    /// <inheritdoc cref="IView.FormTimer"/>
    /// </summary>
    public Timer FormTimer
    {
      get { return null; }
    }

    /// <summary>
    /// <inheritdoc cref="IView.View"/>
    /// </summary>
    public IView View
    {
      // The hidden host form, not this control, is handed out as the IView. It stays null until
      // Load has run.
      get { return view; }
    }
    #endregion

    #region Private members - Event handlers
    /// <summary>
    /// Occurs when the view control to be initialized.
    /// </summary>
    private void InitView(object sender, EventArgs e)
    {
      // Created on Load. Before that, PaintView draws only the blue cross and OnSizeChanged does
      // nothing.
      view = new HostForm(this);
    }

    /// <summary>
    /// Occurs when the view control is painted.
    /// </summary>
    private void PaintView(object sender, PaintEventArgs e)
    {
      if (e == null)
      {
        return;
      }

      Graphics device = e.Graphics;
      if (device == null)
      {
        return;
      }

      // A blue cross means there is no host or no map. A red cross means drawing the map threw.
      if (view != null)
      {
        try
        {
          // This may throw an exception if we failed on
          // initialisation of the mapping functions
          if (viewMap != null)
          {
            // Map types other than ViewMap2D and ViewMap3D paint nothing.
            if (viewMap is ViewMap2D)
            {
              ((ViewMap2D)viewMap).DrawAll(device, e.ClipRectangle);
            }
            else if (viewMap is ViewMap3D)
            {
              ((ViewMap3D)viewMap).OnPaint(view, e);
            }
          }
          else
          {
            device.DrawLine(Pens.Blue, 0, 0, this.ClientRectangle.Width, this.ClientRectangle.Height);
            device.DrawLine(Pens.Blue, 0, this.ClientRectangle.Height, this.ClientRectangle.Width, 0);
          }
        }
        catch
        {
          // Clearing first wipes whatever a failed draw had already painted.
          device.Clear(this.BackColor);
          device.DrawLine(Pens.Red, 0, 0, this.ClientRectangle.Width, this.ClientRectangle.Height);
          device.DrawLine(Pens.Red, 0, this.ClientRectangle.Height, this.ClientRectangle.Width, 0);
        }
      }
      else
      {
        device.DrawLine(Pens.Blue, 0, 0, this.ClientRectangle.Width, this.ClientRectangle.Height);
        device.DrawLine(Pens.Blue, 0, this.ClientRectangle.Height, this.ClientRectangle.Width, 0);
      }
    }

    /// <summary>
    /// Occurs when the view control is resized.
    /// </summary>
    private void OnSizeChanged(object sender, EventArgs e)
    {
      // Needed to update the view
      if (view != null)
      {
        // The host form tracks this control's client size, so the map renders at the size actually
        // shown.
        view.Width = this.ClientRectangle.Width;
        view.Height = this.ClientRectangle.Height;

        // Notify the viewmap, as well:
        if (viewMap != null)
        {
          viewMap.OnSizeChanged(sender, e);
        }
      }
    }
    #endregion

    #region Protected methods
    /// <summary>
    /// <inheritdoc cref="Dispose(bool)"/>
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      if (disposing && (null != this.components))
      {
        components.Dispose();
      }

      if (disposing && (null != this.view))
      {
        view.Dispose();
        view = null;
      }

      base.Dispose(disposing);
    }
    #endregion

    #region Private methods - Initialization
    /// <summary>
    /// <inheritdoc cref="InitDialog"/>
    /// </summary>
    private void InitializeComponent()
    {
      this.SuspendLayout();
      // 
      // ViewPreview
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.BackColor = System.Drawing.SystemColors.Window;
      this.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
      this.Name = "ViewPreview";
      this.Size = new System.Drawing.Size(142, 142);
      this.Load += new System.EventHandler(this.InitView);
      this.Paint += new System.Windows.Forms.PaintEventHandler(this.PaintView);
      this.SizeChanged += new System.EventHandler(this.OnSizeChanged);
      this.ResumeLayout(false);
    }
    #endregion

    #region Local classes
    /// <summary>
    /// A simple dummy control with all required properties implemented.
    /// </summary>
    private class HostForm : Form, IView
    {
      #region Member
      /// <summary>
      /// The <see cref="ViewPreview"/> for this control.
      /// </summary>
      private ViewPreview view;
      #endregion

      #region Construction and Destruction
      /// <summary>
      /// The standard constructor.
      /// </summary>
      public HostForm(ViewPreview hostingControl)
      {
        this.CreateParams.ClassStyle = unchecked(this.CreateParams.ClassStyle
          | 0x0002 // horizontal redraw
          | 0x0001 // vertical redraw
          | 0x0020); // own device context

        // Painting happens only in WM_PAINT and there is no background erase (Opaque). The form
        // redraws on resize, and UpdateStyles applies these styles.
        SetStyle(ControlStyles.AllPaintingInWmPaint, true);
        SetStyle(ControlStyles.Opaque, true);
        SetStyle(ControlStyles.ResizeRedraw, true);
        SetStyle(ControlStyles.UserPaint, true);
        SetStyle(ControlStyles.Selectable, true);
        UpdateStyles();

        this.view = hostingControl;

        // The host matches the control's position and size but stays invisible. It exists only to
        // serve as an IView; drawing happens in PaintView.
        this.Location = hostingControl.Location;
        this.ClientSize = hostingControl.ClientSize;
        this.Visible = false;
      }
      #endregion

      #region IView members
      /// <summary>
      /// <inheritdoc cref="IView.ViewGuid"/>
      /// </summary>
      public Guid ViewGuid
      {
        // All members forward to the owning control's fields, so both IView implementations share
        // one state.
        get { return view.viewGuid; }
      }

      /// <summary>
      /// <inheritdoc cref="IView.IsGraphicView"/>
      /// </summary>
      public bool IsGraphicView
      {
        get
        {
          // we will support in all cases the drawing of a plan,
          // we need just insert all objects
          return true;
        }
      }

      /// <summary>
      /// <inheritdoc cref="IView.Document"/>
      /// </summary>
      public Document Document
      {
        get { return view.doc; }
        set { view.doc = value; }
      }

      /// <summary>
      /// <inheritdoc cref="IView.ActiveFoil"/>
      /// </summary>
      public BFoil ActiveFoil
      {
        get { return view.activeFoil; }
        set { view.activeFoil = value; }
      }

      /// <summary>
      /// <inheritdoc cref="IView.ViewMap"/>
      /// </summary>
      public IViewMap ViewMap
      {
        get { return view.viewMap; }
        // Only a ViewMapGeo is kept here. Any other value writes null into the shared field.
        set { view.viewMap = value as ViewMapGeo; }
      }

      /// <summary>
      /// <inheritdoc cref="IView.ViewName"/>
      /// </summary>
      public string ViewName
      {
        get { return view.viewName; }
        set { view.viewName = value; }
      }

      /// <summary>
      /// <inheritdoc cref="IView.FormProps"/>
      /// </summary>
      public ICyPersistFormProps FormProps
      {
        get { return null; }
      }

      /// <summary>
      /// <inheritdoc cref="IView.FormTimer"/>
      /// </summary>
      public Timer FormTimer
      {
        get { return null; }
      }

      /// <summary>
      /// <inheritdoc cref="IView.ViewMapHook"/>
      /// </summary>
      public ViewMapHookDelegate ViewMapHook
      {
        // Assigned hooks are discarded.
        set { }
      }
      #endregion
    }
    #endregion
  }
}
