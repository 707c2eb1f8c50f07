using System;
using ResourceHelper = Torvolio.PlugIns.RoofConsEx.ResourceHelper;
using System.Drawing;
using System.Runtime.Serialization;

using Torvolio.PlugIns.RoofConsEx;

using Torvolio.CyCore;
using Torvolio.CyRoof;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyNcStruct;
using Torvolio.PrilaZo;
using FenviVan.MelvaTix.Elements;
using Torvolio.CySolid;
using Torvolio.CyCore.Collections;
using Torvolio.CySolid.Collections;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;


namespace DortaRo.Elements.BarElements
{
	//
	// BarBaseElement.cs - Bar Base-Element
	//

	/// <summary>
	/// Represents a bar in the architectural domain.
	/// </summary>
	[Serializable]
	public class BarBaseElement : BarNcBaseElement, IBarNcBaseElement
	{
		/// <summary>
		/// A list of actual (kept) solids.
		/// Their visualization objects are added in the GetVisualizationObject() override.
		/// </summary>
		private SolidCollList aic;


		/// <summary>
		/// Constructor, creates a new BarBaseElement using BarBaseProperties.
		/// </summary>
		/// <param name="doc">The document to which the element belongs.</param>
		/// <param name="properties">Used to define the shape properties of the element.</param>
		public BarBaseElement(Document doc, BarBaseProperties properties)
			: base(doc, properties, true)
		{
			// The solid geometry is built from the properties at construction. The serialization,
			// copy and cloneVisuMat constructors skip this step.
			ConstructSolidGeometry();
		}

		/// <summary>
		/// Constructor, creates a new BarBaseElement using BarNcBaseProperties.
		/// </summary>
		/// <param name="doc">The document to which the element belongs.</param>
		/// <param name="properties">Used to define the shape properties of the element.</param>
		public BarBaseElement(Document doc, BarNcBaseProperties properties)
			: base(doc, properties, true)
		{
			ConstructSolidGeometry();
		}

		/// <summary>
		/// Constructor, creates a new BarBaseElement using BarBaseProperties.
		/// </summary>
		/// <param name="doc">The document to which the element belongs.</param>
		/// <param name="properties">Used to define the shape properties of the element.</param>
		/// <param name="cloneVisuMat">Tells whether to clone the visualization material.</param>
		public BarBaseElement(Document doc, BarBaseProperties properties,
			bool cloneVisuMat)
			: base(doc, properties, cloneVisuMat)
		{
		}

