/*
 * Holds the settings of a roof window opening: a height mode, a clearance height, four reveal
 * types and angles, and two flags for the top and bottom reveals, on top of the inherited opening
 * properties. These fields travel through the copy constructor and CopyValuesTo via CloneTo,
 * through serialization by name, and through the dialog defaults config as named options.
 * UpdateHeightPosition and ElementHeight use the height mode to keep either the parapet or the
 * clearance height fixed by sliding the window along the roof slope; both measure heights with the
 * two private Calculate methods. UpdateEdgeSegments shifts each polygon edge by the reveal of its
 * side, and the preview members build or refresh a BaseRoofWindow for the dialog's 3D preview.
 */
using System;
using System.Drawing;
using Torvolio.Preview;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyVisu.Public;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Elements.Roof;

namespace Torvolio.CaltaRa.Elements.Openings
{
	[Serializable()]
	public class BaseRoofWindowProperties : OpeningObjectProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider, ICyDialogPreviewProvider
	{
		/// <summary>
		/// Chooses which height UpdateHeightPosition and ElementHeight hold fixed; eClearance and
		/// eParapet are aliases with the same values as FixedClearance and FixedParapet.
		/// </summary>
		public enum HeightPositionType
		{
			Variable = 0,
			FixedParapet = 1,
			FixedClearance = 2,
			eClearance = FixedClearance, eParapet = FixedParapet,
		}
		#region Enums for Reveals
		/// <summary>
		/// Names the four sides; eTop and eBottom share their values with Top and Bottom.
		/// </summary>
		public enum RevealSide
		{
			Left = 0,
			Right = 1,
			Top = 2,
			Bottom = 3,
			eBottom = Bottom, eTop = Top,
		}
		/// <summary>
		/// Value of a RevealTypes entry: 0 gives a reveal square to the window, eRevealFree one
		/// at the side's RevealAngles entry.
		/// </summary>
		public enum RevealType
		{
			eRevealFree = 1
		}
		#endregion
		
		#region private params
		// internal params
		private HeightPositionType heightPosition;
		/// <summary>
		/// In FixedClearance mode this is the target upper-edge height above the working plane; in
		/// the other modes UpdateHeightPosition overwrites it with the measured value.
		/// </summary>
		private double clearanceHeight;
		/// <summary>
		/// One entry per side, indexed 0 to 3 as UpdateEdgeSegments reads them. CloneTo and the
		/// property setters write into these arrays in place, while deserialization and
		/// ReadDefaults replace the arrays.
		/// </summary>
		private int[] revealTypes = new int[4];
		private double[] revealAngles = new double[4];
		/// <summary>
		/// When set, UpdateEdgeSegments shifts the index 2 edges by depth / tan(angle) instead of
		/// by their own reveal angle; revealBottomVertical does the same for index 3 with depth *
		/// tan(angle).
		/// </summary>
		private bool revealTopHorizontal;
		private bool revealBottomVertical;
		// not serialized
		private TorvolioPreview preview3D;
		/// <summary>
		/// Created on the first preview call and reused on the calls after it.
		/// </summary>
		private BaseRoofWindow previewObj;
		#endregion
		
		
		#region constructor

		public BaseRoofWindowProperties() : base(typeof(BaseRoofWindow), 0)
		{
			// no additional properties
		}
		
		/// <summary>
		/// The base copy runs first. The field initializers have already created four-entry arrays,
		/// and CloneTo copies elements into them, so the copy does not share arrays with the
		/// source.
		/// </summary>
		public BaseRoofWindowProperties(BaseRoofWindowProperties source) : base(source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source");
			
			source.CloneTo(this);
		}
		#endregion

		#region deserialisation-constructor

