/*
 * Lets the user pick one of the document's non-plan views from a list and shows a live preview of
 * it, then returns that view's own map. The caller sets CurrentDocument before the dialog opens.
 * The init handler fills a view list and the list box in the same order and sizes a map array to
 * match. Each selection lazily builds a preview map for that index on the source view's manager,
 * fits it into the preview box and records the source view's map as the result. When the dialog
 * finishes, each preview map built this way is removed from its manager again.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using Infragistics.Win.Misc;

using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Base;

namespace Torvolio.PlugIns.PlanComposition
{
  /// <summary>
  /// This dialog allows the user to select a view.
  /// </summary>
  public class SelectViewDialog : CyDialog
  {
    #region Member
    /// <summary>
    /// The <see cref="ViewCollList"/>, which contains all available <see cref="IView">Views</see>.
    /// </summary>
    private ViewCollList viewList = new ViewCollList();
    /// <summary>
    /// The current <see cref="Document"/>.
    /// </summary>
    private Document doc;
    /// <summary>
    /// The list of created <see cref="IViewMap">ViewMaps</see> for the <see cref="IView">Views</see>.
    /// </summary>
    private IViewMap[] viewMaps;
    /// <summary>
    /// The <see cref="IViewMap"/>, which is selected.
    /// </summary>
    private IViewMap selectedViewMap;
    /// <summary>
    /// The height of the control in order to calculate the aspect ratio.
    /// </summary>
    private int height;
    /// <summary>
    /// The width of the control in order to calculate the aspect ratio.
    /// </summary>
    private int width;
    private System.ComponentModel.IContainer components;
    private System.Windows.Forms.ListBox lbxViews;
    private Infragistics.Win.Misc.UltraGroupBox grpViews;
    /// <summary>
    /// The preview control; its View is the host on which every temporary map in viewMaps is built.
    /// </summary>
    private ViewPreview viewPreview;
    #endregion

    #region Construction and Destruction
    /// <summary>
    /// The standard constructor.
    /// </summary>
    public SelectViewDialog()
      : base(DialogCreateFlags.CenterParentWindow
      | DialogCreateFlags.AllowModalDialog)
    {
      this.InitializeComponent();
    }
    #endregion

    #region Public members
    /// <summary>
    /// The <see cref="Document"/>.
    /// </summary>
    public Document CurrentDocument
    {
      get { return doc; }
      set { doc = value; }
    }

    /// <summary>
    /// The selected <see cref="IViewMap"/>
    /// </summary>
    public IViewMap SelectedViewMap
    {
      get { return selectedViewMap; }
    }
    #endregion

    #region Private members - Event handlers
    /// <summary>
    /// This method is executed when the dialog is intialized.
    /// </summary>
    private void OnInitDialog(object sender, CyInitDialogEventArgs e)
    {
      // CurrentDocument must be set before the dialog is shown, otherwise initialization stops
      // here.
      if (doc == null)
      {
        throw new BaseNullReferenceException("document");
      }

      // get views
      foreach (IView view in doc.Views)
      {
        // Only views that have a map are listed, skipping those run by a plan manager and those
        // whose map is 3D; viewList and the list box items grow together, so one list index
        // addresses both.
        if (view != null && (view.ViewMap != null) && (!(view.ViewMap.ViewMan is ViewManPlan)) && (!(view.ViewMap is ViewMap3D)))
        {
          this.viewList.Add(view);
          this.lbxViews.Items.Add(view.ViewName);
        }
      }

      if (this.lbxViews.Items.Count > 0)
      {
        // One slot per listed view, left null until that view is first selected.
        this.viewMaps = new IViewMap[this.lbxViews.Items.Count];
      }
      else
      {
        // With no views a single placeholder item is shown and viewMaps stays null; selecting the
        // placeholder gives index 0, which is not below viewList.Count of 0, so the preview is
        // only hidden.
        string noViewsText = ResourceHelper.GetString("strNoViewsAvailable");
        this.lbxViews.Items.Add(noViewsText);

        this.lbxViews.Enabled = false;
        this.viewPreview.Enabled = false;
      }

      // The fitting box is taken once, here; the selection handler later shrinks the preview's
      // ClientSize, so reading it there would make the box smaller with each selection.
      this.height = this.viewPreview.ClientRectangle.Height;
      this.width = this.viewPreview.ClientRectangle.Width;
    }

    /// <summary>
    /// This method is executed when the dialog is closed.
    /// </summary>
    private void OnFinishedDialog(object sender, CyFinishDialogEventArgs e)
    {
      // remove all temporarily created view maps from their managers
      if (this.viewMaps != null)
      {
        foreach (IViewMap map in this.viewMaps)
        {
          if (map != null)
          {
            ViewMan man = map.ViewMan;
            if (man != null)
            {
              man.Remove(map);
            }
          }
        }
      }
    }

    /// <summary>
    /// This method is executed when the selected view is changed.
    /// </summary>
    private void ListBoxIndexChanged(object sender, EventArgs e)
    {
      // create / update preview
      int index = lbxViews.SelectedIndex;

      // Out of range covers no selection (-1) and the placeholder item.
      if (index >= 0 && index < viewList.Count)
      {
        this.viewPreview.Visible = true;

        IView view = viewList[index];
        if (view == null || view.ViewMap == null)
        {
          return;
        }

        ViewManGeo man = view.ViewMap.ViewMan as ViewManGeo;
        if (man == null)
        {
          return;
        }

        // A 2D preview map is created once, but it gets a fresh coordinate transform on every
        // selection, so it follows the source's current viewport.
        if (man is ViewMan2D)
        {
          // create/update 2d viewmap
          if (this.viewMaps[index] == null)
          {
            ViewMap2D viewMap = new ViewMap2D(this.viewPreview.View, (ViewMan2D)man);
            this.viewMaps[index] = viewMap;
            viewMap.ViewFoil = view.ViewMap.ViewFoil;
            viewMap.ActiveFoil = view.ViewMap.ActiveFoil;
          }

          // The viewbounds (in device coordinates)
          Rectangle deviceRect = new Rectangle(0, 0, this.width, this.height);
          if (view.ViewMap.ViewForm != null)
          {
            // Fits the source form's aspect ratio into the width x height box. Example: a 200x150
            // box and an 800x400 form give ratio 2 and height 100, width staying 200; a 200x80 box
            // with the same ratio gives 100, which exceeds 80, so height 80 and width 160. A ratio
            // of exactly 1 gives a square of the smaller side, and without a form the whole box is
            // used.
            float clientRatio = (float)view.ViewMap.ViewForm.ClientRectangle.Width / view.ViewMap.ViewForm.ClientRectangle.Height;
            if (clientRatio > 1)
            {
              // paint landscape
              deviceRect.Height = (int)(width / clientRatio);
              if (deviceRect.Height > height)
              {
                deviceRect.Height = height;
                deviceRect.Width = (int)(height * clientRatio);
              }
            }
            else if (clientRatio < 1)
            {
              // portrait
              deviceRect.Width = (int)(height * clientRatio);
              if (deviceRect.Width > width)
              {
                deviceRect.Width = width;
                deviceRect.Height = (int)(width / clientRatio);
              }
            }
            else
            {
              deviceRect.Width = deviceRect.Height = Math.Min(width, height);
            }
          }

          // Get the rectangle of the ViewMan in ViewMan coordinates:
          Vector2 devViewManC1, devViewManC2;
          ((ViewMap2D)view.ViewMap).ViewPortViewManC(out devViewManC1, out devViewManC2);

          // Create a coordinate transformation:
          ViewMap2D.CoordTrans transFunctor = new ViewMap2D.CoordTrans();
          // Maps the source's visible rectangle in manager coordinates onto deviceRect, so the
          // preview shows the same region scaled to the fitted size.
          transFunctor.Construct(deviceRect, new Vector3(devViewManC1), new Vector3(devViewManC2));

          // Initialize map with a new CoordTrans instance:
          ((ViewMap2D)this.viewMaps[index]).InitViewMap(transFunctor);

          this.viewPreview.ViewMap = this.viewMaps[index];
          // The control is resized to the fitted rectangle so nothing is drawn outside the mapped
          // area.
          this.viewPreview.ClientSize = new Size(deviceRect.Width, deviceRect.Height);
          this.viewPreview.Invalidate();
          this.viewPreview.Update();
        }
        else if (man is ViewMan3D)
        {
          // create/update 3d viewmap
          if (this.viewMaps[index] == null)
          {
            // Only on first creation does the 3D manager insert its objects and the new map take
            // over the source's visual, sun and moon properties and viewpoint; later selections
            // just reattach the existing map.
            ViewMap3D viewMap = new ViewMap3D(this.viewPreview.View, man);
            this.viewMaps[index] = viewMap;
            this.viewPreview.ViewMap = viewMap;
            viewMap.ViewFoil = view.ViewMap.ViewFoil;
            viewMap.ActiveFoil = view.ViewMap.ActiveFoil;

            man.InsertAllObjects();
            viewMap.InitViewMap(new Vector3(), new Vector3());

            ((Torvolio.CyCore.BView3D)viewMap.ViewFoil).VisuProps.ApplyToViewMap(viewMap);
            ((Torvolio.CyCore.BView3D)viewMap.ViewFoil).SunAndMoonProps.ApplyToViewMap(viewMap);

            // Take over the viewpoint of the source view
            Torvolio.CyCore.Graphics3D.BViewPoint viewPoint = ((Torvolio.CyCore.ViewMap3D)view.ViewMap).ExtractViewPoint();
            if (viewPoint != null)
            {
              viewMap.SetViewpoint(viewPoint);
            }
          }
          else
          {
            this.viewPreview.ViewMap = this.viewMaps[index];
          }

          // Repaint first, then zoom the 3D preview to all objects; this runs on every 3D
          // selection.
          this.viewPreview.Invalidate();
          this.viewPreview.Update();
          (this.viewPreview.ViewMap as ViewMapGeo)?.ZoomAll();
        }
        
        // The result is the source view's own map, not the temporary preview map, which is removed
        // when the dialog finishes.
        this.selectedViewMap = view.ViewMap;
      }
      else
      {
        this.viewPreview.Visible = false;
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

      base.Dispose(disposing);
    }
    #endregion

    #region Private methods - Initialization
    /// <summary>
    /// <inheritdoc cref="InitDialog"/>
    /// </summary>
    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SelectViewDialog));
      this.lbxViews = new System.Windows.Forms.ListBox();
      this.grpViews = new Infragistics.Win.Misc.UltraGroupBox();
      this.viewPreview = new Torvolio.PlugIns.PlanComposition.ViewPreview();
      ((System.ComponentModel.ISupportInitialize)(this.grpViews)).BeginInit();
      this.grpViews.SuspendLayout();
      this.SuspendLayout();
      // 
      // lbxViews
      // 
      this.lbxViews.FormattingEnabled = true;
      resources.ApplyResources(this.lbxViews, "lbxViews");
      this.lbxViews.Name = "lbxViews";
      this.lbxViews.SelectedIndexChanged += new System.EventHandler(this.ListBoxIndexChanged);
      // 
      // grpViews
      // 
      this.grpViews.Controls.Add(this.viewPreview);
      this.grpViews.Controls.Add(this.lbxViews);
      resources.ApplyResources(this.grpViews, "grpViews");
      this.grpViews.Name = "grpViews";
      // 
      // viewPreview
      // 
      this.viewPreview.ActiveFoil = null;
      this.viewPreview.BackColor = System.Drawing.SystemColors.Window;
      this.viewPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      this.viewPreview.Document = null;
      resources.ApplyResources(this.viewPreview, "viewPreview");
      this.viewPreview.Name = "viewPreview";
      this.viewPreview.ViewMap = null;
      this.viewPreview.ViewName = "ViewPreview";
      // 
      // SelectViewDialog
      // 
      resources.ApplyResources(this, "$this");
      this.Controls.Add(this.grpViews);
      this.Name = "SelectViewDialog";
      this.InitDialog += new Torvolio.CyGUI.Base.CyInitDialogEventHandler(this.OnInitDialog);
      this.FinishedDialog += new Torvolio.CyGUI.Base.CyFinishDialogEventHandler(this.OnFinishedDialog);
      this.Controls.SetChildIndex(this.grpViews, 0);
      ((System.ComponentModel.ISupportInitialize)(this.grpViews)).EndInit();
      this.grpViews.ResumeLayout(false);
      this.ResumeLayout(false);

    }
    #endregion
  }
}
