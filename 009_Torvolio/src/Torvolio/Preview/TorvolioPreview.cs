/*
 * Hosts a 3D scene graph inside a WinForms UserControl that is exposed to COM as an ActiveX
 * control, and turns mouse and keyboard input into camera orbit, pan and zoom, object dragging
 * with snapping, snap point editing and two-click distance measurements. The constructor builds
 * the scene, five internal lights, a group node for the editing snap point, a renderer and a
 * camera; OnLoad hands the window handle to the renderer and OnPaint draws each frame through it.
 * The input handlers share per-gesture state: OnMouseDown sets it, OnMouseMove advances it and
 * OnMouseUp finishes it. Most public properties and methods forward to the renderer, camera or
 * scene and then call Redraw, which invalidates the control. While bBusy is set by a raytrace or
 * bitmap render, UIBlocked makes most handlers and setters return early; notifications go both to
 * .NET events and to the COM callback set through COMEventCollback.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Security.Permissions;

using App.Rendering;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;

namespace Torvolio.Preview {
/////////////////////////////////////////////////////////////////
//
// Torvolio.TorvolioPreview
//
// ActiveX Control-Wrapper
//

// Set a unique GUID for this control
[Guid("AAC3D79F-22C6-43e8-8A83-D74B13832384")]

// Set dispatch interface
[ComSourceInterfaces(typeof(ITorvolioPreviewEvents))]

// Set name
[ProgId("Torvolio.TorvolioPreview")]

// Set custom interface mapping
[ClassInterface(ClassInterfaceType.None)]

// Make the class visible via COM
[ComVisible(true)]

public class TorvolioPreview : System.Windows.Forms.UserControl, ITorvolioPreview 
{
	///////////////////////////////////////////////////////
	//
	// Private members
	//	

	// Window class styles
	const int CS_VREDRAW=0x0001;
	/// <summary>
	/// CreateParams ORs these three styles into the window class: the two redraw bits make Windows
	/// repaint the whole client area after a horizontal or vertical resize, and CS_OWNDC gives the
	/// window its own private device context.
	/// </summary>
	const int CS_HREDRAW=0x0002;
	const int CS_OWNDC=0x0020;

	// Mouse and key state flags passed to COM events
	enum MouseKeyFlags
	{
		/// <summary>
		/// Bit values that the mouse and key handlers OR together before calling the COM callback;
		/// for example, a left-button drag with Shift held reports 1|8 = 9, and Ctrl plus Alt with
		/// no button reports 16|4 = 20.
		/// </summary>
		MK_LBUTTON=1,
		MK_RBUTTON=2,
		MK_ALT=4,
		MK_SHIFT=8,
		MK_CONTROL=16
	}

	// Flags for disabling the context menu
	bool	bMenuEnabled=true;

	// The render finished event
	public EventHandler RenderFinished;

	// Mark a busy state
	bool	bBusy;

	// Background image and object sources
	string strBackpicURL="";
	/// <summary>
	/// Path of the object last loaded through ObjectURL; it is reset to empty when the scene is
	/// cleared or a load fails, and the transfer method uses it to choose between copying that file
	/// and writing the scene out.
	/// </summary>
	string strObjectURL="";

	/// <summary>
	/// The scene graph owned by this control; the built-in lights and the snap edit group are added
	/// to it with IsInternal set, so the loops that skip internal nodes (light toggles, snap
	/// targets, AddSnapPoint) leave them alone.
	/// </summary>
	ISceneGraph				cScene;
	IRenderer				cRenderer;
	ILightNode				cLightAmbient;
	/// <summary>
	/// The five built-in lights: keys D0 to D4 in OnKeyUp toggle them one at a time, and
	/// InternalLightsOn reads or sets all five together.
	/// </summary>
	ILightNode				cLightDirectional0,cLightDirectional1,cLightDirectional2,cLightHeadOn;
	/// <summary>
	/// The camera is not added to cScene; it is passed explicitly to every Render, PickObject,
	/// GetRay, PanBy and ShowAll call.
	/// </summary>
	ICameraNode				cCamera;

	// Right mouse button state
	bool	bZoom;
	/// <summary>
	/// Vertical mouse position at the right-button press or at the last push/pull step; while an
	/// object is dragged with the left button and the right button is also held, OnMouseMove
	/// measures the vertical change from here.
	/// </summary>
	int		nZoom=-1;

	// Mode of the mouse	
	bool	bPan;
	/// <summary>
	/// bRotate is set by a left press and bPan by a right press; each is cleared on the matching
	/// release, and only one gesture can be active because OnMouseDown ignores a second press.
	/// </summary>
	bool	bRotate;
	/// <summary>
	/// Last mouse position of the active gesture; orbit, pan and zoom compute their deltas from it
	/// and store the new position after each step.
	/// </summary>
	int		nXpos=-1,nYpos=-1;
	/// <summary>
	/// Set on a press of either button and cleared once the pointer moves 3 pixels or more, so a
	/// release with it still set counts as a click: left clicks pick, add snap points or
	/// measurement points, right clicks open the context menu.
	/// </summary>
	bool	bClickedRightMouse;
	/// <summary>
	/// Node under the pointer found by hover picking in OnMouseMove; a left drag that starts while
	/// it is set moves that node (or its first Moveable ancestor) instead of orbiting.
	/// </summary>
	ISceneNode	cPickedObject;
	/// <summary>
	/// World-space hit point of the last pick; during an object drag it advances to the current
	/// mouse point after each step so the next mouse delta is incremental.
	/// </summary>
	Vector3	vecPickedPosition;

	// Fixed line attributes
	bool	bFixedLines;
	/// <summary>
	/// Local copy of the renderer's fixed line color, so FixedLineColor can skip unchanged values
	/// without reading the renderer.
	/// </summary>
	Color	cFixedLineColor=Color.Black;
	
	// Object being moved
	ISceneNode	cCurrentObject;

	// Current object
	ISceneNode	cActiveObject;

	// Snap point support
	Vector3		vecSnapPointsFound=new Vector3();
	/// <summary>
	/// scObjects1 holds only the dragged node, as snap source, and scObjects2 every non-internal
	/// top-level snap target; both are filled when a drag starts and cleared when it ends.
	/// </summary>
	SceneNodeList scObjects1=new SceneNodeList(),scObjects2=new SceneNodeList();

	/// <summary>
	/// Copied into HasGhost whenever a drag snaps, so with it off a snapped object is drawn without
	/// its ghost.
	/// </summary>
	bool	bShowGhost=true;

	// Control snap points support
	ISceneNode	cControlSnapObjects;

	/// <summary>
	/// While true (and snap points are visible) hovering moves the single control snap point and a
	/// left click adds a snap point to the clicked node.
	/// </summary>
	bool	bEditSnapPoints;
	
	// Move Object support
	double	dbSnapRadius=0.3;
	/// <summary>
	/// True while Shift is held: OnKeyDown sets it and OnKeyUp clears it, and a left drag without a
	/// picked object then pans instead of orbiting.
	/// </summary>
	bool	bMoveObject;

	/// <summary>
	/// Turns snapping during object drags on or off; when off, a dragged object follows the mouse
	/// delta only.
	/// </summary>
	bool	bSnapPointsOn=true;

	// Ray antialiasing mode
	AntialiasMode eRayAntialias=AntialiasMode.None;
	
	// Measurement support
	bool	bPickMeasurement;
	/// <summary>
	/// Which point of the current measurement the next click sets: 0 for the first, 1 for the
	/// second.
	/// </summary>
	int		nPickMeasurement;
	/// <summary>
	/// Factor and label given to each new measurement; the matching properties also push changes to
	/// all existing ones.
	/// </summary>
	double	dMeasurementFactor=1.0;
	/// <summary>
	/// Default unit label assigned to measurements created by picking.
	/// </summary>
	string	strMeasurementLabel="m";

	/// <summary>
	/// Measurement being picked, created by PickMeasurement and selected while in progress; it is
	/// removed again if picking is cancelled.
	/// </summary>
	Measurement3D	cLatestMeasurement;
	/// <summary>
	/// When true, finishing a measurement starts the next one at its second point instead of
	/// leaving measuring mode.
	/// </summary>
	bool	bChainMeasurement;

	// Picking attributes
	SnapFlags	eSnapsOn=SnapFlags.SnapOnAll;
	/// <summary>
	/// Passed with eSnapsOn to every renderer PickObject call made by this control.
	/// </summary>
	double	dbPickRadius=7.5;

	// UI support
	bool	bUIEnabled=true;

	// UI lock support
	bool	bPhiPsiLocked;

	/// <summary>
	/// Blocks mouse orbit, pan and zoom and all OnKeyUp commands, while still allowing hover
	/// picking and object drags with the mouse.
	/// </summary>
	bool	bViewLocked;

	// The COM event Callback
	ITorvolioPreviewEvents COMcb;

	// Determine the allowance of a TORVOLIO->Brivelin transfer
	bool	bAllowTorvolioTransfer;

	// Cached 2D mouse coordinates
	Point	vecCached2DPoint=new Point(-1,-1);

	// Cached 3D picking coords
	Vector3		vecCachedPos=new Vector3();

	// Cached Node
	ISceneNode	cCachedNode;

	// Cached picking mode;
	bool	bCachedMode;

	/// <summary>
	/// Required designer variable.
	/// </summary>
	private System.ComponentModel.Container components = null;

	/// <summary>
	/// One color dialog, opened with the full custom color panel, serves the single-color
	/// background choice.
	/// </summary>
	private System.Windows.Forms.ColorDialog	m_colorDlg;
	/// <summary>
	/// Shared open dialog for both textures and objects; its Filter is rebuilt from the loader
	/// registry before each use.
	/// </summary>
	private System.Windows.Forms.OpenFileDialog m_FileDlg;
	/// <summary>
	/// Shared save dialog for both images and objects, filtered from the writer registry before
	/// each use.
	/// </summary>
	private System.Windows.Forms.SaveFileDialog m_PicDlg;

	/// <summary>
	/// Builds the complete scene state before the window exists; the renderer only receives the
	/// window handle later in OnLoad.
	/// </summary>
	public TorvolioPreview()
	{
		// This call is required by the Windows.Forms Designer.
		InitializeComponent();

		// Replaces the designer container with a fresh one that Dispose releases.
		components = new System.ComponentModel.Container();

		// Global Setup
		// ============

		// Define the style
		SetStyle(System.Windows.Forms.ControlStyles.AllPaintingInWmPaint,true);
		// Opaque together with AllPaintingInWmPaint and the empty OnPaintBackground keeps WinForms
		// from erasing the background, so the renderer paints the whole client area itself without
		// flicker; ResizeRedraw invalidates the control on every resize.
		SetStyle(System.Windows.Forms.ControlStyles.Opaque,true);
		SetStyle(System.Windows.Forms.ControlStyles.ResizeRedraw,true);
		SetStyle(System.Windows.Forms.ControlStyles.UserPaint,true);

		// Enable drag&drop of data
		AllowDrop=true;

		///////////////////////////////////////////////
		//
		// Graphics scene
		//

		// Graphics library initialization
		IOManager.Initialize();
		// IO and scene manager initialization must run before any SceneManager create or load call
		// below.
		SceneManager.StartupInitialize();

		//Graphics scene
		cScene=SceneManager.CreateSceneGraph();

		// Default lights
		cLightAmbient = SceneManager.CreateAmbientLight();
		// The ambient light is white and weak (intensity 0.15) so surfaces facing away from every
		// directional light are not pitch black.
		cScene.AddObject(cLightAmbient);
		cLightAmbient.Enabled=true;
		// Color4 takes the components in red, green, blue, alpha order, as the four arguments here
		// show.
		cLightAmbient.LightColor=new Color4(1.0,1.0,1.0,0.0);
		cLightAmbient.Intensity=0.15;
		cLightAmbient.AmbientIntensity=0.15;
		cLightAmbient.IsInternal=true;
		cLightAmbient.Name=ResourceHelper.GetString("strAmbientLightName");

		// First directional key light: full intensity, a slightly warm color (blue at 0.9) and
		// shadow casting.
		cLightDirectional0 = SceneManager.CreateDirectionalLight();
		cScene.AddObject(cLightDirectional0);
		cLightDirectional0.Enabled=true;
		// Each directional light gets a fixed direction vector; these three components have a
		// length of about 1.
		cLightDirectional0.Direction=new Vector3(0.7714483,0.5744828,-0.2735632);
		cLightDirectional0.LightColor=new Color4(1.0,1.0,0.9,0.0);
		cLightDirectional0.Intensity=1.0;
		cLightDirectional0.IsInternal=true;
		cLightDirectional0.CastsShadows=true;
		cLightDirectional0.Name=ResourceHelper.GetString("strDirectionalLight0Name");

		// Second directional light: bluish color at half intensity, also casting shadows.
		cLightDirectional1 = SceneManager.CreateDirectionalLight();
		cScene.AddObject(cLightDirectional1);
		cLightDirectional1.Enabled=true;
		cLightDirectional1.Direction=new Vector3(0.0,-0.7249994,-0.6887494);
		cLightDirectional1.LightColor=new Color4(0.8,0.8,1.0,0.0);
		cLightDirectional1.Intensity=0.5;
		cLightDirectional1.IsInternal=true;
		cLightDirectional1.CastsShadows=true;
		cLightDirectional1.Name=ResourceHelper.GetString("strDirectionalLight1Name");

		// Third directional light: white at intensity 0.3, also casting shadows.
		cLightDirectional2 = SceneManager.CreateDirectionalLight();
		cScene.AddObject(cLightDirectional2);
		cLightDirectional2.Enabled=true;
		cLightDirectional2.Direction=new Vector3(-0.836125,0.434785,-0.33445);
		cLightDirectional2.LightColor=new Color4(1.0,1.0,1.0,0.0);
		cLightDirectional2.Intensity=0.3;
		cLightDirectional2.IsInternal=true;
		cLightDirectional2.CastsShadows=true;
		cLightDirectional2.Name=ResourceHelper.GetString("strDirectionalLight2Name");

		// The head-on light points along +z at intensity 0.1 and is the only built-in light that
		// casts no shadows.
		cLightHeadOn = SceneManager.CreateDirectionalLight();
		cScene.AddObject(cLightHeadOn);
		cLightHeadOn.Enabled=true;
		cLightHeadOn.Direction=new Vector3(0.0,0.0,1.0);
		cLightHeadOn.LightColor=new Color4(1.0,1.0,1.0,0.0);
		cLightHeadOn.Intensity=0.1;
		cLightHeadOn.IsInternal=true;
		cLightHeadOn.CastsShadows=false;
		cLightHeadOn.Name=ResourceHelper.GetString("strDirectionalLight3Name");

		// Control snap points node
		cControlSnapObjects = SceneManager.CreateGroupNode();
		// This internal group holds the one snap point moved around while editing snap points; the
		// snap point counting and indexing helpers skip it.
		cControlSnapObjects.IsInternal=true;
		cControlSnapObjects.Name=ResourceHelper.GetString("strSnapObjName");
		cScene.AddObject(cControlSnapObjects);

		// Our preferred renderer
		try{
			// Renderer creation is wrapped so a failure leaves cRenderer null instead of aborting
			// construction; OnPaint, OnLoad and several handlers check for null, while most
			// properties assume a renderer.
			cRenderer = SceneManager.CreateRenderer("RendererGL");

			// Background color
			cRenderer.BackgroundColor=new Color4(this.BackColor);
		}
		catch(Exception){}

		// The camera
		cCamera=SceneManager.CreateCameraNode();
		// Internal and named like the lights, but not added to the scene; Dispose releases it
		// separately.
		cCamera.IsInternal=true;
		cCamera.Name=ResourceHelper.GetString("strCameraName");

		Matrix4 a,b;
		a=new Matrix4();
		b=new Matrix4();
		a.InitYRotated(1.2345);
		b.InitTranslated(1.0,1.0,0.0);
		a.PostConcat(b);
		b.InitYRotated(1.2345);
		b.PostTranslate(new Vector3(1.0, 1.0, 0.0));

		// Events
		BackColorChanged+=new EventHandler(OnBackColorChanged);
		// Drag-over only chooses the cursor effect; the control sets no DragDrop handler here.
		DragOver+=new DragEventHandler(OnDragOver);
	}

	// Window class styles for WM_PAINT optimizations
	protected override CreateParams CreateParams
	{
		get
		{
			// Starts from the base parameters so WinForms styles stay intact and only the class
			// style bits are added.
			CreateParams cp=base.CreateParams;
			cp.ClassStyle|=CS_HREDRAW|CS_VREDRAW|CS_OWNDC;
			return cp;
		}
	}

	// Abort rendering by clearing the scene
	public bool AbortRendering
	{
		set
		{
			// Setting true clears the whole scene, including the loaded object; setting false does
			// nothing and there is no getter.
			if(value){
				ClearScene();
			}
		}
	}

	// Clean up any resources being used.
	protected override void Dispose(bool disposing)
	{
		// The internal flags are cleared before the scene graph is disposed; the lights and snap
		// group are not removed from cScene here, while the camera, which was never in the scene,
		// is disposed on its own.
		if(disposing){
			// Destroy components
			if(components != null){
				components.Dispose();
			}

			// Clearing IsInternal before dropping the references undoes the marking set in the
			// constructor.
			cLightAmbient.IsInternal=false;
			cLightDirectional0.IsInternal=false;
			cLightDirectional1.IsInternal=false;
			cLightDirectional2.IsInternal=false;
			cLightHeadOn.IsInternal=false;
			cLightAmbient=null;
			cLightDirectional0=null;
			cLightDirectional1=null;
			cLightDirectional2=null;
			cLightHeadOn=null;

			cCamera.IsInternal=false;
			SceneManager.DisposeSceneNode(cCamera);
			cCamera=null;

			cControlSnapObjects.IsInternal=false;
			cControlSnapObjects=null;

			// The renderer is released before the scene graph it has been drawing.
			SceneManager.DisposeRenderer(cRenderer);
			cRenderer=null;
			
			SceneManager.DisposeSceneGraph(cScene);	
			cScene=null;		
		}
		// The base call runs for both disposing and finalizing paths.
		base.Dispose( disposing );
	}

	#region Component Designer generated code
	
	/////////////////////////////////////////////////////////////////////////
	//
	// InitializeComponent - Intializes the components on the form.  
	//                                              
	// CAUTION: The content of this function is CodeWizard GENERATED CODE.
	//			Do not modify. All modifications will be lost.
	//

	private void InitializeComponent()
	{ 
		this.m_colorDlg = new System.Windows.Forms.ColorDialog();
		this.m_FileDlg = new System.Windows.Forms.OpenFileDialog();
		this.m_PicDlg = new System.Windows.Forms.SaveFileDialog();
		this.SuspendLayout();
 
		//
		// m_colorDlg
		//
		this.m_colorDlg.FullOpen = true;
		 
		//
		// TorvolioPreview
		//

		this.Name = "TorvolioPreview";
		this.MouseLeave+=new EventHandler(OnMouseLeft);
		this.MouseEnter+=new EventHandler(OnMouseEntered);
		this.ResumeLayout(false);
	}

	#endregion

	/// <summary>
	/// Called when the assembly is registered for COM; it adds the ActiveX-specific entries under
	/// the class's CLSID key.
	/// </summary>
	[ComRegisterFunction()]
	public static void ComRegister(Type type)
	{
		// The "B" format gives the GUID in braces, the form used for CLSID key names.
		string rk="CLSID\\"+type.GUID.ToString("B");

        // Opens the class's CLSID key writable so the extra subkeys can be added under it.
        using(Microsoft.Win32.RegistryKey k=Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(rk,true))
		{
			// An empty Control subkey marks the class as an ActiveX control.
			k.CreateSubKey("Control").Close();

			// The default value is a fixed status bit set written as a decimal string.
			using (Microsoft.Win32.RegistryKey kk=k.CreateSubKey("MiscStatus")){
				kk.SetValue("","131457");
			}

			// Points the control at the type library GUID of its assembly.
			using (Microsoft.Win32.RegistryKey kk=k.CreateSubKey("TypeLib"))
			{
                        Guid lid=System.Runtime.InteropServices.Marshal.GetTypeLibGuidForAssembly(type.Assembly);
				kk.SetValue("",lid.ToString("B"));
			}

			using (Microsoft.Win32.RegistryKey kk=k.CreateSubKey("Version"))
			{
                        System.Version v=type.Assembly.GetName().Version;
				string sVersion=string.Format("{0}.{1}",v.Major,v.Minor);

				// An assembly without a version (0.0) is registered as "1.0".
				if(sVersion=="0.0")
					sVersion="1.0";
				kk.SetValue("",sVersion);
			}

			// Control category
			using (k.CreateSubKey("Implemented Categories\\{7DD95801-9882-11CF-9FA9-00AA006C42C4}")){} 

			// Doc object category
			using (k.CreateSubKey("Implemented Categories\\{7DD95802-9882-11CF-9FA9-00AA006C42C4}")){} 
		}
	}

	[ComUnregisterFunction()]
	public static void ComUnregister(Type type)
	{
		string rk="CLSID\\"+type.GUID.ToString("B");
            // Removes the whole CLSID key tree, including the subkeys ComRegister added.
            Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree(rk);
	}

	//
	// Overidden OnLoad
	//
	
	protected override void OnLoad(System.EventArgs e)
	{
		// Runs after the handle exists, so the renderer can attach to the window.
		base.OnLoad (e);

		// A renderer that failed to construct is skipped here and in every other lifecycle
		// handler.
		if(cRenderer!=null)
			cRenderer.GotWindow(Handle);

		// Only a SceneGraphRenderer builds its texture cache up front, from the scene as it is at
		// load time.
		if(cRenderer is SceneGraphRenderer){
			((SceneGraphRenderer)cRenderer).PrebuildTextureCache(cScene);
		}

		// Passing null tells OnSizeChanged this is an internal call: the renderer is sized to the
		// current client area without raising SizeChanged.
		OnSizeChanged(null);
	}

	//
	// Handle destruction
	//

	protected override void OnHandleDestroyed(System.EventArgs e)
	{
		// The renderer lets go of the window before the base class finishes destroying the handle.
		if(cRenderer!=null)
			cRenderer.LostWindow();

		// The base call comes last so the renderer is detached while the handle still exists.
		base.OnHandleDestroyed (e);
	}

	//
	// Resizing support
	//
	
	protected override void OnSizeChanged(System.EventArgs e)
	{
		// A null argument marks the internal call from OnLoad, which must not raise the
		// SizeChanged event.
		if(e!=null)
			base.OnSizeChanged (e);

		// A zero-width or zero-height client area, such as while minimized, is not passed to the
		// renderer.
		if(Width<=0 || Height<=0)
			return;

		if(cRenderer!=null)
			cRenderer.Resize(Width,Height);
	}

	//
	// Disable base background painting
	//

	protected override void OnPaintBackground(PaintEventArgs e)
	{
	}

	//
	// Paint the client area
	//

	protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
	{
		// Resets the MouseToWorld2 cache, because a new frame may show a changed camera or scene.
		vecCached2DPoint=new Point(-1,-1);

		// No frame is drawn while a raytrace or bitmap render holds bBusy.
		if(bBusy)
			return;

		if(cRenderer!=null){

			// Make sure nobody tries a raytrace during rendering!
			lock(this){

				// The frame is rendered inside a lock on this control, and RenderFinished is
				// raised inside the same lock after the frame.
				cRenderer.Render(cScene,cCamera);

				if(RenderFinished!=null)
                            RenderFinished(this,null);
			}
		}
	}

	//
	// Handle mouse movement
	//

	protected override void OnMouseMove(System.Windows.Forms.MouseEventArgs e)
	{
		// Don't handle events during a busy state or if the UI is disabled!
		if(UIBlocked || !bUIEnabled)
			return;

		// The base event is raised only when input is accepted, so blocked moves reach neither
		// .NET nor COM listeners.
		base.OnMouseMove(e);

		// The switch matches only a single pressed button; with both buttons down, neither flag is
		// set.
		if(COMcb!=null){
			int		flags=0;

			switch(e.Button){
				case MouseButtons.Left:			flags|=(int)MouseKeyFlags.MK_LBUTTON;										break;
				case MouseButtons.Right:			flags|=(int)MouseKeyFlags.MK_RBUTTON;										break;
				default:					break;
			}

			if((System.Windows.Forms.Control.ModifierKeys & System.Windows.Forms.Keys.Alt) == System.Windows.Forms.Keys.Alt)		flags|=(int)MouseKeyFlags.MK_ALT;
			if((System.Windows.Forms.Control.ModifierKeys & System.Windows.Forms.Keys.Control) == System.Windows.Forms.Keys.Control)		flags|=(int)MouseKeyFlags.MK_CONTROL;
			if((System.Windows.Forms.Control.ModifierKeys & System.Windows.Forms.Keys.Shift) == System.Windows.Forms.Keys.Shift)			flags|=(int)MouseKeyFlags.MK_SHIFT;


			// The COM callback gets the raw move before this control acts on it.
			COMcb.MouseMove(this,e.X,e.Y,flags);
		}

		// Press-and-hold jitter is filtered: for a press at (100,100), a move to (102,101) gives a
		// distance of about 2.24 and is ignored, while (103,100) gives 3.0, clears the click flag
		// and lets dragging begin.
		if(bClickedRightMouse){
			int	dx=e.X-nXpos;
			int	dy=e.Y-nYpos;

			if(System.Math.Sqrt(dx*dx+dy*dy)<3.0){
				return;
			}
			bClickedRightMouse=false;
		}

		// Without a renderer no picking, camera or object motion is possible.
		if(cRenderer==null)
			return;

		// Left-button drag: moves an object, pans with Shift, or orbits; a locked view skips this
		// whole branch.
		if(bRotate && !bViewLocked){

			// Check if we're moving an object around
			if(cPickedObject!=null || cCurrentObject!=null){				
				// On the first drag step the hovered node becomes the dragged node; if it is not
				// Moveable, the loop climbs to its nearest Moveable ancestor, and if none exists
				// the drag falls through to pan or orbit.
				if(cCurrentObject==null){
					cCurrentObject=cPickedObject;

					if(!cCurrentObject.Moveable){
						while(cCurrentObject!=null && !cCurrentObject.Moveable){
							cCurrentObject=cCurrentObject.Parent;
						}
					}

					// Notify
					if(cCurrentObject!=null){
						// Raised once per drag, before any movement, with the node's world
						// position.
						OnObjectBeginMove(cCurrentObject,cCurrentObject.GetWorldPosition(),false);

						// Reset
						scObjects1.Clear();
						scObjects2.Clear();
						vecSnapPointsFound.SetValues(0.0,0.0,0.0);

						// Collect objects
						if(cCurrentObject.SnapSource){	
							scObjects1.Add(cCurrentObject);
							foreach(ISceneNode cNode in cScene.Objects){
								// Targets are non-internal top-level scene objects other than the
								// dragged node that are marked SnapTarget.
								if(cNode!=null && !cNode.IsInternal && cNode!=cCurrentObject){
									if(cNode.SnapTarget)
										scObjects2.Add(cNode);
								}
							}
						}
					}
				}
				// Each step computes the new mouse point in world space, turns it into a delta
				// from vecPickedPosition and moves the node by that delta.
				if(cCurrentObject!=null){
					Vector3	vecPointedDistance;
					Vector3	vecMouseNow;

					if(bZoom){
						// With the right button also held, vertical motion pushes or pulls the
						// object along the line from the camera.
						double	dy=nZoom-e.Y;

						// For example, moving up 20 pixels gives 1 + 0.005 * 20 = 1.1, so the
						// picked point moves 10% farther from the camera; moving down 20 pixels
						// gives 0.9.
						dy=1.0+0.005*dy;

						vecMouseNow=cCamera.Position+(vecPickedPosition-cCamera.Position)*dy;

						// Stores this position so the next step scales by the new delta only.
						nZoom=e.Y;
					}
					else{
						// Get ray
						Ray	r=cRenderer.GetRay(e.X+0.5,e.Y+0.5,cCamera);
						double	db;

						// Keeping the hit point's distance from the ray origin makes the object
						// slide at constant distance from the eye instead of jumping to a surface.
						db=vecPickedPosition.GetDistanceTo(r.origin);
						vecMouseNow=r.origin+r.direction*db;
					}

					// World-space displacement of the mouse since the last step.
					vecPointedDistance=vecMouseNow-vecPickedPosition;

					// Pick snap
					if(bSnapPointsOn && scObjects1.Count>0 && scObjects2.Count>0){
						// If the previous step snapped, the node is first moved by the mouse delta
						// minus that snap offset, which takes it to where the mouse alone would
						// put it, and the old ghost is removed.
						if(vecSnapPointsFound.Length>0.001){
							Vector3	vecTranslate=vecPointedDistance-vecSnapPointsFound;
							vecSnapPointsFound.SetValues(0.0,0.0,0.0);

							// Remove old snap before final placement
							cCurrentObject.TransformControl.MoveBy(vecTranslate);

							// Forget old ghost prior to inquire
							cCurrentObject.HasGhost=false;
						}
						// The renderer writes the snap offset within dbSnapRadius into
						// vecSnapPointsFound; offsets of 0.001 or less count as no snap, and the
						// node then follows the mouse delta instead.
						if(cRenderer.SnapObjects(dbSnapRadius,scObjects1,scObjects2,vecSnapPointsFound) && vecSnapPointsFound.Length>0.001){
							// Place according to snap
							cCurrentObject.TransformControl.MoveBy(vecSnapPointsFound);

							// Make ghost
							cCurrentObject.HasGhost=bShowGhost;
							// The ghost is drawn at the snap offset, showing where the snapped
							// node is placed.
							cCurrentObject.GhostOffset=vecSnapPointsFound;
						}
						else{
							// Place according to mouse
							cCurrentObject.TransformControl.MoveBy(vecPointedDistance);
						}
						// Reported on every snapping step, with the flag telling whether a snap is
						// currently applied.
						OnObjectSnapped(cCurrentObject,vecSnapPointsFound,(vecSnapPointsFound.Length>0.001));
					}
					else{
						// Place according to mouse
						cCurrentObject.TransformControl.MoveBy(vecPointedDistance);
					}

					// Advancing the reference point makes the next delta relative to this step.
					vecPickedPosition=vecMouseNow;

					// Raised after each step with the node's new world position and whether it is
					// snapped.
					OnObjectMoved(cCurrentObject,cCurrentObject.GetWorldPosition(),(vecSnapPointsFound.Length>0.001));

					// Object drags only invalidate; the frame is drawn on the next paint.
					Redraw();

					// We've handled this event
					return;
				}
			}

			// Shift-drag pans; the delta is previous minus current, so dragging 10 pixels to the
			// right passes dx = -10.
			if(bMoveObject){
				int	dx=nXpos-e.X;
				int	dy=nYpos-e.Y;

				cRenderer.PanBy(dx,dy,cScene,cCamera);

				nXpos=e.X;
				nYpos=e.Y;

				Redraw();
				return;
			}

			// Orbit: each pixel changes the angles by 0.75, so a 20-pixel move right adds 15 to
			// phi and a 20-pixel move down subtracts 15 from psi; with phi and psi locked, a left
			// drag does nothing.
			if(!bPhiPsiLocked){			
				double	phi=cCamera.Phi;
				double	psi=cCamera.Psi;

				phi+=(e.X-nXpos)*0.75;
				psi-=(e.Y-nYpos)*0.75;

				cCamera.SetPhiPsi(phi,psi);

				nXpos=e.X;
				nYpos=e.Y;

				Redraw();
				return;
			}
		}
		else if(bPan && (nYpos-e.Y)!=0 && !cScene.Empty && !bViewLocked){
			double	dy=nYpos-e.Y;

			// For example, moving up 10 pixels gives a factor of 1.05 and moving down 10 pixels
			// gives 0.95.
			dy=1.0+0.005*dy;

			cRenderer.ZoomFactor(dy,cScene,cCamera);

			nXpos=e.X;
			nYpos=e.Y;

			Redraw();
			return;
		}
		else{
			// With no button gesture active, the pointer hovers: the object under it is picked and
			// reported.
			if(!cScene.Empty){
				ISceneNode	cObj=null;
				Vector3		vecPos=new Vector3();

				// On a hit the renderer fills cObj and vecPos; snap flags and the pick radius
				// decide which points can be hit.
				if(cRenderer.PickObject(e.X+0.5,e.Y+0.5,cScene,cCamera,ref cObj,vecPos,eSnapsOn,dbPickRadius)){

					cPickedObject=cObj;
					vecPickedPosition=vecPos;					

					// Raised on every hovering move that hits, not only when the hit node changes.
					OnObjectPicked(cPickedObject,vecPickedPosition,false);

					// Support snap points editing
					if(SnapPointsVisible && bEditSnapPoints){
						// Only existing snap points will be editable
						if(cControlSnapObjects.HasSnapPoints){
							// Control snap points must be exactly one
							cControlSnapObjects.SnapPoints[0].CopyValuesFrom(vecPos);
						}
						else{
							// Create one
							cControlSnapObjects.SnapPoints.Add( new Vector3(vecPos));
						}

						// While editing, the single control snap point follows the hovered point
						// and is highlighted; UpdateSnapPoints lets the scene pick up the change.
						cRenderer.HilitedSnapPoint=cControlSnapObjects.SnapPoints[0];

						cScene.UpdateSnapPoints();
						Redraw();
					}
					else if(bPickMeasurement){
						// The hovered point is stored in the picked node's local coordinates via
						// the inverse world transform, so the measurement end follows the node
						// when it moves; GetMeasurement converts it back with the world matrix.
						Vector3 p=vecPickedPosition.Transformed(cPickedObject.WorldTransform.InverseMatrix);
						if(nPickMeasurement==0){
							cLatestMeasurement.Position1.CopyValuesFrom(p);
							cLatestMeasurement.Node1=cPickedObject;
						}
						else{
							cLatestMeasurement.Position2.CopyValuesFrom(p);
							cLatestMeasurement.Node2=cPickedObject;
						}
						Redraw();
					}
				}
				else{
					// Stop support for snap points editing
					if(cPickedObject!=null){
						// Leaving all objects clears the pick once, notifies with a null node,
						// removes the control snap point and detaches the pending measurement end,
						// so a later click over empty space has nothing to act on.
						cPickedObject=null;
						OnObjectPicked(null,vecPos,false);

						if(cControlSnapObjects.HasSnapPoints){
							cControlSnapObjects.SnapPoints.Clear();
						}
						cScene.UpdateSnapPoints();

						// Only the end currently being picked loses its node; a finished first
						// point keeps its node while the second is still pending.
						if(bPickMeasurement){
							// Reset
							if(nPickMeasurement==0){
								cLatestMeasurement.Node1=null;
							}
							else{
								cLatestMeasurement.Node2=null;
							}
						}
						
						Redraw();
					}
				}
			}
			return;
		}
	}

	//
	// Process mouse presses
	//

	protected override void OnMouseDown(MouseEventArgs e)
	{
		// Don't handle events during a busy state and if the UI is disabled!		
		if(UIBlocked || !bUIEnabled)
			return;

		// Same flag mapping as OnMouseMove, sent before the press is handled.
		if(COMcb!=null){
			int		flags=0;

			switch(e.Button){
				case MouseButtons.Left:			flags|=(int)MouseKeyFlags.MK_LBUTTON;										break;
				case MouseButtons.Right:			flags|=(int)MouseKeyFlags.MK_RBUTTON;										break;
				default:					break;
			}

			if((System.Windows.Forms.Control.ModifierKeys & System.Windows.Forms.Keys.Alt) == System.Windows.Forms.Keys.Alt)		flags|=(int)MouseKeyFlags.MK_ALT;
			if((System.Windows.Forms.Control.ModifierKeys & System.Windows.Forms.Keys.Control) == System.Windows.Forms.Keys.Control)		flags|=(int)MouseKeyFlags.MK_CONTROL;
			if((System.Windows.Forms.Control.ModifierKeys & System.Windows.Forms.Keys.Shift) == System.Windows.Forms.Keys.Shift)			flags|=(int)MouseKeyFlags.MK_SHIFT;


			COMcb.MouseDown(this,e.X,e.Y,flags);
		}

		// A right press starts push/pull tracking even during a left drag, which is how
		// OnMouseMove moves a dragged object along the view line.
		if(e.Button==MouseButtons.Right){
			bZoom=true;
			nZoom=e.Y;
		}

		// A second button pressed during an active gesture starts nothing new.
		if(bRotate || bPan)
			return;

		if(e.Button==MouseButtons.Left){
			// A left press starts the orbit/drag gesture from this position.
			bRotate=true;
			nXpos=e.X;
			nYpos=e.Y;

			// Capturing the mouse keeps move and release events coming when the pointer leaves the
			// control mid-drag.
			Capture=true;
			// Marks the press as a possible click until OnMouseMove sees the pointer move 3 pixels
			// or more.
			bClickedRightMouse=true;
			Focus();
		}
		else if(e.Button==MouseButtons.Right){
			// A right press starts the zoom gesture and, if released without moving, the context
			// menu.
			bPan=true;
			nXpos=e.X;
			nYpos=e.Y;

			Capture=true;
			bClickedRightMouse=true;
			Focus();
		}
	}

	//
	// Process mouse button release
	//

	protected override void OnMouseUp(MouseEventArgs e)
	{
		// Don't handle events during a busy state
		if(UIBlocked || !bUIEnabled)
			return;

		if(COMcb!=null){
			int		flags=0;

			switch(e.Button){
				case MouseButtons.Left:			flags|=(int)MouseKeyFlags.MK_LBUTTON;										break;
				case MouseButtons.Right:			flags|=(int)MouseKeyFlags.MK_RBUTTON;										break;
				default:					break;
			}

			if((System.Windows.Forms.Control.ModifierKeys & System.Windows.Forms.Keys.Alt) == System.Windows.Forms.Keys.Alt)		flags|=(int)MouseKeyFlags.MK_ALT;
			if((System.Windows.Forms.Control.ModifierKeys & System.Windows.Forms.Keys.Control) == System.Windows.Forms.Keys.Control)		flags|=(int)MouseKeyFlags.MK_CONTROL;
			if((System.Windows.Forms.Control.ModifierKeys & System.Windows.Forms.Keys.Shift) == System.Windows.Forms.Keys.Shift)			flags|=(int)MouseKeyFlags.MK_SHIFT;


			COMcb.MouseUp(this,e.X,e.Y,flags);
		}

		// Stop drag&zoom
		if(e.Button==MouseButtons.Right){
			 // Releasing the right button ends push/pull, whether or not it started the current
			 // gesture.
			 bZoom=false;
		}

		// Releases that end no gesture stop here, after the COM notification.
		if(!bRotate && !bPan)
			return;

		// Ends the left-button gesture and releases the mouse capture.
		if(bRotate){
			bRotate=false;

			Capture=false;			

			if(bClickedRightMouse){
				// Clearing the flag here also keeps the context menu below from opening after a
				// left click.
				bClickedRightMouse=false;

				// Notify
				OnObjectClicked(cPickedObject,vecPickedPosition,false);

				// Clicks on empty space (no picked node) only raise ObjectClicked.
				if(cPickedObject!=null && vecPickedPosition!=null){
					// Snap editing turns the click point into a new snap point in the node's local
					// coordinates and makes the node both a snap source and a target.
					if(bEditSnapPoints){
						
						Vector3	vecPos=vecPickedPosition.Transformed(cPickedObject.WorldTransform.InverseMatrix);

						cPickedObject.SnapPoints.Add(vecPos);

						cPickedObject.SnapSource=true;
						cPickedObject.SnapTarget=true;

						// Notify
						OnSnapPointAdded(cPickedObject,vecPos);

						// Lets the scene pick up the new snap point.
						cScene.UpdateSnapPoints();
					}
					else if(bPickMeasurement){
						// Click points are stored in the node's local coordinates, like the hover
						// preview.
						Vector3	vecPos=vecPickedPosition.Transformed(cPickedObject.WorldTransform.InverseMatrix);
						// First click: fixes point 1 and moves on to point 2.
						if(nPickMeasurement==0){
							nPickMeasurement=1;
							cLatestMeasurement.Node1=cPickedObject;
							cLatestMeasurement.Position1.CopyValuesFrom(vecPos);
						}
						else{
							// Second click: fixes point 2 and reports the finished measurement.
							cLatestMeasurement.Node2=cPickedObject;
							cLatestMeasurement.Position2.CopyValuesFrom(vecPos);

							OnMeasurementAdded(cLatestMeasurement.Node1,cLatestMeasurement.Position1,cLatestMeasurement.Node2,cLatestMeasurement.Position2);

							if(bChainMeasurement){
								// Chain mode starts a new measurement whose first point is the end
								// of the finished one; for a path A-B-C, the second measurement
								// begins at B.
								Measurement3D	m=cScene.NewMeasure();
								m.Factor=dMeasurementFactor;
								m.Label=strMeasurementLabel;
								m.Node1=cLatestMeasurement.Node2;
								m.Position1.CopyValuesFrom(cLatestMeasurement.Position2);
							
								// Only the measurement being picked stays selected.
								cLatestMeasurement.Selected=false;
								cLatestMeasurement=m;
								nPickMeasurement=1;
								m.Selected=true;
							}
							else{
								// End
								cLatestMeasurement.Selected=false;
								// Without chaining, measuring mode ends after the second click.
								cLatestMeasurement=null;
								nPickMeasurement=0;
								bPickMeasurement=false;
							}
						}
					}
				}
			}

			// Finish object position and notify
			if(cCurrentObject!=null){
				// Finishes an object drag, reporting the final world position and whether it ended
				// snapped; returning here skips the context menu.
				OnObjectEndMove(cCurrentObject,cCurrentObject.GetWorldPosition(),(vecSnapPointsFound.Length>0.001));

				// Reset
				scObjects1.Clear();
				scObjects2.Clear();
				vecSnapPointsFound.SetValues(0.0,0.0,0.0);

				cCurrentObject.HasGhost=false;
				cCurrentObject=null;

				Redraw();
				return;
			}
		}

		// Ends the right-button gesture and releases the capture.
		if(bPan){
			bPan=false;			
			Capture=false;
		}

		// Context menu only enabled if all is ok and menu is enabled
		if(!bClickedRightMouse || !bMenuEnabled){
			// A right press that moved, or a disabled menu, ends here with no menu.
			bClickedRightMouse=false;
			return;
		}

		// The menu is rebuilt on every right click, so checks and enabled states reflect the
		// current renderer and camera.
		ContextMenu		rmenu=new ContextMenu();
		MenuItem		mi;

		mi=new MenuItem(ResourceHelper.GetString("strMenuItemShowAll"),new EventHandler(OnCmdShowAll));
		// Commands that need content are disabled on an empty scene.
		mi.Enabled=!cScene.Empty;
		rmenu.MenuItems.Add(mi);

		rmenu.MenuItems.Add( new MenuItem(ResourceHelper.GetString("strMenuItemLoadObject"),new EventHandler(OnCmdLoadObject)));

		rmenu.MenuItems.Add( new MenuItem(ResourceHelper.GetString("strMenuItemRaytrace"),new EventHandler(OnCmdRaytrace)));

		rmenu.MenuItems.Add(new MenuItem(ResourceHelper.GetString("strMenuItemSaveImage"),new EventHandler(OnCmdSaveImage)));

		// Checked while snap point editing is on; choosing it toggles editing.
		mi=new MenuItem(ResourceHelper.GetString("strMenuItemAddSnapPoints"),new EventHandler(OnCmdAddSnapPoints));
		mi.Checked=bEditSnapPoints;
		rmenu.MenuItems.Add(mi);

		mi=new MenuItem(ResourceHelper.GetString("strMenuItemAddMeasurement"),new EventHandler(OnCmdDoMeasure));
		mi.Enabled=!cScene.Empty;
		rmenu.MenuItems.Add(mi);

		mi=new MenuItem(ResourceHelper.GetString("strMenuItemAddChainMeasurement"),new EventHandler(OnCmdDoChainMeasure));
		mi.Enabled=!cScene.Empty;
		rmenu.MenuItems.Add(mi);

		// Allow torvolio transfer
		if(bAllowTorvolioTransfer){
			// The transfer entry appears only when AllowTorvolioTransfer is set.
			mi=new MenuItem(ResourceHelper.GetString("strMenuItemTransferToBrivelin"),new EventHandler(OnCmdTransferToBrivelin));
			mi.Enabled=!cScene.Empty;
			rmenu.MenuItems.Add(mi);
		}

		// Index of the raytrace options parent item, used to add its sub items.
		int	ropts;

		// Rendering parameters
		ropts=rmenu.MenuItems.Add(ResourceHelper.GetString("strMenuItemRaytraceOptions")).Index;

		// OnCmdRayOptions maps the submenu index to the mode, so these four items must stay in
		// this order: none, light, middle, strong.
		mi=new MenuItem(ResourceHelper.GetString("strMenuItemAntialiasNone"),new EventHandler(OnCmdRayOptions));
		mi.Checked=(eRayAntialias==AntialiasMode.None);
		rmenu.MenuItems[ropts].MenuItems.Add(mi);

		mi=new MenuItem(ResourceHelper.GetString("strMenuItemAntialiasLight"),new EventHandler(OnCmdRayOptions));
		mi.Checked=(eRayAntialias==AntialiasMode.Light);
		rmenu.MenuItems[ropts].MenuItems.Add(mi);

		mi=new MenuItem(ResourceHelper.GetString("strMenuItemAntialiasMiddle"),new EventHandler(OnCmdRayOptions));
		mi.Checked=(eRayAntialias==AntialiasMode.Middle);
		rmenu.MenuItems[ropts].MenuItems.Add(mi);

		mi=new MenuItem(ResourceHelper.GetString("strMenuItemAntialiasStrong"),new EventHandler(OnCmdRayOptions));
		mi.Checked=(eRayAntialias==AntialiasMode.Strong);
		rmenu.MenuItems[ropts].MenuItems.Add(mi);

		// A "-" caption adds a separator line.
		rmenu.MenuItems.Add("-");

		// OnCmdBackMode also works by index: 0 single color, 1 stretch, 2 tile, 3 center, 4
		// environment map, 5 gradient.
		int	nBackmodes=rmenu.MenuItems.Add(ResourceHelper.GetString("strMenuItemBackground")).Index;

		// The single-color item opens a color dialog; the image items open a file browser first.
		mi=new MenuItem(ResourceHelper.GetString("strMenuItemSingleColor"),new EventHandler(OnCmdBackMode));
		mi.Checked=(cRenderer.BackgroundMode==BackgroundMode.SingleColor);
		rmenu.MenuItems[nBackmodes].MenuItems.Add(mi);

		mi=new MenuItem(ResourceHelper.GetString("strMenuItemImageStretch"),new EventHandler(OnCmdBackMode));
		mi.Checked=(cRenderer.BackgroundMode==BackgroundMode.ImageStretch);
		rmenu.MenuItems[nBackmodes].MenuItems.Add(mi);

		mi=new MenuItem(ResourceHelper.GetString("strMenuItemImageTile"),new EventHandler(OnCmdBackMode));
		mi.Checked=(cRenderer.BackgroundMode==BackgroundMode.ImageTile);
		rmenu.MenuItems[nBackmodes].MenuItems.Add(mi);

		mi=new MenuItem(ResourceHelper.GetString("strMenuItemImageCenter"),new EventHandler(OnCmdBackMode));
		mi.Checked=(cRenderer.BackgroundMode==BackgroundMode.ImageCenter);
		rmenu.MenuItems[nBackmodes].MenuItems.Add(mi);

		mi=new MenuItem(ResourceHelper.GetString("strMenuItemImageEnvMap"),new EventHandler(OnCmdBackMode));
		mi.Checked=(cRenderer.BackgroundMode==BackgroundMode.ImageEnvMap);
		rmenu.MenuItems[nBackmodes].MenuItems.Add(mi);

		mi=new MenuItem(ResourceHelper.GetString("strMenuItemGradientColors"),new EventHandler(OnCmdBackMode));
		mi.Checked=(cRenderer.BackgroundMode==BackgroundMode.GradientColors);
		rmenu.MenuItems[nBackmodes].MenuItems.Add(mi);

		// In this submenu the indices are 0 to 4 for the modes, 5 for the separator and 6 for
		// Parallel, which OnCmdDisplayMode relies on; the last three items have their own
		// handlers.
		int nDisplayModes=rmenu.MenuItems.Add(ResourceHelper.GetString("strMenuItemDisplayMode")).Index;

		// Exactly one display mode item is checked, the one matching the renderer's current mode.
		mi=new MenuItem(ResourceHelper.GetString("strMenuItemGouraudTextured"),new EventHandler(OnCmdDisplayMode));
		mi.Checked=(cRenderer.DisplayMode==DisplayMode.GouraudTextured);
		rmenu.MenuItems[nDisplayModes].MenuItems.Add(mi);

		mi=new MenuItem(ResourceHelper.GetString("strMenuItemWire"),new EventHandler(OnCmdDisplayMode));
		mi.Checked=(cRenderer.DisplayMode==DisplayMode.Wire);
		rmenu.MenuItems[nDisplayModes].MenuItems.Add(mi);

		mi=new MenuItem(ResourceHelper.GetString("strMenuItemHiddenLine"),new EventHandler(OnCmdDisplayMode));
		mi.Checked=(cRenderer.DisplayMode==DisplayMode.HiddenLine);
		rmenu.MenuItems[nDisplayModes].MenuItems.Add(mi);

		mi=new MenuItem(ResourceHelper.GetString("strMenuItemSketch"),new EventHandler(OnCmdDisplayMode));
		mi.Checked=(cRenderer.DisplayMode==DisplayMode.Inklined);
		rmenu.MenuItems[nDisplayModes].MenuItems.Add(mi);

		mi=new MenuItem(ResourceHelper.GetString("strMenuItemPresentation"),new EventHandler(OnCmdDisplayMode));
		mi.Checked=(cRenderer.DisplayMode==DisplayMode.FullFeatured);
		rmenu.MenuItems[nDisplayModes].MenuItems.Add(mi);

		// The separator takes index 5, so the Parallel item sits at index 6.
		rmenu.MenuItems[nDisplayModes].MenuItems.Add("-");

		// Checked when the camera uses parallel projection.
		mi=new MenuItem(ResourceHelper.GetString("strMenuItemParallel"),new EventHandler(OnCmdDisplayMode));
		mi.Checked=cCamera.Ortho;
		rmenu.MenuItems[nDisplayModes].MenuItems.Add( mi);

		// Snap points, vertex normals and face normals are toggled by their own handlers, not by
		// OnCmdDisplayMode.
		mi=new MenuItem(ResourceHelper.GetString("strMenuItemSnapPoints"),new EventHandler(OnCmdShowSnapPoints));
		mi.Checked=cRenderer.SnapPointsVisible;
		rmenu.MenuItems[nDisplayModes].MenuItems.Add( mi);

		mi=new MenuItem(ResourceHelper.GetString("strMenuItemPointNormals"),new EventHandler(OnCmdShowVertexNormals));
		mi.Checked=cRenderer.ShowVertexNormals;
		rmenu.MenuItems[nDisplayModes].MenuItems.Add( mi);

		mi=new MenuItem(ResourceHelper.GetString("strMenuItemFaceNormals"),new EventHandler(OnCmdShowFaceNormals));
		mi.Checked=cRenderer.ShowFaceNormals;
		rmenu.MenuItems[nDisplayModes].MenuItems.Add( mi);

		// Show the context menu
		rmenu.Show(this,new Point(e.X,e.Y));

		// Release mouse support
		bClickedRightMouse=false;
	}

	//
	// Process mouse entering
	//
	private void OnMouseEntered(object sender,System.EventArgs a)
	{
		// Don't handle events during a busy state and if the UI is disabled!
		if(UIBlocked || !bUIEnabled)
			return;

		// Unlike the mouse event handlers, these flags test the live button state, and equality
		// sets a button flag only when that button alone is down.
		if(COMcb!=null){
			int		flags=0;

			if(System.Windows.Forms.Control.MouseButtons==System.Windows.Forms.MouseButtons.Left)		flags|=(int)MouseKeyFlags.MK_LBUTTON;
			if(System.Windows.Forms.Control.MouseButtons==System.Windows.Forms.MouseButtons.Right)		flags|=(int)MouseKeyFlags.MK_RBUTTON;

			if((System.Windows.Forms.Control.ModifierKeys & System.Windows.Forms.Keys.Alt) == System.Windows.Forms.Keys.Alt)		flags|=(int)MouseKeyFlags.MK_ALT;
			if((System.Windows.Forms.Control.ModifierKeys & System.Windows.Forms.Keys.Control) == System.Windows.Forms.Keys.Control)		flags|=(int)MouseKeyFlags.MK_CONTROL;
			if((System.Windows.Forms.Control.ModifierKeys & System.Windows.Forms.Keys.Shift) == System.Windows.Forms.Keys.Shift)			flags|=(int)MouseKeyFlags.MK_SHIFT;

			// The screen cursor position is converted to client coordinates, since enter and leave
			// events carry no position.
			Point	pt=PointToClient(Control.MousePosition);

			COMcb.MouseEnter(this,pt.X,pt.Y,flags);
		}
	}

	//
	// Process mouse leaving
	//
	private void OnMouseLeft(object sender,System.EventArgs a)
	{		
		// Don't handle events during a busy state and if the UI is disabled!
		if(UIBlocked || !bUIEnabled)
			return;

		// Mirrors OnMouseEntered for the leave notification.
		if(COMcb!=null){
			int		flags=0;

			if(System.Windows.Forms.Control.MouseButtons==System.Windows.Forms.MouseButtons.Left)		flags|=(int)MouseKeyFlags.MK_LBUTTON;
			if(System.Windows.Forms.Control.MouseButtons==System.Windows.Forms.MouseButtons.Right)		flags|=(int)MouseKeyFlags.MK_RBUTTON;

			if((System.Windows.Forms.Control.ModifierKeys & System.Windows.Forms.Keys.Alt) == System.Windows.Forms.Keys.Alt)		flags|=(int)MouseKeyFlags.MK_ALT;
			if((System.Windows.Forms.Control.ModifierKeys & System.Windows.Forms.Keys.Control) == System.Windows.Forms.Keys.Control)		flags|=(int)MouseKeyFlags.MK_CONTROL;
			if((System.Windows.Forms.Control.ModifierKeys & System.Windows.Forms.Keys.Shift) == System.Windows.Forms.Keys.Shift)			flags|=(int)MouseKeyFlags.MK_SHIFT;

			// The reported point may lie outside the client area, since the pointer has just left
			// it.
			Point	pt=PointToClient(Control.MousePosition);
						
			COMcb.MouseLeave(this,pt.X,pt.Y,flags);
		}
	}

	/// <summary>
	/// Only sets the drag effect; nothing is done during busy states, snap editing or when the UI
	/// is disabled.
	/// </summary>
	private void OnDragOver(object sender,System.Windows.Forms.DragEventArgs a)
	{
		// Don't handle events during a busy state and if the UI is disabled!
		if(UIBlocked || bEditSnapPoints || !bUIEnabled)
			return;

		// Bit 8 of the drag key state is Ctrl, so Ctrl selects Copy and anything else Move.
		if((a.KeyState & 8)!=0)
			a.Effect=DragDropEffects.Copy;
		else
			a.Effect=DragDropEffects.Move;
	}

	/// <summary>
	/// Arrow keys are normally used for dialog navigation before OnKeyDown sees them, so orbiting
	/// by keyboard is handled here.
	/// </summary>
	protected override bool ProcessDialogKey(Keys keyData)
	{
		// When blocked, keys go straight to the default processing.
		if(UIBlocked || !bUIEnabled)
			return base.ProcessDialogKey( keyData);

		// Each arrow press turns the camera by 3.75 angle units, the same as 5 pixels of mouse
		// orbit at 0.75 per pixel.
		switch(keyData){
			case Keys.Left:	
						// Locked angles make the arrows do nothing here beyond the default
						// processing.
						if(!bPhiPsiLocked){
							double	phi=cCamera.Phi-3.75,psi=cCamera.Psi;
							cCamera.SetPhiPsi(phi,psi);
							Redraw();
						}
						break;
			case Keys.Right: 
						if(!bPhiPsiLocked){
							double	phi=cCamera.Phi+3.75,psi=cCamera.Psi;
							cCamera.SetPhiPsi(phi,psi);
							Redraw();
						}
						break;
			case Keys.Up:	
						if(!bPhiPsiLocked){
							double	phi=cCamera.Phi,psi=cCamera.Psi-3.75;
							cCamera.SetPhiPsi(phi,psi);
							Redraw();
						}
						break;
			case Keys.Down:	
						if(!bPhiPsiLocked){
							double	phi=cCamera.Phi,psi=cCamera.Psi+3.75;
							cCamera.SetPhiPsi(phi,psi);
							Redraw();
						}
						break;

			default:
						break;
		}

		// The base result is returned for every key, including the arrows handled above.
		return base.ProcessDialogKey( keyData);
	}

	//
	// Process KeyDown events
	//
	protected override void OnKeyDown(KeyEventArgs e)
	{
		// The base KeyDown event is raised before the block check, unlike in the mouse handlers.
		base.OnKeyDown(e);

		// Don't handle events during a busy state and if the UI is disabled!
		if(UIBlocked || !bUIEnabled)
			return;

		// The COM callback receives the key value and the current button and modifier state.
		if(COMcb!=null){
			int		flags=0;

			if(System.Windows.Forms.Control.MouseButtons==System.Windows.Forms.MouseButtons.Left)		flags|=(int)MouseKeyFlags.MK_LBUTTON;
			if(System.Windows.Forms.Control.MouseButtons==System.Windows.Forms.MouseButtons.Right)		flags|=(int)MouseKeyFlags.MK_RBUTTON;

			if((System.Windows.Forms.Control.ModifierKeys & System.Windows.Forms.Keys.Alt) == System.Windows.Forms.Keys.Alt)		flags|=(int)MouseKeyFlags.MK_ALT;
			if((System.Windows.Forms.Control.ModifierKeys & System.Windows.Forms.Keys.Control) == System.Windows.Forms.Keys.Control)		flags|=(int)MouseKeyFlags.MK_CONTROL;
			if((System.Windows.Forms.Control.ModifierKeys & System.Windows.Forms.Keys.Shift) == System.Windows.Forms.Keys.Shift)			flags|=(int)MouseKeyFlags.MK_SHIFT;

			COMcb.KeyDown(this,e.KeyValue,flags);
		}

		// Without a renderer the Shift pan mode is not armed.
		if(cRenderer==null)
			return;

		// Shift-down switches dragging to panning
		if(e.KeyCode==Keys.ShiftKey)
			bMoveObject=true;
	}
	
	//
	// Process keyboard events
	//

	protected override void OnKeyUp(KeyEventArgs e)
	{
		// The base KeyUp event is raised even when the UI is blocked.
		base.OnKeyUp(e);

		// Don't handle events during a busy state and if the UI is disabled!
		if(UIBlocked && e.KeyCode!=System.Windows.Forms.Keys.Escape || !bUIEnabled)
			return;

		// Because of the check above, Escape reaches this point during a busy state, so it is
		// reported and handled even then.
		if(COMcb!=null){
			int		flags=0;

			if(System.Windows.Forms.Control.MouseButtons==System.Windows.Forms.MouseButtons.Left)		flags|=(int)MouseKeyFlags.MK_LBUTTON;
			if(System.Windows.Forms.Control.MouseButtons==System.Windows.Forms.MouseButtons.Right)		flags|=(int)MouseKeyFlags.MK_RBUTTON;

			if((System.Windows.Forms.Control.ModifierKeys & System.Windows.Forms.Keys.Alt) == System.Windows.Forms.Keys.Alt)		flags|=(int)MouseKeyFlags.MK_ALT;
			if((System.Windows.Forms.Control.ModifierKeys & System.Windows.Forms.Keys.Control) == System.Windows.Forms.Keys.Control)		flags|=(int)MouseKeyFlags.MK_CONTROL;
			if((System.Windows.Forms.Control.ModifierKeys & System.Windows.Forms.Keys.Shift) == System.Windows.Forms.Keys.Shift)			flags|=(int)MouseKeyFlags.MK_SHIFT;

			COMcb.KeyUp(this,e.KeyValue,flags);
		}


		// Don't handle events when view is locked
		if(cRenderer==null || bViewLocked)
			return;

		// Key commands below all require an unlocked view.
		switch(e.KeyCode){
			// Camera "home"
			case Keys.Home: 						cRenderer.ShowAll(cScene,cCamera);
													// Home frames the whole scene with the camera, then
													// redraws.
													Redraw();
													break;

			// Lights
			case Keys.D0:							cLightAmbient.Enabled=!cLightAmbient.Enabled;
													Redraw();
													break;
			// Number keys 1 to 4 toggle the directional lights in creation order: light 0, 1, 2,
			// then the head-on light.
			case Keys.D1:							cLightDirectional0.Enabled=!cLightDirectional0.Enabled;
													Redraw();
													break;
			case Keys.D2:							cLightDirectional1.Enabled=!cLightDirectional1.Enabled;
													Redraw();
													break;
			case Keys.D3:							cLightDirectional2.Enabled=!cLightDirectional2.Enabled;
													Redraw();
													break;
			case Keys.D4:							cLightHeadOn.Enabled=!cLightHeadOn.Enabled;
													Redraw();
													break;
			// Key 5 toggles each light that came with loaded content, leaving the internal ones
			// alone.
			case Keys.D5:							for(int i=0;i<cScene.Lights.Count;i++){
														// Lights are reached through the scene's Lights list
														// and cast to ILightNode to flip Enabled.
														if(cScene.Lights[i]!=null && !cScene.Lights[i].IsInternal){
															((ILightNode)cScene.Lights[i]).Enabled=!((ILightNode)cScene.Lights[i]).Enabled;
														}
													}
													Redraw();
													break;

			// Release Catch
			case Keys.ShiftKey:						bMoveObject=false;
													// Releasing Shift returns the left drag from pan to
													// orbit.
													break;

			// Cancel operation
			case Keys.Escape:						// Stop busy state
													// Escape clears bBusy, which makes
													// OnRaytraceProgress ask a running raytrace to abort
													// and unblocks the UI.
													bBusy=false;
													
													// Stop snap edit
													if(bEditSnapPoints){
														bEditSnapPoints=false;
														Redraw();
													}
													// Escape also ends snap editing and cancels a
													// measurement in progress.
													if(bPickMeasurement){
														CancelPickMeasurement();
														Redraw();
													}
													break;

			// Enforce a raytrace
			case Keys.R:							Raytrace();
													// R starts a raytrace into the window with the
													// current antialias mode.
													break;
		}
	}

	///////////////////////////////////////////////////////////
	//
	// OnCmdShowAll
	//
	
	protected virtual void OnCmdShowAll(Object sender,System.EventArgs e)
	{
		// Don't handle events during a busy state
		if(UIBlocked)
			return;

		// Menu handlers check for a renderer before using it.
		if(cRenderer==null)
			return;

		// Frames the whole scene, then redraws.
		cRenderer.ShowAll(cScene,cCamera);
		Redraw();
	}

	///////////////////////////////////////////////////////////
	//
	// OnCmdLoadObject
	//

	protected virtual void OnCmdLoadObject(Object sender,System.EventArgs e)
	{
		// Don't handle events during a busy state
		if(UIBlocked || bEditSnapPoints)
			return;

		// Loading needs a renderer, since ObjectURL calls ShowAll afterwards.
		if(cRenderer==null)
			return;

		string	sName="";

		// A cancelled file dialog leaves the scene unchanged.
		if(!BrowseForObject(ref sName,true))
			return;

		// ObjectURL does the loading: it clears the scene, loads the file and frames it.
		ObjectURL=sName;
	}

	///////////////////////////////////////////////////////////
	//
	// OnCmdRayOption
	//

	protected virtual	void	OnCmdRayOptions(Object sender,System.EventArgs e)
	{
		// Don't handle events during a busy state
		if(UIBlocked)
			return;

		// The sender's position in its submenu selects the mode; indices outside 0 to 3 change
		// nothing.
		int	id=((MenuItem)sender).Index;

		switch(id){
			case 0:	eRayAntialias=AntialiasMode.None;			break;
			case 1:	eRayAntialias=AntialiasMode.Light;		break;
			case 2:	eRayAntialias=AntialiasMode.Middle;		break;
			case 3:	eRayAntialias=AntialiasMode.Strong;		break;
		}
	}

	///////////////////////////////////////////////////////////
	//
	// OnCmdDisplayMode
	//
	
	protected virtual void OnCmdDisplayMode(Object sender,System.EventArgs e)
	{
		// Don't handle events during a busy state
		if(UIBlocked)
			return;

		int			id=((MenuItem)sender).Index;
		// Starts from the current mode, so an index without a case keeps it.
		DisplayMode	eAct=cRenderer.DisplayMode;

		switch(id){
			case 0:	eAct=DisplayMode.GouraudTextured;		
					break;

			case 1:	eAct=DisplayMode.Wire;		
					break;

			case 2:	eAct=DisplayMode.HiddenLine;		
					break;

			case 3:	eAct=DisplayMode.Inklined;		
					break;

			case 4:	eAct=DisplayMode.FullFeatured;		
					break;

			// Index 6 is Parallel: it flips the camera projection and returns without touching the
			// display mode.
			case 6:	cCamera.Ortho=!cCamera.Ortho;
					Redraw();
					return;

			default:break;
		}

		// Applies the chosen mode and redraws.
		cRenderer.DisplayMode=eAct;

		Redraw();
	}

	/// <summary>
	/// The sender's index in the background submenu selects the mode.
	/// </summary>
	protected virtual void OnCmdBackMode(Object sender,System.EventArgs e)
	{
		// Don't handle events during a busy state
		if(UIBlocked)
			return;

		// Image modes are switched only after a file is chosen; cancelling the browser keeps the
		// current background.
		int	id=((MenuItem)sender).Index;

		if(id==0){
			// The dialog starts at the control's BackColor; accepting sets BackColor, whose change
			// handler updates the renderer, and switches to single-color mode.
			m_colorDlg.Color=this.BackColor;
			if(m_colorDlg.ShowDialog()==DialogResult.OK){
				this.BackColor=m_colorDlg.Color;
				cRenderer.BackgroundMode=BackgroundMode.SingleColor;
				Redraw();
			}
		}
		else if(id==1){
			string	strTmp="";
			// The wait cursor covers the texture load done by the BackpicURL setter.
			if(BrowseForTexture(ref strTmp,true)){
				// The cursor is saved and restored around the load.
				Cursor	crSaved=Cursor;
				Cursor=Cursors.WaitCursor;
				BackpicURL=strTmp;
				cRenderer.BackgroundMode=BackgroundMode.ImageStretch;
				Cursor=crSaved;
				Redraw();
			}
		}
		else if(id==2){
			string	strTmp="";
			if(BrowseForTexture(ref strTmp,true)){
				Cursor	crSaved=Cursor;
				Cursor=Cursors.WaitCursor;
				BackpicURL=strTmp;
				cRenderer.BackgroundMode=BackgroundMode.ImageTile;
				Cursor=crSaved;
				Redraw();
			}
		}
		else if(id==3){
			string	strTmp="";
			if(BrowseForTexture(ref strTmp,true)){
				Cursor	crSaved=Cursor;
				Cursor=Cursors.WaitCursor;
				BackpicURL=strTmp;
				cRenderer.BackgroundMode=BackgroundMode.ImageCenter;
				Cursor=crSaved;
				Redraw();
			}
		}
		else if(id==4){
			string	strTmp="";
			if(BrowseForTexture(ref strTmp,true)){
				Cursor	crSaved=Cursor;
				Cursor=Cursors.WaitCursor;
				BackpicURL=strTmp;
				cRenderer.BackgroundMode=BackgroundMode.ImageEnvMap;
				Cursor=crSaved;
				Redraw();
			}
		}
		else if(id==5){
			// The gradient uses the four Background...Color properties and needs no file.
			cRenderer.BackgroundMode=BackgroundMode.GradientColors;
		}
		// Redraws whatever the chosen item did.
		Redraw();
	}

	///////////////////////////////////////////////////////////
	//
	// OnCmdRaytrace
	//

	protected virtual void OnCmdRaytrace(System.Object sender,System.EventArgs e)
	{
		// Don't handle events during a busy state
		if(UIBlocked)
			return;

		// Raytracing needs the interactive renderer for its background settings.
		if(cRenderer==null)
			return;

		// Raytrace renders into this window with the current antialias mode.
		Raytrace();
	}

	///////////////////////////////////////////////////////////
	//
	// OnCmdSaveImage
	//

	protected virtual void OnCmdSaveImage(Object sender,System.EventArgs e)
	{
		// Don't handle events during a busy state
		if(UIBlocked)
			return;

		if(cRenderer==null)
			return;

		// SaveImage asks for a file name and options before rendering.
		SaveImage();
	}

	///////////////////////////////////////////////////////////
	//
	// OnCmdShowSnapPoints
	//

	protected virtual void OnCmdShowSnapPoints(System.Object sender,System.EventArgs e)
	{
		// Don't handle events during a busy state
		if(UIBlocked)
			return;

		if(cRenderer==null)
			return;

		// Goes through the property, so hiding snap points also ends snap editing.
		SnapPointsVisible=!SnapPointsVisible;
	}

	///////////////////////////////////////////////////////////
	//
	// OnCmdShowVertexNormals
	//

	protected virtual void OnCmdShowVertexNormals(System.Object sender,System.EventArgs e)
	{
		// Don't handle events during a busy state
		if(UIBlocked)
			return;

		if(cRenderer==null)
			return;

		// Toggles vertex normal display through the property, which also redraws.
		ShowVertexNormals=!ShowVertexNormals;
	}

	///////////////////////////////////////////////////////////
	//
	// OnCmdShowFaceNormals
	//

	protected virtual void OnCmdShowFaceNormals(System.Object sender,System.EventArgs e)
	{
		// Don't handle events during a busy state
		if(UIBlocked)
			return;

		if(cRenderer==null)
			return;

		// Toggles face normal display through the property, which also redraws.
		ShowFaceNormals=!ShowFaceNormals;
	}

	///////////////////////////////////////////////////////////
	//
	// OnCmdAddSnapPoints
	//

	protected virtual void OnCmdAddSnapPoints(System.Object sender,System.EventArgs e)
	{
		// Don't handle events during a busy state
		if(UIBlocked || bPickMeasurement)
			return;

		// Snap editing and measuring are exclusive: this returns early while a measurement is
		// being picked.
		bEditSnapPoints=!bEditSnapPoints;

		// Turning editing on shows snap points, and that setter redraws; turning it off redraws
		// directly.
		if(bEditSnapPoints){
			SnapPointsVisible=true;
		}
		else{
			Redraw();
		}
	}

	///////////////////////////////////////////////////////////
	//
	// OnCmdDoMeasure
	//

	protected virtual void OnCmdDoMeasure(System.Object sender,System.EventArgs e)
	{
		// Don't handle events during a busy state
		if(UIBlocked || bEditSnapPoints)
			return;

		// Starts a single measurement; the request is ignored while one is already being picked.
		PickMeasurement(false);
	}

	///////////////////////////////////////////////////////////
	//
	// OnCmdDoChainMeasure
	//

	protected virtual void OnCmdDoChainMeasure(System.Object sender,System.EventArgs e)
	{
		// Don't handle events during a busy state
		if(UIBlocked || bEditSnapPoints)
			return;

		// Starts measuring in chain mode, so each finished measurement starts the next.
		PickMeasurement(true);
	}
	
	/////////////////////////////////////////////////////////////////////
	//
	// GetRandLetters
	//
	string GetRandLetters(int nCount, bool bToLower)
	{
		// Returns nCount uppercase letters A to Z, lowercased on request.
		StringBuilder sbStrBuilder = new StringBuilder();
		// A new Random is created on each call, seeded from the system clock.
		Random rndNumGen = new Random();
		char chrRandLetter;

		for (int i = 0; i < nCount; i++)
		{
			// 26 * NextDouble() lies in [0, 26); adding 65 and taking the floor gives a code from
			// 65 to 90, 'A' to 'Z'; for example 0.5 gives 78, 'N'.
			chrRandLetter = System.Convert.ToChar( System.Convert.ToInt32( System.Math.Floor(26 * rndNumGen.NextDouble() + 65)));
			sbStrBuilder.Append(chrRandLetter);
		}

		// Lowercasing happens once on the whole string.
		if (bToLower)
			return sbStrBuilder.ToString().ToLower();

		return sbStrBuilder.ToString();
	}

	///////////////////////////////////////////////////////////
	//
	// OnCmdTransferToBrivelin
	//

	protected virtual void OnCmdTransferToBrivelin(System.Object sender,System.EventArgs e)
	{
		// Menu entry for the transfer; the method does its own busy, edit and empty-scene checks.
		TransferToBrivelin();
	}

	///////////////////////////////////////////////////////////
	//
	// OnBackColorChanged
	//
	
	private void OnBackColorChanged(Object cSender,EventArgs e)
	{
		// Abort
		if(UIBlocked)
			return;

		// Keeps the renderer's clear color in step with the control's BackColor.
		if(cRenderer!=null){
			cRenderer.BackgroundColor=new Color4(this.BackColor);
		}
	}

	////////////////////////
	//
	// Picking notifies
	//

	// The pick event declaration
        public event PickedEventFunc ObjectPicked = null;
        /// <summary>
        /// Each notify helper builds the argument object only when a .NET handler or COM callback
        /// exists and hands the same object to both; the last constructor argument tells whether a
        /// COM callback is set.
        /// </summary>
        private void OnObjectPicked(ISceneNode cObj,Vector3 vecPos,bool bSnap)
	{
		// Without listeners nothing is allocated.
		if(ObjectPicked!=null || COMcb!=null){
                // Both receivers get the same argument object.
                var Args=new ObjectPickedEventArgs(cObj,vecPos,bSnap,(COMcb!=null));

			if(ObjectPicked!=null){
				ObjectPicked(this,Args);
			}
			if(COMcb!=null){
				COMcb.ObjectPicked(this,Args);
			}
		}
	}

        // The click event declaration
        public event PickedEventFunc ObjectClicked = null;
        /// <summary>
        /// Raised on mouse release after a left click that did not become a drag.
        /// </summary>
        private void OnObjectClicked(ISceneNode cObj, Vector3 vecPos, bool bSnap)
	{
		if( ObjectClicked!=null || COMcb!=null){
                var Args=new ObjectPickedEventArgs(cObj,vecPos,bSnap,(COMcb!=null));

			if(ObjectClicked!=null){
				ObjectClicked(this,Args);
			}
			if(COMcb!=null){
				COMcb.ObjectClicked(this,Args);
			}
		}
	}

        // The move event declaration
        public event PickedEventFunc ObjectMoved = null;
        /// <summary>
        /// Raised after each drag step with the node's new world position.
        /// </summary>
        private void OnObjectMoved(ISceneNode cObj, Vector3 vecPos, bool bSnap)
	{
		if(ObjectMoved!=null || COMcb!=null){
                var Args=new ObjectPickedEventArgs(cObj,vecPos,bSnap,(COMcb!=null));

			if(ObjectMoved!=null){
				ObjectMoved(this,Args);
			}
			if(COMcb!=null){
				COMcb.ObjectMoved(this,Args);
			}
		}
	}

        // The begin/end event declaration
        public event PickedEventFunc ObjectBeginMove = null;
        /// <summary>
        /// Raised once when a drag picks the node to move.
        /// </summary>
        private void OnObjectBeginMove(ISceneNode cObj, Vector3 vecPos, bool bSnap)
	{
		if(ObjectBeginMove!=null || COMcb!=null){
                var Args=new ObjectPickedEventArgs(cObj,vecPos,bSnap,(COMcb!=null));

			if(ObjectBeginMove!=null){
				ObjectBeginMove(this,Args);
			}
			if(COMcb!=null){
				COMcb.ObjectBeginMove(this,Args);
			}
		}
	}

        /// <summary>
        /// ObjectEndMove is raised on release after a drag that moved a node.
        /// </summary>
        public event PickedEventFunc ObjectEndMove = null;
        /// <summary>
        /// Same pattern as the other notify helpers.
        /// </summary>
        private void OnObjectEndMove(ISceneNode cObj, Vector3 vecPos, bool bSnap)
	{
		if(ObjectEndMove!=null || COMcb!=null){
                var Args=new ObjectPickedEventArgs(cObj,vecPos,bSnap,(COMcb!=null));

			if(ObjectEndMove!=null){
				ObjectEndMove(this,Args);
			}
			if(COMcb!=null){
				COMcb.ObjectEndMove(this,Args);
			}
		}	
	}

        // The scene change event declaration
        public event PickedEventFunc ObjectAdded = null;
        /// <summary>
        /// AddObject calls this with a null node and a zero position.
        /// </summary>
        private void OnObjectAdded(ISceneNode cObj, Vector3 vecPos, bool bSnap)
	{
		if(ObjectAdded!=null || COMcb!=null){
                var Args=new ObjectPickedEventArgs(cObj,vecPos,bSnap,(COMcb!=null));

			if(ObjectAdded!=null){
				ObjectAdded(this,Args);
			}
			if(COMcb!=null){
				COMcb.ObjectAdded(this,Args);
			}
		}
	}

        // The snap event declaration
        public event PickedEventFunc ObjectSnapped = null;
        /// <summary>
        /// Raised during drags whenever snapping is tried, with the current snap offset.
        /// </summary>
        private void OnObjectSnapped(ISceneNode cObj, Vector3 vecPos, bool bSnap)
	{
		if(ObjectSnapped!=null || COMcb!=null){
                var Args=new ObjectPickedEventArgs(cObj,vecPos,bSnap,(COMcb!=null));

			if(ObjectSnapped!=null){
				ObjectSnapped(this,Args);
			}
			if(COMcb!=null){
				COMcb.ObjectSnapped(this,Args);
			}
		}
	}

	////////////////////////
	//
	// Raytracing notifies
	//
	

	public event RaytraceProgressEventFunc RaytraceProgressAbort = null;

	////////////////////////
	//
	// Snap point notifies
	//

	public event SnapPointAddedEventFunc SnapPointAdded = null;
        /// <summary>
        /// Reports the new snap point in the node's local coordinates.
        /// </summary>
        private void OnSnapPointAdded(ISceneNode cObj,Vector3 vecPos)
	{
		if(SnapPointAdded!=null || COMcb!=null){
			var Args=new SnapPointAddedEventArgs(cObj,vecPos);

			if(SnapPointAdded!=null){
				SnapPointAdded(this,Args);
			}
			if(COMcb!=null){
				COMcb.SnapPointAdded(this,Args);
			}
		}
	}

	////////////////////////
	//
	// Measurement notifies
	//

	public event MeasurementAddedEventFunc MeasurementAdded = null;
        /// <summary>
        /// Reports both ends of a finished measurement, in their nodes' local coordinates.
        /// </summary>
        private void OnMeasurementAdded(ISceneNode cObj1, Vector3 vecPos1, ISceneNode cObj2, Vector3 vecPos2)
	{
		if(MeasurementAdded!=null || COMcb!=null){
			var Args=new MeasurementAddedEventArgs(cObj1,vecPos1,cObj2,vecPos2);

			if(MeasurementAdded!=null){
				MeasurementAdded(this,Args);
			}
			if(COMcb!=null){
				COMcb.MeasurementAdded(this,Args);
			}
		}
	}

	/// <summary>
	/// Raised by CancelPickMeasurement; it has no COM counterpart here.
	/// </summary>
	public event PickMeasurementCanceledEventFunc PickMeasurementCanceled = null;

        ///////////////////////////////////////////////////////
        //
        // Managed properties
        //	

        // Attribute to disable context menu
        public bool MenuEnabled
	{
		// Read by OnMouseUp before it builds the context menu.
		get{
			return bMenuEnabled;
		}
		set{
			bMenuEnabled=value;
		}
	}

	// Change background mode
	public BackgroundMode BackgroundMode
	{
		// The background mode lives in the renderer; this property reads and writes it there.
		get{
			return cRenderer.BackgroundMode;
		}
		// Blocked or unchanged values are ignored without redrawing.
		set{
			if(UIBlocked)
                        return;

			// No redraw happens when the mode is unchanged.
			if(value==cRenderer.BackgroundMode)
                        return;

                  cRenderer.BackgroundMode=value;
			Redraw();
		}
	}
	
	// Change background image
	public string BackpicURL
	{
		// Returns the path last set, even when that texture failed to load.
		get{
			return strBackpicURL;
		}
		set{
			if(UIBlocked)
                        return;

			if(value==strBackpicURL)
                        return;

			// The texture is loaded before the path is stored; a null result leaves the renderer's
			// old image in place while the new path is still recorded.
			ITexture	cPic=SceneManager.LoadTexture(value);

			if(cPic!=null)
                        cRenderer.BackgroundImage=cPic;
			// The path is recorded whether or not the load succeeded.
			strBackpicURL=value;

			Redraw();
		}
	}
	
	// Change background color
	public System.Drawing.Color BackgroundColor
	{
		// Converts the renderer's color to a System.Drawing color for the caller.
		get{
			Color c;
                  // Copies into a local Color, giving a System.Drawing value that can be compared.
                  cRenderer.BackgroundColor.CopyValuesTo(out c);
			return c;
		}
		// The background color setters compare against the renderer first and redraw only when the
		// color changes.
		set{
			Color c;
                  cRenderer.BackgroundColor.CopyValuesTo(out c);
			// An equal color returns before anything is written.
			if(c==value)
				return;

                  cRenderer.BackgroundColor.CopyValuesFrom(value);
			Redraw();
		}
	}

	// The top color of the background gradient
	public System.Drawing.Color BackgroundTopColor
	{
		// The four gradient colors follow the same pattern, each bound to its own renderer field.
		get{
			Color c;
                  cRenderer.TopColor.CopyValuesTo(out c);
			return c;
		}
		set{
			Color c;
                  cRenderer.TopColor.CopyValuesTo(out c);
			if(c==value)
				return;

                  cRenderer.TopColor.CopyValuesFrom(value);
			Redraw();
		}
	}

	// The highest color of the background gradient
	public System.Drawing.Color BackgroundHighColor
	{
		// Gradient color stored in the renderer's HighColor field.
		get{
			Color c;
                  cRenderer.HighColor.CopyValuesTo(out c);
			return c;
		}
		set{
			Color c;
                  cRenderer.HighColor.CopyValuesTo(out c);
			if(c==value)
				return;

                  cRenderer.HighColor.CopyValuesFrom(value);
			Redraw();
		}
	}
	
	// The lower color of the background gradient
	public System.Drawing.Color BackgroundLowColor
	{
		// Gradient color stored in the renderer's LowColor field.
		get{
			Color c;
                  cRenderer.LowColor.CopyValuesTo(out c);
			return c;
		}
		set{
			Color c;
                  cRenderer.LowColor.CopyValuesTo(out c);
			if(c==value)
				return;

                  cRenderer.LowColor.CopyValuesFrom(value);
			Redraw();
		}
	}
	
	// The bottom color of the background gradient
	public System.Drawing.Color BackgroundBottomColor
	{
		// Gradient color stored in the renderer's BottomColor field.
		get{
			Color c;
                  cRenderer.BottomColor.CopyValuesTo(out c);
			return c;
		}
		set{
			Color c;
                  cRenderer.BottomColor.CopyValuesTo(out c);
			if(c==value)
				return;

                  cRenderer.BottomColor.CopyValuesFrom(value);
			Redraw();
		}
	}

	// Change the object to be displayed
	public string ObjectURL
	{
		// Path of the last object that loaded successfully, or empty.
		get{
			return strObjectURL;
		}
		// Setting a new path replaces the scene content; setting the current path again does
		// nothing.
		set{
			if(UIBlocked)
                        return;

			if(value==strObjectURL)
                        return;

			// The wait cursor covers the load and is restored on both the success and failure
			// paths.
			Cursor	crSaved=Cursor;
			Cursor=Cursors.WaitCursor;

			// Clear contents
			cScene.ClearScene();
			// The stored path is emptied first, so a failed load leaves it empty.
			strObjectURL="";

			// Load new contents
			ISceneNode	cNode=SceneManager.LoadSceneNode(value);

			// A failed load shows a message and leaves the scene without content.
			if(cNode==null){
				MessageBox.Show(ResourceHelper.GetString("strErrLoadObjectFailed"),ResourceHelper.GetString("strErrTitle"));
			}
			else{
                        // The loaded node becomes a top-level object and its path is remembered.
                        cScene.AddObject(cNode);
                        strObjectURL=value;
			}
                  // The cursor is restored before framing.
                  Cursor=crSaved;

			// The camera is reframed even after a failed load.
			cRenderer.ShowAll(cScene,cCamera);
			Redraw();
		}
	}

	// Change the display mode
	public DisplayMode DisplayMode
	{
		// The display mode lives in the renderer and is read and written there.
		get{
			return cRenderer.DisplayMode;
		}
		// Ignored while blocked or when unchanged.
		set{
			if(UIBlocked)
				return;

			// No redraw happens when the mode is unchanged.
			if(value==cRenderer.DisplayMode)
				return;

			cRenderer.DisplayMode=value;
			Redraw();
		}
	}

	// The distance of the camera from its target
	public double Zoom
	{
		// Zoom is the distance from the camera position to its target.
		get{
			Vector3 v=cCamera.Position;
			return (cCamera.Target-v).Length;
		}
		// Moves the camera along its current view line so its distance from the target equals the
		// value, clamped relative to the scene size.
		set{
			if(UIBlocked)
                        return;

			// The scene's bounding sphere radius sets the allowed range.
			double dist=cScene.WorldBounds.SphereRadius;

			Vector3	camposition=cCamera.Position;			
			Vector3	camdirection=cCamera.Target;

			// Turns the target point into the vector from camera to target.
			camdirection-=camposition;

			double	j=camdirection.Length;

			// A camera sitting on its target (length 0.001 or less) has no direction to move along
			// and is left alone.
			if(j>0.001){
				camdirection/=j;
				j=value;
				// The distance is clamped to between 0.1 and 100 times the bounding radius; with
				// radius 2, a value of 0.05 becomes 0.2 and 500 becomes 200.
				if(j<0.1*dist)	j=0.1*dist;
				else if(j>100.0*dist)	j=100.0*dist;
				// Backs off from the target along the unit direction by the clamped distance; the
				// target stays fixed.
				camposition=cCamera.Target-camdirection*j;
	
				cCamera.Position=camposition;

				Redraw();
			}
		}
	}

	// Change the camera mode of the rendering context (parallel or perspective)
	public bool Ortho
	{
		// True for parallel projection, false for perspective.
		get{
			return cCamera.Ortho;
		}
		set{
			if(UIBlocked)
				return;

			if(cCamera.Ortho==value)
				return;


			cCamera.Ortho=value;
			Redraw();
		}
	}

	// The current object
	public ISceneNode CurrentObject
	{
		// The current object is only stored here; GetObjectInfo reads from it.
		get{
			return cActiveObject;
		}
		// Setting it changes no selection or display.
		set{
			if(UIBlocked)
				return;

			// Ignored while blocked.
			cActiveObject=value;
		}
	}

	/// <summary>
	/// Gives callers direct access to the scene graph, including its internal nodes.
	/// </summary>
	public ISceneGraph Scene
	{
		get{
			return cScene;
		}
	}

	/// <summary>
	/// The control's camera, which is not part of the scene graph.
	/// </summary>
	public ICameraNode Camera
	{
		get{
			return cCamera;
		}
	}
		
	// Ray antialiasing mode
	public AntialiasMode RayAntialias
	{
		// Used by Raytrace; SaveImage starts with no antialiasing and lets the dialog choose.
		get{
			return eRayAntialias;
		}
		set{
			eRayAntialias=value;
		}
	}

	// Internal lights enabled
	public bool InternalLightsOn
	{
		// True if any of the five built-in lights is on.
		get{
			return cLightDirectional0.Enabled || cLightDirectional1.Enabled || cLightDirectional2.Enabled || cLightHeadOn.Enabled || cLightAmbient.Enabled;
		}
		// Sets all five built-in lights at once, then redraws.
		set{
			cLightDirectional0.Enabled=value;
			cLightDirectional1.Enabled=value;
			cLightDirectional2.Enabled=value;
			cLightHeadOn.Enabled=value;
			cLightAmbient.Enabled=value;
			Redraw();
		}
	}

	// Object lights enabled
	public bool ObjectsLightsOn
	{
		// True as soon as one non-internal scene light is enabled; false for a scene without its
		// own lights.
		get{
			// Walks the scene's Lights list, skipping internal lights.
			for(int i=0;i<cScene.Lights.Count;i++){
				if(cScene.Lights[i]!=null && !cScene.Lights[i].IsInternal){
					if(((ILightNode)cScene.Lights[i]).Enabled)
						return true;
				}
			}
			return false;
		}
		set{
			// Sets every non-internal light, then redraws even when no such light exists.
			for(int i=0;i<cScene.Lights.Count;i++){
				if(cScene.Lights[i]!=null && !cScene.Lights[i].IsInternal){
					((ILightNode)cScene.Lights[i]).Enabled=value;
				}
			}
			Redraw();
		}
	}

	// Fixed lines support
	public bool FixedLines
	{
		// Mirrors the renderer's fixed line setting.
		get{
			return bFixedLines;
		}
		set{
			// The local flag decides whether anything changed, so the renderer is written and
			// redrawn only on a change.
			if(bFixedLines==value)
				return;

			bFixedLines=value;		
			// Applied to the renderer, which draws the fixed lines.
			cRenderer.FixedLines=value;

			Redraw();
		}
	}

	/// <summary>
	/// Compared locally, and copied into the renderer only on a change.
	/// </summary>
	public Color FixedLineColor
	{
		get{
			return cFixedLineColor;
		}
		set{
			// Unchanged colors return before touching the renderer.
			if(cFixedLineColor==value)
				return;

			cFixedLineColor=value;

			// Copies the color into the renderer's own color object.
			cRenderer.FixedLineColor.CopyValuesFrom(value);

			Redraw();
		}
	}

	// Snap points support (visibility)
	public bool SnapPointsVisible
	{
		// Visibility is owned by the renderer.
		get{
			return cRenderer.SnapPointsVisible;
		}
		set{
			// Unchanged values return without redrawing.
			if(cRenderer.SnapPointsVisible==value)
				return;

			cRenderer.SnapPointsVisible=value;
	
			// Turn off editing
			if(!value){
				// Hiding snap points also ends snap editing, since hover editing needs them
				// visible.
				bEditSnapPoints=false;
			}

			Redraw();
		}
	}

	// Snap points support (radius)
	public int SnapPointRadius
	{
		// Passed straight through to the renderer, redrawing on change.
		get{
			return cRenderer.SnapPointRadius;
		}
		set{
			if(cRenderer.SnapPointRadius==value)
				return;

			cRenderer.SnapPointRadius=value;
	
			Redraw();
		}
	}

	// Snap points support (normal color)
	public System.Drawing.Color SnapPointColor
	{
		// Snap point colors are stored in the renderer and converted on each access.
		get{
			Color	cTmp;

			// Copies into a System.Drawing color for the caller.
			cRenderer.SnapPointColor.CopyValuesTo(out cTmp);

			return cTmp;
		}
		set{			
			Color	cTmp;

			cRenderer.SnapPointColor.CopyValuesTo(out cTmp);
			// An equal color returns before writing or redrawing.
			if(cTmp==value)
				return;

			cRenderer.SnapPointColor.CopyValuesFrom(value);
	
			Redraw();
		}
	}

	// Snap points support (highlight color)
	public System.Drawing.Color SnapPointHighlightColor
	{
		// Same pattern as SnapPointColor, for the highlighted snap point.
		get{
			Color	cTmp;

			cRenderer.SnapPointHiliteColor.CopyValuesTo(out cTmp);

			return cTmp;
		}
		set{			
			Color	cTmp;

			cRenderer.SnapPointHiliteColor.CopyValuesTo(out cTmp);
			if(cTmp==value)
				return;

			cRenderer.SnapPointHiliteColor.CopyValuesFrom(value);
	
			Redraw();
		}
	}
	
	// Snap points support (transparency)
	public double SnapPointTransparency
	{
		// Passed through to the renderer; the setter is ignored while blocked.
		get{
			return cRenderer.SnapPointTransparency;
		}
		set{
			// Unlike the other snap point setters, this one checks the busy state.
			if(UIBlocked)
				return;

			if(value==cRenderer.SnapPointTransparency)
				return;

			cRenderer.SnapPointTransparency=value;	
			Redraw();
		}
	}

	// Add number of snap points in node to total count
	private int AddNodeSnapPointCount(ISceneNode cNode)
	{
		// Counts a node's own snap points plus those of all its descendants; the control snap
		// group counts as zero.
		if(cNode==null || cNode==cControlSnapObjects)
			return 0;

		// Own snap points of node
		int	nCount=0;
		
		// Nodes without snap points add nothing of their own but still count their children.
		if(cNode.HasSnapPoints)
			nCount=((IVector3Collection)cNode.SnapPoints).Count;

		// Add snap points of children
		for(int i=0;i<cNode.ChildCount;i++){
			// Recursion adds each child's subtree count; for example, a node with 2 points and a
			// child with 3 gives 5.
			nCount+=AddNodeSnapPointCount(cNode.GetChild(i));
		}

		// Returns the subtree total to the caller.
		return nCount;
	}

	// Determining the number of defined snap points
	public int SnapPointCount
	{
		// Sums the subtree counts of every top-level object; indices 0 to count - 1 are those
		// accepted by the index-based snap point methods below.
		get{
			int	nCount=0;

			// Visits only top-level objects; their children are reached through the recursion.
			foreach(ISceneNode cNode in cScene.Objects){
				nCount+=AddNodeSnapPointCount(cNode);
			}
		
			return nCount;
		}
	}

	// Display/hide the ghost object
	public bool DrawSnapGhost
        {
		// Only read when a drag snaps; changing it does not affect a ghost already shown.
		get{
			return bShowGhost;
		}
        // The setter only stores the new value.
        set
        {
            // Unchanged values return early.
            if (bShowGhost == value)
                return;

            bShowGhost = value;
        }
	}

	// Radius for snap points detection
	public double SnapRadius
	{
		// Distance passed to the renderer's snap search during object drags.
		get{
			return dbSnapRadius;
		}
		set{
			// Zero and negative radii are ignored, keeping the old value.
			if(value>0.0)
				dbSnapRadius=value;
		}
	}

	// Enable/Disable snap points
	public bool SnapEnabled
	{
		// Read during object drags only; it does not clear a snap already shown.
		get{
			return bSnapPointsOn;
		}
		set{
			bSnapPointsOn=value;
		}
	}

	// Enable/Disable snap editing
	public bool SnapEditing
	{
		// Same toggle behavior as the snap points menu item.
		get{
			return bEditSnapPoints;
		}
		set{
			// Unchanged values return early, before the busy check.
			if(bEditSnapPoints==value)
				return;

			// Abort 
			if(UIBlocked || bPickMeasurement)
				return;

			// Like the menu, this is refused while blocked or while a measurement is being picked.
			bEditSnapPoints=value;

			if(bEditSnapPoints){
				SnapPointsVisible=true;
			}
			else{
				Redraw();
			}
		}
	}

	// Determining the number of defined measurements
	public int MeasurementCount
	{
		// Counts every measure in the scene, including one still being picked.
		get{
			return cScene.Measures.Count;
		}
	}

	// Enable/Disable display of distance measurements
	public bool MeasurementsVisible
	{
		// Display of measurements is a renderer setting.
		get{
			return cRenderer.ShowMeasurements;
		}
		set{
			// Unchanged values return without redrawing.
			if(value==cRenderer.ShowMeasurements)
				return;

			cRenderer.ShowMeasurements=value;			

			Redraw();
		}
	}

	// Dimension conversion factor
	public double MeasurementFactor
	{
		// Factor given to new picked measurements.
		get{
			return dMeasurementFactor;
		}
		set{
			// Applied to all existing measures too, so the renderer shows them with the new
			// factor.
			dMeasurementFactor=value;

			// Each measure in the scene gets the new factor.
			foreach(Measurement3D m in cScene.Measures){
				// Applies instantly to renderer
				m.Factor=value;
			}

			// An empty list needs no redraw.
			if(cScene.Measures.Count>0)
				Redraw();
		}
	}

	// Dimension display label
	public string MeasurementLabel
	{
		// Label given to new picked measurements and, when set, to all existing ones.
		get{
			return strMeasurementLabel;
		}
		set{
			// The stored label is used for measurements picked later.
			strMeasurementLabel=value;

			foreach(Measurement3D m in cScene.Measures){
				// Applies instantly to renderer
				m.Label=value;
			}

			if(cScene.Measures.Count>0)
				Redraw();
		}
	}

	// Snap points support
	public SnapFlags SnapsOn

	{
		// Snap flags passed to every pick made by this control.
		get{
			return eSnapsOn;
		}
		set{
			eSnapsOn=value;
		}
	}

	// Pick support
	public double PickRadius
	{
		// Plain stored value, used by the next pick.
		get{
			return dbPickRadius;
		}
		set{
			dbPickRadius=value;
		}
	}

	// UI parameters
	public bool UIEnabled
	{
		// When false, mouse, key and drag handlers ignore input, while the programmatic API keeps
		// working.
		get{
			return bUIEnabled;
		}
		set{
			bUIEnabled=value;
		}
	}

	// UI lock parameters
	public bool PhiPsiLocked
	{
		// Locks orbiting by mouse and arrow keys; panning, zooming and object drags still work.
		get{
			return bPhiPsiLocked;
		}
		set{
			bPhiPsiLocked=value;
		}
	}

	// Lock view
	public bool ViewLocked
	{
		// Plain stored value, read by OnMouseMove and OnKeyUp.
		get{
			return bViewLocked;
		}
		set{
			bViewLocked=value;
		}
	}

	// Set COM event callback
	public ITorvolioPreviewEvents COMEventCollback
	{
		// Write-only; once set, every notification is also sent to this callback.
		set{
			COMcb=value;
		}
	}

	// Change Texture base path
	public string TextureBasePath
	{
		// The first default texture search path is the base path; empty when none is set.
		get{
			// Reads the first entry of the texture path list.
			if(IOManager.IORegistry[CyFileType.Texture].DefaultPaths.Count>0){
				return IOManager.IORegistry[CyFileType.Texture].DefaultPaths[0].Path;
			}
			return "";
		}
		// Overwrites the first default path, or adds one when the list is empty.
		set{
			// An existing first entry is changed in place.
			if(IOManager.IORegistry[CyFileType.Texture].DefaultPaths.Count>0){
				IOManager.IORegistry[CyFileType.Texture].DefaultPaths[0].Path=value;
			}
			else{
				// Adds a new first path for an empty list.
				IOManager.IORegistry[CyFileType.Texture].DefaultPaths.Add(new PathListItem(value,null));
			}
		}
	}

	// Change Object base path
	public string ObjectBasePath
	{
		// Same first-path handling for objects.
		get{
			if(IOManager.IORegistry[CyFileType.Object].DefaultPaths.Count>0){
				return IOManager.IORegistry[CyFileType.Object].DefaultPaths[0].Path;
			}
			return "";
		}
		set{
			if(IOManager.IORegistry[CyFileType.Object].DefaultPaths.Count>0){
				IOManager.IORegistry[CyFileType.Object].DefaultPaths[0].Path=value;
			}
			else{
				IOManager.IORegistry[CyFileType.Object].DefaultPaths.Add(new PathListItem(value,null));
			}
		}
	}

	// Change Material base path
	public string MaterialBasePath
	{
		// Same first-path handling for materials.
		get{
			if(IOManager.IORegistry[CyFileType.Material].DefaultPaths.Count>0){
				return IOManager.IORegistry[CyFileType.Material].DefaultPaths[0].Path;
			}
			return "";
		}
		set{
			if(IOManager.IORegistry[CyFileType.Material].DefaultPaths.Count>0){
				IOManager.IORegistry[CyFileType.Material].DefaultPaths[0].Path=value;
			}
			else{
				IOManager.IORegistry[CyFileType.Material].DefaultPaths.Add(new PathListItem(value,null));
			}
		}
	}

	// Display/hide face normals
	public bool ShowFaceNormals
	{
		// Setting always redraws, even when the value is unchanged.
		get{
			return cRenderer.ShowFaceNormals;
		}
		set{
			cRenderer.ShowFaceNormals=value;
			Redraw();
		}
	}

	// Display/hide vertex normals
	public bool ShowVertexNormals
	{
		// Like ShowFaceNormals, the setter redraws on every write.
		get{

			return cRenderer.ShowVertexNormals;
		}
		set{
			cRenderer.ShowVertexNormals=value;
			Redraw();
		}
	}

	// Enable torvolio transfer
	public bool AllowTorvolioTransfer
	{
		// Only decides whether the context menu offers the transfer entry.
		get{
			return bAllowTorvolioTransfer;
		}
		set{
			bAllowTorvolioTransfer=value;
		}
	}

	// Determine if we're in a busy state
	public bool UIBlocked
	{
		// The busy state is set only internally, by the raytrace and bitmap render methods, and
		// cleared by them or by Escape.
		get{
			return bBusy;
		}
	}

	//
	// Browse for an image file
	//
	public bool BrowseForTexture(ref string fileName,bool forOpen)
	{
		// Don't handle events during a busy state
		if(UIBlocked)
			return false;

		// forOpen chooses between the open dialog with the loader filter and the save dialog with
		// the writer filter; the result goes to fileName only when the dialog returns OK.
		if(forOpen){
			// The filter lists the file types the texture loaders can read.
			string filter=IOManager.IORegistry[CyFileType.Texture].Loaders.ComposeOpenFilter();

			m_FileDlg.Filter=filter;
			// Cancel returns false and leaves fileName untouched.
			if(m_FileDlg.ShowDialog()!=DialogResult.OK)
				return false;

			fileName=m_FileDlg.FileName;
		}
		else{
			// The save filter lists the file types the texture writers can produce.
			string filter=IOManager.IORegistry[CyFileType.Texture].Writers.ComposeSaveFilter(true);

			m_PicDlg.Filter=filter;
			if(m_PicDlg.ShowDialog()!=DialogResult.OK)
				return false;

			fileName=m_PicDlg.FileName;
		}

		return true;
	}

	//
	// Browse for an object file
	//
	public bool BrowseForObject(ref string fileName,bool forOpen)
	{
		// Don't handle events during a busy state
		if(UIBlocked)
			return false;
		
		// Same as BrowseForTexture but with the object loaders and writers.
		if(forOpen){
			string filter=IOManager.IORegistry[CyFileType.Object].Loaders.ComposeOpenFilter();

			m_FileDlg.Filter=filter;
			if(m_FileDlg.ShowDialog()!=DialogResult.OK)
				return false;

			fileName=m_FileDlg.FileName;
		}
		else{
			string filter=IOManager.IORegistry[CyFileType.Object].Writers.ComposeSaveFilter(true);

			m_PicDlg.Filter=filter;
			if(m_PicDlg.ShowDialog()!=DialogResult.OK)
				return false;

			fileName=m_PicDlg.FileName;
		}

		return true;
	}

	/////////////////////////////////////////////////////////////////////////////////////
	//
	// Generic API: Picking
	//

	// Calculate position of click
	public Vector3 MouseToWorld(int ptMouseX, int ptMouseY,bool pickingCoords)
	{
		// Attempt a pick
		if(pickingCoords && !cScene.Empty){
			// With picking requested and a non-empty scene, the surface point under the mouse is
			// returned when one is hit.
			ISceneNode	cObj=null;
			Vector3	vecPos=new Vector3();

			// The 0.5 offsets pick at the pixel center.
			if(cRenderer.PickObject(ptMouseX+0.5,ptMouseY+0.5,cScene,cCamera,ref cObj,vecPos,eSnapsOn,dbPickRadius)){
				return vecPos;
			}
		}

		// Without a hit, the point lies on the mouse ray at the same distance from the ray origin
		// as the scene's bounding sphere center; with that center 10 units away, the point is 10
		// units along the ray.
		Ray	r=cRenderer.GetRay(ptMouseX+0.5,ptMouseY+0.5,cCamera);

		// Returns a point on the ray, not necessarily on any surface.
		return r.origin+r.direction*r.origin.GetDistanceTo(cScene.WorldBounds.SphereCenter);
	}

	// Calculate post including ignore object and picking mode
	public Vector3 MouseToWorld(int ptMouseX, int ptMouseY, ISceneNode ignoreObject,bool pickingCoords)
	{
		// Attempt a pick
		if(pickingCoords && !cScene.Empty){
			// Same as the other overload, but the pick skips ignoreObject.
			ISceneNode	cObj=null;
			Vector3	vecPos=new Vector3();

			// The renderer overload taking an ignore node leaves that node out of the hit test.
			if(cRenderer.PickObject(ptMouseX+0.5,ptMouseY+0.5,ignoreObject,cScene,cCamera,ref cObj,vecPos,eSnapsOn,dbPickRadius)){
				return vecPos;
			}
		}

		// Falls back to the ray point at the scene center's distance, as in the other overload.
		Ray	r=cRenderer.GetRay(ptMouseX+0.5,ptMouseY+0.5,cCamera);

		return r.origin+r.direction*r.origin.GetDistanceTo(cScene.WorldBounds.SphereCenter);
	}

	/// <summary>
	/// The X/Y/Z variants suit callers that can take one double per call: they share a one-entry
	/// cache keyed by point, ignore node and mode, so asking X, then Y, then Z for the same input
	/// computes the point once.
	/// </summary>
	public double MouseToWorld2X(int ptMouseX,int ptMouseY,ISceneNode ignoreObject,bool pickingCoords)
	{
		// Any change in the key recomputes; Redraw and OnPaint reset the cached point to (-1,-1)
		// so a new frame forces a fresh computation.
		if(vecCached2DPoint.X!=ptMouseX || vecCached2DPoint.Y!=ptMouseY || cCachedNode!=ignoreObject || bCachedMode!=pickingCoords){
			Vector3	vecTmp=MouseToWorld(ptMouseX,ptMouseY,ignoreObject,pickingCoords);

			vecCachedPos.x=vecTmp.x;
			vecCachedPos.y=vecTmp.y;
			vecCachedPos.z=vecTmp.z;
			vecCached2DPoint.X=ptMouseX;
			vecCached2DPoint.Y=ptMouseY;
			cCachedNode=ignoreObject;
			bCachedMode=pickingCoords;
		}

		// Returns the x component of the cached point.
		return vecCachedPos.x;
	}

	/// <summary>
	/// Shares the cache with MouseToWorld2X and MouseToWorld2Z.
	/// </summary>
	public double MouseToWorld2Y(int ptMouseX, int ptMouseY, ISceneNode ignoreObject,bool pickingCoords)
	{
		if(vecCached2DPoint.X!=ptMouseX || vecCached2DPoint.Y!=ptMouseY || cCachedNode!=ignoreObject || bCachedMode!=pickingCoords){
			Vector3	vecTmp=MouseToWorld(ptMouseX,ptMouseY,ignoreObject,pickingCoords);

			vecCachedPos.x=vecTmp.x;
			vecCachedPos.y=vecTmp.y;
			vecCachedPos.z=vecTmp.z;
			vecCached2DPoint.X=ptMouseX;
			vecCached2DPoint.Y=ptMouseY;
			cCachedNode=ignoreObject;
			bCachedMode=pickingCoords;
		}

		return vecCachedPos.y;
	}

	/// <summary>
	/// Shares the cache with MouseToWorld2X and MouseToWorld2Y.
	/// </summary>
	public double MouseToWorld2Z(int ptMouseX, int ptMouseY, ISceneNode ignoreObject,bool pickingCoords)
	{
		if(vecCached2DPoint.X!=ptMouseX || vecCached2DPoint.Y!=ptMouseY || cCachedNode!=ignoreObject || bCachedMode!=pickingCoords){
			Vector3	vecTmp=MouseToWorld(ptMouseX,ptMouseY,ignoreObject,pickingCoords);

			vecCachedPos.x=vecTmp.x;
			vecCachedPos.y=vecTmp.y;
			vecCachedPos.z=vecTmp.z;
			vecCached2DPoint.X=ptMouseX;
			vecCached2DPoint.Y=ptMouseY;
			cCachedNode=ignoreObject;
			bCachedMode=pickingCoords;
		}

		return vecCachedPos.z;
	}

	// Return x/y/z
	public void MouseToWorld2(int ptMouseX, int ptMouseY, ISceneNode ignoreObject,bool pickingCoords,ref double x,ref double y,ref double z)
	{
		// Uncached: it always computes and returns all three components at once.
		Vector3	vecTmp=MouseToWorld(ptMouseX,ptMouseY,ignoreObject,pickingCoords);

		x=vecTmp.x;
		y=vecTmp.y;
		z=vecTmp.z;
	}

	// Pick object support
	public bool PickObject(int ptMouseX, int ptMouseY, out Vector3 pos,out ISceneNode TopNode,out ISceneNode SubNode)
	{
		// The out values start empty, so a miss returns false with a zero position and null nodes.
		pos=new Vector3();
		TopNode=null;
		SubNode=null;

		// Attempt a pick
		if(cRenderer.PickObject(ptMouseX+0.5,ptMouseY+0.5,cScene,cCamera,ref SubNode,pos,eSnapsOn,dbPickRadius)){	
			// SubNode is the node actually hit; TopNode is its Root.
			TopNode=SubNode.Root;
			return true;
		}

		return false;
	}

	// Pick object support with x/y/z
	public bool PickObject2(int ptMouseX, int ptMouseY, out double x, out double y, out double z,out ISceneNode topNode,out ISceneNode subNode)
	{
		// Unpacks PickObject's result into three doubles for callers that cannot use Vector3.
		Vector3	vecPos=new Vector3();

		// On a miss the coordinates come back as zero and the nodes as null.
		bool	b=PickObject(ptMouseX,ptMouseY,out vecPos,out topNode,out subNode);

		x=vecPos.x;
		y=vecPos.y;
		z=vecPos.z;

		return b;
	}

	// Transfer current object to brivelin
	public void	TransferToBrivelin()
	{
		// Abort 
		if(UIBlocked || bEditSnapPoints)
			return;

		// Nothing to export?
		if(cScene.Empty)
			return;

		// The target folder is looked up in the per-user application data first, then in the
		// machine-wide one; if neither exists, a message is shown and nothing is sent.
		string	strPathname=Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) + @"\Brivelin\Objects";

		// Brivelin installed for user?
		if(!System.IO.Directory.Exists(strPathname)){

			// Brivelin installed for machine?
			strPathname=Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) + @"\Brivelin\Objects";
			// Without either folder the transfer stops with an error message.
			if(!System.IO.Directory.Exists(strPathname)){
                  MessageBox.Show(ResourceHelper.GetString("strErrNoBrivelinDirFound"),ResourceHelper.GetString("strErrTitle"));
			return;
			}
		}

		// Determine the transfer file
		string	strObjName=null,strPipeName=null;

		// A loaded object is transferred under its own file name; a scene without one gets a
		// random name of eight lowercase letters with a .cyg extension.
		if(!string.IsNullOrEmpty(strObjectURL)){
			// Current object (full pathname)
			string	strAbsolute=strObjectURL;
			// Relative object paths are resolved against the object default paths.
			if(PathListItem.IsRelativePath(strObjectURL)){
				// The absolute path is needed both for the destination file name and for the
				// existence check.
				strAbsolute=IOManager.IORegistry[CyFileType.Object].DefaultPaths.GetAbsolutePath(strObjectURL);
			}

			// Snapshot to transfer
			strPipeName=strPathname+@"\"+System.IO.Path.GetFileName(strAbsolute);			

			// does brivelin have this object?
			if(System.IO.File.Exists(strAbsolute))
				strObjName=strAbsolute;
		}
		else{
			// Generate name
			strPipeName=strPathname+@"\"+GetRandLetters(8,true)+@".cyg";
			// Draws new random names until one does not exist in the folder.
			while(System.IO.File.Exists(strPipeName)){
				// Generate name
				strPipeName=strPathname+@"\"+GetRandLetters(8,true)+@".cyg";
			}
		}

		// The pipe is opened as a non-blocking client with a 4096 size; failing to open it means
		// no receiving instance, which is reported.
		ManagedPipe	pipe=null;

		try{
			// The pipe is created with the fixed name, client role, non-blocking mode and size
			// 4096.
			pipe=new ManagedPipe("CyViewerTransfer",ManagedPipe.ManagedPipeType.Client,ManagedPipe.BlockingMode.NoBlocking,4096);
			// Opening fails when no receiving end exists, which the catch below reports.
			pipe.Open();
		}
		catch{
			// A pipe created but not opened is still disposed.
			if(pipe!=null)
				pipe.Dispose();
			MessageBox.Show(ResourceHelper.GetString("strErrNoBrivelinInstanceFound"),ResourceHelper.GetString("strErrTitle"));			
			return;
		}

		try{
			// An existing source file is copied without overwriting an earlier copy; otherwise the
			// whole scene is written to the destination path.
			if(!string.IsNullOrEmpty(strObjName)){
				// Copy object to other directory
				if(!System.IO.File.Exists(strPipeName))
					System.IO.File.Copy(strObjName,strPipeName,false);
			}
			else{
				// Write node
				cScene.SaveAsObject(strPipeName);
			}
			// Only the destination path travels through the pipe.
			pipe.Send(strPipeName);
		}
		catch{
			MessageBox.Show(ResourceHelper.GetString("strErrBrivelinTransferFailed"),ResourceHelper.GetString("strErrTitle"));
		}
		finally{
			// The pipe is disposed whether sending succeeded or failed.
			pipe.Dispose();
		}
	}

	//
	// Package API: Control support
	//

	// Pan view
	public void	PanView( int dx,int dy)
	{
		// Abort 
		if(UIBlocked || bEditSnapPoints)
			return;

		// Nothing to view?
		if(cScene.Empty)
			return;

		// Same pan as a Shift-drag, driven by pixel deltas from the caller.
		cRenderer.PanBy(dx,dy,cScene,cCamera);

		Redraw();
	}

	// Load a mateiral
	public IMaterial	LoadMaterial( string fileName)
	{
		// Loads through the scene manager without adding anything to the scene.
		return	SceneManager.LoadMaterial(fileName);
	}

	//
	// Locate material by name
	//
	public IMaterial FindMaterial(string name)
	{
		// Searches the scene manager's materials by name.
		return SceneManager.FindMaterial(name);
	}

	// Invalidate caches
	public void InvalidateCaches()
	{
		// Drops both renderer caches so changed textures and geometry are rebuilt on the next
		// frame.
		cRenderer.InvalidateTextureCache();
		cRenderer.InvalidateObjectCache();
	}

	// View all
	public void ShowAll()
	{
		// Don't handle events during a busy state
		if(UIBlocked)
			return;

		// Frames the scene, then redraws.
		cRenderer.ShowAll(cScene,cCamera);
		Redraw();
	}

	// Redraw current scene
	public void	Redraw()
	{
		// The MouseToWorld2 cache is reset even when the redraw itself is skipped.
		vecCached2DPoint=new Point(-1,-1);

		// While busy, no repaint is requested.
		if(UIBlocked)
			return;

		// Only queues a paint; OnPaint draws the frame later.
		Invalidate();
	}

	// Raytracer progress
	private	void	OnRaytraceProgress(object sender,RenderProgressEventArgs args)
	{
		// Called by the image renderer during a raytrace: clearing bBusy (Escape) requests an
		// abort.
		args.Abort=!bBusy;

		// Make user interface responsive
		Application.DoEvents();

		// Listeners see the abort state and progress and may ask for an abort themselves.
		if(RaytraceProgressAbort!=null || COMcb!=null){
			var e=new RaytraceProgressEventArgs();

			// Listeners start from the current abort decision.
			e.Abort=args.Abort;
			e.Progress=args.Progress;

			if(RaytraceProgressAbort!=null){
				RaytraceProgressAbort(this,e);
			}

			if(COMcb!=null){
				COMcb.RaytraceProgressAbort(this,e);
			}

			// The final decision aborts if a listener asked for it or if bBusy was cleared during
			// the events.
			args.Abort=(e.Abort || !bBusy);
		}
	}

	// Render to bitmap
	public System.Drawing.Bitmap RaytraceToBitmap(int width,int height,AntialiasMode AAMode)
	{
		// Nothing to render?
		if(UIBlocked)
			return null;

		// bBusy blocks input and painting for the duration of the render.
		bBusy=true;

		Cursor	crSaved=Cursor;
		Cursor=Cursors.WaitCursor;

		// A separate image renderer does the raytrace, so the interactive renderer stays
		// untouched.
		IRendererImage	cImg=(IRendererImage)SceneManager.CreateRenderer("RendererImage");

		// IntPtr.Zero attaches no window, so the image renders offscreen at the requested size.
		cImg.GotWindow(IntPtr.Zero);
		cImg.Resize(width,height);
		// Background mode, colors and image are taken over from the interactive renderer.
		cImg.CopyBackgroundSettingsFrom(cRenderer);
		cImg.AAMode=AAMode;
		// Progress callbacks let Escape and listeners abort the raytrace.
		cImg.ProgressAbort+=new ProgressEventFunc(OnRaytraceProgress);

		// Busy is held while rendering and cleared right after.
		bBusy=true;
		((IRenderer)cImg).Render(cScene,cCamera);
		bBusy=false;

		// The result is read from the image renderer's Target before that renderer is detached and
		// disposed.
		System.Drawing.Bitmap	bmpRC=cImg.Target;

		// The temporary renderer is detached and disposed before returning.
		cImg.LostWindow();
		SceneManager.DisposeRenderer(cImg);

		// Restore cursor
		Cursor=crSaved;

		// Done!
		return bmpRC;
	}

	// Render to bitmap
	public System.Drawing.Bitmap RenderToBitmap(int width,int height)
	{
		// Nothing to render?
		if(UIBlocked)
			return null;

		// bBusy keeps input and painting from interfering while the renderer draws to an image.
		bBusy=true;

		System.Drawing.Bitmap	bmpRC=null;
		try{
			bBusy=true;
			// Renders through the interactive renderer at the requested size.
			bmpRC=cRenderer.RenderToImage(cScene,cCamera,width,height);
		}
		catch{
			// A failed render returns null, which SaveImage reports.
			bmpRC=null;
		}
		finally{
			// Restore busy status
			bBusy=false;
		}

		// Done!
		return bmpRC;
	}

	// Save current image
	public void SaveImage()
	{
		// Support picking a file for texture id
		string	strFilename=null;
			
		// A cancelled file browser ends the save before any rendering.
		if(!BrowseForTexture(ref strFilename,false))
			return;

		// The dialog starts with the chosen file, no raytracing, the control's size and no
		// antialiasing; the user can change them.
		SaveImageDialog dlg=new SaveImageDialog();

		dlg.Preview=this;
		dlg.Filename=strFilename;
		dlg.Raytrace=false;
		// The default image size equals the control's current size.
		dlg.ImageWidth=this.Width;
		dlg.ImageHeight=this.Height;
		dlg.AAMode=AntialiasMode.None;

		// Show dialog
		if(dlg.ShowDialog()!=DialogResult.OK)
			return;

		// Render and save to file
		System.Drawing.Bitmap		bmpImg=null;

		// The dialog's choice decides between a raytraced and a normally rendered bitmap.
		if(dlg.Raytrace)
			bmpImg=RaytraceToBitmap(dlg.ImageWidth,dlg.ImageHeight,dlg.AAMode);
		else
			bmpImg=RenderToBitmap(dlg.ImageWidth,dlg.ImageHeight);

		// A null bitmap (busy, or the render failed) shows an error and stops.
		if(bmpImg==null){
                  MessageBox.Show(ResourceHelper.GetString("strErrSaveImageFailed"),ResourceHelper.GetString("strErrTitle"));
			return;
                }

		// The writer is chosen from the file name's extension; an unknown extension shows an
		// error.
		ITextureWriter	cWriter=IOManager.IORegistry[CyFileType.Texture].FindWriterByExtension(dlg.Filename) as ITextureWriter;

		if(cWriter!=null){

			ITexture cTex=null;
			try{
                  // The bitmap is wrapped in a texture so the texture writer can save it.
                  cTex=SceneManager.CreateBaseTexture();
                  cTex.CreateFromImage(bmpImg);

				// A false return from the writer also counts as a failure.
				if(!cWriter.Write(cTex,dlg.Filename)){
				
                        MessageBox.Show(ResourceHelper.GetString("strErrSaveImageFailed"),ResourceHelper.GetString("strErrTitle"));
				}
			}
			catch{
                  MessageBox.Show(ResourceHelper.GetString("strErrSaveImageFailed"),ResourceHelper.GetString("strErrTitle"));
			}
			finally{
				// Release texture
				SceneManager.DisposeTexture(cTex);
			}
		}
		else{
                  MessageBox.Show(ResourceHelper.GetString("strErrSaveImageFailed"),ResourceHelper.GetString("strErrTitle"));
		}

		// Release 
		bmpImg.Dispose();
	}

	// Raytrace current snapshot
	public void Raytrace()
	{
		// Nothing to raytrace?
		if(UIBlocked)
			return;

		// The raytrace renders into this control's window at its current size, using the stored
		// antialias mode.
		bBusy=true;

		Cursor	crSaved=Cursor;
		Cursor=Cursors.WaitCursor;

		// A separate image renderer is created for the raytrace and disposed at the end.
		IRendererImage	cImg=(IRendererImage)SceneManager.CreateRenderer("RendererImage");

		// Attaches the image renderer to this control's window.
		cImg.GotWindow(Handle);
		cImg.Resize(Width,Height);
		cImg.CopyBackgroundSettingsFrom(cRenderer);
		// Uses the antialias mode chosen in the menu or through RayAntialias.
		cImg.AAMode=eRayAntialias;
		cImg.ProgressAbort+=new ProgressEventFunc(OnRaytraceProgress);

		// Busy stays set during the render so the progress callback can see Escape clear it.
		bBusy=true;
		((IRenderer)cImg).Render(cScene,cCamera);
		bBusy=false;

		// Detaches and disposes the temporary renderer before restoring the cursor.
		cImg.LostWindow();
		SceneManager.DisposeRenderer(cImg);

		// Restore cursor
		Cursor=crSaved;
	}

	///////////////////////////////////////////////////////
	//
	// Generic interface
	//
	
	// Move the camera to the left
	public void RotateViewLeft(double angle, bool redraw)
	{
		// Abort
		if(UIBlocked)
			return;

		// Turns the view direction about the camera's Up vector; the camera stays in place and the
		// target moves.
		Matrix4	rot=new Matrix4();
		// A negative angle rotates to the left.
		rot.InitAxisRotated(cCamera.Up,-angle);

		// The vector from camera to target is rotated.
		Vector3	vecDirection=cCamera.Target-cCamera.Position;

		// Rotates the direction in place.
		vecDirection.Transform(rot);

		// The new target is the camera position plus the rotated direction.
		cCamera.Target=cCamera.Position+vecDirection;

		// With redraw set, the frame is rendered directly through the renderer rather than by
		// invalidating.
		if(redraw)
			cRenderer.Render(cScene,cCamera);
	}

	// Move to the right
	public void RotateViewRight(double angle, bool redraw)
	{
		// Abort
		if(UIBlocked)
			return;

		// Same as RotateViewLeft with a positive angle.
		Matrix4	rot=new Matrix4();
		rot.InitAxisRotated(cCamera.Up,angle);

		Vector3	vecDirection=cCamera.Target-cCamera.Position;

		vecDirection.Transform(rot);

		cCamera.Target=cCamera.Position+vecDirection;

		if(redraw)
			cRenderer.Render(cScene,cCamera);
	}

	// Move up
	public void RotateViewUp(double angle, bool redraw)
	{
		// Abort
		if(UIBlocked)
			return;

		// The rotation axis is the camera's side vector flattened to the horizontal plane (z = 0)
		// and normalized.
		Vector3	vecY=cCamera.Direction.CrossProduct(cCamera.Up);

		// Zeroing z keeps the axis horizontal.
		vecY.z=0.0;
		vecY.Normalize();

		Matrix4	rot=new Matrix4();
		// A positive angle rotates about the side axis.
		rot.InitAxisRotated(vecY,angle);

		Vector3	vecDirection=cCamera.Target-cCamera.Position;
		
		vecDirection.Transform(rot);

		// Determine angle first
		Vector3	vecAP=vecDirection.Normalized().CrossProduct(cCamera.Up);

		// If the rotated direction's cross product with Up points against the side axis, the view
		// would tip over the vertical, so the rotation is refused.
		if(vecAP.DotProduct(vecY)<0.0)
			return;

		cCamera.Target=cCamera.Position+vecDirection;

		if(redraw)
			cRenderer.Render(cScene,cCamera);
	}	

	// Move down
	public void RotateViewDown(double angle, bool redraw)
	{
		// Abort
		if(UIBlocked)
			return;

		// Same as RotateViewUp with the negative angle.
		Vector3	vecY=cCamera.Direction.CrossProduct(cCamera.Up);

		vecY.z=0.0;
		vecY.Normalize();

		Matrix4	rot=new Matrix4();
		rot.InitAxisRotated(vecY,-angle);

		Vector3	vecDirection=cCamera.Target-cCamera.Position;

		vecDirection.Transform(rot);

		// Same over-the-top check as RotateViewUp.
		Vector3	vecAP=vecDirection.Normalized().CrossProduct(cCamera.Up);

		// A rotation that would tip over the vertical is refused.
		if(vecAP.DotProduct(vecY)<0.0)
			return;

		cCamera.Target=cCamera.Position+vecDirection;

		if(redraw)
			cRenderer.Render(cScene,cCamera);
	}	

	// Move left
	public void MoveViewLeft(double speed, bool redraw)
	{
		// Abort
		if(UIBlocked)
			return;

		// Strafes sideways: the side vector is flattened to z = 0, normalized and scaled by speed,
		// so the camera keeps its height.
		Vector3	vecDirection=cCamera.Direction.CrossProduct(cCamera.Up);

		// Zeroing z keeps the movement horizontal.
		vecDirection.z=0.0;
		vecDirection.Normalize();
		// After normalizing, the step length equals speed.
		vecDirection.Scale(speed,speed,speed);

		// Camera and target move together, so the view direction does not change.
		cCamera.Position=cCamera.Position-vecDirection;
		cCamera.Target=cCamera.Target-vecDirection;

		if(redraw)
			cRenderer.Render(cScene,cCamera);
	}

	// Move right
	public void MoveViewRight(double speed, bool redraw)
	{
		// Abort
		if(UIBlocked)
			return;

		// Mirror of MoveViewLeft, adding the step instead of subtracting it.
		Vector3	vecDirection=cCamera.Direction.CrossProduct(cCamera.Up);

		vecDirection.z=0.0;
		vecDirection.Normalize();
		vecDirection.Scale(speed,speed,speed);

		cCamera.Position=cCamera.Position+vecDirection;
		cCamera.Target=cCamera.Target+vecDirection;

		if(redraw)
			cRenderer.Render(cScene,cCamera);
	}

	// Move up
	public void MoveViewUp(double speed, bool redraw)
	{
		// Abort
		if(UIBlocked)
			return;
			
		// Only the z part of Up is kept, so the camera rises straight up; for example, Up (0, 0.2,
		// 0.98) becomes (0, 0, 1) and the step is speed units along z.
		Vector3	vecDirection=new Vector3(cCamera.Up);

		// Dropping x and y leaves the vertical part only.
		vecDirection.x=0.0;
		vecDirection.y=0.0;
		vecDirection.Normalize();
		vecDirection.Scale(speed,speed,speed);

		// Camera and target rise together.
		cCamera.Position=cCamera.Position+vecDirection;
		cCamera.Target=cCamera.Target+vecDirection;

		if(redraw)
			cRenderer.Render(cScene,cCamera);
	}
	
	// Move down
	public void MoveViewDown(double speed, bool redraw)
	{
		// Abort
		if(UIBlocked)
			return;
			
		// Mirror of MoveViewUp, moving down along z.
		Vector3	vecDirection=new Vector3(cCamera.Up);

		vecDirection.x=0.0;
		vecDirection.y=0.0;
		vecDirection.Normalize();
		vecDirection.Scale(speed,speed,speed);

		cCamera.Position=cCamera.Position-vecDirection;
		cCamera.Target=cCamera.Target-vecDirection;

		if(redraw)
			cRenderer.Render(cScene,cCamera);
	}

	// Move forward
	public void MoveViewForward(double speed, bool redraw)
	{
		// Abort
		if(UIBlocked)
			return;
			
		// Walks along the view direction flattened to the horizontal plane, so looking downward
		// does not lower the camera.
		Vector3	vecDirection=new Vector3(cCamera.Direction);

		// Zeroing z keeps the step horizontal.
		vecDirection.z=0.0;
		vecDirection.Normalize();
		vecDirection.Scale(speed,speed,speed);

		cCamera.Position=cCamera.Position+vecDirection;
		cCamera.Target=cCamera.Target+vecDirection;

		if(redraw)
			cRenderer.Render(cScene,cCamera);
	}
	
	// Move back
	public void MoveViewBack(double speed, bool redraw)
	{
		// Abort
		if(UIBlocked)
			return;
			
		// Mirror of MoveViewForward, stepping backward.
		Vector3	vecDirection=new Vector3(cCamera.Direction);

		vecDirection.z=0.0;
		vecDirection.Normalize();
		vecDirection.Scale(speed,speed,speed);

		cCamera.Position=cCamera.Position-vecDirection;
		cCamera.Target=cCamera.Target-vecDirection;

		if(redraw)
			cRenderer.Render(cScene,cCamera);
	}

	// Select only a single object (or none)
	public void SelectObject(ISceneNode Node)
	{
		// Tracks whether any Selected flag changed, so unchanged selections skip the redraw.
		bool	bGotSelected=false;

		ISceneNode	cNode=Node;

		// Climbs to the nearest Selectable ancestor; if none is found, the node's own flag decides
		// below.
		while(cNode!=null && !cNode.Selectable)
			cNode=cNode.Parent;

		// The selectable ancestor takes the node's place.
		if(cNode!=null){
			Node=cNode;
		}

		// Check flags
		if(Node!=null && !Node.Selectable)
			return;

		// Only top-level objects are compared; the matching one is selected and every other one
		// deselected, so a null Node deselects all.
		foreach(ISceneNode cObj in cScene.Objects){
			if(cObj!=null){
                  // Select if the node meets the criteria
                  if(cObj==Node){
					if(!cObj.Selected){
						cObj.Selected=true;
						bGotSelected=true;
					}
                  }
                  // Make sure that all other nodes are no longer selected
                  else{
					if(cObj.Selected){
						cObj.Selected=false;
						bGotSelected=true;
					}
				}
			}
		}

		// Redraws only when a selection changed.
		if(bGotSelected)
			Redraw();
	}

	// Add a object directly
	public ISceneNode	AddObject( string fileName)
	{
		// Unlike ObjectURL, this adds to the existing scene without clearing it or reframing the
		// camera.
		ISceneNode	cNode=SceneManager.LoadSceneNode(fileName);
		// A failed load returns null and adds nothing, but still redraws.
		if(cNode!=null){
			// Add node to current scene
			cScene.AddObject(cNode);

			// Notify the environment that the scene has changed
			OnObjectAdded(null,new Vector3(0.0,0.0,0.0),false);
		}

		// Redraw scene
		Redraw();

		// Done!
		return cNode;
	}

	// Save an object to file
	public bool SaveObject(ISceneNode node,string fileName)
	{
		// A null node saves the whole scene; otherwise only that node is written.
		if(node==null)
			return cScene.SaveAsObject(fileName);

        // Write node
        return SceneManager.WriteSceneNode(node, fileName);
	}

	// Delete an object from scene
	public void	DeleteObject(ISceneNode node)
	{
		// The node is removed from the scene before it is disposed.
		if(node==null)
			return;

		// Remove the node from the scene
		cScene.RemoveObject(node);

		// Make sure the node is deleted
		SceneManager.DisposeSceneNode(node);

		// redraw scene
		Redraw();
	}

	// Extract dynamic information from the object
	public string GetObjectInfo(int which)
	{
		// Abort
		if(cActiveObject==null)
			return "";

		// Returns empty when there is no current object or it has no non-visual chunks.
		if(cActiveObject.NonVisualChunks == null || ((IFileChunkCollection)cActiveObject.NonVisualChunks).Count==0)
			return "";

		// Search info chunk
		foreach(FileChunk cChunk in (IFileChunkCollection)cActiveObject.NonVisualChunks){
			// The first info chunk that decodes answers the query; other chunks are skipped.
			if(cChunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_INFO){
				// Decode
				var cFileInfo=Torvolio.CyVisu.Files.CygFile.DecodeInfoChunk(cChunk);

				// A chunk that fails to decode is skipped, and the search goes on to the next
				// chunk.
				if(cFileInfo!=null){
					// which selects the field: 0 and 1 are the first pair, 2 and 3 a link with its
					// text, 4 and 5 a second link with its text; any other value gives an empty
					// string.
					switch(which){
						case 0:		return cFileInfo.Company;
						case 1:		return cFileInfo.Product;

						case 2:		return cFileInfo.ProductLink;
						case 3:		return cFileInfo.ProductLinkText;

						case 4:		return cFileInfo.CompanyLink;
						case 5:		return cFileInfo.CompanyLinkText;

						default:	return "";
					}
				}
			}
		}

		// Empty 
		return "";
	}

       // Clear the scene
	public void ClearScene()
	{
		// clear
		cScene.ClearScene();

		// Clears the stored object path and the current object, so ObjectURL and GetObjectInfo
		// report nothing afterwards.
		strObjectURL="";
		cActiveObject=null;

		// Disable measurement
		if(bPickMeasurement){
			CancelPickMeasurement();
		}

		Redraw();
	}

        /////////////////////////////////////////////////////////////////////////////////
        //
        // Object support
        //

       public virtual IGeometryNode	CreateConstructor()
	{
		// Create node
        var cNode = SceneManager.CreateGeometryNode();
		// Creates an empty geometry node as a top-level scene object; no redraw happens, so the
		// caller fills it first.
		if(cNode!=null){
			// Add node to current scene
			cScene.AddObject(cNode);
		}
		// Returns the node, or null if creation failed.
		return cNode;
	}

       /// <summary>
       /// Same as CreateConstructor for a group node.
       /// </summary>
       public virtual IGroupNode CreateGroup()
	{
		// Create node
        var cNode = SceneManager.CreateGroupNode();
		// A created group is added at the top level of the scene.
		if(cNode!=null){
			// Add node to current scene
			cScene.AddObject(cNode);
		}
		return cNode;
	}

	// Create a material
	public virtual IMaterial CreateMaterial()
	{
        // The material is created but not attached to any node.
        return SceneManager.CreateBaseMaterial();
	}

        /// <summary>
        /// Loads a texture without attaching it to anything.
        /// </summary>
        public virtual ITexture LoadTexture(string fileName)
        {
            return SceneManager.LoadTexture(fileName);
        }

        /////////////////////////////////////////////////////////////////////////////////
        //
        // Support for solids
        //

        public ISceneNode AddSolid(string factoryName)
        {
            // Create node
            var cNode = SceneManager.CreateSceneNode(factoryName);
            // The factory name is handed to the scene manager; an unknown name gives null and adds
            // nothing.
            if (cNode != null)
            {
                // Add node to current scene
                cScene.AddObject(cNode);
            }
            // Redraws even when no node was created.
            Redraw();
            return cNode;
        }

        /////////////////////////////////////////////////////////////////////////////////
        //
        // Snap points support
        //

        private bool HighlightNodeSnapPoint(ISceneNode cNode, ref int nIndex, int nValue)
        {
            // Uses the same depth-first order as AddNodeSnapPointCount; nIndex is a running
            // counter shared across the traversal through ref.
            if (cNode == null || cNode == cControlSnapObjects)
                return false;

            // Own snap points of node
            if (cNode.HasSnapPoints)
            {
                // The counter advances once per snap point, own points before children; for a node
                // with 2 points and a child with 1, the indices are 0 and 1 on the node and 2 on
                // the child.
                for (int i = 0; i < ((IVector3Collection)cNode.SnapPoints).Count; i++, nIndex++)
                {
                    // The point whose global index equals nValue becomes the highlighted one.
                    if (nIndex == nValue)
                    {
                        cRenderer.HilitedSnapPoint = cNode.SnapPoints[i];
                        return true;
                    }
                }
            }

            // Add highlighted snap points of children			
            for (int i = 0; i < cNode.ChildCount; i++)
            {
                // Stops at the first subtree that found the index.
                if (HighlightNodeSnapPoint(cNode.GetChild(i), ref nIndex, nValue))
                {
                    return true;
                }
            }

            // Reports that the index lies beyond this subtree; the counter keeps the points
            // counted so far.
            return false;
        }

        /// <summary>
        /// A negative index removes the highlight; other indices highlight the snap point at that
        /// global position, and an index past the end does nothing.
        /// </summary>
        public void HighlightSnapPoint(int index)
        {
            // Negative values mean clear.
            if (index < 0)
            {
                // Remove
                Vector3 vecPt = cRenderer.HilitedSnapPoint;

                // The previous highlight is read first so the redraw happens only when one was
                // actually removed.
                cRenderer.HilitedSnapPoint = null;

                // No redraw when nothing was highlighted.
                if (vecPt != null)
                {
                    Redraw();
                    return;
                }
            }
            else
            {
                // The counter runs across all top-level objects in scene order.
                int nSnapIndex = 0;

                // Each top-level subtree is searched until the index is found.
                foreach (ISceneNode cNode in cScene.Objects)
                {
                    // Traverse hierarchy
                    if (HighlightNodeSnapPoint(cNode, ref nSnapIndex, index))
                    {
                        Redraw();
                        return;
                    }
                }
            }
        }

        // Add a snap point to all objects in the scene
        public void AddSnapPoint(Vector3 position)
        {
            // Nothing in sceme?
            if (cScene.Empty)
                return;

            // The same world position is added to every non-internal top-level object, each in its
            // own local coordinates via the inverse world transform.
            foreach (ISceneNode node in cScene.Objects)
            {
                // Internal nodes are left out.
                if (node.IsInternal == false)
                {
                    // transform snappoint from world coordinates into local coordinates
                    node.SnapPoints.Add(position.Transformed(node.WorldTransform.InverseMatrix));

                    // add modified node to scene nodes collection of snappoints
                    cScene.UpdateSnapPoints();
                }
            }

            // redraw scene
            Redraw();
        }

        // Find a snap point
        private bool GetNodeSnapPoint(ISceneNode cNode, ref int nSnapIndex, int nValue, Vector3 vecSnap)
        {
            // Same traversal and indexing as HighlightNodeSnapPoint.
            if (cNode == null || cNode == cControlSnapObjects)
                return false;

            // Own snap points of node
            if (cNode.HasSnapPoints)
            {
                // The counter advances once per point in this node.
                for (int i = 0; i < ((IVector3Collection)cNode.SnapPoints).Count; i++, nSnapIndex++)
                {
                    if (nSnapIndex == nValue)
                    {
                        // The stored local point is copied into the caller's vector and converted
                        // to world space with the node's world matrix.
                        vecSnap.CopyValuesFrom(cNode.SnapPoints[i]);
                        // Converts the copied point to world coordinates in place.
                        vecSnap.Transform(cNode.WorldTransform.Matrix);
                        return true;
                    }
                }
            }

            // Add snap points of children			
            for (int i = 0; i < cNode.ChildCount; i++)
            {
                if (GetNodeSnapPoint(cNode.GetChild(i), ref nSnapIndex, nValue, vecSnap))
                {
                    return true;
                }
            }

            return false;
        }

        // Get a snap point
        public void GetSnapPoint(int index, Vector3 position)
        {
            // Writes the world position of the snap point at the given index into position; for an
            // index that is not found, position is left unchanged.
            int nSnapIndex = 0;

            foreach (ISceneNode cNode in cScene.Objects)
            {
                // Traverse hierarchy
                if (GetNodeSnapPoint(cNode, ref nSnapIndex, index, position))
                {
                    return;
                }
            }
        }

        // Find a snap point for node
        private bool UpdateNodeSnapPoint(ISceneNode cNode, ref int nSnapIndex, int nValue, Vector3 vecSnap)
        {
            // Same traversal and indexing as HighlightNodeSnapPoint.
            if (cNode == null || cNode == cControlSnapObjects)
                return false;

            // Own snap points of node
            if (cNode.HasSnapPoints)
            {
                for (int i = 0; i < ((IVector3Collection)cNode.SnapPoints).Count; i++, nSnapIndex++)
                {
                    if (nSnapIndex == nValue)
                    {
                        // The new world position is stored in the node's local coordinates:
                        // copied, then transformed by the inverse world matrix.
                        cNode.SnapPoints[i].CopyValuesFrom(vecSnap);
                        // Converts the stored copy to local coordinates.
                        cNode.SnapPoints[i].Transform(cNode.WorldTransform.InverseMatrix);
                        return true;
                    }
                }
            }

            // Add snap points of children			
            for (int i = 0; i < cNode.ChildCount; i++)
            {
                if (UpdateNodeSnapPoint(cNode.GetChild(i), ref nSnapIndex, nValue, vecSnap))
                {
                    return true;
                }
            }

            return false;
        }

        // Update a snap point
        public void UpdateSnapPoint(int index, Vector3 newPosition)
        {
            // An index that is not found changes nothing and does not redraw.
            int nSnapIndex = 0;

            foreach (ISceneNode cNode in cScene.Objects)
            {
                // Traverse hierarchy
                if (UpdateNodeSnapPoint(cNode, ref nSnapIndex, index, newPosition))
                {
                    Redraw();
                    return;
                }
            }
        }

        // Find a snap point for node
        private bool DeleteNodeSnapPoint(ISceneNode cNode, ref int nSnapIndex, int nValue)
        {
            // Same traversal and indexing as HighlightNodeSnapPoint.
            if (cNode == null || (cNode == cControlSnapObjects))
                return false;

            // Own snap points of node
            if (cNode.HasSnapPoints)
            {
                for (int i = 0; i < ((IVector3Collection)cNode.SnapPoints).Count; i++, nSnapIndex++)
                {
                    if (nSnapIndex == nValue)
                    {
                        // Removing shifts the later points in this node down by one, which also
                        // lowers their global indices by one.
                        cNode.SnapPoints.RemoveAt(i);
                        return true;
                    }
                }
            }

            // Add snap points of children			
            for (int i = 0; i < cNode.ChildCount; i++)
            {
                if (DeleteNodeSnapPoint(cNode.GetChild(i), ref nSnapIndex, nValue))
                {
                    return true;
                }
            }

            return false;
        }

        // Delete a snap point
        public void DeleteSnapPoint(int index)
        {
            // The scene's snap data is updated only when a point was actually removed.
            int nSnapIndex = 0;

            foreach (ISceneNode cNode in cScene.Objects)
            {
                // Traverse hierarchy
                if (DeleteNodeSnapPoint(cNode, ref nSnapIndex, index))
                {
                    // Lets the scene pick up the removal before redrawing.
                    cScene.UpdateSnapPoints();
                    Redraw();
                    return;
                }
            }
        }

        // Delete every snap point in every node
        private void DeleteAllNodeSnapPoints(ISceneNode cNode)
        {
            // Clears snap points through the whole subtree, sparing the control snap group.
            if (cNode == null || (cNode == cControlSnapObjects))
                return;

            // Own snap points of node
            if (cNode.HasSnapPoints)
            {
                // Clears this node's own snap points.
                cNode.SnapPoints.Clear();
            }

            // Add snap points of children			
            for (int i = 0; i < cNode.ChildCount; i++)
            {
                DeleteAllNodeSnapPoints(cNode.GetChild(i));
            }
        }

        // Delete all snap points
        public void DeleteAllSnapPoints()
        {
            // Every top-level subtree is cleared, then the scene is updated once.
            foreach (ISceneNode cNode in cScene.Objects)
            {
                DeleteAllNodeSnapPoints(cNode);
            }
            // A single update after all nodes are cleared.
            cScene.UpdateSnapPoints();
            Redraw();
        }

        /////////////////////////////////////////////////////////////////////////////////
        //
        // Measurement support
        //

        // Add a new measurement
        public int AddMeasurement(ISceneNode node1, Vector3 position1, ISceneNode node2, Vector3 position2)
        {
            // Positions are stored as given, in the nodes' local coordinates, since the length is
            // computed with the nodes' world matrices.
            var m = cScene.NewMeasure();

            m.Node1 = node1;
            m.Node2 = node2;

            // Both positions are copied into the measure's own vectors.
            m.Position1.CopyValuesFrom(position1);
            m.Position2.CopyValuesFrom(position2);

            // Returns Count - 1 as the new measurement's index.
            return cScene.Measures.Count - 1;
        }

        // Add a new measurement (coordinates)
        public int AddMeasurement2(ISceneNode node1, double x1, double y1, double z1, ISceneNode node2, double x2, double y2, double z2)
        {
            // Packs the coordinates into vectors for callers that cannot pass Vector3.
            return AddMeasurement(node1, new Vector3(x1, y1, z1), node2, new Vector3(x2, y2, z2));
        }

        // Modify a measurement
        public bool ModifyMeasurement(int Index, Vector3 Position1, Vector3 Position2)
        {
            // An index outside the list or a null position returns false and changes nothing.
            if (Index < 0 || Index >= cScene.Measures.Count || Position1 == null || Position2 == null)
                return false;

            // Only the positions change; the nodes stay as they were.
            Measurement3D measure = cScene.Measures[Index];

            measure.Position1.CopyValuesFrom(Position1);
            measure.Position2.CopyValuesFrom(Position2);

            Redraw();

            // done
            return true;
        }

        // Remove a measurement
        public bool RemoveMeasurement(int Index)
        {
            // An index outside the list returns false.
            if (Index < 0 || Index >= cScene.Measures.Count)
                return false;

            // Removing shifts later measurements down by one index.
            cScene.RemoveMeasure(Index);

            Redraw();

            // done
            return true;
        }

        // Retrieve a measurement
        public double GetMeasurement(int Index, ref ISceneNode Node1, Vector3 Position1, ref ISceneNode Node2, Vector3 Position2)
        {
            // An invalid index or a null output vector returns -1; otherwise the local positions
            // and nodes are copied out and the world-space distance is returned.
            if (Index < 0 || Index >= cScene.Measures.Count || Position1 == null || Position2 == null)
                return -1;

            // Destructure measure

            var measure = cScene.Measures[Index];

            // Set data

            Position1.CopyValuesFrom(measure.Position1);
            // The output vectors receive the stored local coordinates, not world positions.
            Position2.CopyValuesFrom(measure.Position2);

            // The nodes are returned through ref parameters.
            Node1 = measure.Node1;
            Node2 = measure.Node2;

            // Done
            return measure.Position1.Transformed(measure.Node1.WorldTransform.Matrix).GetDistanceTo(measure.Position2.Transformed(measure.Node2.WorldTransform.Matrix));
        }

        // Retrieve a measurement (coordinates)
        public double GetMeasurement2(int index, ref ISceneNode node1, ref double position1X, ref double position1Y, ref double position1Z, ref ISceneNode node2, ref double position2X, ref double position2Y, ref double position2Z)
        {
            // Scratch vectors receive the positions so they can be returned as separate doubles.
            Vector3 p1 = new Vector3();
            Vector3 p2 = new Vector3();

            // On an invalid index the result is -1 and the coordinates come back as zero.
            double dist = GetMeasurement(index, ref node1, p1, ref node2, p2);

            position1X = p1.x;
            position1Y = p1.y;
            position1Z = p1.z;

            position2X = p2.x;
            position2Y = p2.y;
            position2Z = p2.z;

            return dist;
        }

        // Retrieve first node 
        public ISceneNode GetMeasurementNode1(int index)
        {
            // bounds check
            if (index < 0 || index >= cScene.Measures.Count)
                return null;

            // Return value
            return cScene.Measures[index].Node1;
        }

        // Retrieve first position
        public double GetMeasurementPos1X(int index)
        {
            // bounds check
            if (index < 0 || index >= cScene.Measures.Count)
                return 0.0f;

            // Return value
            return cScene.Measures[index].Position1.x;
        }

        /// <summary>
        /// Like the other position accessors, returns the stored local coordinate, or 0 for an
        /// index outside the list.
        /// </summary>
        public double GetMeasurementPos1Y(int index)
        {
            // bounds check
            if (index < 0 || index >= cScene.Measures.Count)
                return 0.0f;

            // Return value
            return cScene.Measures[index].Position1.y;
        }

        /// <summary>
        /// Returns the z part of the first point, or 0 for a bad index.
        /// </summary>
        public double GetMeasurementPos1Z(int index)
        {
            // bounds check
            if (index < 0 || index >= cScene.Measures.Count)
                return 0.0f;

            // Return value
            return cScene.Measures[index].Position1.z;
        }

        // Retrieve second node 
        public ISceneNode GetMeasurementNode2(int index)
        {
            // bounds check
            if (index < 0 || index >= cScene.Measures.Count)
                return null;

            // Return value
            return cScene.Measures[index].Node2;
        }

        // Retrieve second position
        public double GetMeasurementPos2X(int index)
        {
            // bounds check
            if (index < 0 || index >= cScene.Measures.Count)
                return 0.0f;

            // Return value
            return cScene.Measures[index].Position2.x;
        }

        /// <summary>
        /// Returns the y part of the second point, or 0 for a bad index.
        /// </summary>
        public double GetMeasurementPos2Y(int index)
        {
            // bounds check
            if (index < 0 || index >= cScene.Measures.Count)
                return 0.0f;

            // Return value
            return cScene.Measures[index].Position2.y;
        }

        /// <summary>
        /// Returns the z part of the second point, or 0 for a bad index.
        /// </summary>
        public double GetMeasurementPos2Z(int index)
        {
            // bounds check
            if (index < 0 || index >= cScene.Measures.Count)
                return 0.0f;

            // Return value
            return cScene.Measures[index].Position2.z;
        }

        // retrieve measurement length
        public double GetMeasurementLength(int index)
        {
            // bounds check
            if (index < 0 || index >= cScene.Measures.Count)
                return 0.0f;

            // Destructure measure
            var measure = cScene.Measures[index];

            // Return value
            return measure.Position1.Transformed(measure.Node1.WorldTransform.Matrix).GetDistanceTo(measure.Position2.Transformed(measure.Node2.WorldTransform.Matrix));
        }

        // Clear all measurements
        public void ClearAllMeasurements()
        {
            // Removes from the last index down, so each index is still valid when it is removed.
            for (int i = cScene.Measures.Count - 1; i >= 0; i--)
            {
                // Remove
                cScene.RemoveMeasure(i);
            }

            // Redraws once after the list is empty.
            Redraw();
        }

        // Start a new measurement
        public void PickMeasurement(bool chainMeasure)
        {
            // A request while a measurement is already being picked is ignored.
            if (!bPickMeasurement)
            {
                // Entering measuring mode waits for the first point.
                bPickMeasurement = true;
                bChainMeasurement = chainMeasure;

                nPickMeasurement = 0;

                // The new measurement is added to the scene at once, selected and given the
                // current factor and label; clicks fill in its points.
                cLatestMeasurement = cScene.NewMeasure();
                cLatestMeasurement.Factor = dMeasurementFactor;
                cLatestMeasurement.Label = strMeasurementLabel;
                cLatestMeasurement.Selected = true;
            }
        }

        // End a pick
        public void CancelPickMeasurement()
        {
            // Does nothing unless a measurement is being picked.
            if (bPickMeasurement)
            {
                // Reset
                bPickMeasurement = false;
                // The measurement in progress is removed from the scene by its current index.
                cScene.RemoveMeasure(cScene.Measures.IndexOf(cLatestMeasurement));
                cLatestMeasurement = null;

                // PickMeasurementCanceled is raised to .NET handlers only.
                if (PickMeasurementCanceled != null)
                {
                    PickMeasurementCanceled(this);
                }

                Redraw();
            }
        }

        // Highlight a specific measurement
        public bool	HighlightMeasurement(int Index)
        {
            // Bounds check
            if (Index >= cScene.Measures.Count)
                return false;

            // Position counter used to find the measurement to highlight.
            int	nPos = 0;

            // Switch off highlighting if index doesn't match
            foreach (var m in cScene.Measures)
            {
                // Selects only the measurement at Index and deselects the rest; an index past the
                // end is rejected above.
                m.Selected = (Index == nPos++);
            }

            // done
            Redraw();

            // Reports success after the redraw.
            return true;
        }

        // Highlight an/all measurements
        public bool HighlightMeasurements(int Index, bool selected)
        {
            // Bounds check
            if (Index < 0 || Index >= cScene.Measures.Count)
                return false;

            // Select/unselected
            cScene.Measures[Index].Selected = selected;

            // done
            Redraw();

            // Changes only the one measurement, leaving the others as they are.
            return true;
        }
    }
}
