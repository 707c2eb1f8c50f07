using System;
using System.Collections;
using System.Resources;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyMath;
using Torvolio.PrilaZo;


namespace Torvolio.CyGUI.Base
{
/// <summary>
/// A class to represent an base hierarchy (tree) of 'CyPageNode' instances and discprictive
/// page information.
/// </summary>
public class CyDialogPageContainer : UserControl, ISupportInitialize
{
	public delegate void PageActivatedEventHandler(CyDialogPageContainer sender, CyPageSelectionEventArgs psea);
	public delegate void PageActivatingEventHandler(CyDialogPageContainer sender, CyPageSelectionEventArgs psea);
	public delegate void PageCheckedChangedEventHandler(CyDialogPageContainer sender, CyPageSelectionEventArgs psea);
	public delegate void PageDeactivatedEventHandler(CyDialogPageContainer sender, CyPageSelectionEventArgs psea);
	public delegate void PageDeactivatingEventHandler(CyDialogPageContainer sender, CyPageSelectionEventArgs psea);

	private PageActivatingEventHandler		PageActivatingHandler;
	private PageActivatedEventHandler		PageActivatedHandler;
	private PageDeactivatingEventHandler	PageDeactivatingHandler;
	private PageDeactivatedEventHandler		PageDeactivatedHandler;
	private PageCheckedChangedEventHandler	PageCheckedChangedHandler;

	/// <summary>
	/// Helps to evaluate whether a 'CyPageNode' of type 'CyDialogPage' is actually
	/// instantiated only once, although is used in several pageHeader implementations.
	/// The idea behind this is, that a page, which is used ones, is instantiated
	/// as normal, lonely 'CyDialogPage' and is removed as soon as all registered
	/// CyPageHeader instances are being removed.
	/// </summary>
	private struct SharedPageInstance
	{
		/// <summary>
		/// The shared page itself; every use of this type in the container gets this same instance.
		/// </summary>
		public CySharedDialogPage Instance;
		/// <summary>
		/// Number of current users; the entry is dropped and the page removed from Controls when
		/// this reaches zero.
		/// </summary>
		public int RefCount;
		public SharedPageInstance(CySharedDialogPage pageInstance)
		{
			Instance = pageInstance;
			RefCount = 0;
		}
	}

	/// <summary>
	/// Provides a standard hashtable that contains all defined pages by there
	/// 'PageIndex'
	/// </summary>
	protected Hashtable pageNodeTable;
	/// <summary>
	/// Maps a CySharedDialogPage type to its boxed SharedPageInstance, so at most one instance per
	/// type exists here.
	/// </summary>
	protected Hashtable sharedPagesTable;

	/// <summary>
	/// Provides basic functionality to atach 'CyDialogPage' instances and
	/// provides hirerarchy capability. The base 'CyPageNode' will be initiazed
	/// in the constructor.
	/// </summary>
	internal CyPageNode basePageNode;
	/// <summary>
	/// Flags read by code outside this class; the base class never sets them.
	/// </summary>
	internal bool LockAddParentTabstop;
	internal bool LockUIStateUpdate;

	/// <summary>
	/// True between BeginInit and EndInit, exposed as IsWorking so callers can tell designer
	/// initialization is in progress.
	/// </summary>
	private bool inInit = false;
	private ArrayList PageCollection;

	internal bool IsWorking
	{
		get { return inInit; }
	}
	
	/// <summary>
	/// Initializes a new instance of the 'CyDialogPageConatiner'-object.
	/// </summary>
	public CyDialogPageContainer()
	{
		pageNodeTable = new Hashtable(10);
		sharedPagesTable = new Hashtable(10);
		basePageNode = new CyPageNode(this);
		PageCollection = new ArrayList();
	}