		/// <summary>
		/// Constructor, creates a new BarBaseElement.
		/// </summary>
		/// <param name="doc">The document to which the element belongs.</param>
		public BarBaseElement(Document doc) : base(doc, null, true)
		{
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="src">The element to copy.</param>
		public BarBaseElement(BarBaseElement src) : base(src)
		{
		}


		/// <summary>
		/// Constructor, creates a new BarBaseElement.
		/// </summary>
		/// <param name="doc">The document.</param>
		/// <param name="axis">The element axis defined by begin and end point.</param>
		/// <param name="rotX">The rotation around the element axis.</param>
		/// <param name="properties">Used to define the shape properties of the element.</param>
		public BarBaseElement(Document doc, Line3 axis, double rotX, BarBaseProperties properties) : base(doc, properties, true)
		{
			// A fresh tree is created for each bar, and its root holds the single beam node that
			// becomes this element's bough.
			NcTree t = new NcTree();
			this.Bough = t.Root.CreateBeamNode(true,
				properties.Name,
				axis.p1,
				axis.p2,
				properties.AxisPosture,
				properties.Width,
				properties.Height,
				rotX,
				1);

			// An empty name is replaced by the localized default bar name. A null name throws
			// here.
			if (properties.Name.Length < 1)
				this.BarProperties.Name =
					ResourceHelper.GetString("strBar");
		}


		/// <summary>
		/// Creates a new BarBaseElement.
		/// </summary>
		/// <param name="doc">Document. Use ActiveDocument.</param>
		/// <param name="globalMatrix">Global transformation of the bar.
		/// 3x4 - Matrix must contain global orthogonal transformation.</param>
		/// <param name="axisLen">The total extension in the X direction 
		/// of the bar.</param>
		/// <param name="properties">Used to define the shape properties of the element.</param>
		public BarBaseElement(Document doc, Matrix34 globalMatrix,
			double axisLen, BarBaseProperties properties)
			: base(doc, properties, true)
		{
			NcTree t = new NcTree();
			this.Bough = t.Root.CreateBeamNode(true,
				properties.Name,
				globalMatrix,
				properties.AxisPosture,
				axisLen,
				properties.Width,
				properties.Height,
				1);

			// An empty name is replaced by the localized default bar name. A null name throws
			// here.
			if (properties.Name.Length < 1)
				this.BarProperties.Name =
					ResourceHelper.GetString("strBar");
		}


		/// <summary>
		/// Creates a new bar, using the given parameters.
		/// </summary>
		/// <param name="doc">Document. Use ActiveDocument.</param>
		/// <param name="globalMatrix">Global transformation of the bar.
		/// 3x4 - Matrix must contain global orthogonal transformation.</param>
		/// <param name="axisLen">The total extension in the X direction 
		/// of the bar.</param>
		/// <param name="crossSection">Polygons describing the cross section; the first one is used.</param>
		/// <param name="properties">Used to define the shape properties of the element.</param>
		public BarBaseElement(Document doc, Matrix34 globalMatrix,
			double axisLen, Poly2List crossSection, BarBaseProperties properties)
			: base(doc, properties, true)
		{
			// The axis runs along the local X direction of the matrix, from 0 to axisLen. For
			// example, axisLen 4.5 gives the start point at the matrix origin and the end point
			// 4.5 units along its X axis.
			Vector3List axisPoints = new Vector3List();
			axisPoints.Add(globalMatrix.MultPointX(0.0));
			axisPoints.Add(globalMatrix.MultPointX(axisLen));

			// An empty name is replaced by the localized default bar name. A null name throws
			// here.
			if (properties.Name.Length < 1)
				this.BarProperties.Name = ResourceHelper.GetString("strBar");

			NcTree t = new NcTree();
			this.Bough = t.Root.CreateBeamNode(true,
				properties.Name,
				globalMatrix,
				axisLen,
				axisPoints,
				crossSection[0],
				1);
		}


		/// <summary>
		/// Gets the BarBaseProperties for the BarBaseElement.
		/// </summary>
		[AssignablePropertyAttribute(typeof(ResourceHelper), "strBarProps")]
		public BarBaseProperties BarProperties
		{
			get
			{
				// The returned value is null if the attached property object is not a
				// BarBaseProperties.
				return objectProps.GetTypedObject(typeof(BarBaseProperties)) as BarBaseProperties;
			}
		}

		public override double CrossSectionHeight
		{
			get
			{
				return this.BarProperties.Height;
			}
		}

		public override double CrossSectionWidth
		{
			get
			{
				return this.BarProperties.Width;
			}
		}

		public override Torvolio.CyMath.Transform3D TextureTransform
		{
			get
			{
				return this.BarProperties.TextureTransform;
			}
		}

		/// <summary>
		/// The kept solids are held by reference and not copied. The copy constructor does not
		/// carry them over, so clones and undo snapshots start without them.
		/// </summary>
		public SolidCollList TransparentSolidList
		{
			get
			{
				return aic;
			}
			set
			{
				aic = value;
			}
		}


		/// <summary>
		/// Constructor. Constructs a BarBaseElement object from serialization data. 
		/// </summary>
		/// <param name="info">Serialization data.</param>
		/// <param name="context"> Streaming context. </param>
		public BarBaseElement(SerializationInfo info, StreamingContext context) : base(info, context) {}

		/// <summary>
		/// Sets serialization data. Invoked when serialization is occurring.
		/// </summary>
		/// <param name="info"> Serialization data.</param>
		/// <param name="context"> Streaming context.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context) { base.GetObjectData(info, context); }

		/// <summary>
		/// Creates a deep copy (clone) of this BaseObject.
		/// </summary>
		/// <returns>The clone.</returns>

		public override object Clone()
		{
			BarBaseElement clone = new BarBaseElement(this);

			// A clone is a separate object and gets a new identity. The undo snapshot below keeps
			// the same Guid so it can stand in for this element.
			clone.objectGuid = Guid.NewGuid();

			return clone;
		}

		/// <summary>
		/// Clones this BarBaseElement. Creates a snapshot of this object, e.g. for undo.
		/// </summary>
		/// <returns>The clone.</returns>
		public override object CloneUndo()
		{
			return new BarBaseElement(this);
		}


		/// <summary>
		/// Gets the localized name of this type in different cases.
		/// </summary>
		/// <param name="nameCase">The name case.</param>
		/// <returns>The type name.</returns>
		public override string GetTypeName(TypeNameCase nameCase)
		{
			switch (nameCase)
			{
				// An unknown case falls through to the singular name. Icap uses the same string as
				// Normal.
				default:
				case TypeNameCase.Normal:
					return ResourceHelper.GetString("strBar");

				case TypeNameCase.Plural:
					return ResourceHelper.GetString("strBars");

				case TypeNameCase.Icap:
					return ResourceHelper.GetString("strBar");
			}
		}

		/// <summary>
		/// Helps to determine whether a modification changes the object
		/// visually or not. See the base class method for more details.
		/// </summary>
		/// <param name="modification">The case for check.</param>
		/// <returns>A Boolean, telling whether a render update is needed.</returns>
		public override bool IsMutableBy(Modifications modification)
		{
			// Any of the listed flags means a render update is needed. Selection and no-op also
			// count, so the extra kept-solid nodes are rebuilt on those too.
			if (FlagSet.AnyFlagsSet(modification, Modifications.AssignProperties))
			{
				return true;
			}

			if (FlagSet.AnyFlagsSet(modification, Modifications.Resize
				| Modifications.Move
				| Modifications.Rotate))
			{
				return true;
			}

			if (FlagSet.AnyFlagsSet(modification, Modifications.None
				| Modifications.AssignProperties))
			{
				return true;
			}

			if (FlagSet.AnyFlagsSet(modification, Modifications.TransformMask))
			{
				return true;
			}

			return false;
		}

		/// <summary>
		/// Inserts a 2D representation of this element in the given
		/// view manager.
		/// </summary>
		/// <param name="viewMan">The view manager.</param>
		public override void Insert2DRep(ViewMan2D viewMan)
		{
			base.Insert2DRep(viewMan);
		}

		private void VisualizeOnlyEdges(ISceneNode obj, Torvolio.CySolid.Solid solid)
		{
			// Faces are walked one by one, so an edge shared by two faces is drawn twice, once for
			// each face.
			foreach (Poly3Ex iperim in solid.FacesPolys())
			{
				// Faces without contours contribute no edges.
				if (iperim.Contours.Count < 1)
				{
					continue;
				}

				foreach (Poly3 ipoly in iperim.Contours)
				{
					Vector3 pn = null;

					// Each point is joined to the next one, and the last one back to the first,
					// closing the contour. For a contour of 4 points this gives 4 lines: 0-1, 1-2,
					// 2-3 and 3-0. A single-point contour yields one line of zero length.
					for (int i = 0; i < ipoly.Points.Count; i++)
					{
						if (i < (ipoly.Points.Count - 1))
						{
							pn = ipoly.Points[i + 1];
						}
						else
						{
							pn = ipoly.Points[0];
						}

						ColoredLine3 cl = new ColoredLine3();
						cl.Color = new Color4(Color.Red);
						// Endpoints are copied by value into the line's own vectors, so later
						// changes to the solid do not move the drawn edges.
						cl.Line.p1.CopyValuesFrom(ipoly.Points[i]);
						cl.Line.p2.CopyValuesFrom(pn);
						cl.ParentNode = obj;
						obj.Lines3D.Add(cl);
					}
				}
			}
		}

		/// <summary>
		/// Overrides the virtual method. Returns a tree of visualization objects composed from base bar visualization
		/// plus actual (kept) solids visualized also from their visualization objects and added to the main one.
		/// </summary>
		/// <returns> The tree of visualization objects.</returns>
		public override ISceneNode GetVisualizationObject()
		{
			// The base call builds visualizationObject; the kept solids below are attached to it,
			// so this call must come first or they would be added to a stale or null node.
			base.GetVisualizationObject();

			// With no kept solids the element shows only the plain bar visualization.
			if (aic == null)
			{
				return visualizationObject;
			}

			// Each kept solid gets its own transparent child node, and its face outlines are drawn
			// as red lines so the solid stays visible through the bar.
			foreach (Torvolio.CySolid.Solid sov in aic)
			{
				ISceneNode snv = sov.VisualizationObject(VisualizationMaterials);
				snv.Transparent = true;
				VisualizeOnlyEdges(snv, sov);
				visualizationObject.AddChild(snv);
			}

			return visualizationObject;
		}

		/// <summary>
		/// Notifies the element that the given document-internal
		/// copyObject as part of a Copy operation of the
		/// given objects takes place.
		/// </summary>
		/// <param name="notifyDereferencedObjects">Flag whether to notify
		/// BaseObjects which are referenced, but not copied.</param>
		/// <param name="origs">The original objects (those which are copied).</param>
		/// <param name="copies">Copies of the original objects.</param>
		/// <returns>A Boolean telling whether a copyObject should be copied and possibly notified,
		/// or not.</returns>

		public override bool PrepareForCopying(bool notifyDereferencedObjects
											, BaseObjectCollList origs, BaseObjectCollList copies)
		{
			return base.PrepareForCopying(notifyDereferencedObjects, origs, copies);
		}

		/// <summary>
		/// Notifies the element that the given document-internal
		/// copyObject as part of a Paste operation of given objects
		/// takes place.
		/// </summary>
		/// <param name="document">The document to which the copy objects are pasted.</param>
		/// <param name="foil">The foil the copies will be on.</param>
		/// <param name="copyObjects">The original copies.</param>
		/// <param name="pasteObjects">The copies to paste.</param>
		/// <returns>A Boolean indicating whether copyObject should be pasted.</returns>
		public override bool PrepareForPasting(Document document, BFoil foil
							, BaseObjectCollList copyObjects, BaseObjectCollList pasteObjects)
		{
			return base.PrepareForPasting(document, foil, copyObjects, pasteObjects);
		}
	}