		/// <summary>
		/// Reads the six fields under the names GetObjectData writes; the arrays are taken as
		/// stored, so their length is whatever was serialized.
		/// </summary>
		protected BaseRoofWindowProperties(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)
		{
			this.heightPosition = (HeightPositionType)info.GetValue("heightPosition", typeof(HeightPositionType));
			this.clearanceHeight = (double)info.GetValue("clearanceHeight", typeof(double));
			this.revealTypes = (int[])info.GetValue("revealTypes", typeof(int[]));
			this.revealAngles = (double[])info.GetValue("revealAngles", typeof(double[]));
			this.revealTopHorizontal = (bool)info.GetValue("revealTopHorizontal", typeof(bool));
			this.revealBottomVertical = (bool)info.GetValue("revealBottomVertical", typeof(bool));
		}
		#endregion
		
		#region public methods
		
		/// <summary>
		/// Passing the same instance does nothing and any other type throws. Otherwise the base
		/// values are copied first, then all six roof window fields through CloneTo.
		/// </summary>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
				throw new BaseArgumentNullException("destination");
			
			if (destination == this)
				return;
			
			BaseRoofWindowProperties destProperties = destination as BaseRoofWindowProperties;
			if (destProperties == null)
				throw new BaseArgumentException("Parameter has not type 'BaseRoofWindowProperties'.", "destination");
			
			base.CopyValuesTo(destination);
			
			// immer alle Werte kopieren
			this.CloneTo(destProperties);
		}
		#endregion
		
		#region ICyDialogPageProvider Member
		
		/// <summary>
		/// Adds no pages of its own: it only raises the adding and added events with one shared
		/// event args object and always reports success.
		/// </summary>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
			
			this.FireAddingDialogPages(eventArgs);
			
			this.FireAddedDialogPages(eventArgs);
			
