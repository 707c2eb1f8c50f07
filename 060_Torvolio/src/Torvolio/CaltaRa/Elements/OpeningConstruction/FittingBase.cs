using System;
using System.Runtime.Serialization;
using System.IO;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyVisu.Public;
using Torvolio.CyCore;


namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
	#region FittingBase class

	/// <summary>
	/// Serves as base class for all fitting types supported by class <c>Casement</c>.
	/// </summary>
	[Serializable()]
	public abstract class FittingBase : ICloneable, ICopyable<FittingBase>, ISerializable
	{
		#region constructors

		/// <summary>
		/// Initializes a new instance of the FittingBase class.
		/// </summary>
		/// <param name="parentCasement">The parent casement.</param>
		/// <exception cref="BaseArgumentNullException"><paramref name="parentCasement"/> is <b>null</b>.</exception>
		public FittingBase(Casement parentCasement)
		{
			// Every fitting needs a casement, because positioning reads its shape, hinge, profile
			// width and depth offset.
			if (parentCasement == null)
			{
				throw new BaseArgumentNullException("parentCasement");
			}

			this.parent = parentCasement;
			// The resulting polygon is not kept; it is only built from the casement contour.
			Poly2 poly = new Poly2(this.parent.Shape.Contour);
			// New fittings anchor to the casement's bottom-left corner with a zero offset;
			// refPosFitting keeps its field default of LeftCenter.
			this.refPosCasement = RefPosType.LeftBottom;
			this.offset = new Vector2();
		}

		/// <summary>
		/// Initializes a new instance of the FittingBase class as an copy of the specified source instance.
		/// </summary>
		/// <param name="srcInfo">Source instance that is used to intialize the new instance of the FittingBase class.</param>
		/// <exception cref="BaseArgumentNullException"><paramref name="srcInfo"/> is <b>null</b>.</exception>
		public FittingBase(FittingBase srcInfo)
		{
			if (srcInfo == null)
			{
				throw new BaseArgumentNullException("srcInfo");
			}

			// The source writes its fields into this instance, so both fittings share the same
			// parent casement reference.
			srcInfo.CopyFieldsTo(this);
		}

		#endregion

		#region ISerializable implementation

		/// <summary>
		/// Initializes a new instance of the FittingBase class using deserialized data.
		/// </summary>
		/// <param name="info">A SerializationInfo object containing the information required to serialize the new FittingBase object.</param>
		/// <param name="context">A StreamingContext structure containing the source and destination of the serialized stream associated with the new FittingBase object.</param>
		protected FittingBase(SerializationInfo info, StreamingContext context)
		{
			// Entries are matched by name, so a stream lacking one of these keys leaves that field
			// at its default instead of throwing. The parent is not serialized and has to be
			// restored by ReconstructReferences.
			SerializationInfoEnumerator enumerator = info.GetEnumerator();
			while (enumerator.MoveNext())
			{
				if (enumerator.Name == "refPosFitting")
				{
					this.refPosFitting = (RefPosType)info.GetValue("refPosFitting", typeof(RefPosType));
				}
				else if (enumerator.Name == "refPosCasement")
				{
					this.refPosCasement = (RefPosType)info.GetValue("refPosCasement", typeof(RefPosType));
				}
				else if (enumerator.Name == "offset")
				{
					this.offset = (Vector2)info.GetValue("offset", typeof(Vector2));
				}
				else if (enumerator.Name == "fitmentFile")
				{
					// The path is read back as stored; whether the file still exists is checked
					// only when the visualization is loaded.
					this.fitmentFile = info.GetString("fitmentFile");
				}
			}
		}

		#endregion

		#region methods

		/// <summary>
		/// Copies all property values from this instance to the destination instance.
		/// </summary>
		/// <param name="destination">Target of copy operation.</param>
		/// <exception cref="CyUtil.BaseArgumentNullException"><paramref name="destination"/> is <b>null</b>.</exception>
		public void CopyValuesTo(FittingBase destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}
			// Copying onto itself is skipped, so a self-copy has no effect.
			if (destination == this)
				return;

			// Going through the virtual CopyValuesFrom lets derived fittings copy their own fields
			// too.
			destination.CopyValuesFrom(this);
		}

		/// <summary>
		/// Copies all property values from the source instance to this instance.
		/// </summary>
		/// <param name="source">Source of copy operation.</param>
		/// <exception cref="CyUtil.BaseArgumentNullException"><paramref name="source"/> is <b>null</b>.</exception>
		public virtual void CopyValuesFrom(FittingBase source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}
			if (source == this)
				return;

			source.CopyFieldsTo(this);
		}

		/// <summary>
		/// Gets serialization data.
		/// </summary>
		/// <param name="info">A SerializationInfo object containing the information required to serialize the FittingBase object.</param>
		/// <param name="context">A StreamingContext structure containing the source and destination of the serialized stream associated with the new FittingBase object.</param>
		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("refPosFitting", this.refPosFitting);
			info.AddValue("refPosCasement", this.refPosCasement);
			info.AddValue("offset", this.offset);
			// The parent casement is left out on purpose, because it is set again after
			// deserialization.
			info.AddValue("fitmentFile", this.fitmentFile);
		}

		#endregion

		#region implementation of ICloneable

		/// <summary>
		/// Creates new clone of the object.
		/// </summary>
		/// <returns>A new instance of the specific fitting type.</returns>
		public abstract object Clone();

		#endregion

		#region properties

		/// <summary>
		/// Gets the parent casement of the fitting.
		/// </summary>
		/// <value>The parent casement.</value>
		public Casement Parent {
			get { return parent; }
		}

		/// <summary>
		/// Gets or sets the fitting's reference position.
		/// </summary>
		/// <value>The fitting's reference position.</value>
		public RefPosType RefPosFitting {
			get { return refPosFitting; }
			set { refPosFitting = value; }
		}

		/// <summary>
		/// Gets or sets the casements's reference position.
		/// </summary>
		public RefPosType RefPosCasement {
			get { return refPosCasement; }
			set { refPosCasement = value; }
		}

		/// <summary>
		/// Gets the X-Y-offset of the fitting.
		/// </summary>
		/// <value>The fitting offset.</value>
		public Vector2 Offset {
			get { return offset; }
		}

		/// <summary>
		/// Gets or sets the file path of the fitting.
		/// </summary>
		/// <value>The fitting's file path.</value>
		/// <remarks>"Fitment" is an abreviated form of "fitting object instance".</remarks>
		public virtual string FitmentFile {
			get { return fitmentFile; }
			set { fitmentFile = value; }
		}

		/// <summary>
		/// Gets or sets the final position of the fitting.
		/// </summary>
		/// <value>The final position of the fitting (will be set each time, the fitting is drawn).</value>
		public Vector3 FinalPos {
			get { return finalPos; }
			set { finalPos = value; }
		}

		#endregion

		#region implementation of IConstructionElement (partial)

		/// <summary>
		/// Reconstructs all publicly inaccessible references.
		/// This recursive method is called after deserialization of an object.
		/// </summary>
		/// <param name="parentCasement">Parent casement of this fitting.</param>
		protected internal virtual void ReconstructReferences(Casement parentCasement)
		{
			// This runs after deserialization, because the constructor that reads the stream never
			// sets the parent.
			this.parent = parentCasement;
		}

		#endregion
		#region internal methods

		/// <summary>
		/// Calculates the geometry of this fitting (sets all necessary fitting parameters).
		/// </summary>
		protected abstract internal void ComputeGeometry();

		/// <summary>
		/// Loads the fitting visualization object from the <c>fitmentFile</c> image file.
		/// </summary>
		protected abstract internal void LoadFitmentObject();

		#endregion

		#region helper for copy operations

		private void CopyFieldsTo(FittingBase destination)
		{
			// The parent reference is shared rather than cloned, so the copy belongs to the same
			// casement.
			destination.parent = this.parent;
			destination.refPosFitting = this.refPosFitting;
			destination.refPosCasement = this.refPosCasement;
			// When an offset instance already exists, it is updated in place, so anyone holding
			// the Offset reference sees the new values.
			if (destination.offset == null)
			{
				destination.offset = new Vector2(this.offset);
			}
			else
			{
				destination.offset.CopyValuesFrom(this.offset);
			}
			// This assignment goes through the virtual setter, so a derived class can react to the
			// path change.
			destination.FitmentFile = this.FitmentFile;
		}

		#endregion

		#region variables

		/// <summary>Parent casement of the fitting.</summary>
		protected Casement parent;

		/// <summary>Reference position of the fitting within the casement.</summary>
		protected RefPosType refPosFitting = RefPosType.LeftCenter;

		/// <summary>Reference position of the casement's shape.</summary>
		protected RefPosType refPosCasement;

		/// <summary>X-Y offset from the reference position</summary>
		protected Vector2 offset;

		/// <summary>Final position of the fitting</summary>
		/// <seealso cref="FittingBase.FinalPos"/>
		protected Vector3 finalPos = new Vector3();

		/// <summary>The path to the file that represents the fitting.</summary>
		/// <seealso cref="FittingBase.FitmentFile"/>
		protected string fitmentFile;

		/// <summary>The loaded visualization object of the fitting.</summary>
		/// <seealso cref="FittingBase.LoadFitmentObject()"/>
		protected ISceneNode loadedFitting;

		/// <summary>Default fitting handle file.</summary>
		protected string defaultHandleFile;

		#endregion

		#region SetFinalPosition

		/// <summary>
		/// Sets the final position of this fitting.
		/// </summary>
		/// <param name="translation">An additional translation of the fitting.</param>
		public void SetFinalPosition(Vector3 translation)
		{
			// The polygon is built from the current contour on every call, so edits to the
			// casement shape take effect the next time it is drawn.
			Poly2 poly = new Poly2(parent.Shape.Contour);
			// The hinge can override refPosFitting before the switch below reads it, unless the
			// position is locked.
			this.UpdatePosition(parent.Hinge);
			// Shrinking the contour by half the profile width puts the fitting on the profile
			// centerline. For example, with a profile width of 60, the contour moves 30 inward on
			// every side.
			poly.Inflate(-parent.Profile.Width / 2.0);

			BBox2 bbox = poly.GetBBox();
			// finalPos is reset in place and rebuilt from scratch, so repeated calls do not
			// accumulate. The y component stays 0, and model y comes from the 2D bbox y stored in
			// z.
			finalPos.CopyValuesFrom(Vector3.zeroVector);
			finalPos.x = bbox.GetCenter().x;
			finalPos.z = bbox.GetCenter().y;

			// The angle is stored for LoadVisuObject, which applies it around Y. Only the top
			// positions rotate by -90°, and CenterBottom and RightBottom by +90°.
			rotationAngle = 0.0;
			double shiftX = bbox.Width / 2.0;
			double shiftY = bbox.Height / 2.0;

			switch (refPosFitting)
			{
				case RefPosType.CenterTop:
					finalPos.z -= shiftY;
					rotationAngle = Math.PI/(-2);
					break;
				case RefPosType.CenterBottom:
					finalPos.z += shiftY;
					rotationAngle = Math.PI/2;
					break;
				case RefPosType.LeftTop:
					finalPos.z -= shiftY;
					finalPos.x -= shiftX;
					rotationAngle = Math.PI/(-2);
					break;
				// LeftCenter moves toward +x, and RightCenter below moves toward -x, so the
				// fitting ends up on the side opposite the hinge named by UpdatePosition.
				case RefPosType.LeftCenter:
					finalPos.x += shiftX;
					break;
				case RefPosType.LeftBottom:
					finalPos.z += shiftY;
					finalPos.x -= shiftX;
					break;
				case RefPosType.RightTop:
					finalPos.z -= shiftY;
					finalPos.x += shiftX;
					rotationAngle = Math.PI/(-2);
					break;
				case RefPosType.RightCenter:
					finalPos.x -= shiftX;
					break;
				case RefPosType.RightBottom:
					finalPos.z += shiftY;
					finalPos.x += shiftX;
					rotationAngle = Math.PI/2;
					break;
			}

			// The 2D offset y maps to model z, matching the bbox mapping above.
			finalPos.x += this.offset.x;
			finalPos.z += this.offset.y;
			finalPos += translation;
		}

		private double rotationAngle = 0;
		#endregion 

		#region LoadFitting

		/// <summary>
		/// Loads the visualization of the fitting as child of the given solid object for given fitting position.
		/// </summary>
		/// <param name="solidObject">The solid object where the fitting should be added to.</param>
		public void LoadVisuObject(ISceneNode solidObject)
		{
			// Load predefined fitting object
			if (this.loadedFitting == null && 
				!String.IsNullOrEmpty(this.fitmentFile) && 
				File.Exists(this.fitmentFile))
			{

				// The node is loaded only once and then reused. After that, a change to
				// FitmentFile does not reload it while loadedFitting is set.
				this.loadedFitting = SceneManager.LoadSceneNode(this.fitmentFile);
				this.loadedFitting.HardCenterObject();

			}

			// A missing or empty file path leaves the fitting undrawn, and no error is raised.
			if (this.loadedFitting == null)
				return;

			// Handle updates of position and visualization
			this.loadedFitting.TransformControl.ResetTranslate();
			this.loadedFitting.TransformControl.ResetRotation();
			this.loadedFitting.ApplyTransformToGeometry();
			this.loadedFitting.TransformControl.RotateY(rotationAngle);
			this.loadedFitting.TransformControl.MoveTo(this.FinalPos);

			// Moves by half the object's world y extent in the negative direction, then adds the
			// casement's depth offset. With a 40-unit-deep object and a DepthOffset of 10, the net
			// shift is -20 + 10 = -10.
			this.loadedFitting.TransformControl.MoveBy(0, this.loadedFitting.GetWorldExtends().y / (-2) + parent.DepthOffset);

			solidObject.AddChild(this.loadedFitting);
		}

		#endregion

		#region update position

		/// <summary>
		/// Nothing shown here sets this flag to true, so the hinge always decides the reference
		/// position.
		/// </summary>
		private bool positionLocked = false;

		/// <summary>
		/// Updates the fitting position due to changed hinge placement.
		/// </summary>
		/// <param name="hinge">The current hinge placement.</param>
		public void UpdatePosition(HingePlacement hinge)
		{
			if (!positionLocked)
			{
				// Maps the hinge to the fitting reference position. Any hinge other than Bottom,
				// Left or Right falls through to CenterTop.
				if (hinge == HingePlacement.Bottom)
				{
					this.RefPosFitting = RefPosType.CenterBottom;
				}
				else if (hinge == HingePlacement.Left)
				{
					this.RefPosFitting = RefPosType.LeftCenter;
				}
				else if (hinge == HingePlacement.Right)
				{
					this.RefPosFitting = RefPosType.RightCenter;
				}
				else
				{
					this.RefPosFitting = RefPosType.CenterTop;
				}

			}
		}

		#endregion
	}

	#endregion
}