	/// <summary>
	/// Gets the element collection within the dialog page container.
	/// </summary>
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
	Browsable(false)]
	public CyPageNodeCollection PageNodes
	{
		get { return basePageNode.PageNodes; }
	}

	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
	Browsable(false)]
	public new System.Windows.Forms.Control.ControlCollection Controls
	{
		get { return base.Controls; }
	}

	/// <summary>
	/// Gets the page node of the page, that is currently active.
	/// </summary>
	[Browsable(false)]
	public virtual CyPageNode SelectedPageNode
	{
		get { return null; }
		set { }
	}

	private CyPageDialog parentPageDialog;
	public CyPageDialog ParentPageDialog
	{
		get { return parentPageDialog; }
		set { parentPageDialog = value; }
	}


	/// <summary>
	/// Indicates the 'ImageList' that should be used.
	/// </summary>
	[Browsable(false)]
	public virtual ImageList ImageList
	{
		get { return null; }
		set { }
	}
	
	/// <summary>
	/// Indicated the 'PageHeader' that is currently asociated to the page container.
	/// </summary>
	[Browsable(false)]
	public virtual CyPageHeader PageHeader
	{
		get { return null; }
	}

	public void BeginInit()
	{
		inInit = true;
	}

	/// <summary>
	/// Updates the relationships of the page nodes.
	/// </summary>
	public void EndInit()
	{
		inInit = false;
		// Tab stops are linked only once all nodes exist, so this runs after initialization rather
		// than on each add.
		UpdatePageNodeRelationships();
	}

	private void UpdatePageNodeRelationships()
	{
		foreach(CyPageNode pn in basePageNode.PageNodes)
		{
			CyDialogPageContainer_AddParentTabStop(basePageNode, pn);
		}
	}

	/// <summary>
	/// Empty in the base class; derived containers link a node's tab order to its parent.
	/// </summary>
	internal virtual void CyDialogPageContainer_AddParentTabStop(CyPageNode parentPageNode, CyPageNode currentPageNode)
	{
	}

	internal virtual void CyDialogPageContainer_DeleteTabStop(CyPageNode currentPageNode)
	{
	}