			return true;
		}
		#endregion

		#region ICyDialogDefaultsProvider Member
		
		/// <summary>
		/// Stops with the base result when the base read fails, and returns false when there is no
		/// config category. Each option then overwrites its field only if it is present with a
		/// non-null value, so missing options keep the current values. The array options replace
		/// the field arrays rather than being copied into them.
		/// </summary>
		public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			bool readBase = base.ReadDefaults(eventArgs);
			if (!readBase)
				return readBase;
			
			CyConfigCategory configPage = eventArgs.ConfigCategory;
			if (configPage == null)
				return false;
			
			CyConfigOption option = configPage.Options["HeightPosition"];
			if (option != null && option.Value != null)
				this.heightPosition = (HeightPositionType)option.Value;
			
			option = configPage.Options["ClearanceHeight"];
			if (option != null && option.Value != null)
				this.clearanceHeight = (double)option.Value;
			
			option = configPage.Options["RevealTypes"];
			if (option != null && option.Value != null)
				this.revealTypes = (int[])option.Value;
			
			option = configPage.Options["RevealAngles"];
			if (option != null && option.Value != null)
				this.revealAngles = (double[])option.Value;
			
			option = configPage.Options["RevealTopHorizontal"];
			if (option != null && option.Value != null)
				this.revealTopHorizontal = (bool)option.Value;
			
			option = configPage.Options["RevealBottomVertical"];
			if (option != null && option.Value != null)
				this.revealBottomVertical = (bool)option.Value;
			
			return true;
		}
		
		/// <summary>
		/// The base result is ignored. The six fields are written under the option names
		/// ReadDefaults reads, and the return value is whatever PersistChanges on the category's
		/// configuration reports. A missing config category returns false before any of this
		/// class's values are written.
		/// </summary>
		public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			base.WriteDefaults(eventArgs);
			
			CyConfigCategory configPage = eventArgs.ConfigCategory;
			if (configPage == null)
				return false;
			
			CyConfigOption option = configPage.Options["HeightPosition", true];
			if (option != null)
				option.Value = this.heightPosition;
			
			option = configPage.Options["ClearanceHeight", true];
			if (option != null)
				option.Value = this.clearanceHeight;
			
			option = configPage.Options["RevealTypes", true];
			if (option != null)
				option.Value = this.revealTypes;
			
			option = configPage.Options["RevealAngles", true];
			if (option != null)
				option.Value = this.revealAngles;
			
			option = configPage.Options["RevealTopHorizontal", true];
			if (option != null)
				option.Value = this.revealTopHorizontal;
			
			option = configPage.Options["RevealBottomVertical", true];
			if (option != null)
				option.Value = this.revealBottomVertical;
			
			return configPage.Configuration.PersistChanges();
		}
		#endregion

		#region ICyDialogPreviewProvider Member
		
		public TorvolioPreview Preview3D
		{
			get { return this.preview3D;}
			set { this.preview3D = value;}
		}

		public object PreviewObject
		{
			get { return this.previewObj;}
		}

		/// <summary>
		/// Does nothing without a Preview3D. The first call creates a BaseRoofWindow from the
		/// dialog data objects, and later calls apply these properties to it. The scene is cleared
		/// and refilled only when a visualization exists, so a null visualization leaves the
		/// earlier preview on screen.
		/// </summary>
		public void CreatePreviewObject()
		{
			if (this.preview3D != null)
			{
				// no object was created yet
				if (this.previewObj == null)
				{
					this.previewObj = new BaseRoofWindow(null, null, null, Vector3.negativeUnitY, DialogDataObjects, true);
				}
				// update the existing object
				else
				{
					this.previewObj.ApplyDataToObject(this, null);
				}
				
				ISceneNode visualization = this.previewObj.GetVisualizationObject();
				if (visualization != null)
				{
					// Vorherige Objekte entfernen
					this.preview3D.Scene.ClearScene();
					this.preview3D.Scene.AddObject(visualization);
					this.preview3D.ShowAll();
				}
			}
		}
		

		/// <summary>
		/// Same flow as CreatePreviewObject, except that the change args are passed on to
		/// ApplyDataToObject and the view is redrawn with Refresh rather than ShowAll.
		/// </summary>
		public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
		{
			if (this.preview3D != null)
			{
				if (this.previewObj == null)
				{
					this.previewObj = new BaseRoofWindow(null, null, null, Vector3.negativeUnitY, DialogDataObjects, true);
				}
				else
				{
					this.previewObj.ApplyDataToObject(this, eventArgs);
				}
				ISceneNode visualization = this.previewObj.GetVisualizationObject();
				if (visualization != null)
				{
					// Vorherige Objekte entfernen
					this.preview3D.Scene.ClearScene();
					this.preview3D.Scene.AddObject(visualization);
					// und auf aktuellen Status neu darstellen
					this.preview3D.Refresh();
				}
			}
			
		}
		#endregion

		#region ICloneable Member
		
		public override object Clone()
		{
			return new BaseRoofWindowProperties(this);
		}
		#endregion

		#region ISerializable Member
		/// <summary>
		/// Writes the six fields under the names the deserialization constructor reads back; the
		/// preview fields are left out.
		/// </summary>
		public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			base.GetObjectData(info, context);
			
			info.AddValue("heightPosition", this.heightPosition);
			info.AddValue("clearanceHeight", this.clearanceHeight);
			info.AddValue("revealTypes", this.revealTypes);
			info.AddValue("revealAngles", this.revealAngles);
			info.AddValue("revealTopHorizontal", this.revealTopHorizontal);
			info.AddValue("revealBottomVertical", this.revealBottomVertical);
		}
		#endregion
		
		/// <summary>
		/// Moves currentPosition so the height chosen by HeightPosition is kept, and returns the
		/// roof crease for the final position. Returns the given crease unchanged when it or the
		/// position is null, or when Parent is not a BaseOpening.
		/// </summary>
		public RoofCrease UpdateHeightPosition(RoofCrease roofCrease, ref Vector3 currentPosition, double workingPlaneLevel)
		{
			if (roofCrease == null || currentPosition == null)
				return roofCrease;
			
			BaseOpening parentOpening = this.Parent as BaseOpening;
			if (parentOpening == null)
				return roofCrease;
			
			Vector3 oldPosition = new Vector3(currentPosition);
			Vector3 refNormal = new Vector3(parentOpening.RefNormal);
			// Keeps the horizontal part of RefNormal and sets z to the sine of the crease pitch.
			// This vector and its inversion are the directions along which half the height is
			// stepped to reach the upper and lower edge.
			Vector3 refNormalPitched = new Vector3(refNormal);
			refNormalPitched.z = Util.Sin(roofCrease.Pitch);
			Vector3 invertedNormalPitched = refNormalPitched.Inverted();
			Vector3 invertedNormal = refNormal.Inverted();
			Vector3 refPoint = new Vector3(currentPosition);
			
			switch (this.heightPosition)
			{
				// Unknown values fall into Variable, which only measures: both stored heights are
				// updated from the current position and nothing moves.
				default:
				case HeightPositionType.Variable:
					parapetHeight = this.CalculateParapetHeight(parentOpening, refPoint, workingPlaneLevel, invertedNormalPitched, invertedNormal);
					this.clearanceHeight = this.CalculateClearanceHeight(parentOpening, refPoint, workingPlaneLevel, refNormalPitched, refNormal);
					break;
				// The target here is the parapetHeight field; after any move, the clearance is
				// measured again at the new point.
				case HeightPositionType.FixedParapet:
					// Parapet
					double parapet = this.CalculateParapetHeight(parentOpening, refPoint, workingPlaneLevel, invertedNormalPitched, invertedNormal);
					
					// zu hoch, dann absenken bis zum effektiven Dachniveau
					if (!Util.NearEqual(parapetHeight, parapet) && !Util.NearEqual(refNormalPitched.z, 0d))
					{
						// The height error divided by the z of the slope vector is the distance
						// along the slope that removes it; a zero pitch makes z zero, so no move
						// is made then.
						double y = (parapetHeight - parapet) / refNormalPitched.z;
						// The position changes along the slope vector, and refPoint follows it so
						// the clearance below is measured at the moved point.
						currentPosition = currentPosition + refNormalPitched * y;  // on intersection line
						refPoint.CopyValuesFrom(currentPosition);
					}
					
					// UKC
					this.clearanceHeight = this.CalculateClearanceHeight(parentOpening, refPoint, workingPlaneLevel, refNormalPitched, refNormal);
					break;
				// Worked case: a clearanceHeight of 2.0, a measured clearance of 1.8 and a
				// refNormalPitched.z of 0.5 give t = 0.4. Moving 0.4 along the vector raises z by
				// 0.2, so the clearance measured again is 2.0. A zero pitch skips the move, and
				// the parapet height is then re-measured at the resulting point.
				case HeightPositionType.FixedClearance:
					double clearance = this.CalculateClearanceHeight(parentOpening, refPoint, workingPlaneLevel, refNormalPitched, refNormal);
					if (!Util.NearEqual(this.clearanceHeight, clearance) && !Util.NearEqual(refNormalPitched.z, 0d))
					{
						double t = (this.clearanceHeight - clearance) / refNormalPitched.z;
						currentPosition = currentPosition + refNormalPitched * t;  // on intersection line
						refPoint.CopyValuesFrom(currentPosition);
					}
					this.parapetHeight = this.CalculateParapetHeight(parentOpening, refPoint, workingPlaneLevel, invertedNormalPitched, invertedNormal);
					break;
			}
			
			// Wenn oben rausgeschoben wird, dann Dachgrat neu ermitteln
			if (!currentPosition.NearEqual(oldPosition))
			{
				// A move can carry the window onto another crease, so when Parent is a roof
				// element the crease is looked up again at the new position; otherwise the given
				// crease is returned.
				AECRoofElement roof = this.Parent as AECRoofElement;
				if (roof != null)
					roofCrease = roof.GetRoofCreaseAtPos(currentPosition);
			}
			
			return roofCrease;
		}
		
		/// <summary>
		/// Shifts every edge of poly parallel by the reveal of the side its direction falls on, all
		/// at once through MoveEdgesParallelEx. The dominant axis of the edge picks the side:
		/// mostly up uses index 0, mostly right uses index 2 and mostly down uses index 1. Mostly
		/// left, exact 45 degree directions and zero-length edges all reach the last branch, index
		/// 3. A polygon without edges is left as it is.
		/// </summary>
		internal void UpdateEdgeSegments(Poly2 poly, double depth, double angle)
		{
			if (poly.EdgeCount < 1)
				return;
			
			Line2 tmpLine = new Line2();
			double[] shift = new double[poly.EdgeCount];
			
			for (int i = 0; i < poly.EdgeCount; i++)
			{
				poly.GetEdge(i, tmpLine);
				
				double s;
				double deltaX = tmpLine.p2.x - tmpLine.p1.x;
				double deltaY = tmpLine.p2.y - tmpLine.p1.y;
				
				if ((deltaX < 0 && deltaY > 0 && deltaY > Util.Abs(deltaX)) ||
				    (deltaX >= 0 && deltaY > 0 && deltaY > deltaX))  // 1. Quadrant or 0-Point
				{
					s = 0d;
					// Only a type of 1 (eRevealFree) produces a shift, equal to the sine of the
					// side's angle times depth; any other type leaves the edge in place. Example:
					// a sine of 0.5 and a depth of 0.2 give a shift of -0.1.
					if (revealTypes[0] == 1)
						s = Util.Sin(revealAngles[0]) * depth;
					shift[i] = -s;
				}
				else if ((deltaX > 0 && deltaY > 0 && deltaX > deltaY) ||
				         (deltaX > 0 && deltaY <= 0 && deltaX > Util.Abs(deltaY)))   // 2. Quadrant or 0-Point
				{
					s = 0;
					if (revealTypes[2] == 1)
						s = Util.Sin(revealAngles[2]) * depth;
					if (this.revealTopHorizontal)
						s = depth / Util.Tan(angle);
					shift[i] = -s;
				}
				else if ((deltaX > 0 && deltaY < 0 && deltaX < Util.Abs(deltaY)) ||
				         (deltaX <= 0 && deltaY < 0 && Util.Abs(deltaX) < Util.Abs(deltaY)))   // 3. Quadrant or 0-Point
				{
					s = 0;
					if (revealTypes[1] == 1)
						s = Util.Sin(revealAngles[1]) * depth;
					shift[i] = -s;
				}
				else                       // 4 Quadrant
				{
					s = 0;
					if (revealTypes[3] == 1)
						s = Util.Sin(revealAngles[3]) * depth;
					if (this.revealBottomVertical)
						s = depth * Util.Tan(angle);
					shift[i] = -s;
				}
			}
			
			// The shifts are negated values held in the same order as the edges read by GetEdge.
			poly.MoveEdgesParallelEx(shift);
		}


		/// <summary>
		/// Measures the lower-edge height of the parent roof window at its current translation. It
		/// uses the window's own crease pitch and the working plane of its Foil, or 0 when there is
		/// no Foil, and returns 0 when Parent is not a BaseRoofWindow.
		/// </summary>
		internal double ParapetHeightWrapper()
		{
			BaseRoofWindow rw = this.Parent as BaseRoofWindow;
			if (rw == null)
				return 0d;
			
			Vector3 invertedNormal = new Vector3(rw.RefNormal);
			invertedNormal.z = Util.Sin(rw.ParentRoofCrease.Pitch);
			invertedNormal = invertedNormal.Inverted();
			Vector3 refNormal = rw.RefNormal.Inverted();
			Vector3 refPoint = rw.Transformation.ExtractTranslate();
			
			double workingPlane = 0d;
			if (rw.Foil != null)
				workingPlane = rw.Foil.WorkingPlane.PlanePoint.z;
			
			return this.CalculateParapetHeight(rw, refPoint, workingPlane, invertedNormal, refNormal);
		}
		
		/// <summary>
		/// Counterpart of ParapetHeightWrapper for the upper edge, built from the same parent,
		/// pitch and working plane.
		/// </summary>
		internal double ClearanceHeightWrapper()
		{
			BaseRoofWindow rw = this.Parent as BaseRoofWindow;
			if (rw == null)
				return 0d;
			
			Vector3 refNormal = new Vector3(rw.RefNormal);
			refNormal.z = Util.Sin(rw.ParentRoofCrease.Pitch);
			Vector3 refPoint = rw.Transformation.ExtractTranslate();
			
			double workingPlane = 0d;
			if (rw.Foil != null)
				workingPlane = rw.Foil.WorkingPlane.PlanePoint.z;
			
			return this.CalculateClearanceHeight(rw, refPoint, workingPlane, refNormal, rw.RefNormal);
		}
		
		/// <summary>
		/// Returns the z the window origin should have. In the fixed modes it is the translation z
		/// plus the gap between the target and the measured height; for example, a parapetHeight of
		/// 0.9 measured as 0.7 at z 3.0 gives 3.2. In Variable mode and for other values it is the
		/// current origin z, and it is 0 when Parent is not a BaseRoofWindow.
		/// </summary>
		internal double ElementHeight(double workingPlane)
		{
			BaseRoofWindow rw = this.Parent as BaseRoofWindow;
			if (rw == null)
				return 0d;
			
			Vector3 refNormalPitched = new Vector3(rw.RefNormal);
			refNormalPitched.z = Util.Sin(rw.ParentRoofCrease.Pitch);
			Vector3 invertedNormalPitched = refNormalPitched.Inverted();
			Vector3 invertedNormal = rw.RefNormal.Inverted();
			
			Vector3 refPoint = rw.Transformation.ExtractTranslate();
			
			switch (this.heightPosition)
			{
				case HeightPositionType.Variable:
					break;
				case HeightPositionType.FixedParapet:
					double parapet = this.CalculateParapetHeight(rw, refPoint, workingPlane, invertedNormalPitched, invertedNormal);
					return refPoint.z + (this.parapetHeight - parapet);
				case HeightPositionType.FixedClearance:
					double clearance = CalculateClearanceHeight(rw, refPoint, workingPlane, refNormalPitched, rw.RefNormal);
					return refPoint.z + (this.clearanceHeight - clearance);
			}
			
			return rw.Transformation.Matrix.Origin.z;
		}
		
		#region properties
		
		/// <summary>
		/// The getter turns the stored path into an absolute one through the roof window file
		/// category when that category exists. The setter ignores paths of files that do not exist
		/// and stores the path relative to the category's default paths. It falls back to the given
		/// path when no relative path is returned or there is no category.
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strObjectFile", AssignablePropertyType.Geometry)]
		public override string ObjectFile
			{
				get
				{
					IFileTypeCategory category = IOManager.IOCategories[AECCategoryType.RoofWindows];
					if (category != null)
						return category.DefaultPaths.GetAbsolutePath(this.objectFile);
					return this.objectFile;
				}
				set
				{
					if (System.IO.File.Exists(value))
					{
						IFileTypeCategory category = IOManager.IOCategories[AECCategoryType.RoofWindows];
						if (category != null)
						{
							this.objectFile = category.DefaultPaths.GetRelativePath(value);
							if (this.objectFile == null)
								this.objectFile = value;
						}
						else
						{
							this.objectFile = value;
						}
					}
				}
			}
		
		[AssignableProperty(typeof(ResourceHelper), "strHeightPositionType", AssignablePropertyType.Geometry)]
		public HeightPositionType HeightPosition
			{
				get { return this.heightPosition; }
				set { this.heightPosition = value; }
			}
			
			[AssignableProperty(typeof(ResourceHelper), "strClearanceHeight", AssignablePropertyType.Geometry)]
			public double ClearanceHeight
			{
				get { return this.clearanceHeight; }
				set { this.clearanceHeight = value; }
			}
			
			/// <summary>
			/// Values whose length differs from the current array are silently ignored; otherwise
			/// the elements are copied into the existing array, so the caller's array is not kept.
			/// The getter hands out the internal array itself.
			/// </summary>
			[AssignableProperty(typeof(ResourceHelper), "strRevealTypes", AssignablePropertyType.Geometry)]
			public int[] RevealTypes
			{
				get { return this.revealTypes; }
				set { if (this.revealTypes.Length != value.Length ) return;
					for (int i = 0; i < this.revealTypes.Length; i++)
						this.revealTypes[i] = value[i];}
			}
			
			/// <summary>
			/// Follows the same length rule and element copy as RevealTypes.
			/// </summary>
			[AssignableProperty(typeof(ResourceHelper), "strRevealAngles", AssignablePropertyType.Geometry)]
			public double[] RevealAngles
			{
				get { return this.revealAngles; }
				set { if (this.revealAngles.Length != value.Length ) return;
					for (int i = 0; i < this.revealAngles.Length; i++)
						this.revealAngles[i] = value[i];}
			}
			
			[AssignableProperty(typeof(ResourceHelper), "strRevealTopHorizontal", AssignablePropertyType.Geometry)]
			public bool RevealTopHorizontal
			{
				get { return this.revealTopHorizontal; }
				set { this.revealTopHorizontal = value; }
			}
			
			[AssignableProperty(typeof(ResourceHelper), "strRevealBottomVertical", AssignablePropertyType.Geometry)]
			public bool RevealBottomVertical
			{
				get { return this.revealBottomVertical; }
				set { this.revealBottomVertical = value; }
			}
			
		/// <summary>
		/// The resource file name is prefixed with an asterisk and a backslash.
		/// </summary>
		internal override string DefaultObjectFile
		{
			get { return string.Format("*\\{0}", ResourceHelper.GetString("filDefaultRoofWindowObject")); }
		}
		
		/// <summary>
		/// The arrays are copied element by element into the destination's existing arrays;
		/// Array.CopyTo throws if those are shorter than this instance's arrays.
		/// </summary>
		private void CloneTo(BaseRoofWindowProperties destination)
		{
			destination.heightPosition = this.heightPosition;
			destination.clearanceHeight = this.clearanceHeight;
			this.revealTypes.CopyTo(destination.revealTypes, 0);
			this.revealAngles.CopyTo(destination.revealAngles, 0);
			destination.revealTopHorizontal = this.revealTopHorizontal;
			destination.revealBottomVertical = this.revealBottomVertical;
		}
			
		#endregion
		
		#region private methods
		
		/// <summary>
		/// Height of the lower edge: from the centre, half the height down the slope, then out
		/// along the inverted normal by half of ParentDepth plus SolidDeeperInside, measured above
		/// workingPlaneLevel. Returns 0 when an argument is null.
		/// </summary>
		private double CalculateParapetHeight(BaseOpening bo, Vector3 refPoint, double workingPlaneLevel, Vector3 invertedNormalPitched, Vector3 invertedNormal)
		{
			if (bo == null || refPoint == null || invertedNormalPitched == null || invertedNormal == null)
				return 0d;
			
			// Example: a refPoint z of 3.0, a height of 1.2 and an invertedNormalPitched z of -0.5
			// give z 2.7 after this step. With an invertedNormal z of 0 the next step leaves z as
			// it is, so the result is 2.7 minus workingPlaneLevel.
			refPoint = refPoint + invertedNormalPitched * (0.5 * this.height);
			refPoint = refPoint + invertedNormal * (0.5 * bo.ParentDepth + bo.SolidDeeperInside);
			
			return refPoint.z - workingPlaneLevel;
		}
		
		/// <summary>
		/// Height of the upper edge: half the height up the slope, then by half of ParentDepth
		/// plus SolidDeeperOutside along the normal, measured above workingPlaneLevel.
		/// </summary>
		private double CalculateClearanceHeight(BaseOpening bo, Vector3 refPoint, double workingPlaneLevel, Vector3 refNormalPitched, Vector3 refNormal)
		{
			if (bo == null || refPoint == null || refNormalPitched == null || refNormal == null)
				return 0d;
			
			refPoint = refPoint + refNormalPitched * (0.5 * this.height);
			refPoint = refPoint + refNormal * (0.5 * bo.ParentDepth + bo.SolidDeeperOutside);
			
			return refPoint.z - workingPlaneLevel;
		}
		#endregion
	}
}
