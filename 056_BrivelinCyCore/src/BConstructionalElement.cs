using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyCore
{
	/// <summary>
	/// A base object that is a part of the building model with a body: its scene node (the 3D
	/// representation), its placement, the materials taken from the scene node, and the solids and
	/// face polygons of its body. Objects without a body give empty lists.
	/// </summary>
	[Serializable]
	public abstract class BConstructionalElement : BaseObject
	{
		/// <summary>
		/// The scene node that shows the element; null until it is built.
		/// </summary>
		[NonSerialized]
		protected ISceneNode visualizationObject;

		/// <summary>
		/// The materials of the scene node (ExtractMaterials fills them, ReassignMaterials gives them back).
		/// </summary>
		[NonSerialized]
		protected MaterialList visualizationMaterials;

		/// <summary>
		/// The polygons of the faces of the element's solids, made when they are asked for.
		/// </summary>
		[NonSerialized]
		protected Poly3ExList solidFacePolys;

		/// <summary>
		/// The solids of the element's body; ConstructSolidGeometry builds them, they are not stored
		/// (OnReconstructSolidGeometry builds them again after loading).
		/// </summary>
		[NonSerialized]
		protected SolidCollList solids;

		protected BConstructionalElement()
			: base()
		{
			this.InitFields(null);
		}

		protected BConstructionalElement(Document doc)
			: base(doc)
		{
			this.InitFields(null);
		}

		protected BConstructionalElement(BConstructionalElement source)
			: base(source)
		{
			this.InitFields(source.transformation);
		}

		protected BConstructionalElement(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.InitFields(this.transformation);
		}

		private void InitFields(Transform3D sourceTransformation)
		{
			this.transformation = sourceTransformation != null ? new Transform3D(sourceTransformation) : new Transform3D();
			this.visualizationMaterials = new MaterialList();
			this.solidFacePolys = new Poly3ExList();
			this.solids = new SolidCollList();
		}

		/// <summary>
		/// The solids of the element.
		/// </summary>
		public virtual SolidCollList Solids
		{
			get { return this.solids; }
		}

		/// <summary>
		/// The materials of the element's scene node.
		/// </summary>
		public MaterialList VisualizationMaterials
		{
			get { return this.visualizationMaterials; }
		}

		/// <summary>
		/// Whether the element's scene node is shown transparent.
		/// </summary>
		[NonSerialized]
		private bool transparentVisualization;

		public virtual bool TransparentVisualization
		{
			get { return this.transparentVisualization; }
			set { this.transparentVisualization = value; }
		}

		/// <summary>
		/// Whether the element's fill is drawn in section views.
		/// </summary>
		public virtual bool ShowFillPropsInSectionView
		{
			get { return false; }
		}

		/// <summary>
		/// Builds the solids of the element's body. The base empties them; each kind of element
		/// builds its own in its override after calling the base.
		/// </summary>
		public virtual void ConstructSolidGeometry()
		{
			this.ClearSolidGeometry();
		}

		/// <summary>
		/// Called when the element's body has to be built again (after loading, undo and redo):
		/// the base drops the face polygons made from the old solids.
		/// </summary>
		public virtual void OnReconstructSolidGeometry()
		{
			if (this.solidFacePolys != null)
			{
				this.solidFacePolys.Clear();
			}
		}

		/// <summary>
		/// Releases the solids and empties them and their face polygons.
		/// </summary>
		public void ClearSolidGeometry()
		{
			if (this.solids != null)
			{
				this.solids.ClearAndDispose();
			}
			else
			{
				this.solids = new SolidCollList();
			}
			if (this.solidFacePolys != null)
			{
				this.solidFacePolys.Clear();
			}
		}

		/// <summary>
		/// Makes the scene node of the element from its solids (built first when there are none),
		/// one node a solid with the element's materials, and keeps it as the element's scene node.
		/// </summary>
		public virtual ISceneNode CreateVisualizationObject()
		{
			if (this.solids == null || this.solids.Count == 0)
			{
				this.ConstructSolidGeometry();
			}
			this.DisposeVisualizationObject(false);
			ISceneNode node;
			if (this.solids.Count == 1)
			{
				node = this.solids[0].VisualizationObject(this.visualizationMaterials);
			}
			else
			{
				node = SceneManager.CreateGroupNode();
				foreach (Solid solid in this.solids)
				{
					node.AddChild(solid.VisualizationObject(this.visualizationMaterials));
				}
			}
			node.Tag = this;
			this.visualizationObject = node;
			return node;
		}

		/// <summary>
		/// Releases the element's scene node; with disposeBase also the materials taken from it.
		/// </summary>
		public void DisposeVisualizationObject(bool disposeBase)
		{
			if (this.visualizationObject != null)
			{
				SceneManager.DisposeSceneNode(this.visualizationObject);
				this.visualizationObject = null;
			}
			if (disposeBase)
			{
				this.ClearVisualizationMaterials();
			}
		}

		/// <summary>
		/// The bounds of the element's scene node (null while there is none).
		/// </summary>
		public virtual IBounds GetBounds()
		{
			return this.visualizationObject != null ? this.visualizationObject.WorldBounds : null;
		}

		/// <summary>
		/// Gives the fill a solid of the element is drawn with (null: the element has none for it).
		/// </summary>
		public virtual void GetSolidFillProperties(Solid solid, out HatchFillProperties fillProps)
		{
			fillProps = null;
		}

		/// <summary>
		/// Draws the element's solids in a 2D view: in plan the faces that look up, elsewhere all
		/// faces, with the given line and fill. Solids not built yet (the copy Undo puts back) are
		/// built first, as for the scene node.
		/// </summary>
		public virtual void InsertSolid2DRep(ViewMan2D viewMan, LineProperties lineProperties, HatchFillProperties fillProperties)
		{
			if (this.solids == null || this.solids.Count == 0)
			{
				this.ConstructSolidGeometry();
			}
			if (this.solids == null || this.solids.Count == 0)
			{
				return;
			}
			bool topView = viewMan is ViewManTopView;
			foreach (Solid solid in this.solids)
			{
				foreach (Poly3Ex face in solid.FacesPolys())
				{
					if (topView && !(face.Contours.Count > 0 && face.Contours[0].GetPolygonPlane().Normal.z > 0.0 && !Util.NearZero(face.Contours[0].GetPolygonPlane().Normal.z)))
					{
						continue;
					}
					viewMan.InsertPoly3Ex(this, face, lineProperties, fillProperties,
						V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snapable);
				}
			}
		}

		/// <summary>
		/// The polygons of the faces of the element's solids.
		/// </summary>
		public virtual Poly3ExList FacesPolys
		{
			get { return this.solidFacePolys; }
		}

		/// <summary>
		/// Whether the element's scene node is made.
		/// </summary>
		internal bool HasVisualizationObject
		{
			get { return this.visualizationObject != null; }
		}

		/// <summary>
		/// The element's scene node, made from its solids on the first call (the derived elements fill it then).
		/// </summary>
		public override ISceneNode GetVisualizationObject()
		{
			// While the node is made, the elements that ask for it on the way (a window construction building its
			// solids) get the node as it stands.
			if (this.visualizationObject == null && !this.makingVisualizationObject)
			{
				this.makingVisualizationObject = true;
				try
				{
					this.CreateVisualizationObject();
				}
				finally
				{
					this.makingVisualizationObject = false;
				}
			}
			return this.visualizationObject;
		}

		[NonSerialized]
		private bool makingVisualizationObject;

		/// <summary>
		/// Releases the materials taken from the scene node and empties the list.
		/// </summary>
		protected void ClearVisualizationMaterials()
		{
			if (this.visualizationMaterials != null)
			{
				this.visualizationMaterials.ClearAndDispose();
			}
			else
			{
				this.visualizationMaterials = new MaterialList();
			}
		}

		public override void OnDeserialization(object sender)
		{
			base.OnDeserialization(sender);
			if (this.visualizationMaterials == null)
			{
				this.visualizationMaterials = new MaterialList();
			}
			if (this.solidFacePolys == null)
			{
				this.solidFacePolys = new Poly3ExList();
			}
			if (this.solids == null)
			{
				this.solids = new SolidCollList();
			}
		}

	}
}
