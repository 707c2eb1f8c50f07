/*
 * Lets the user give chosen elements of a foil a custom line color, fill style, hatch style and
 * fill color, with a 2D top-view preview and a checkable tree grouped by element kind. Initialize
 * fills the tree and customItems, which holds one ObjectRenderStyle per element that should be
 * drawn custom, and restores the controls from the static lastSettings; the preview is built once
 * view2DControl raises Loaded. Checking nodes, clicking in the preview and changing controls add,
 * remove or edit entries in customItems. UpdateCustomRepresentation and UpdateHighlight then
 * redraw by replacing entries of displayObjects, using the parallel originalObjects list index by
 * index. On OK, FinishedDialog writes customItems back to the foil's elements, and the flags
 * isUpdatingControls, suppressCheckEvents, isSyncingSelection and isBulkChecking keep handlers
 * from reacting to changes the code makes itself.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using Torvolio.CyMath;
using Torvolio.CyGUI.Controls.ColorSelection;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore;
using Torvolio.CaltaRa.Resources;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Measurement;
using Torvolio.CyCore.Guides;

namespace Torvolio.CaltaRa
{
  /// <summary>
  /// Call Initialize before showing the dialog; the tree, customItems and the foil used on OK all
  /// come from it.
  /// </summary>
  public class FoilFillPropertiesDialog : CyDialog
  {
    /// <summary>
    /// Objects currently drawn in the preview. Every branch of BuildPreview adds to this list and
    /// to originalObjects in step, so index i in one list belongs to index i in the other.
    /// </summary>
    private V2DObjectList displayObjects;
    /// <summary>
    /// Per-index copies that give an element its look back once it no longer has a custom style;
    /// for walls their fills come from the layer materials.
    /// </summary>
    private V2DObjectList originalObjects;
    private System.ComponentModel.IContainer components;
    private GroupBox grpColor;
    private GroupBox grpElements;
    private GroupBox grpPreview2D;
    private GroupBox grpSelectionColor;
    private ColorSelector clrNew;
    private TreeView treeElements;
    private View2DControl view2DControl;
    private ColorSelector clrPreview;
    private HatchStyleComboBox cbFillStyle;
    private GroupBox groupBox1;
    private Label lblFillColor;
    private ColorSelector clrFilling;
    private System.Windows.Forms.CheckBox chkFillStyle;
    private Button btnInvert;
    private Button gtnClear;
    private Button btnAll;
    private Panel pnlFilling;
    private System.Windows.Forms.CheckBox chkWithFilling;

    /// <summary>
    /// An element has an entry here exactly when it should get custom drawing once OK is pressed;
    /// entries are matched by reference or by ObjectGuid.
    /// </summary>
    private readonly List<ObjectRenderStyle> customItems = new List<ObjectRenderStyle>();
    /// <summary>
    /// Filled by the leaf branch of TreeElements_AfterCheck while a group check spreads to its
    /// children, then passed as the filter for a single redraw.
    /// </summary>
    private List<BaseObject> checkedObjects = new List<BaseObject>();
    /// <summary>
    /// The element whose entry the style controls edit; Settings_Changed does nothing while it is
    /// null.
    /// </summary>
    private BaseObject currentObject;
    private BaseObject highlightedObject;
    private ViewMap2D viewMap;
    private System.Drawing.Point lastMouseLocation;
    /// <summary>
    /// Raised while code writes to controls, so Settings_Changed ignores the resulting events; it
    /// also stops a group-node check from spreading to children and stops a leaf from redrawing. It
    /// starts true in Initialize and is cleared in View2DControl_Loaded.
    /// </summary>
    private bool isUpdatingControls;
    private bool isSyncingSelection = false;
    private BFoilAEC foil;

    /// <summary>
    /// Set while code changes a Checked value so TreeElements_AfterCheck returns at once and
    /// customItems stays as it is.
    /// </summary>
    private bool suppressCheckEvents;
    private IBaseObject previousHighlightedObject;
    /// <summary>
    /// True only during an All or Clear button click, so leaves that already have an entry get the
    /// current control values written into it.
    /// </summary>
    private bool applyControlValues;
    /// <summary>
    /// Set during button clicks so each node change skips its own redraw; the click does one full
    /// redraw at the end.
    /// </summary>
    private bool isBulkChecking;
    /// <summary>
    /// Static, so the last confirmed settings carry over to the next dialog instance in the same
    /// process.
    /// </summary>
    private static ObjectRenderStyle lastSettings;

    public FoilFillPropertiesDialog()
    {
      this.InitializeComponent();

      this.view2DControl.UserInteraction = false;
      // Keeps the selected node visible while the preview has the focus.
      this.treeElements.HideSelection = false;
    }

    /// <summary>
    /// Sets isUpdatingControls so the control events raised below are ignored; it stays set until
    /// the preview has loaded.
    /// </summary>
    public void Initialize(BFoilAEC foil, ViewManTopView vmtv, List<BaseObject> paintedObjects)
    {
      this.isUpdatingControls = true;
      this.foil = foil;

      TreeNode walls = new TreeNode(Strings.strWallPlural);
      TreeNode windows = new TreeNode(Strings.strWindowPlural);
      TreeNode doors = new TreeNode(Strings.strDoorPlural);
      TreeNode supports = new TreeNode(Strings.strSupportPlural);
      TreeNode chimneys = new TreeNode(Strings.strChimneys);
      TreeNode graphicsElement = new TreeNode(Strings.strGraphicsElement);
      TreeNode solidConstruction = new TreeNode(Strings.strSolidConstructionPlural);
      TreeNode foundation = new TreeNode(Strings.strFoundationPlural);
      TreeNode bearers = new TreeNode(Strings.strBearers);
      TreeNode stairs = new TreeNode(Strings.strStairs);

      // Separate running numbers for strip foundations and the two bearer kinds, because these
      // share a group with other kinds; for example the first under-beam and the first upstand
      // bearer are both numbered 1.
      int ubear = 0;
      int ubeam = 0;
      int nfoundations = 0;

      foreach (IBaseObject baseObject in ((BGroup)foil).BaseObjectList)
      {
        BaseObject walO = baseObject as BaseObject;
        if (walO != null)
        {
          ICustom2DRepProvider e = baseObject as ICustom2DRepProvider;
          if (e != null)
          {
            // Elements already drawn custom get an entry built from the element, so the dialog
            // opens showing the current state.
            if (e.AllowDrawCustom && e.DrawCustom) this.customItems.Add(new ObjectRenderStyle(e));

            // This chain and the one after it are independent, so an element that matches a test
            // in each chain gets a node in two groups.
            if (walO is BaseWall)
            {
              if (walO is BaseStripFoundation)
                this.AddTreeNode(foundation, e, Strings.strStripFoundationSingular, ++nfoundations);
              else
              {
                BaseBearer b = walO as BaseBearer;
                if (b != null)
                {
                  if (b.Props.WallType == WallType.UnderBeam)
                    this.AddTreeNode(bearers, e, Strings.strBearerUnderBeam, ++ubear);
                  else
                    this.AddTreeNode(bearers, e, Strings.strBearerUpstandBeam, ++ubeam);
                }
                else
                  this.AddTreeNode(walls, e, Strings.strWallSingular);
              }
            }
            else if (walO is BaseWindow || walO is BaseWindowConstruction)
              this.AddTreeNode(windows, e, Strings.strWindowSingular);
            else if (walO is BaseChimney)
              this.AddTreeNode(chimneys, e, Strings.strChimney);
            else if (walO is BaseStair)
              this.AddTreeNode(stairs, e, Strings.strStair);
            else if (walO is BaseSupport)
              this.AddTreeNode(supports, e, Strings.strSupportSingular);
            else if (walO is BaseDoor)
              this.AddTreeNode(doors, e, Strings.strDoorSingular);

            // Foundations found here are numbered by their position in the group, which also
            // counts strip foundations already added.
            if (walO is BaseFoundation)
              this.AddTreeNode(foundation, e, Strings.strFoundationSingular);
            else
            {
              if (walO is BSymbol ||
                (walO is IGrapics2DElement && walO.AllowDrawCustom))
              {
                if (walO is BSymbol)
                  this.AddTreeNode(graphicsElement, e, ResourceHelper.GetString("strSymbolSingular"));
                else
                  this.AddTreeNode(graphicsElement, e, Strings.strGraphicsElement);
              }
              else if (walO is BaseSolidConstruction)
                this.AddTreeNode(solidConstruction, e, Strings.strSolidConstructionSingular);
            }
          }
        }
      }

      this.treeElements.ExpandAll();
      this.clrPreview.Color = Color.Green;

      // Only null for the first dialog in the process; the new instance supplies the defaults.
      if (FoilFillPropertiesDialog.lastSettings == null)
        FoilFillPropertiesDialog.lastSettings = new ObjectRenderStyle();

      this.clrNew.Color = FoilFillPropertiesDialog.lastSettings.DrawColor;
      this.cbFillStyle.SelectedHatchStyle = FoilFillPropertiesDialog.lastSettings.HatchStyle;
      this.clrFilling.Color = FoilFillPropertiesDialog.lastSettings.FillColor;

      // The inverse of SelectedFillStyle: None leaves chkWithFilling unchecked, and chkFillStyle
      // is checked for Hatch and for None.
      this.chkWithFilling.Checked = FoilFillPropertiesDialog.lastSettings.FillStyle != FillStyle.None;
      this.chkFillStyle.Checked = !(FoilFillPropertiesDialog.lastSettings.FillStyle == FillStyle.Color);

      // Subscribed here because InitializeComponent wires no wheel handler.
      this.view2DControl.MouseWheel += new MouseEventHandler(this.View2DControl_MouseWheel);
    }


    /// <summary>
    /// index -1 (the default) numbers the node by its position in the group, -2 adds no number, and
    /// any other value is used as given; for example a third wall becomes "&lt;label&gt; 3". A
    /// group node is added to the tree when it gets its first child, so empty groups never show and
    /// groups appear in the order their first element is met.
    /// </summary>
    private void AddTreeNode(TreeNode treeNode, ICustom2DRepProvider bo, string sLabel, int index = -1)
    {
      string num = index == -2 ? "" : (index < 0 ? (treeNode.Nodes.Count + 1).ToString() : index.ToString());
      TreeNode node = new TreeNode(sLabel + " " + num);
      node.Tag = bo;

      // Without suppression AfterCheck would add or remove customItems entries while the tree is
      // being built.
      this.suppressCheckEvents = true;
      node.Checked = bo.DrawCustom;
      treeNode.Nodes.Add(node);
      // A group is shown checked as soon as any of its children is checked.
      if (node.Checked)
        node.Parent.Checked = true;
      this.suppressCheckEvents = false;

      if (treeNode.Nodes.Count == 1)
        this.treeElements.Nodes.Add(treeNode);
    }

    /// <summary>
    /// Uses the active view manager if it is a top view, otherwise the last ViewManTopView in the
    /// document's container, and returns if there is none. It copies that view's objects for the
    /// application's active foil, skips the excluded types, and fills displayObjects and
    /// originalObjects in step; with bIsPreview the existing custom styles are applied as well.
    /// </summary>
    private void BuildPreview(bool bIsPreview = false)
    {
      this.view2DControl.DisableUpdate();
      this.view2DControl.ClearView();

      ViewMan2D viewMan2D = Torvolio.CyCore.Application.ActiveViewMan as ViewManTopView;
      BFoilAEC foil = Torvolio.CyCore.Application.ActiveFoil as BFoilAEC;

      if (viewMan2D == null)
        foreach (ViewMan current in Torvolio.CyCore.Application.ActiveDocument.ViewManContainer)
          if (current is ViewManTopView)
            viewMan2D = (ViewManTopView)current;
      if (viewMan2D == null) return;

      // Paired with EnableAllViewMans at the end so the view managers are not updated while the
      // lists change.
      this.view2DControl.Document.DisableAllViewMans(ViewManEnableToggleFlags.TA);

      this.displayObjects?.Clear();
      if (this.displayObjects == null) this.displayObjects = new V2DObjectList();
      this.originalObjects = new V2DObjectList();
      foreach (BaseObjectV2DObjectListPair current in viewMan2D.ObjectV2DDictionary)
      {
        if (!viewMan2D.ViewVisibilities.ExcludedBaseObjectTypes.Contains(current.Key.GetType()))
        {
          // Compared against the application's active foil, not the foil passed to Initialize.
          if (foil != current.Key.Foil) continue;

          if (current.Key is BaseTerrain) continue;
          if (current.Key is BNorthArrow) continue;
          if (current.Key is BGuide) continue;
          if (current.Key is BMeasure) continue;
          if (current.Key is BMeasureLine) continue;
          if (current.Key is BMeasureText) continue;
          if (current.Key is BGridRectangular) continue;
          if (current.Key is BaseCeiling) continue;

          V2DObjectCollList viewObjs = new V2DObjectCollList();
          foreach (V2DObject current2 in current.Value)
            viewObjs.Add(current2.Clone() as V2DObject);

          // Text is dropped. Polygons are taken in runs of one per layer, and each run gets the
          // materials by layer position; with 2 layers, materials [A, B] and 5 polygons, the fills
          // are A, B, A, B, A. A null material keeps index where it is, so the rest of that run
          // gets empty fills.
          if (current.Key is BaseWall)
          {
            List<V2DPolygon> list = new List<V2DPolygon>();
            foreach (V2DObject current2 in viewObjs)
            {
              if (!(current2 is V2DText))
              {
                V2DPolygon v2DPolygon = current2 as V2DPolygon;
                if (v2DPolygon != null)
                  list.Add(v2DPolygon);
                else
                {
                  this.displayObjects.Add(current2);

                  V2DObject objectToDraw = (V2DObject)current2.Clone();
                  // Non-polygon objects of a wall keep their geometry but get fresh line
                  // properties in the original copy.
                  objectToDraw.LineProps = new LineProperties();
                  this.originalObjects.Add(objectToDraw);
                }
              }
            }

            int index = 0;
            int num = ((BaseWall)current.Key).LayoutProps.Layers.Count;

            for (int i = 0; i < list.Count; )
            {
              // With num equal to zero the step i += num never advances, so that case also ends the
              // loop here.
              if (list.Count <= i || num <= 0) break;
              for (int j = i; j < i + num; j++)
              {
                if (j >= list.Count) break;

                V2DPolygon v2DPolygon = list[j];

                this.displayObjects.Add(v2DPolygon);
                V2DPolygon objectToDraw = new V2DPolygon(v2DPolygon);
                if (
                  index < ((BaseWall)current.Key).LayoutProps.Materials.Count &&
                  ((BaseWall)current.Key).LayoutProps.Materials[index] != null)

                  objectToDraw.FillProps = new HatchFillProperties(((BaseWall)current.Key).LayoutProps.Materials[index++].FillStyle);
                else
                  objectToDraw.FillProps = new HatchFillProperties(HatchFillProperties.Empty);

                objectToDraw.LineProps = LineProperties.Default;

                this.originalObjects.Add(objectToDraw);
              }

              index = 0;
              i += num;
            }
          }
          else if (current.Key is BSymbol symbol)
          {
            // The symbol's own objects are matched to the view's objects by position, so this
            // works only when the counts agree; otherwise the symbol is left out of both lists.
            if (symbol.V2DObjects.Count == viewObjs.Count)
            {
              for (int i = 0; i < symbol.V2DObjects.Count; i++)
              {
                V2DObject obj = (V2DObject)viewObjs[i].Clone();
                obj.LineProps = new LineProperties(symbol.V2DObjects[i].LineProps != null ? symbol.V2DObjects[i].LineProps : LineProperties.Default);
                obj.FillProps = new HatchFillProperties(symbol.V2DObjects[i].FillProps != null ? symbol.V2DObjects[i].FillProps : HatchFillProperties.Empty);
                // The owner's guid is kept so UpdateCustomRepresentation can find the symbol's
                // entry by guid when reference lookup fails.
                obj.Tag = viewObjs[i].Owner.ObjectGuid;

                this.originalObjects.Add(obj);

                this.displayObjects.Add(viewObjs[i]);
              }
            }
          }
          else
          {
            this.displayObjects.AddRange(viewObjs);
            this.originalObjects.AddRange(new V2DObjectCollList(viewObjs));
          }
        }
      }

      // Only View2DControl_Loaded passes true, so the first preview already shows each entry's
      // colors and styles.
      if (bIsPreview)
        foreach (V2DObject v2DObject in this.displayObjects)
        {
          ObjectRenderStyle equalItem = this.customItems.Find(item => item.Bo.ObjectGuid == v2DObject.Owner.ObjectGuid);

          if (equalItem != null)
          {
            if (v2DObject.FillProps != null)
            {
              // Properties are copied before they are changed, so the source objects are left as
              // they are.
              v2DObject.FillProps = new HatchFillProperties(v2DObject.FillProps);
              v2DObject.FillProps.FillStyle = equalItem.FillStyle;
              v2DObject.FillProps.HatchStyle = equalItem.HatchStyle;
              v2DObject.FillProps.FillColor = equalItem.FillColor;
            }

            if (v2DObject.LineProps != null)
            {
              v2DObject.LineProps = new LineProperties(v2DObject.LineProps);
              v2DObject.LineProps.LineColor = equalItem.DrawColor;
            }
          }
        }

      this.view2DControl.Add(this.displayObjects, true, true);
      this.view2DControl.Document.EnableAllViewMans(true);
      this.view2DControl.EnableUpdate(false);
      this.view2DControl.ZoomAll();
    }

    /// <summary>
    /// Draws the highlighted element's objects in the clrPreview color, with a fill alpha of 13 of
    /// 255, about 5 percent opaque. It then restores the objects of the previously highlighted
    /// element to their entry's style, or to the original copy if there is no entry. Objects of
    /// other elements are not touched.
    /// </summary>
    private void UpdateHighlight()
    {
      if (this.isSyncingSelection) return;

      this.view2DControl.DisableUpdate();
      this.view2DControl.ClearView();

      this.view2DControl.Document.DisableAllViewMans(ViewManEnableToggleFlags.TA);
      for (int i = 0; i < this.displayObjects.Count; i++)
      {
        // Selecting the same element again leaves its highlight as it is.
        if (this.displayObjects[i].Owner == this.highlightedObject && this.displayObjects[i].Owner == this.previousHighlightedObject) continue;

        if (this.displayObjects[i].Owner == this.highlightedObject)
        {
          if (this.displayObjects[i].Clone() is V2DObject obj)
          {
            this.displayObjects[i] = obj;
            if (obj.LineProps != null)
            {
              obj.LineProps = new LineProperties(obj.LineProps);
              obj.LineProps.LineColor = this.clrPreview.Color;

              if (obj.FillProps != null)
              {
                obj.FillProps = new HatchFillProperties(obj.FillProps);
                // displayObjects[i] is obj at this point, so this tints the copied fill.
                this.displayObjects[i].FillProps.FillColor = Color.FromArgb(13, this.clrPreview.Color.R, this.clrPreview.Color.G, this.clrPreview.Color.B);
              }
            }
          }
        }
        else
        {
          Guid ownerGuid = this.displayObjects[i].Owner.ObjectGuid;
          Guid? ignoreGuid = this.previousHighlightedObject?.ObjectGuid;
          // A null previous element gives a null guid, which never equals an owner's guid, so
          // nothing is restored.
          if (ownerGuid == ignoreGuid)
          {
            ObjectRenderStyle item = this.customItems.Find(entry => entry.Bo == this.displayObjects[i].Owner);
            if (item != null)
            {
              this.displayObjects[i].LineProps = this.displayObjects[i].LineProps != null ? new LineProperties(this.displayObjects[i].LineProps) : null;
              if (this.displayObjects[i].LineProps != null)
                this.displayObjects[i].LineProps.LineColor = item.DrawColor;

              if (this.displayObjects[i].FillProps != null)
              {
                this.displayObjects[i].FillProps = new HatchFillProperties(this.displayObjects[i].FillProps);
                this.displayObjects[i].FillProps.FillColor = item.FillColor;
                // The fill style comes from the current controls, not from the entry.
                this.displayObjects[i].FillProps.FillStyle = SelectedFillStyle;
                this.displayObjects[i].FillProps.HatchStyle = item.HatchStyle;
              }
            }
            else
            {
              // Relies on the two lists being parallel by index.
              this.displayObjects[i] = this.originalObjects[i].Clone() as V2DObject;
            }
          }
        }
      }
      this.view2DControl.Add(this.displayObjects, true, true);
      this.view2DControl.Document.EnableAllViewMans(true);
      this.view2DControl.EnableUpdate(true);
    }

    /// <summary>
    /// Scope: with fl only objects whose owner is in fl, otherwise only currentObject's objects, or
    /// all objects when genForAll is set. An object in scope whose owner has an entry is cloned and
    /// restyled from that entry. Without an entry it is restored either from the element's stored
    /// original properties or from originalObjects. If genForAll is not set, the tree node of
    /// currentObject is then selected.
    /// </summary>
    private void UpdateCustomRepresentation(bool genForAll, List<BaseObject> fl = null)
    {
      if (this.isSyncingSelection) return;

      this.view2DControl.DisableUpdate();
      this.view2DControl.ClearView();

      this.view2DControl.Document.DisableAllViewMans(ViewManEnableToggleFlags.TA);
      for (int i = 0; i < this.displayObjects.Count; i++)
      {
        V2DObject curV2DObj = this.displayObjects[i];
        if (fl != null)
        {
          if (!fl.Contains(curV2DObj.Owner)) continue;
        }
        else if (curV2DObj.Owner != this.currentObject && !genForAll) continue;

        bool chngRes = false;
        ObjectRenderStyle item = this.customItems.Find(entry => entry.Bo == curV2DObj.Owner);
        // Symbol objects are also looked up through the guid stored in the original copy's Tag.
        if (item == null && curV2DObj.Owner is BSymbol && (this.originalObjects[i].Tag is Guid))
          item = this.customItems.Find(entry => entry.Bo.ObjectGuid == (Guid)this.originalObjects[i].Tag);

        V2DObject v2dObj = curV2DObj.Clone() as V2DObject;
        if (item != null)
        {
          this.displayObjects[i] = v2dObj;
          chngRes = true;

          if (v2dObj?.LineProps != null)
          {
            v2dObj.LineProps = new LineProperties(v2dObj.LineProps);
            v2dObj.LineProps.LineColor = item.DrawColor;
            if (v2dObj.FillProps != null)
            {
              v2dObj.FillProps = new HatchFillProperties(v2dObj.FillProps);
              v2dObj.FillProps.FillStyle = item.FillStyle;
              v2dObj.FillProps.FillColor = item.FillColor;
              v2dObj.FillProps.HatchStyle = item.HatchStyle;
            }
          }
        }

        if (!chngRes)
        {
          ICustom2DRepProvider fObj = v2dObj?.Owner;

          if (fObj != null && fObj.DrawCustom)
          {
            // While the element's stored DrawCustom is still set, symbols and walls go back to
            // their original copies and other objects get their stored original line color and
            // first original fill.
            if (v2dObj.Owner is BSymbol || v2dObj.Owner is BaseWall)
              curV2DObj = this.originalObjects[i];
            else
            {
              HatchFillProperties hfp = fObj.OrigFillProps?.Count > 0 ? fObj.OrigFillProps[0] : null;

              // These lines change the shown object itself rather than the clone.
              if (curV2DObj.LineProps != null)
                curV2DObj.LineProps.LineColor = fObj.OrigLineProps.LineColor;

              if (curV2DObj.FillProps != null)
                curV2DObj.FillProps = hfp;
            }
          }
          else
            curV2DObj = this.originalObjects[i];
          this.displayObjects[i] = curV2DObj;
        }
      }

      this.view2DControl.Add(this.displayObjects, true, true);
      this.view2DControl.Document.EnableAllViewMans(true);
      this.view2DControl.EnableUpdate(true);

      // Guards the SelectedNode change so TreeElements_AfterSelect, and with it UpdateHighlight,
      // do not run again.
      this.isSyncingSelection = true;
      if (!genForAll)
      {
        foreach (TreeNode treeNode0 in this.treeElements.Nodes)
        {
          foreach (TreeNode treeNode1 in treeNode0.Nodes)
          {
            if (treeNode1.Tag == this.currentObject)
            {
              this.treeElements.SelectedNode = treeNode1;
              break;
            }
          }
        }
      }
      this.isSyncingSelection = false;
    }

    /// <summary>
    /// With setFromSelector false the controls take the element's Custom* values; with true the
    /// element takes the control values. The ObjectRenderStyle overload uses the flag the other way
    /// round.
    /// </summary>
    private void SyncSettings(BaseObject curBaseObject, bool setFromSelector)
    {
      this.isUpdatingControls = true;

      if (!setFromSelector)
      {
        this.clrFilling.Color = curBaseObject.CustomFillColor;
        this.clrNew.Color = curBaseObject.CustomDrawColor;

        this.chkFillStyle.Checked = curBaseObject.CustomFillStyle == FillStyle.Hatch;
        this.cbFillStyle.SelectedHatchStyle = curBaseObject.CustomHatchStyle;
        this.chkWithFilling.Checked = curBaseObject.CustomFillStyle != FillStyle.None;
      }
      else
      {
        curBaseObject.CustomFillColor = this.clrFilling.Color;
        curBaseObject.CustomDrawColor = this.clrNew.Color;

        curBaseObject.CustomFillStyle = SelectedFillStyle;
        curBaseObject.CustomHatchStyle = this.cbFillStyle.SelectedHatchStyle;
      }

      this.isUpdatingControls = false;
    }

    /// <summary>
    /// With setFromSelector true the controls take the entry's values; with false the entry takes
    /// the control values.
    /// </summary>
    private void SyncSettings(ObjectRenderStyle hatchObj, bool setFromSelector)
    {
      this.isUpdatingControls = true;

      if (setFromSelector)
      {
        this.clrFilling.Color = hatchObj.FillColor;
        this.clrNew.Color = hatchObj.DrawColor;

        this.chkFillStyle.Checked = hatchObj.FillStyle == FillStyle.Hatch;
        this.cbFillStyle.SelectedHatchStyle = hatchObj.HatchStyle;
        this.chkWithFilling.Checked = hatchObj.FillStyle != FillStyle.None;
      }
      else
      {
        hatchObj.FillColor = this.clrFilling.Color;
        hatchObj.DrawColor = this.clrNew.Color;

        hatchObj.FillStyle = SelectedFillStyle;
        hatchObj.HatchStyle = this.cbFillStyle.SelectedHatchStyle;
      }

      this.isUpdatingControls = false;
    }

    /// <summary>
    /// Wheel zoom is handed to the view map taken in View2DControl_Loaded, and the view is then
    /// refreshed.
    /// </summary>
    private void View2DControl_MouseWheel(object sender, MouseEventArgs e)
    {
      ((ViewMapGeo)this.viewMap).OnMouseWheel(sender, e);
      ((ViewMapGeo)this.viewMap).UpdateView(ViewUpdateReason.VisibilitiesChanged, (IViewMap)this.viewMap);
    }

    /// <summary>
    /// Builds the first preview with custom styles, keeps the first view manager's 2D map for the
    /// mouse and key forwarding, and only then lets control changes reach Settings_Changed.
    /// </summary>
    private void View2DControl_Loaded(object sender, EventArgs e)
    {
      this.BuildPreview(true);
      if (this.view2DControl.Document.ViewManContainer[0].ViewMap is ViewMap2D viewMap2D)
      {
        this.viewMap = viewMap2D;
        ((ViewMapGeo)this.viewMap).ViewForm.BackColor = Color.White;
      }

      this.isUpdatingControls = false;
    }

    /// <summary>
    /// Leaf nodes carry their element in Tag; selecting one highlights it, makes it current and
    /// loads its entry into the controls. Group nodes have no tag, so selecting one only clears the
    /// highlight.
    /// </summary>
    private void TreeElements_AfterSelect(object sender, TreeViewEventArgs e)
    {
      if (this.isSyncingSelection) return;

      this.previousHighlightedObject = this.highlightedObject;

      if 
      (
        (e.Node.Tag is BaseObject v2dOwnerObj) &&
        (v2dOwnerObj != null)
      )
      {
        this.highlightedObject = v2dOwnerObj;
        this.currentObject = v2dOwnerObj;

        ObjectRenderStyle selectedItem = this.customItems.Find(item => item.Bo == this.currentObject);
        if (selectedItem != null)
          this.SyncSettings(selectedItem, true);
      }
      else
        this.highlightedObject = null;

      this.UpdateHighlight();
    }

    private void View2DControl_MouseMove(object sender, MouseEventArgs e)
    {
      // Repeated events for the same point are dropped.
      if (e.Location == this.lastMouseLocation) return;
      this.lastMouseLocation = e.Location;

      if (this.viewMap != null)
        ((ViewMapGeo)this.viewMap).OnMouseMove(sender, e);
    }

    private void View2DControl_MouseDown(object sender, MouseEventArgs e)
    {
    }

    /// <summary>
    /// Clears the highlight and hit-tests every preview object's bounding box against the click
    /// point converted to world coordinates. The first hit on a non-wall ends the scan, so such
    /// elements win over walls; among walls only, the last hit wins.
    /// </summary>
    private void View2DControl_MouseUp(object sender, MouseEventArgs e)
    {
      this.previousHighlightedObject = this.highlightedObject;
      this.highlightedObject = null;

      if (this.previousHighlightedObject != null)
        this.UpdateHighlight();

      BaseObject bo = this.currentObject;
      this.currentObject = null;

      foreach (V2DObject v2djo in this.displayObjects)
      {
        if (v2djo.GetBoundingBox(this.viewMap.ViewMan2D, this.viewMap).PointInside(new Vector2(((ViewMapGeo)this.viewMap).DCtoWC(new System.Drawing.Point(e.X, e.Y)))) && v2djo.Owner.AllowDrawCustom)
        {
          BaseObject curBaseObj = v2djo.Owner;
          if (curBaseObj is BaseWall)
            this.currentObject = curBaseObj;
          else
          {
            if (this.currentObject != curBaseObj)
            {
              this.currentObject = curBaseObj;
              break;
            }
          }
        }
      }

      // A click on empty space, or on an element that cannot be drawn custom, clears the tree
      // selection.
      if (this.currentObject == null || !this.currentObject.AllowDrawCustom)
      {
        this.treeElements.SelectedNode = null;
        return;
      }

      // A Ctrl-click on a different element loads an existing entry into the controls and returns
      // without redrawing, or adds a new entry holding the current control values.
      if (this.currentObject != bo && Control.ModifierKeys == Keys.Control)
      {
        ObjectRenderStyle equalItem = this.customItems.Find(item => item.Bo == this.currentObject);
        if (equalItem != null)
        {
          this.SyncSettings(equalItem, Control.ModifierKeys == Keys.Control);
          return;
        }

        this.customItems.Add(new ObjectRenderStyle(this.currentObject));
        equalItem = this.customItems[this.customItems.Count - 1];
        if (equalItem != null)
        {
          equalItem.FillColor = this.clrFilling.Color;
          equalItem.DrawColor = this.clrNew.Color;
          equalItem.FillStyle = SelectedFillStyle;
          equalItem.HatchStyle = this.cbFillStyle.SelectedHatchStyle;
        }
        else
          this.customItems.Add(new ObjectRenderStyle(this.currentObject, this.clrNew.Color, this.cbFillStyle.SelectedHatchStyle, SelectedFillStyle, this.clrFilling.Color));

        this.UpdateCustomRepresentation(false);
      }
      else
      {
        ObjectRenderStyle equalItem = this.customItems.Find(item => item.Bo == this.currentObject);
        if (equalItem != null)
          this.customItems.Remove(equalItem);
        else
          this.customItems.Add(new ObjectRenderStyle(this.currentObject, this.clrNew.Color, this.cbFillStyle.SelectedHatchStyle, SelectedFillStyle, this.clrFilling.Color));
        this.UpdateCustomRepresentation(false);
      }

      // The leaf's check mark is flipped with events suppressed, because customItems has already
      // been updated above.
      foreach (TreeNode node0 in this.treeElements.Nodes)
      {
        foreach (TreeNode node1 in node0.Nodes)
        {
          if (node1.Tag == this.currentObject)
          {
            this.suppressCheckEvents = true;
            node1.Checked = !node1.Checked;
            this.suppressCheckEvents = false;
          }
        }
      }
    }

    /// <summary>
    /// For a group node the new state spreads to the children while isUpdatingControls is set, so
    /// each leaf only records its element in checkedObjects; then only those elements are redrawn.
    /// If the flag is already set, for example when a leaf updates its parent below, the children
    /// are left alone.
    /// </summary>
    private void TreeElements_AfterCheck(object sender, TreeViewEventArgs e)
    {
      if (this.suppressCheckEvents) return;

      if (e.Node.Nodes.Count > 0)
      {
        this.checkedObjects = new List<BaseObject>();

        if (!this.isUpdatingControls)
        {
          this.isUpdatingControls = true;
          foreach (TreeNode obj in e.Node.Nodes)
            obj.Checked = e.Node.Checked;
          if (!this.isBulkChecking)
            this.UpdateCustomRepresentation(false, this.checkedObjects);
          this.checkedObjects.Clear();
          this.isUpdatingControls = false;
        }
      }
      else
      {
        // A checked leaf gets an entry from the controls if it has none; an unchecked leaf loses
        // its entry.
        ObjectRenderStyle equalItem = this.customItems.Find(item => item.Bo == e.Node.Tag);
        if (e.Node.Checked)
        {
          if (this.applyControlValues && equalItem != null)
            this.SyncSettings(equalItem, false);

          if (equalItem == null)
            this.customItems.Add(new ObjectRenderStyle(e.Node.Tag as BaseObject, this.clrNew.Color, this.cbFillStyle.SelectedHatchStyle, SelectedFillStyle, this.clrFilling.Color));

        }

        this.currentObject = (BaseObject)e.Node.Tag;
        if (!e.Node.Checked && equalItem != null)
          this.customItems.Remove(equalItem);
        this.checkedObjects.Add(this.currentObject);

        // Single leaf changes redraw the current element and then set the parent to checked
        // exactly when at least one sibling is checked.
        if (!this.isUpdatingControls && !this.isBulkChecking)
        {
          this.UpdateCustomRepresentation(false, null);
          this.isUpdatingControls = true;

          if (e.Node.Checked)
            e.Node.Parent.Checked = true;
          else
            if (e.Node.Parent != null)
          {
            bool ncheck = false;
            foreach (TreeNode node0 in e.Node.Parent.Nodes)
            {
              if (node0.Checked)
              {
                ncheck = true;
                break;
              }
            }
            e.Node.Parent.Checked = ncheck;
          }

          this.isUpdatingControls = false;
        }
      }
    }

    /// <summary>
    /// Combines the two check boxes: chkWithFilling unchecked gives None; otherwise chkFillStyle
    /// checked gives Hatch and unchecked gives Color.
    /// </summary>
    private FillStyle SelectedFillStyle
    {
      get
      {
        if (chkWithFilling.Checked)
          return this.chkFillStyle.Checked ? FillStyle.Hatch : FillStyle.Color;

        return FillStyle.None;
      }
    }

    /// <summary>
    /// Only OK writes anything. Each element that allows custom drawing gets DrawCustom set exactly
    /// when it has an entry, matched by guid, and takes that entry's four values. Elements without
    /// an entry lose custom drawing. The control values are then kept in lastSettings for the next
    /// dialog.
    /// </summary>
    private void FoilFillPropertiesDialog_FinishedDialog(object sender, CyFinishDialogEventArgs e)
    {
      if (e.Result == DialogResult.OK)
      {
        foreach (IBaseObject curBaseObject in ((BGroup)this.foil).BaseObjectList)
        {
          ICustom2DRepProvider c2drCur = curBaseObject as ICustom2DRepProvider;
          if (c2drCur != null && c2drCur.AllowDrawCustom)
          {
            ObjectRenderStyle equalItem = this.customItems.Find(item => item.Bo.ObjectGuid == curBaseObject.ObjectGuid);

            c2drCur.DrawCustom = equalItem != null;
            if (equalItem != null)
            {
              c2drCur.CustomDrawColor = equalItem.DrawColor;
              c2drCur.CustomHatchStyle = equalItem.HatchStyle;
              c2drCur.CustomFillStyle = equalItem.FillStyle;
              c2drCur.CustomFillColor = equalItem.FillColor;
            }
          }
        }

        FoilFillPropertiesDialog.lastSettings.DrawColor = this.clrNew.Color;
        FoilFillPropertiesDialog.lastSettings.HatchStyle = this.cbFillStyle.SelectedHatchStyle;
        FoilFillPropertiesDialog.lastSettings.FillStyle = SelectedFillStyle;
        FoilFillPropertiesDialog.lastSettings.FillColor = this.clrFilling.Color;
      }
    }

    /// <summary>
    /// Shared handler for all style controls and groupBox1.Enter. Control changes only reach an
    /// element that is current and has an entry; otherwise they just stay in the controls as values
    /// for elements checked later.
    /// </summary>
    private void Settings_Changed(object sender, EventArgs e)
    {
      if (this.currentObject == null || this.isUpdatingControls) return;

      if (this.customItems.Find(item => item.Bo.ObjectGuid == this.currentObject.ObjectGuid) == null) return;

      foreach (ObjectRenderStyle item in this.customItems)
      {
        if (item.Bo == this.currentObject)
        {
          item.DrawColor = this.clrNew.Color;
          item.HatchStyle = this.cbFillStyle.SelectedHatchStyle;
          item.FillStyle = SelectedFillStyle;
          item.FillColor = this.clrFilling.Color;
        }
      }

      // The highlight color affects only the highlight, so a change to it skips the custom-style
      // redraw.
      if (sender == this.clrPreview)
        this.UpdateHighlight();
      else
        this.UpdateCustomRepresentation(false);
    }

    private void View2DControl_KeyDown(object sender, KeyEventArgs e)
    {
      ((ViewMapGeo)this.viewMap).OnKeyDown(sender, e);
    }

    /// <summary>
    /// Keys are passed to the view map, which then refreshes the view.
    /// </summary>
    private void View2DControl_KeyUp(object sender, KeyEventArgs e)
    {
      ((ViewMapGeo)this.viewMap).ProcessDialogKey(e.KeyData);
      ((ViewMapGeo)this.viewMap).UpdateView(ViewUpdateReason.A, (IViewMap)this.viewMap);
    }

    /// <summary>
    /// Invert flips each leaf, which adds or removes entries through AfterCheck, and then sets each
    /// group to checked if any of its leaves is checked. All and Clear set each group node, and the
    /// group branch of AfterCheck passes the state on to the leaves. The finally block resets the
    /// flags and redraws everything once.
    /// </summary>
    private void SelectionButton_Click(object sender, EventArgs e)
    {
      this.isBulkChecking = true;
      try
      {
        if (sender == this.btnInvert)
        {
          foreach (TreeNode treeNode0 in this.treeElements.Nodes)
          {
            bool nCheck = false;

            foreach (TreeNode treeNode1 in treeNode0.Nodes)
            {
              treeNode1.Checked = !treeNode1.Checked;
              if (treeNode1.Checked)
              {
                this.suppressCheckEvents = true;
                nCheck = true;
                this.suppressCheckEvents = false;
              }
            }
            this.suppressCheckEvents = true;
            treeNode0.Checked = nCheck;
            this.suppressCheckEvents = false;
          }
        }
        else
        {
          this.applyControlValues = true;
          foreach (TreeNode node0 in this.treeElements.Nodes)
            node0.Checked = sender == this.btnAll;
        }
      }
      finally
      {
        this.isBulkChecking = false;
        this.applyControlValues = false;
        this.UpdateCustomRepresentation(true, null);
      }
    }

    protected override void Dispose(bool disposing)
    {
      if (disposing && (this.components != null))
      {
        this.components.Dispose();
      }
      base.Dispose(disposing);
    }

    /// <summary>
    /// Wires all four style controls and groupBox1.Enter to Settings_Changed, the three buttons to
    /// SelectionButton_Click, the tree's check and select events, and the preview's load, key and
    /// mouse events.
    /// </summary>
    private void InitializeComponent()
    {
      ComponentResourceManager resources = new ComponentResourceManager(typeof(FoilFillPropertiesDialog));
            this.grpColor = new GroupBox();
            this.clrNew = new ColorSelector();
            this.grpElements = new GroupBox();
            this.btnInvert = new Button();
            this.gtnClear = new Button();
            this.btnAll = new Button();
            this.treeElements = new TreeView();
            this.grpPreview2D = new GroupBox();
            this.view2DControl = new View2DControl();
            this.grpSelectionColor = new GroupBox();
            this.clrPreview = new ColorSelector();
            this.cbFillStyle = new HatchStyleComboBox();
            this.groupBox1 = new GroupBox();
            this.pnlFilling = new Panel();
            this.lblFillColor = new Label();
            this.chkFillStyle = new System.Windows.Forms.CheckBox();
            this.clrFilling = new ColorSelector();
            this.chkWithFilling = new System.Windows.Forms.CheckBox();
            this.grpColor.SuspendLayout();
            this.grpElements.SuspendLayout();
            this.grpPreview2D.SuspendLayout();
            ((ISupportInitialize)(this.view2DControl)).BeginInit();
            this.grpSelectionColor.SuspendLayout();
            ((ISupportInitialize)(this.cbFillStyle)).BeginInit();
            this.groupBox1.SuspendLayout();
            this.pnlFilling.SuspendLayout();
            this.SuspendLayout();
            // 
            // grpColor
            // 
            this.grpColor.Controls.Add(this.clrNew);
            this.grpColor.FlatStyle = FlatStyle.System;
            resources.ApplyResources(this.grpColor, "grpColor");
            this.grpColor.Name = "grpColor";
            this.grpColor.TabStop = false;
            // 
            // clrNew
            // 
            this.clrNew.Color = Color.White;
            resources.ApplyResources(this.clrNew, "clrNew");
            this.clrNew.Name = "clrNew";
            this.clrNew.ColorChanged += new EventHandler(this.Settings_Changed);
            // 
            // grpElements
            // 
            this.grpElements.Controls.Add(this.btnInvert);
            this.grpElements.Controls.Add(this.gtnClear);
            this.grpElements.Controls.Add(this.btnAll);
            this.grpElements.Controls.Add(this.treeElements);
            this.grpElements.FlatStyle = FlatStyle.System;
            resources.ApplyResources(this.grpElements, "grpElements");
            this.grpElements.Name = "grpElements";
            this.grpElements.TabStop = false;
            // 
            // btnInvert
            // 
            resources.ApplyResources(this.btnInvert, "btnInvert");
            this.btnInvert.Name = "btnInvert";
            this.btnInvert.UseVisualStyleBackColor = true;
            this.btnInvert.Click += new EventHandler(this.SelectionButton_Click);
            // 
            // gtnClear
            // 
            resources.ApplyResources(this.gtnClear, "gtnClear");
            this.gtnClear.Name = "gtnClear";
            this.gtnClear.UseVisualStyleBackColor = true;
            this.gtnClear.Click += new EventHandler(this.SelectionButton_Click);
            // 
            // btnAll
            // 
            resources.ApplyResources(this.btnAll, "btnAll");
            this.btnAll.Name = "btnAll";
            this.btnAll.UseVisualStyleBackColor = true;
            this.btnAll.Click += new EventHandler(this.SelectionButton_Click);
            // 
            // treeElements
            // 
            resources.ApplyResources(this.treeElements, "treeElements");
            this.treeElements.CheckBoxes = true;
            this.treeElements.Name = "treeElements";
            this.treeElements.AfterCheck += new TreeViewEventHandler(this.TreeElements_AfterCheck);
            this.treeElements.AfterSelect += new TreeViewEventHandler(this.TreeElements_AfterSelect);
            // 
            // grpPreview2D
            // 
            this.grpPreview2D.Controls.Add(this.view2DControl);
            this.grpPreview2D.FlatStyle = FlatStyle.System;
            resources.ApplyResources(this.grpPreview2D, "grpPreview2D");
            this.grpPreview2D.Name = "grpPreview2D";
            this.grpPreview2D.TabStop = false;
            // 
            // view2DControl
            // 
            this.view2DControl.AllowZoom = false;
            this.view2DControl.BackColor = Color.White;
            this.view2DControl.DisablePainting = false;
            resources.ApplyResources(this.view2DControl, "view2DControl");
            this.view2DControl.HideLineWidth = false;
            this.view2DControl.Name = "view2DControl";
            this.view2DControl.Loaded += new EventHandler(this.View2DControl_Loaded);
            this.view2DControl.KeyDown += new KeyEventHandler(this.View2DControl_KeyDown);
            this.view2DControl.KeyUp += new KeyEventHandler(this.View2DControl_KeyUp);
            this.view2DControl.MouseDown += new MouseEventHandler(this.View2DControl_MouseDown);
            this.view2DControl.MouseMove += new MouseEventHandler(this.View2DControl_MouseMove);
            this.view2DControl.MouseUp += new MouseEventHandler(this.View2DControl_MouseUp);
            // 
            // grpSelectionColor
            // 
            this.grpSelectionColor.Controls.Add(this.clrPreview);
            this.grpSelectionColor.FlatStyle = FlatStyle.System;
            resources.ApplyResources(this.grpSelectionColor, "grpSelectionColor");
            this.grpSelectionColor.Name = "grpSelectionColor";
            this.grpSelectionColor.TabStop = false;
            // 
            // clrPreview
            // 
            this.clrPreview.Color = Color.White;
            resources.ApplyResources(this.clrPreview, "clrPreview");
            this.clrPreview.Name = "clrPreview";
            this.clrPreview.ColorChanged += new EventHandler(this.Settings_Changed);
            // 
            // cbFillStyle
            // 
            this.cbFillStyle.DrawMode = DrawMode.OwnerDrawVariable;
            this.cbFillStyle.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cbFillStyle.FormattingEnabled = true;
            resources.ApplyResources(this.cbFillStyle, "cbFillStyle");
            this.cbFillStyle.Name = "cbFillStyle";
            this.cbFillStyle.SelectedIndexChanged += new EventHandler(this.Settings_Changed);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.pnlFilling);
            this.groupBox1.Controls.Add(this.chkWithFilling);
            this.groupBox1.FlatStyle = FlatStyle.System;
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            this.groupBox1.Enter += new EventHandler(this.Settings_Changed);
            // 
            // pnlFilling
            // 
            this.pnlFilling.Controls.Add(this.lblFillColor);
            this.pnlFilling.Controls.Add(this.chkFillStyle);
            this.pnlFilling.Controls.Add(this.cbFillStyle);
            this.pnlFilling.Controls.Add(this.clrFilling);
            resources.ApplyResources(this.pnlFilling, "pnlFilling");
            this.pnlFilling.Name = "pnlFilling";
            // 
            // lblFillColor
            // 
            resources.ApplyResources(this.lblFillColor, "lblFillColor");
            this.lblFillColor.Name = "lblFillColor";
            // 
            // chkFillStyle
            // 
            resources.ApplyResources(this.chkFillStyle, "chkFillStyle");
            this.chkFillStyle.Name = "chkFillStyle";
            this.chkFillStyle.UseVisualStyleBackColor = true;
            this.chkFillStyle.CheckedChanged += new EventHandler(this.Settings_Changed);
            // 
            // clrFilling
            // 
            this.clrFilling.Color = Color.White;
            resources.ApplyResources(this.clrFilling, "clrFilling");
            this.clrFilling.Name = "clrFilling";
            this.clrFilling.ColorChanged += new EventHandler(this.Settings_Changed);
            // 
            // chkWithFilling
            // 
            resources.ApplyResources(this.chkWithFilling, "chkWithFilling");
            this.chkWithFilling.Name = "chkWithFilling";
            this.chkWithFilling.UseVisualStyleBackColor = true;
            this.chkWithFilling.CheckedChanged += new EventHandler(this.Settings_Changed);
            // 
            // FoilFillPropertiesDialog
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.grpElements);
            this.Controls.Add(this.grpPreview2D);
            this.Controls.Add(this.grpSelectionColor);
            this.Controls.Add(this.grpColor);
            this.Name = "FoilFillPropertiesDialog";
            this.FinishedDialog += new CyFinishDialogEventHandler(this.FoilFillPropertiesDialog_FinishedDialog);
            this.Controls.SetChildIndex(this.grpColor, 0);
            this.Controls.SetChildIndex(this.grpSelectionColor, 0);
            this.Controls.SetChildIndex(this.grpPreview2D, 0);
            this.Controls.SetChildIndex(this.grpElements, 0);
            this.Controls.SetChildIndex(this.groupBox1, 0);
            this.grpColor.ResumeLayout(false);
            this.grpElements.ResumeLayout(false);
            this.grpPreview2D.ResumeLayout(false);
            ((ISupportInitialize)(this.view2DControl)).EndInit();
            this.grpSelectionColor.ResumeLayout(false);
            ((ISupportInitialize)(this.cbFillStyle)).EndInit();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.pnlFilling.ResumeLayout(false);
            this.pnlFilling.PerformLayout();
            this.ResumeLayout(false);

    }
  }
}