	//
	// BarBaseProperties.cs - BarBaseElement Properties 
	//

	/// <summary>
	/// Dialog data of the class BarBaseElement. 
	/// Holds data that will later be shown in an
	/// element dialog for the bar.
	/// </summary>
	[Serializable]
	public class BarBaseProperties : BarNcBaseProperties
				, IBarNcBaseProperties
				, ICyDialogPageProvider
				, ICyDialogDefaultsProvider
	{
		/// <summary>
		/// Constructor for BarBaseProperties.
		/// </summary>
		/// <param name="baseObjectType">Type of the BarBaseElement.</param>
		/// <param name="subType">The element subtype.</param>
		/// <param name="createDefaultMaterials">Tells whether to create default materials or not.</param>
		public BarBaseProperties(Type baseObjectType, int subType, bool createDefaultMaterials)
				: base(baseObjectType, subType, createDefaultMaterials)
		{ 
		}

		/// <summary>
		/// Copy BarBaseProperties constructor.
		/// </summary>
		/// <param name="source">The source from which a new BarBaseProperties object will be created.</param>
		public BarBaseProperties(BarBaseProperties source) : base(source)
		{ 
		}

		/// <summary>
		/// Copy BarBaseProperties constructor. Intended for use by element creation functions.
		/// </summary>
		/// <param name="source">The source from which a new BarBaseProperties object will be created.</param>
		/// <param name="ncNode">The nc-node for the properties</param>
		public BarBaseProperties(BarBaseProperties source, NcNode ncNode)
				: base(source, ncNode)
		{ 
		}

		/// <summary> Constructs <see cref="BarBaseProperties"/> object from serialization data. </summary>
		///	<param name="info"> Serialization data.</param>
		/// <param name="context"> Streaming context. </param> 
		protected BarBaseProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		/// <summary>
		/// Sets serialization data. Invoked when serialization is occurring.
		/// </summary>
		/// <param name="info">Serialization data.</param>
		/// <param name="context"> Streaming context.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
		}

