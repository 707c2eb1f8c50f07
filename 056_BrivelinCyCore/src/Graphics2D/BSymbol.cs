using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.V2D;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// A 2D symbol placed in the plan or in a view: the 2D objects of a symbol file (in the symbol's
	/// own coordinates), stretched to the width and height of its <see cref="SymbolProperties"/>,
	/// turned by their angle and placed by the object's transformation.
	/// </summary>
	[Serializable]
	public class BSymbol : BaseObject, ICustomTaskProvider, IGrapics2DElement
	{
		/// <summary>
		/// The objects of the symbol in its own coordinates.
		/// </summary>
		protected V2DObjectList v2DObjects;

		/// <summary>
		/// The file the symbol was loaded from.
		/// </summary>
		protected string fileName;

		public BSymbol(Document doc, V2DObjectList v2DObjects, string fileName)
			: this(doc, v2DObjects, fileName, null)
		{
		}

		/// <param name="doc">The document.</param>
		/// <param name="v2DObjects">The objects of the symbol (held, not copied).</param>
		/// <param name="fileName">The file the symbol comes from.</param>
		/// <param name="properties">The properties of the symbol (copied); null for the registered
		/// defaults of symbols, sized to the objects.</param>
		public BSymbol(Document doc, V2DObjectList v2DObjects, string fileName, SymbolProperties properties)
			: base(doc)
		{
			if (v2DObjects == null)
			{
				throw new BaseArgumentNullException("v2DObjects");
			}

			ObjectVersion = 1;
			this.v2DObjects = v2DObjects;
			this.fileName = fileName;

			SymbolProperties props;
			if (properties != null)
			{
				props = (SymbolProperties)properties.Clone();
			}
			else
			{
				V2DBoundingBox box = v2DObjects.GetBoundingBox();
				double width = box.IsEmpty ? 0.0 : box.Width;
				double height = box.IsEmpty ? 0.0 : box.Height;
				SymbolProperties defaults = Application.BaseProps != null ?
					Application.BaseProps.FindBaseProperties(typeof(BSymbol), 0) as SymbolProperties : null;
				props = defaults != null ? (SymbolProperties)defaults.Clone() : new SymbolProperties(typeof(BSymbol), 0, width, height);
				props.Width = width;
				props.Height = height;
			}
			this.objectProps.Add(props);
			this.v2DObjects.PromoteOwner(this);
		}

		/// <summary>
		/// The copy holds copies of the symbol's objects.
		/// </summary>
		public BSymbol(BSymbol source)
			: base(source)
		{
			this.v2DObjects = new V2DObjectList(source.v2DObjects);
			this.v2DObjects.PromoteOwner(this);
			this.fileName = source.fileName;
		}

		protected BSymbol(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.v2DObjects = (V2DObjectList)info.GetValue("V2DObjects", typeof(V2DObjectList));
			this.fileName = info.GetString("FileName");
		}

		#region properties

		/// <summary>
		/// The objects of the symbol in its own coordinates.
		/// </summary>
		public V2DObjectList V2DObjects
		{
			get { return this.v2DObjects; }
		}

		/// <summary>
		/// The file the symbol was loaded from.
		/// </summary>
		public string FileName
		{
			get { return this.fileName; }
		}

		/// <summary>
		/// The size and angle of the symbol.
		/// </summary>
		public virtual SymbolProperties Props
		{
			get { return this.objectProps.GetTypedObject(typeof(SymbolProperties)) as SymbolProperties; }
		}

		/// <summary>
		/// The outline of the placed symbol (its box, stretched, turned and placed).
		/// </summary>
		public virtual IGeo3D GeometricData
		{
			get
			{
				V2DBoundingBox box = this.v2DObjects.GetBoundingBox();
				Poly3 outline = new Poly3();
				if (!box.IsEmpty)
				{
					Matrix4 matrix = this.GetSymbolMatrix();
					outline.Points.Add(new Vector3(box.min.x, box.min.y, 0.0));
					outline.Points.Add(new Vector3(box.max.x, box.min.y, 0.0));
					outline.Points.Add(new Vector3(box.max.x, box.max.y, 0.0));
					outline.Points.Add(new Vector3(box.min.x, box.max.y, 0.0));
					outline.Transform(matrix);
				}
				outline.Closed = true;
				return outline;
			}
		}

		#endregion

		#region representation

		/// <summary>
		/// The matrix from the symbol's own coordinates to world coordinates: stretched from the
		/// objects' box to the width and height of the properties, turned by their angle, placed by
		/// the transformation.
		/// </summary>
		public Matrix4 GetSymbolMatrix()
		{
			double sx = 1.0;
			double sy = 1.0;
			double angle = 0.0;
			SymbolProperties props = this.Props;
			if (props != null)
			{
				V2DBoundingBox box = this.v2DObjects.GetBoundingBox();
				if (props.WithScaling && !box.IsEmpty)
				{
					if (!Util.NearZero(box.Width) && !Util.NearZero(props.Width))
					{
						sx = props.Width / box.Width;
					}
					if (!Util.NearZero(box.Height) && !Util.NearZero(props.Height))
					{
						sy = props.Height / box.Height;
					}
				}
				angle = props.Angle;
			}

			Matrix4 matrix = Matrix4.Scaling(sx, sy, 1.0);
			matrix *= Matrix4.RotationZ(angle);
			matrix *= this.transformation.Matrix;
			return matrix;
		}

		/// <summary>
		/// Copies of the symbol's objects, placed in the view manager's coordinates. A symbol that
		/// does not belong to a view is drawn in the top view only.
		/// </summary>
		public override void Insert2DRep(ViewMan2D viewMan)
		{
			if (viewMan == null)
			{
				return;
			}
			if (!this.IsViewSpecific && !(viewMan is ViewManTopView))
			{
				return;
			}

			V2DObjectList list = new V2DObjectList(this.v2DObjects);
			Matrix4 matrix = this.GetSymbolMatrix();
			matrix *= viewMan.Transform.Inverse();
			list.Transform(matrix);
			SymbolProperties props = this.Props;
			foreach (V2DObject v2dObject in list)
			{
				// The line and fill of the properties replace those of the objects.
				if (props != null && props.LineProps != null && v2dObject.LineProps != null)
					v2dObject.LineProps.CopyValuesFrom(props.LineProps);
				if (props != null && props.FillProps != null && v2dObject.FillProps != null)
					v2dObject.FillProps.CopyValuesFrom(props.FillProps);
				viewMan.InsertV2DObject(this, v2dObject);
			}
		}

		/// <summary>
		/// Explodes the symbol: each of its objects, placed by the symbol matrix, is inserted into the view map as a
		/// base object of its own, then the symbol is removed.
		/// </summary>
		public void SeparateToBaseObjects(ViewMapGeo viewMap, ViewMan2D viewMan, bool createUndo)
		{
			Document doc = this.Document;
			if (doc == null || viewMap == null)
			{
				return;
			}
			Document.UndoMode undoMode = createUndo ? Document.UndoMode.CreateItem : Document.UndoMode.None;
			V2DObjectList list = new V2DObjectList(this.v2DObjects);
			list.Transform(this.GetSymbolMatrix());
			BaseObjectCollList parts = new BaseObjectCollList();
			foreach (V2DObject v2dObject in list)
			{
				BaseObject part = v2dObject.CreateBaseObject(viewMan);
				if (part != null)
				{
					parts.Add(part);
				}
			}
			if (parts.Count > 0)
			{
				doc.InsertExclusively(parts, viewMap, undoMode);
			}
			doc.Remove(this, undoMode);
		}

		public override void Insert3DRep(ViewMan3D viewMan)
		{
		}

		/// <summary>
		/// The outline of the placed symbol in the top view.
		/// </summary>
		public override Poly2 GetPoly2D(ViewMan2D viewMan)
		{
			if (viewMan is ViewManTopView)
			{
				Poly3 outline = this.GeometricData as Poly3;
				if (outline != null && outline.Points.Count > 0)
				{
					return new Poly2(outline);
				}
			}
			return base.GetPoly2D(viewMan);
		}

		/// <summary>
		/// Sets the size of the symbol to the objects' box scaled by the factors.
		/// </summary>
		public void ApplyScaling(double scaleX, double scaleY)
		{
			SymbolProperties props = this.Props;
			if (props != null)
			{
				props.ApplyScaling(scaleX, scaleY);
				this.FireBaseObjectModifiedEvent(BaseObjectEventDescription.ObjectResized, null);
			}
		}

		#endregion

		#region mutation

		/// <summary>
		/// A symbol lies in its drawing plane: it turns about the plane's normal only.
		/// </summary>
		public override bool IsMutableBy(Modifications modification)
		{
			if (FlagSet.AnyFlagsSet(modification, Modifications.RotateX | Modifications.RotateY))
			{
				return false;
			}
			return base.IsMutableBy(modification);
		}

		/// <summary>
		/// A symbol reshaped from one box to another (Rect3): its objects are stretched by the ratio of the
		/// boxes and its properties take the new size.
		/// </summary>
		public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
		{
			Rect3 from = reshapeData != null ? reshapeData.oldGeo as Rect3 : null;
			Rect3 to = reshapeData != null ? reshapeData.newGeo as Rect3 : null;
			if (from != null && to != null && !Util.NearZero(from.Width) && !Util.NearZero(from.Height) && this.Props != null)
			{
				this.v2DObjects.Transform(Matrix4.Scaling(to.Width / from.Width, to.Height / from.Height, 1.0));
				this.Props.Width = to.Width;
				this.Props.Height = to.Height;
			}
			base.Reshape(reshapeData, createUndoEntry);
		}

		/// <summary>
		/// The views draw the symbol as its dialog left it (size, angle, line).
		/// </summary>
		public override void FinalizeUpdate(bool initializeResult)
		{
			if (this.Document != null)
			{
				this.Document.ViewManRemove(this);
				this.Document.ViewManInsert(this);
			}
			base.FinalizeUpdate(initializeResult);
		}

		public void RotateInViewPlane(Vector3 center, double angle)
		{
			this.Rotate(center, Vector3.unitZ, angle, false);
		}

		#endregion

		#region ICustomTaskProvider

		/// <summary>
		/// A plain symbol has no tasks of its own.
		/// </summary>
		public virtual bool AddCustomTasks(CustomTaskList customTasks)
		{
			return false;
		}

		#endregion

		#region cloning / serialization

		public override object Clone()
		{
			BSymbol obj = new BSymbol(this);
			obj.objectGuid = Guid.NewGuid();
			return obj;
		}

		public override object CloneUndo()
		{
			return new BSymbol(this);
		}

		public override void OnDeserialization(object sender)
		{
			base.OnDeserialization(sender);
			if (this.v2DObjects != null)
			{
				this.v2DObjects.OnDeserialization(sender);
				this.v2DObjects.PromoteOwner(this);
			}
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("V2DObjects", this.v2DObjects);
			info.AddValue("FileName", this.fileName);
		}

		#endregion
	}
}
