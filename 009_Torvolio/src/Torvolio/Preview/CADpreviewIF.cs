/*
 * Declares the COM surface of a 3D preview control: a dual interface through which a host drives
 * the scene, camera, snapping, measurements and rendering, a sink interface for events, the
 * event-argument interfaces those events carry, and the supporting enums and delegates. The sink
 * is handed over through the setter-only COMEventCollback property. Picking, snap point and
 * measurement arguments expose positions both as Vector3 and as separate doubles. Nothing here
 * holds logic; the fixed DispId of each member and the Guid of each interface form the binary
 * contract COM clients bind to.
 */
using System;
using System.Runtime.InteropServices;
using System.Drawing;
using Torvolio.CyVisu.Public;
using Torvolio.CyMath;
using Torvolio.PrilaZo;

namespace Torvolio.Preview
{
	/// <summary>
	/// Dual means clients can call through the vtable in declaration order or through IDispatch by
	/// DispId; reordering members breaks early-bound clients and renumbering DispIds breaks
	/// late-bound ones, so new members belong at the end with the next free id.
	/// </summary>
	[ComVisible(true)]
	[Guid("0D0DBF75-CF1C-4472-9927-13BB6735EF7C")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface ITorvolioPreview
	{
		[DispId(1)]
		bool MenuEnabled { get; set; }
		[DispId(2)]
		BackgroundMode BackgroundMode { get; set; }
		[DispId(3)]
		string BackpicURL { get; set; }
		[DispId(4)]
		Color BackgroundColor { get; set; }
		[DispId(5)]
		Color BackgroundTopColor { get; set; }
		[DispId(6)]
		Color BackgroundHighColor { get; set; }
		[DispId(7)]
		Color BackgroundLowColor { get; set; }
		[DispId(8)]
		Color BackgroundBottomColor { get; set; }
		[DispId(9)]
		string ObjectURL { get; set; }
		[DispId(10)]
		DisplayMode DisplayMode { get; set; }
		[DispId(11)]
		double Zoom { get; set; }
		[DispId(12)]
		bool Ortho { get; set; }
		[DispId(13)]
		ISceneNode CurrentObject { get; set; }
		[DispId(14)]
		ISceneGraph Scene { get; }
		[DispId(15)]
		ICameraNode Camera { get; }
		[DispId(16)]
		AntialiasMode RayAntialias { get; set; }
		[DispId(17)]
		bool InternalLightsOn { get; set; }
		[DispId(18)]
		bool ObjectsLightsOn { get; set; }

		[DispId(19)]
		bool FixedLines { get; set; }
		[DispId(20)]
		Color FixedLineColor { get; set; }

		[DispId(21)]
		bool SnapPointsVisible { get; set; }
		[DispId(22)]
		Int32 SnapPointRadius { get; set; }
		[DispId(23)]
		Color SnapPointColor { get; set; }
		[DispId(24)]
		Color SnapPointHighlightColor { get; set; }
		[DispId(25)]
		double SnapPointTransparency { get; set; }
		/// <summary>
		/// Read-only: the interface offers no way to set the count directly, only the add and
		/// delete snap point methods.
		/// </summary>
		[DispId(26)]
		int SnapPointCount { get; }
		[DispId(27)]
		bool DrawSnapGhost { get; set; }
		[DispId(28)]
		double SnapRadius { get; set; }
		[DispId(29)]
		bool SnapEnabled { get; set; }
		[DispId(30)]
		bool SnapEditing { get; set; }

		[DispId(31)]
		int MeasurementCount { get; }
		[DispId(32)]
		bool MeasurementsVisible { get; set; }
		[DispId(33)]
		double MeasurementFactor { get; set; }
		[DispId(34)]
		string MeasurementLabel { get; set; }

		[DispId(35)]
		SnapFlags SnapsOn { get; set; }
		[DispId(36)]
		double PickRadius { get; set; }
		[DispId(37)]
		bool UIEnabled { get; set; }
		[DispId(38)]
		bool PhiPsiLocked { get; set; }

		/// <summary>
		/// Setter-only: the host hands in its ITorvolioPreviewEvents sink here and cannot read it
		/// back.
		/// </summary>
		[DispId(39)]
		ITorvolioPreviewEvents COMEventCollback { set; }

		/// <summary>
		/// fileName is passed by ref, so the string passed in may be replaced by the call, and the
		/// bool result reports the outcome.
		/// </summary>
		[DispId(40)]
		bool BrowseForTexture (ref string fileName, bool forOpen);
		[DispId(41)]
		bool BrowseForObject (ref string fileName, bool forOpen);

		[DispId(42)]
		Vector3 MouseToWorld (int ptMouseX, int ptMouseY, bool pickingCoords);

		/// <summary>
		/// Returns the hit through out parameters; an implementation must assign pos and both nodes
		/// on every normal return path whatever the bool result, since C# requires out parameters
		/// to be set before returning.
		/// </summary>
		[DispId(43)]
		bool PickObject (int ptMouseX, int ptMouseY, 
			out Vector3 pos,
			out ISceneNode topNode, 
			out ISceneNode subNode);

		[DispId(44)]
		void ShowAll();
		[DispId(45)]
		void Redraw();

		[DispId(46)]
		Bitmap RaytraceToBitmap (int width, int height, AntialiasMode AAMode);
		[DispId(47)]
		void Raytrace();

		[DispId(48)]
		void SelectObject (ISceneNode Node);

		[DispId(49)]
		ISceneNode AddObject (string fileName);
		[DispId(50)]
		bool SaveObject (ISceneNode node, string fileName);
		[DispId(51)]
		void DeleteObject (ISceneNode node);
		[DispId(52)]
		void ClearScene();

		[DispId(53)]
		IGeometryNode CreateConstructor();
		[DispId(54)]
		IGroupNode CreateGroup();
		[DispId(55)]
		IMaterial CreateMaterial();
		[DispId(56)]
		ITexture LoadTexture (string fileName);
		[DispId(57)]
		ISceneNode AddSolid (string factoryName);

		[DispId(58)]
		void HighlightSnapPoint (int index);
		[DispId(59)]
		void AddSnapPoint (Vector3 position);
		[DispId(60)]
		void GetSnapPoint (int index, Vector3 position);
		[DispId(61)]
		void UpdateSnapPoint (int index, Vector3 newPosition);
		[DispId(62)]
		void DeleteSnapPoint (int index);
		[DispId(63)]
		void DeleteAllSnapPoints();

		[DispId(64)]
		int AddMeasurement (ISceneNode node1, Vector3 position1, ISceneNode node2, Vector3 position2);
		[DispId(65)]
		bool ModifyMeasurement (int index, Vector3 position1, Vector3 position2);
		[DispId(66)]
		bool RemoveMeasurement (int index);
		/// <summary>
		/// Both nodes are ref so their values travel in and out, while the two Vector3 positions
		/// are passed without ref; GetMeasurement2 offers the same query with each coordinate as a
		/// separate ref double.
		/// </summary>
		[DispId(67)]
		double GetMeasurement (int index,  
			ref ISceneNode node1, 
			Vector3 position1, 
			ref ISceneNode node2,
			Vector3 position2);
		[DispId (68)]
		void ClearAllMeasurements();
		[DispId (69)]
		void PickMeasurement (bool chainMeasure);
		[DispId (70)]
		void CancelPickMeasurement();
		[DispId (71)]
		bool HighlightMeasurement (int index);
		[DispId (72)]
		bool HighlightMeasurements (int index, bool selected);

		[DispId (73)]
		string TextureBasePath { get; set; }
		[DispId (74)]
		string ObjectBasePath { get; set; }

		[DispId (75)]
		bool ShowFaceNormals { get; set; }
		[DispId (76)]
		bool ShowVertexNormals { get; set; }

		[DispId (77)]
		bool AllowTorvolioTransfer { get; set; }
		[DispId (78)]
		bool UIBlocked { get; }

		[DispId(79)]
		void InvalidateCaches();

		/// <summary>
		/// Flat-coordinate form of AddMeasurement: each Vector3 becomes three doubles, x1 y1 z1 for
		/// the first point and x2 y2 z2 for the second.
		/// </summary>
		[DispId(80)]
		int AddMeasurement2 (ISceneNode node1, double x1, double y1, double z1, 
			ISceneNode node2, double x2, double y2, double z2);

		/// <summary>
		/// Differs from MouseToWorld by an extra ignoreObject node and by returning the point
		/// through three ref doubles rather than a Vector3.
		/// </summary>
		[DispId(81)]
		void MouseToWorld2 (int ptMouseX, int ptMouseY,
			ISceneNode ignoreObject,
			bool pickingCoords,
			ref double x, ref double y, ref double z);

		[DispId(82)]
		bool PickObject2 (int ptMouseX, int ptMouseY, 
			out double x, out double y, out double z,
			out ISceneNode topNode, 
			out ISceneNode subNode);

		[DispId (83)]
		void TransferToBrivelin();

		[DispId(84)]
		void PanView (int dx, int dy);

		[DispId (85)]
		IMaterial LoadMaterial (string fileName);
		[DispId (86)]
		IMaterial FindMaterial (string name);
		[DispId (87)]
		double GetMeasurement2 (int index,  
			ref ISceneNode node1, 
			ref double position1X,
			ref double position1Y,
			ref double position1Z,
			ref ISceneNode node2,
			ref double position2X,
			ref double position2Y,
			ref double position2Z);
		[DispId (88)]
		string GetObjectInfo (int which);

		/// <summary>
		/// These three take identical arguments and each returns one axis, so a full point costs
		/// three calls; MouseToWorld2 returns all three at once through ref doubles.
		/// </summary>
		[DispId(89)]
		double MouseToWorld2X (int ptMouseX, int ptMouseY, ISceneNode ignoreObject, bool pickingCoords);
		[DispId(90)]
		double MouseToWorld2Y (int ptMouseX, int ptMouseY, ISceneNode ignoreObject, bool pickingCoords);
		[DispId(91)]
		double MouseToWorld2Z (int ptMouseX, int ptMouseY, ISceneNode ignoreObject, bool pickingCoords);

		[DispId(92)]
		void RotateViewLeft (double angle, bool redraw);
		[DispId(93)]
		void RotateViewRight (double angle, bool redraw);
		[DispId(94)]
		void RotateViewUp (double angle, bool redraw);
		[DispId(95)]
		void RotateViewDown (double angle, bool redraw);
		[DispId(96)]
		void MoveViewLeft (double speed, bool redraw);
		[DispId(97)]
		void MoveViewRight (double speed, bool redraw);
		[DispId(98)]
		void MoveViewUp (double speed, bool redraw);
		[DispId(99)]
		void MoveViewDown (double speed, bool redraw);
		[DispId(100)]
		void MoveViewForward (double speed, bool redraw);
		[DispId(101)]
		void MoveViewBack (double speed, bool redraw);

		/// <summary>
		/// Each of these returns a single value for the measurement at index, so no ref or out
		/// parameters are needed.
		/// </summary>
		[DispId(102)]
		ISceneNode GetMeasurementNode1 (int index);
		[DispId(103)]
		double GetMeasurementPos1X (int index);
		[DispId(104)]
		double GetMeasurementPos1Y (int index);
		[DispId(105)]
		double GetMeasurementPos1Z (int index);
		[DispId(106)]
		ISceneNode GetMeasurementNode2 (int index);
		[DispId(107)]
		double GetMeasurementPos2X (int index);
		[DispId(108)]
		double GetMeasurementPos2Y (int index);
		[DispId(109)]
		double GetMeasurementPos2Z (int index);
		[DispId(110)]
		double GetMeasurementLength (int index);

		[DispId (111)]
		string MaterialBasePath { get; set; }

		[DispId (112)]
		Bitmap RenderToBitmap (int width, int height);

		[DispId(113)]
		void SaveImage();
	}


	/// <summary>
	/// Positions are offered twice, as the Vector3 Position and as PositionX, PositionY and
	/// PositionZ, so a client can read the point without handling Vector3.
	/// </summary>
	[ComVisible(true)]
	[Guid("7834613E-1812-41cf-8585-E2347077FE00")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface IObjectPickedEventArgs
	{
		[DispId(1)]
		ISceneNode TopNode { get; }
		[DispId(2)]
		ISceneNode SubNode { get; }
		[DispId(3)]
		Vector3    Position { get;}
		[DispId(4)]
		bool Snapped { get; }
		[DispId(5)]
		double PositionX { get; }
		[DispId (6)]
		double PositionY { get; }
		[DispId (7)]
		double PositionZ { get; }
		[DispId (8)]
		Int32 Flags { get; }
	}

	[ComVisible (true)]
	[Guid ("C5C9E835-F18E-4110-BF93-A3660D8D1F67")]
	[InterfaceType (ComInterfaceType.InterfaceIsDual)]
	public interface ISnapPointAddedEventArgs
	{
		[DispId (1)]
		ISceneNode PickedNode { get; }
		[DispId (2)]
		Vector3 Position { get; }
		[DispId (3)]
		double PositionX { get; }
		[DispId (4)]
		double PositionY { get; }
		[DispId (5)]
		double PositionZ { get; }
	}


	[ComVisible(true)]
	[Guid("3E91BFF6-BAE2-4803-BED9-83FCC6B403D8")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface IMeasurementAddedEventArgs
	{
		[DispId(1)]
		ISceneNode PickedNode1 { get; }
		[DispId(2)]
		Vector3    Position1 { get;}
		[DispId(3)]
		double Position1X { get; }
		[DispId(4)]
		double Position1Y { get; }
		[DispId(5)]
		double Position1Z { get; }
		[DispId (6)]
		ISceneNode PickedNode2 { get; }
		[DispId (7)]
		Vector3 Position2 { get; }
		[DispId (8)]
		double Position2X { get; }
		[DispId (9)]
		double Position2Y { get; }
		[DispId (10)]
		double Position2Z { get; }
	}

	/// <summary>
	/// Event sink interface: its DispIds start at 4096, an id space separate from that of
	/// ITorvolioPreview because dispatch ids are resolved per interface.
	/// </summary>
	[ComVisible (true)]
	[Guid ("F7D9F64B-F134-47e4-B3A9-BCC37F2644D0")]
	[InterfaceType (ComInterfaceType.InterfaceIsDual)]
	public interface ITorvolioPreviewEvents
	{
		[DispId (4096)]
		void ObjectPicked (object sender, IObjectPickedEventArgs e);
		[DispId (4097)]
		void ObjectClicked (object sender, IObjectPickedEventArgs e);
		[DispId (4098)]
		void ObjectMoved (object sender, IObjectPickedEventArgs e);
		[DispId (4099)]
		void ObjectBeginMove (object sender, IObjectPickedEventArgs e);
		[DispId (4100)]
		void ObjectEndMove (object sender, IObjectPickedEventArgs e);
		[DispId (4101)]
		void ObjectAdded (object sender, IObjectPickedEventArgs e);
		[DispId (4102)]
		void ObjectSnapped (object sender, IObjectPickedEventArgs e);
		[DispId (4103)]
		void RaytraceProgressAbort (object sender, IRaytraceProgressEventArgs e);
		[DispId (4104)]
		void SnapPointAdded (object sender, ISnapPointAddedEventArgs e);
		[DispId (4105)]
		void MeasurementAdded (object sender, IMeasurementAddedEventArgs e);
		/// <summary>
		/// Only the sender is passed; there is no argument object for a cancel.
		/// </summary>
		[DispId (4106)]
		void PickMeasurementCanceled (object sender);
		/// <summary>
		/// The five mouse events share one signature of integer x, y and flags, while the two key
		/// events replace x and y with a keyCode.
		/// </summary>
		[DispId(4107)]
		void MouseMove (object sender, Int32 x, Int32 y, Int32 flags);
		[DispId(4108)]
		void MouseDown (object sender, Int32 x, Int32 y, Int32 flags);
		[DispId(4109)]
		void MouseUp (object sender, Int32 x, Int32 y, Int32 flags);
		[DispId(4110)]
		void MouseEnter (object sender, Int32 x, Int32 y, Int32 flags);
		[DispId(4111)]
		void MouseLeave (object sender, Int32 x, Int32 y, Int32 flags);
		[DispId(4112)]
		void KeyDown (object sender, Int32 keyCode, Int32 flags);
		[DispId(4113)]
		void KeyUp (object sender, Int32 keyCode, Int32 flags);
	}

	[ComVisible(true)]
	[Guid("23F52833-1044-463c-B1E0-12E6B13ABF05")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface IRaytraceProgressEventArgs
	{
		/// <summary>
		/// No DispId attributes here, so the interop runtime assigns the dispatch ids for Abort and
		/// Progress; both have setters, so the args object can carry values in either direction.
		/// </summary>
		bool Abort { get; set; }
		double Progress { get; set; }
	}

	/// <summary>
	/// Values are distinct powers of two, so several combine into one int: LeftButton with ShiftKey
	/// is 1 | 8 = 9, and testing (9 &amp; 8) != 0 finds the Shift bit.
	/// </summary>
	public enum CyVisuMouseEventsFlags : int
	{
		LeftButton = 1,
		RightButton = 2,
		AltKey = 4,
		ShiftKey = 8,
		ControlKey = 16
	}

	/// <summary>
	/// ComVisible, so the numbers themselves are what COM clients pass; renumbering a member
	/// changes its meaning for any client that stored the integer.
	/// </summary>
	[ComVisible(true)]
	public enum AntialiasMode : int
	{
		/// <summary>
		/// The first four names take the odd values 1 to 7 and the rest take 2, 4, 6 and 8 to 14,
		/// so every integer from 1 to 14 names exactly one member.
		/// </summary>
		None = 1,
		Light = 3,
		Middle = 5,
		Strong= 7,
		// named by the previews, material lists and catalog pages; each has its own (free) value,
		// which the ray tracer takes as its sample count like the others
		Standard = 2,
		Fast = 4,
		Low = 6,
		Antialias8 = 8,
		Mode2X = 9,
		Medium = 10,
		Normal = 11,
		Oversample_2_Times = 12,
		Default = 13,
		Simple = 14
	}

	/// <summary>
	/// These signatures match the sink methods of ITorvolioPreviewEvents, so one handler shape serves
	/// the picked, snap point and measurement events.
	/// </summary>
	public delegate void PickedEventFunc (
		object sender,
		IObjectPickedEventArgs e);

	public delegate void SnapPointAddedEventFunc (
		object sender,
		ISnapPointAddedEventArgs e);

	public delegate void MeasurementAddedEventFunc (
		object sender,
		IMeasurementAddedEventArgs e);

	/// <summary>
	/// ComVisible like the progress delegate, unlike the three above; its only parameter is the
	/// sender, matching PickMeasurementCanceled in the sink.
	/// </summary>
	[ComVisible (true)]
	public delegate void PickMeasurementCanceledEventFunc (
		object sender);

	/// <summary>
	/// Same parameters as RaytraceProgressAbort in the sink interface.
	/// </summary>
	[ComVisible(true)]
	public delegate void RaytraceProgressEventFunc (
		object sender,
		IRaytraceProgressEventArgs e);

}