		/// <summary>
		/// Creates a deep copy (clone) of this BarBaseProperties.
		/// </summary>
		/// <returns>The clone.</returns>
		public override object Clone()
		{
			BarBaseProperties properties = new BarBaseProperties(this);
			return properties;
		}

		/// <summary>
		/// Copies the values of this type from one object to another.
		/// <remarks>Intended for internal use only.</remarks>
		/// </summary>
		/// <param name="dest">The destination.</param>
		/// <param name="src">The source.</param>
		/// <param name="overrideSubTypeCheck">Tells whether to skip the subtype check.</param>

		private static void CopyValues(BarBaseProperties dest, BarBaseProperties src, bool overrideSubTypeCheck)
		{
		}

		/// <summary>
		/// Copies the values of this type from one object to another.
		/// <remarks>Intended for internal use only.</remarks>
		/// </summary>
		/// <param name="dest">The destination.</param>
		/// <param name="src">The source.</param>
		
				private static void CopyValues(BarBaseProperties dest, BarBaseProperties src)
		{
		}

		/// <summary>
		/// Copies the values from the current object
		/// to the given so that it has equal values as
		/// this object.
		/// <remarks>Intended for internal use only.</remarks>
		/// </summary>
		/// <param name="destination">The destination.</param>

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			// Copying onto itself is a no-op.
			if (destination == this)
			{
				return;
			}