/// <summary> 
/// Gets a boundary control, given a direction of search: true for front
/// to back, false for back to front.
/// </summary>
protected Control GetBoundaryControl(CyDialogPage page, bool front)
{
	Control c = page.ActiveControl;
	Control last = c;

	// Walks from the active control in the opposite direction of the search until GetNextControl
	// returns null; the last control reached is the boundary. Returns null when the page has no
	// active control.
	for( ; (c != null); c = page.GetNextControl(c, !front))
		last = c;

	return last;
}
	protected void ShowPageNode(CyPageNode pageNode)
	{
		if(pageNode != null)
		{
			//
			// If the control is not already added to the page, the page will be initialized now
			//
			if(!Controls.Contains(pageNode.DialogPage))
			{
				pageNode.DialogPage.SuspendLayout();

				// Pre-initialized pages are taken to be sized already; others are scaled from a 96
				// DPI design basis to the current screen DPI.
				if(!pageNode.isPreInitialized)
				{
					pageNode.DialogPage.AutoScaleDimensions = new SizeF(96, 96);
					pageNode.DialogPage.AutoScaleMode = AutoScaleMode.Dpi;
					pageNode.DialogPage.PerformAutoScale();
				}
				
				// The size is captured before the page is added and restored afterwards, so adding
				// it to Controls cannot leave it at a different size.
				Size sz = new Size(pageNode.DialogPage.Size.Width, pageNode.DialogPage.Size.Height);
				Controls.Add(pageNode.DialogPage);
				pageNode.DialogPage.Size = sz;

				// Layout stays suspended across the add and resize and then runs once.
				pageNode.DialogPage.ResumeLayout(false);
				pageNode.DialogPage.PerformLayout();
			}

			// Put it in front of others
			pageNode.DialogPage.Show();
			pageNode.DialogPage.BringToFront();
		}
	}

	/// <summary>
	/// Derived containers must override both layout methods; the base versions throw.
	/// </summary>
	internal virtual void PageControl_InitializeLayout()
	{
		throw new BaseNotImplementedException("Override 'CyDialogPageContainer.InitializeLayout' to provide basic layout mechanisms!");
	}

	internal virtual void PageControl_AdjustLayout()
	{
		throw new BaseNotImplementedException("Override 'CyDialogPageContainer.AdjustLayout' to provide basic layout mechanisms!");
	}
	
	/// <summary>
	/// Returns the largest width and largest height over all pages in the tree, taken separately,
	/// so the result may be bigger than any single page. With no pages it is (0, 0).
	/// </summary>
	protected Size GetMaxPageExtent()
	{
		Size maxSize = new Size();

		foreach(CyPageNode n in basePageNode.PageNodes)
			GetMaxDialogPageExtent(n, true, ref maxSize);

		return maxSize;
	}

	static private void GetMaxDialogPageExtent(CyPageNode n, bool isFirstLevel, ref Size maxSize)
	{
		//
		// Consider control itself
		//
		if(n.DialogPage != null)
		{
			int width = 0, height = 0;
			ISupportPreInitialize pii = n.DialogPage as ISupportPreInitialize;
			if(pii != null && pii.PreInitialized)
			{
				width = pii.PreInitSize.Width;
				height = pii.PreInitSize.Height;
			}
			else if(isFirstLevel && n.Parent.PageNodes.Count == 1 && n.PageNodes.Count == 0)
			{
				// single page which should automatically be initialized --> use design time size!
				ResourceManager resources = new ResourceManager(n.DialogPage.GetType());
				// Throws if the page type's resources hold no "$this.Size" entry.
				Size cSz = (Size)(resources.GetObject("$this.Size"));

				//
				// Consider possible scaling factor if DPI Settings changed
				//
				if(!CyMath.Util.NearEqual(SystemConfig.ScreenDpi, n.DialogPage.DesignTimeDpi))
				{
					// Scale is screen DPI over design DPI; for example a 400 px width designed at
					// 96 DPI on a 144 DPI screen gives 144 / 96 * 400 = 600.
					float cXScale = SystemConfig.ScreenDpiX / n.DialogPage.DesignTimeDpi.Width;
					float cYScale = SystemConfig.ScreenDpi.Height / n.DialogPage.DesignTimeDpi.Height;
					width = CyMath.Util.RoundToInt(cXScale * cSz.Width);
					height = CyMath.Util.RoundToInt(cYScale * cSz.Height);
				}
				else
				{
					// Apply without scaling...
					width = cSz.Width;
					height = cSz.Height;
				}
				// A page built already was scaled with its dialog to the dialog's font (wider under Mono's fonts).
				width = Math.Max(width, n.DialogPage.Width);
			}
			else
			{
				//
				// Consider possible scaling factor if DPI Settings changed
				//
				if(!CyMath.Util.NearEqual(SystemConfig.ScreenDpi, n.DialogPage.DesignTimeDpi) && !n.isPreInitialized)
				{
					float cXScale = SystemConfig.ScreenDpiX / n.DialogPage.DesignTimeDpi.Width;
					float cYScale = SystemConfig.ScreenDpi.Height / n.DialogPage.DesignTimeDpi.Height;
					width = CyMath.Util.RoundToInt(cXScale * n.DialogPage.Width);
					height = CyMath.Util.RoundToInt(cYScale * n.DialogPage.Height);
				}
				else
				{
					// Apply without scaling...
					width = n.DialogPage.Width;
					height = n.DialogPage.Height;
				}
			}

			if(maxSize.Height < height)
				maxSize.Height = height;
			if(maxSize.Width < width)
				maxSize.Width = width;
		}

		//
		// Consider child controls
		//
		foreach(CyPageNode cn in n.PageNodes)
			GetMaxDialogPageExtent(cn, false, ref maxSize);
	}

	[Category("Page Selection"),
	Description("Fired before a page is activated.")]
	public event PageActivatingEventHandler PageActivating
	{
		add { PageActivatingHandler += value; }
		remove { PageActivatingHandler -= value; }
	}
	
	[Category("Page Selection"),
	Description("Fired after a page is activated.")]
	public event PageActivatedEventHandler PageActivated
	{
		add { PageActivatedHandler += value; }
		remove { PageActivatedHandler -= value; }
	}
	
	[Category("Page Selection"),
	Description("Fired before a page is deactivated.")]
	public event PageDeactivatingEventHandler PageDeactivating
	{
		add { PageDeactivatingHandler += value; }
		remove { PageDeactivatingHandler -= value; }
	}
	
	[Category("Page Selection"),
	Description("Fired after a page is deactivated.")]
	public event PageDeactivatedEventHandler PageDeactivated
	{
		add { PageDeactivatedHandler += value; }
		remove { PageDeactivatedHandler -= value; }
	}

	[Category("Page Checkbox"),
	Description("Fired after a page's checked state has changed.")]
	public event PageCheckedChangedEventHandler PageCheckedChanged
	{
		add { PageCheckedChangedHandler += value; }
		remove { PageCheckedChangedHandler -= value; }
	}


	protected virtual void FirePageActivating(CyPageSelectionEventArgs psea)
	{
		if(PageActivatingHandler != null)
		{
			PageActivatingHandler(this, psea);
		}
	}

	protected virtual void FirePageActivated(CyPageSelectionEventArgs psea)
	{
		// The parent dialog is told first, so it is updated before any PageActivated subscriber
		// runs.
		if (ParentPageDialog != null)
		{
			ParentPageDialog.DialogPageContainer_PageActivated(new CyDialogUpdateEventArgs(psea.NewPageNode));
		}

		if(PageActivatedHandler != null)
		{
			PageActivatedHandler(this, psea);
		}
	}

	protected virtual void FirePageDeactivating(CyPageSelectionEventArgs psea)
	{
		if(PageDeactivatingHandler != null)
		{
			PageDeactivatingHandler(this, psea);
		}
	}

	protected virtual void FirePageDeactivated(CyPageSelectionEventArgs psea)
	{
		if(PageDeactivatedHandler != null)
		{
			PageDeactivatedHandler(this, psea);
		}
	}

	protected virtual void FirePageCheckedChanged(CyPageSelectionEventArgs psea)
	{
		if(PageCheckedChangedHandler != null)
		{
			PageCheckedChangedHandler(this, psea);
		}
	}



	/// <summary>
	/// Creates the instance on first request and counts every call; each call must be matched by
	/// one FreeSharedPageInstance. pageObjectType must derive from CySharedDialogPage and have a
	/// public parameterless constructor, or the create or cast throws.
	/// </summary>
	internal CySharedDialogPage GetSharedPageInstance(Type pageObjectType)
	{
		SharedPageInstance cSharedPageInstance;
		if(!sharedPagesTable.Contains(pageObjectType))
		{
			CySharedDialogPage cPageInstance = (CySharedDialogPage)Activator.CreateInstance(pageObjectType);
			cSharedPageInstance = new SharedPageInstance(cPageInstance);
			sharedPagesTable[pageObjectType] = cSharedPageInstance;
		}
		else
			cSharedPageInstance = (SharedPageInstance)sharedPagesTable[pageObjectType];
            
		// SharedPageInstance is a struct, so the changed copy has to be stored back in the table
		// or the count is lost.
		cSharedPageInstance.RefCount++;
		sharedPagesTable[pageObjectType] = cSharedPageInstance;
		return cSharedPageInstance.Instance;
	}

	/// <summary>
	/// Throws when the type has no entry, meaning there was no matching GetSharedPageInstance.
	/// </summary>
	internal void FreeSharedPageInstance(Type pageObjectType)
	{
		if(!sharedPagesTable.Contains(pageObjectType))
			throw new BaseArgumentException("Cannot free CySharedDialogPage type '" + pageObjectType.FullName + "' because no instances of it are currently in use.");

		SharedPageInstance cSharedPageInstance = (SharedPageInstance)sharedPagesTable[pageObjectType];
		cSharedPageInstance.RefCount--;
		sharedPagesTable[pageObjectType] = cSharedPageInstance;
		// On the last release the page leaves the container and the type's entry is deleted; a
		// later request creates a new instance.
		if(cSharedPageInstance.RefCount == 0)
		{
			this.Controls.Remove(cSharedPageInstance.Instance);
			sharedPagesTable.Remove(pageObjectType);
		}
	}

	/// <summary>
	/// A type with no entry counts as not in use.
	/// </summary>
	internal bool IsSharedPageInstanceInUse(Type pageObjectType)
	{
		if(!sharedPagesTable.Contains(pageObjectType))
			return false;

		return (((SharedPageInstance)sharedPagesTable[pageObjectType]).RefCount > 0);
	}

	private void InitializeComponent()
	{
		System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(CyDialogPageContainer));
		this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
		this.AccessibleName = resources.GetString("$this.AccessibleName");
		this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
		this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
		this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
		this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
		this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
		this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
		this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
		this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
		this.Name = "CyDialogPageContainer";
		this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
		this.Size = ((System.Drawing.Size)(resources.GetObject("$this.Size")));
	}


}
}
