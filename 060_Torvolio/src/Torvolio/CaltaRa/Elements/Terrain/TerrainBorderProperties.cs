using System;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Elements.PathConstruction;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.CySolid;
using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Geometry;

namespace Torvolio.CaltaRa.Elements.Terrain
{
	/// <summary> Class TerrainBorderProperties. </summary>
	[Serializable]
	public class TerrainBorderProperties : PathConstructionProperties, ICyDialogPageProvider, 
	                                        ICyDialogDefaultsProvider
	{
		/// <summary>
		///     Whether the border is created.
		/// </summary>
		private bool create;

		/// <summary>
		///     3D terrain border solid <see cref="Solid" />.
		/// </summary>
		private Solid borderSolid;

		/// <summary>
		///     Texture offsets
		/// </summary>
		private Matrix34 texMat;

		/// <summary>
		///     gets and  sets material used in border <see cref="Int32" />.
		/// </summary>
		private int matIndex;

		/// <summary>
		///     Texture transformation.
		/// </summary>
		private Transform3D textureTransform;

		/// <summary>
		///     List of texture transformations.
		/// </summary>
		private Transform3DList textureTransformList;

		/// <summary> Default constructor. </summary>
		/// <param name="baseObjectType"> Type of the base object. </param>
		/// <param name="subType"> Type of the sub. </param>
		public TerrainBorderProperties(
			Type baseObjectType,
			int subType) : base(baseObjectType, subType)
		{
			// SetValues sets the border defaults: width 0.1, height 0.2 and segment length 0.5.
			SetValues();
			textureTransform = new Transform3D();
			// The list holds the same instance as textureTransform, so both always name one
			// transform.
			textureTransformList = new Transform3DList { textureTransform };
		}

		/// <summary>
		///     Copy constructor.
		/// </summary>
		/// <param name="source"></param>
		public TerrainBorderProperties(TerrainBorderProperties source)
			: base((AECProperties)source)
		{
			// call CopyValuesTo implementation
			source.CopyValuesTo(this);
		}

		/// <summary>
		///     Deserialization constructor
		/// </summary>
		/// <param name="info">Serialization object that holds the data to deserialize a class instance.</param>
		/// <param name="context">Streaming context</param>
		public TerrainBorderProperties(SerializationInfo info, 
		                                  StreamingContext context) : base(info, context)
		{
			// A missing or bad texture transform is replaced by a new default transform, which the
			// list then holds.
			try
			{
				create = info.GetBoolean("create");
				textureTransform = (Transform3D)info.GetValue("textureTransform", typeof(Transform3D));
				textureTransformList = new Transform3DList();
				textureTransformList.Add(textureTransform);
			}
			catch
			{
			}

			if (textureTransform == null)
			{
				textureTransform = new Transform3D();
				textureTransformList = new Transform3DList { textureTransform };
			}
		}

		/// <summary>
		///     if border is created
		/// </summary>
		public bool Create
		{
			get
			{
				return create;
			}
			set
			{
				create = value;
			}
		}

		/// <summary>
		///     get the terrain border solid <see cref="Solid" />.
		/// </summary>
		public Solid BorderSolid
		{
			get
			{
				return borderSolid;
			}
		}

		/// <summary>
		/// Create the default material for this object.
		/// </summary>
		public override void CreateDefaultMaterials()
		{
			if (materials.Count > 0)
			{
				materials.DisposeVisuMaterials();
				materials.Clear();
			}

			AECMaterial material = AECManager.MaterialDatabase.CreateMaterial(
			                                                           AECManager.MaterialDatabase.GetDefaultMaterialName(
			                                                                "aecTerrainElementsBorder"), false, true);
			if (material != null)
			{
				materials.Add(material);
			}
		}

		/// <summary> The custom get object data. </summary>
		/// <param name="info"> The info. </param>
		/// <param name="context"> The context. </param>
		public override void GetObjectData(
			SerializationInfo info,
			StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("create",
			              create);
			info.AddValue("textureTransform",
			              textureTransform);
		}

		/// <summary> Gets the texture transform <see cref="Transform3DList"/>. </summary>
		/// <value> The TextureTransform. </value>
		public override Transform3DList TextureTransformList
		{
			get
			{
				return textureTransformList;
			}
		}

		/// <summary>
		///     Adds default pages to the given dialog.
		/// </summary>
		/// <param name="args"> Arguments containing the current dialog and the AecVariables </param>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
			FireAddingDialogPages(eventArgs);
			FireAddedDialogPages(eventArgs);

			return true;
		}