			BarBaseProperties dest = destination as BarBaseProperties;

			if (dest == null)
			{
				throw new BaseArgumentException("Parameter has not type 'BarBaseProperties'.", "destination");
			}

			// Don't check subtypes
			base.CopyValuesTo(destination);
			CopyValues(dest, this);
		}

		/// <summary>
		/// Copies the values from the given
		/// to the object so that it has equal values as
		/// the given object.
		/// </summary>
		/// <param name="source">The source.</param>

		public override void CopyValuesFrom(CyDialogData source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}

			if (source == this)
			{
				return;
			}

			BarBaseProperties src = source as BarBaseProperties;

			if (src == null)
			{
				throw new BaseArgumentException("Parameter has not type 'BarBaseProperties'.", "source");
			}

			// Don't check subtypes
			base.CopyValuesFrom(source);
			CopyValues(this, src);
		}

		/// <summary>
		/// Adds Dialog Pages for assigned base object.
		/// </summary>
		/// <param name="args"> The arguments used in the creation of the dialog pages.</param>
		/// <returns>Always true.</returns>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			// The same args object goes to both events, so handlers of the "added" event see any
			// pages inserted by "adding" handlers.
			AddDialogPagesEventArgs addArgs = new AddDialogPagesEventArgs(args);
			FireAddingDialogPages(addArgs);

			FireAddedDialogPages(addArgs);
			return true;
		}
	}
}