		/// <summary>
		///     Reads the properties configuration
		/// </summary>
		/// <param name="eventArgs">Arguments containing the ConfigCategory</param>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			_ = eventArgs.ConfigCategory;

			// Only an empty material list is filled, with the user's slot 0 for this subtype or
			// else the terrain top default.
			if (materials.Count == 0)
			{
				AECMaterial material = AECManager.UserMaterials[UniqueTypeDescription, subType, 0];
				if (material == null)
				{
					material = AECManager.MaterialDatabase.CreateMaterial(
						                               AECManager.MaterialDatabase.GetDefaultMaterialName(
						                                    "aecMatTerrainTop"), false,
						                               true);
				}

				if (material != null)
				{
					materials.Add(material);
				}
			}

			// Covers the case where no material could be added and the list is still empty.
			if (materials.Count == 0)
			{
				CreateDefaultMaterials();
			}

			return base.ReadDefaults(eventArgs);
		}

		/// <summary>
		///     Sets the configuration defaults
		/// </summary>
		/// <param name="eventArgs">Arguments containing the ConfigCategory</param>
		public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}

			category.SetValue("create",
			                  create);
			return base.WriteDefaults(eventArgs);
		}

		/// <summary> Copies the content of this <see cref="TerrainBorderProperties" /> to the <paramref name="destination" /> parameter. </summary>
		/// <param name="destination"> The target <see cref="TerrainBorderProperties" /> where the content of this <see cref="TerrainBorderProperties" /> will be copied to. </param>
		public override void CopyValuesTo(CyDialogData destination)
		{
			base.CopyValuesTo(destination);
			TerrainBorderProperties target = destination as TerrainBorderProperties;
			if (target != null)
			{
				CopyFieldsTo(
				     target);
			}
		}

		private void CopyFieldsTo(TerrainBorderProperties target)
		{
			target.width = width;
			target.height = height;
			target.create = create;
			// The target list ends with exactly one entry, the target's own transform, whose
			// values are copied from this one.
			if (target.textureTransformList == null)
			{
				target.textureTransformList = new Transform3DList();
			}
			else
			{
				target.textureTransformList.Clear();
			}

			if (target.textureTransform == null)
			{
				target.textureTransform = new Transform3D(textureTransform);
			}
			else
			{
				textureTransform.CopyValuesTo(target.textureTransform);
			}

			target.textureTransformList.Add(
			          target.textureTransform);
		}

		/// <summary> Creates a copy of <this> - this <see cref="object" />. </summary>
		/// <returns> A copy of this <see cref="object" />. </returns>
		public override object
		Clone()
		{
			return new TerrainBorderProperties(this);
		}

		/// <summary> Create a solid from given poly3. </summary>
		/// <param name="contour"> The contour. </param>
		/// <returns> The border solid, or null if no terrain is visualized. </returns>
		public Solid
			CreateSolid(
				Poly3 contour)
		{
			Document document;
			BaseObject parent = Parent as BaseObject;

			// The document decides where the terrain is searched.
			document = parent != null ? parent.Document : Application.ActiveDocument;
			// shift to left for half of the width of boarder
			Poly3 borderPath = new Poly3(contour);

			// shift the poly in left for half of the width of boarder
			borderPath.MoveEdgesParallel(((-Width) / 2) + 0.001);

			Poly3 finalPolyPath = new Poly3();
			// Segment lengths of 0.00001 or less are replaced by 0.5 to keep the point spacing
			// along the terrain positive.
			double ptDist = SegmentLength > 0.00001 ? SegmentLength : 0.5;

			// find the visualized terrain the border lies on
			SceneNode terrainNode = null;
			// Only the first terrain in the foil shell is used; if it has no visible scene node,
			// the first child of the parent element's visualization is used instead.
			foreach (IBaseObject baseObject in ((BGroup)document.FoilShell).BaseObjectList)
			{
				BaseTerrain terrain = baseObject as BaseTerrain;
				if (terrain != null)
				{
					terrainNode = terrain.GetVisualizationObject() as SceneNode;
					break;
				}
			}

			if (terrainNode == null || !terrainNode.Visible)
			{
				BaseTerrainElement terrainElement = Parent as BaseTerrainElement;
				if (terrainElement != null)
				{
					if (terrainElement.VisualizationObject?.ChildCount > 0)
					{
						terrainNode = terrainElement.VisualizationObject.GetChild(0) as SceneNode;
					}
				}
			}

			// The previous solid is released even when no terrain is found, so BorderSolid is null
			// after a null return.
			if (borderSolid != null )
			{
				borderSolid.Dispose();
				borderSolid = null;
			}

			if (terrainNode == null)
			{
				return null;
			}

			foreach (Line3 line in borderPath.GetEdges())
			{
				SceneNodeList terrainNodes = new SceneNodeList();
				terrainNodes.Add(terrainNode);
				var currPolyPath =
					Torvolio.CyCore.ViewMap3D.CreateSegments(null, line, document, ptDist, null, true, terrainNodes, true, true, true).Points;

				// remove first point if a duplicate
				if ((finalPolyPath.Points.Count > 0) &&
				    (finalPolyPath.Points[finalPolyPath.PointCount - 1].NearEqual(currPolyPath[0])))
				{
					currPolyPath.Remove(currPolyPath[0]);
				}

				finalPolyPath.Points.AddRange(currPolyPath);
				finalPolyPath.RemoveUnnecessaryPoints();
			}

			finalPolyPath.Closed = true;
			BaseList<Plane> sweepPlanes = new BaseList<Plane>();

			finalPolyPath.RemoveDuplicates();
			finalPolyPath.RemoveUnnecessaryPoints();

			var finalPolyPathEdges = finalPolyPath.GetEdges();

			for (var i = 0; i < finalPolyPathEdges.Count; i++)
			{
				var sweepLine = finalPolyPathEdges[i];
				// Each sweep plane goes through the edge and a point offset sideways by 0.2 at the
				// same heights, so it stands vertical along the edge.
				var sweepLinePrlelDist = sweepLine.CreateParallel3D(0.2);
				sweepLinePrlelDist.p1.z = sweepLine.p1.z;
				sweepLinePrlelDist.p2.z = sweepLine.p2.z;

				sweepPlanes.Add(new Plane(sweepLine.p1, sweepLine.p2, sweepLinePrlelDist.p2));
			}

			if (borderSolid != null )
			{
				borderSolid.Dispose();
				borderSolid = null;
			}

			Poly2 poly2 = Face.GetPoly2(true);
			poly2.RemoveDuplicates();
			poly2.RemoveUnnecessaryPoints();
			poly2.Winding = WindingRule.MicrosoftOpenXml;
			borderSolid = new Solid();

			borderSolid.Sweep(poly2, finalPolyPath, sweepPlanes, matIndex, matIndex, matIndex, matIndex);
			var solidBBox = Face.GetBBox();
			// The profile is raised by half its height so its lower edge sits on the swept path.
			borderSolid.Translate(0, 0, solidBBox.Height / 2);

			// The texture frame runs from the first point to the last point of the closed path.
			Matrix34 sweepRotMat = Matrix34.FromTwoPointsInvers(finalPolyPath.Points[0],
			                                             finalPolyPath.Points[finalPolyPath.PointCount - 1]);
			borderSolid.TextureMatrixInverted = sweepRotMat;

			return borderSolid;
		}

		/// <summary> Gets or sets the TexMat. </summary>
		/// <value> The TexMat. </value>
		public Matrix34 TexMat
		{
			get
			{
				return texMat;
			}
			set
			{
				texMat = value;
			}
		}

		/// <summary> Gets or sets the index of the MatIndex. </summary>
		/// <value> The material index. </value>
		public int MatIndex
		{
			get
			{
				return matIndex;
			}
			set
			{
				matIndex = value;
			}
		}

		/// <summary> Gets or sets the Width. </summary>
		/// <value> The Width. </value>
		public override double Width
		{
			get
			{
				return width;
			}
			set
			{
				width = value;
			}
		}

		/// <summary> Gets or sets the Height. </summary>
		/// <value> The Height. </value>
		public override double Height
		{
			get
			{
				return height;
			}
			set
			{
				height = value;
			}
		}

		/// <summary> Sets the defaults. </summary>
		protected override void
		SetValues()
		{
			width = 0.1;
			height = 0.2;
			ProfileType = ProfileType.Normal;

			SegmentLength = 0.5;
		}
	}
}
