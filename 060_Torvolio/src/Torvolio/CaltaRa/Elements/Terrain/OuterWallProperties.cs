using System;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Elements.PathConstruction;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo.Configuration;
using Torvolio.Preview;

namespace Torvolio.CaltaRa.Elements.Terrain
{
	/// <summary>
	///     Properties for the <see cref="OuterWall" /> terrain.
	/// </summary>
	[Serializable]
	public class OuterWallProperties : PathConstructionProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		/// <summary>
		///     Default segment length for <see cref="OuterWallProperties.SegmentLength" />.
		/// </summary>
		public static double DefaultSegmentLength = 0.5;

		/// <summary>
		///     Texture translation in x direction.
		/// </summary>
		private double translationX;

		/// <summary>
		///     Texture translation in y direction.
		/// </summary>
		private double translationY;

		/// <summary>
		///     Depth of the foundation.
		/// </summary>
		private double foundationDepth;

		/// <summary>
		///     Preview for wall <see cref="TorvolioPreview" />.
		/// </summary>
		private TorvolioPreview preview3D;

		/// <summary>
		///     Wall shown in the preview.
		/// </summary>
		private OuterWall previewObject;

		/// <summary>
		///     Base texture transformation.
		/// </summary>
		private readonly Transform3D textureTransform = new Transform3D();

		/// <summary>
		///     Line properties of the wall.
		/// </summary>
		private readonly LineProperties lineProps = new LineProperties();

		/// <summary>
		///     List of texture transformations.
		/// </summary>
		private Transform3DList textureTransformList = new Transform3DList(2);

		/// <summary>
		///     Whether the top surface is planar.
		/// </summary>
		private bool topSurfacePlanar = true;

		/// <summary>
		///     Whether segments have only to be uneven.
		/// </summary>
		private bool segmentsOnlyUneven;

		/// <summary>
		///     Whether the height is the minimum height.
		/// </summary>
		private bool heightIsMinHeight;

		/// <summary>
		///     Whether the foundations are planar.
		/// </summary>
		private bool foundationPlanar;

		/// <summary>
		///     Width of the foundation.
		/// </summary>
		private double foundationWidth;

		/// <summary>
		///     Whether the wall has a foundation.
		/// </summary>
		private bool withFoundation;

		/// <summary>
		///     Whether the wall has a top plate.
		/// </summary>
		private bool withTopPlate = true;

		/// <summary>
		///     Height of the top plate.
		/// </summary>
		private double topPlateHeight;

		/// <summary>
		///     Overhang of the top plate.
		/// </summary>
		private double topPlateOverhang;

		/// <summary>
		///     Whether the path is a spline.
		/// </summary>
		private bool spline;

		/// <summary>
		///     Thickness of the top plate.
		/// </summary>
		private double topPlateThickness;

		/// <summary>
		///     Default TopPlateHeight.
		/// </summary>
		private const double DefaultTopPlateHeight = 0.04;

		/// <summary>
		///     Default TopPlateOverhang.
		/// </summary>
		private const double DefaultTopPlateOverhang = 0.02;

		/// <summary>
		///     Default constructor.
		/// </summary>
		public OuterWallProperties() : base(typeof(BaseTerrain), 0)
		{
			// Defaults are in model units: a 0.3 wide, 0.9 high wall whose foundation is 0.1
			// deeper and, at 0.4, 0.1 wider than the wall.
			width = 0.3;
			translationX = 0;
			translationY = 0;
			textureTransform = new Transform3D();
			foundationDepth = 0.1;
			lineProps = new LineProperties(LineProperties.Default);
			SegmentLength = 0.5;
			// The shared textureTransform is entry 0, so edits made through TextureTransform show
			// up in the list; entries 1 and 2 are separate transforms.
			textureTransformList.Add(textureTransform);
			textureTransformList.Add(new Transform3D());
			textureTransformList.Add(new Transform3D());

			height = 0.9;
			// Derived from width once here; later changes to Width do not move foundationWidth.
			foundationWidth = width + 0.1;
			topPlateHeight = DefaultTopPlateHeight;
			topPlateOverhang = DefaultTopPlateOverhang;
			topPlateThickness = 0.02;

			// Builds the profile face from the values set above, so it has to run after width and
			// height are assigned.
			CreateFace(true);
		}

		/// <summary>
		///     Copy constructor.
		/// </summary>
		/// <param name="source">Object to copy.</param>
		public OuterWallProperties(OuterWallProperties source) : base((AECProperties)source)
		{
			// This check runs only after the base constructor has already received source.
			if (source == null)
			{
				throw new BaseArgumentNullException(nameof(source),
				                                    "Trying to initialize a 'OuterWallProperties' object using a null reference.");
			}

			// usual copy stuff...
			source.CopyFieldsTo(this);
		}

		/// <summary>
		///     A helper copy method to copy parameter fields to a destination object.
		/// </summary>
		private void CopyFieldsTo(OuterWallProperties destination)
		{
			// base values
			destination.translationX = translationX;
			destination.translationY = translationY;
			destination.textureTransform.CopyValuesFrom(textureTransform);
			destination.lineProps.CopyValuesFrom(lineProps);
			// The destination's entries are reused only when it already holds exactly three
			// transforms; any other count starts a fresh list of capacity 3.
			bool reuseList = true;
			if (destination.textureTransformList?.Count != 3)
			{
				reuseList = false;
				destination.textureTransformList = new Transform3DList(3);
			}

			// deep copy of the texture transformations

			for (int i = 0; i < textureTransformList.Count; i++)
			{
				Transform3D transform = textureTransformList[i];
				if (reuseList && destination.textureTransformList.Count > i)
				{
					destination.textureTransformList[i].CopyValuesFrom(transform);
				}
				else
				{
					destination.textureTransformList.Add(new Transform3D(transform));
				}
			}

			destination.segmentsOnlyUneven = segmentsOnlyUneven;
			destination.topSurfacePlanar = topSurfacePlanar;
			destination.foundationPlanar = foundationPlanar;
			destination.foundationDepth = foundationDepth;
			// height and width are copied here as well, so this helper on its own carries them
			// even without the base copy.
			destination.height = height;
			destination.width = width;
			destination.heightIsMinHeight = heightIsMinHeight;
			destination.foundationWidth = foundationWidth;
			destination.withFoundation = withFoundation;
			destination.withTopPlate = withTopPlate;
			destination.topPlateHeight = topPlateHeight;
			destination.topPlateOverhang = topPlateOverhang;
			destination.spline = spline;
			destination.topPlateThickness = topPlateThickness;
		}

		protected OuterWallProperties(SerializationInfo info,
		                              StreamingContext context) : base(info, context)
		{
			// Any failed read ends the whole block quietly, and every field from that key onward
			// keeps its initializer value, such as topSurfacePlanar = true.
			try
			{
				translationX = info.GetDouble("TransX");
				translationY = info.GetDouble("TransY");
				lineProps = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
				topSurfacePlanar = info.GetBoolean("topSurfacePlane");
				segmentsOnlyUneven = info.GetBoolean("segmentsOnlyUneven");
				heightIsMinHeight = info.GetBoolean("heightIsMinHeight");
				foundationWidth = info.GetDouble("foundationWidth");
				withFoundation = info.GetBoolean("withFoundation");
				foundationPlanar = info.GetBoolean("foundationPlanar");
				foundationDepth = info.GetDouble("foundationDepth");
				withTopPlate = info.GetBoolean("withTopPlate");
				topPlateHeight = info.GetDouble("topPlateHeight");
				topPlateOverhang = info.GetDouble("topPlateOverhang");
				// In the constructor, adds the shared base transform to the list created by the
				// field initializer; the next step replaces that list when a list is stored.
				textureTransformList.Add(textureTransform);
				spline = info.GetBoolean("spline");
				topPlateThickness = info.GetDouble("topPlateThickness");

				// Data written by GetObjectData stores a Transform3DList under "TexTransformBase";
				// the fallback reads a single Transform3D under the same key.
				try
				{
					textureTransformList = (Transform3DList)info.GetValue("TexTransformBase", typeof(Transform3DList));
				}
				catch
				{
					// In the fallback, a fresh list of three entries is built, and entry 0 is the
					// transform just read.
					textureTransform = (Transform3D)info.GetValue("TexTransformBase", typeof(Transform3D));
					textureTransformList = new Transform3DList(3);
					textureTransformList.Add(textureTransform);
					textureTransformList.Add(new Transform3D());
					textureTransformList.Add(new Transform3D());
				}
			}
			catch
			{
				// while copy ctor
			}
		}

		/// <summary> Copies the content of this <see cref="OuterWallProperties" /> to the <paramref name="destination" /> parameter. </summary>
		/// <param name="destination"> The target <see cref="OuterWallProperties" /> where the content of this <see cref="OuterWallProperties" /> will be copied to. </param>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException(nameof(destination));
			}

			// Copying onto itself would go through CopyFieldsTo and rewrite the texture list from
			// itself, so it returns early.
			if (destination == this)
			{
				return;
			}

			if (destination as OuterWallProperties == null)
			{
				throw new BaseArgumentException("Parameter has not type 'OuterWallProperties'.", nameof(destination));
			}

			base.CopyValuesTo(destination);
			OuterWallProperties target = destination as OuterWallProperties;
			// Always true after the type check above.
			if (target != null)
			{
				CopyFieldsTo(target);
			}
		}

		/// <summary>
		///     Adds default pages to the given dialog.
		/// </summary>
		/// <param name="args"> Arguments containing the current dialog and the AecVariables </param>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			// The one event argument object is passed to both events, so pages added by the
			// "adding" handlers are visible to the "added" handlers.
			AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
			FireAddingDialogPages(eventArgs);
			FireAddedDialogPages(eventArgs);

			return true;
		}

		/// <summary>
		///     Fills the properties with values from the default configuration object <see cref="eventArgs.ConfigCategory" />.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			bool result = true;
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category != null)
			{
				// texture matrix
				translationX = category.GetValue("TransX", 1);
				translationY = category.GetValue("TransY", 1);
				lineProps.ReadDefaults(eventArgs);
				textureTransform.Matrix = category.GetValue("texTransformPole", Matrix4.identityMatrix);
				topSurfacePlanar = category.GetValue("topSurfacePlane", true);
				foundationPlanar = category.GetValue("foundationPlanar", true);
				segmentsOnlyUneven = category.GetValue("segmentsOnlyUneven", true);
				heightIsMinHeight = category.GetValue("heightIsMinHeight", true);
				// The fallback uses the current width, so with the constructor defaults it is 0.4.
				foundationWidth = category.GetValue("foundationWidth", width + 0.1);
				foundationDepth = category.GetValue("foundationDepth", 0.1);
				withFoundation = category.GetValue("withFoundation", true);
				withTopPlate = category.GetValue("withTopPlate", true);
				topPlateHeight = category.GetValue("topPlateHeight", OuterWallProperties.DefaultTopPlateHeight);
				topPlateOverhang = category.GetValue("topPlateOverhang", OuterWallProperties.DefaultTopPlateOverhang);

				// Slots 0 and 1 come from the user material store and fall back to the database
				// defaults; they are appended to whatever materials already holds.
				AECMaterial material = AECManager.UserMaterials[UniqueTypeDescription, 0, 0];
				if (material == null )
				{
					material = AECManager.MaterialDatabase.CreateMaterial(
					                                               AECManager.MaterialDatabase
					                                                         .GetDefaultMaterialName("aecMatTerrainBase"),
					                                               false, true);
				}

				materials.Add(material);
				material = AECManager.UserMaterials[UniqueTypeDescription, 0, 1];
				if (material == null)
				{
					material = AECManager.MaterialDatabase.CreateMaterial(
					                                               AECManager.MaterialDatabase
					                                                         .GetDefaultMaterialName("aecMatTerrainTop"),
					                                               false, true);
				}

				materials.Add(material);
			}
			else
			{
				result = false;
			}

			// Reached when no category was given and no materials exist yet; then the three
			// built-in defaults are created.
			if (materials.Count == 0)
			{
				CreateDefaultMaterials();
			}

			return result;
		}

		/// <summary>
		///     Sets the defaults to the configuration
		/// </summary>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;

			if (category == null)
			{
				return false;
			}

			// texture matrix
			category.SetValue("texTransformPole", textureTransform.Matrix);

			category.SetValue("transX", translationX);
			category.SetValue("transY", translationY);
			category.SetValue("topSurfacePlane", topSurfacePlanar);
			category.SetValue("foundationPlanar", foundationPlanar);
			category.SetValue("segmentsOnlyUneven", segmentsOnlyUneven);
			category.SetValue("foundationDepth", foundationDepth);
			category.SetValue("heightIsMinHeight", heightIsMinHeight);
			category.SetValue("foundationWidth", foundationWidth);
			category.SetValue("withFoundation", withFoundation);
			category.SetValue("withTopPlate", withTopPlate);
			category.SetValue("topPlateOverhang", topPlateOverhang);
			category.SetValue("topPlateHeight", topPlateHeight);

			lineProps.WriteDefaults(eventArgs);
			// Assumes at least two materials, because materials[0] and materials[1] are read
			// without checking the count.
			AECManager.UserMaterials.Add(new AECMaterialContainerElement(
			                                                             UniqueTypeDescription, 0, 0,
			                                                             materials[0] as AECMaterial));
			AECManager.UserMaterials.Add(new AECMaterialContainerElement(
			                                                             UniqueTypeDescription, 0, 1,
			                                                             materials[1] as AECMaterial));
			AECManager.UserMaterials.Write();

			// Returns the result of saving the configuration; the user materials were already
			// written above regardless.
			return eventArgs.ConfigCategory.Configuration
			                .PersistChanges();
		}

		/// <summary> Gets or sets the Preview3D. </summary>
		/// <value> The Preview3D. </value>
		public TorvolioPreview Preview3D
		{
			get
			{
				return preview3D;
			}
			set
			{
				preview3D = value;
			}
		}

		public object PreviewObject
		{
			get
			{
				return previewObject;
			}
		}

		/// <summary> Creates the preview object. </summary>
		public void CreatePreviewObject()
		{
			if (preview3D != null)
			{
				// The preview wall is built once and then reused; building it needs a document,
				// and the parent's document wins over the active one.
				if (previewObject == null)
				{
					Document document = Application.ActiveDocument;
					BaseObject parent = Parent as BaseObject;
					if (parent?.Document != null)
					{
						document = parent.Document;
					}

					previewObject = new OuterWall(document, this);
				}

				// The scene is cleared first so only the current wall is shown.
				preview3D.Scene.ClearScene();
				preview3D.Scene.AddObject(previewObject.CreateVisualizationObject());
				preview3D.ShowAll();
			}
		}

		/// <summary> Updates the preview object. </summary>
		/// <param name="eventArgs">
		///     Event data which can be used to adopt the object in case of general changes
		///     (like scalings) of the wall.
		/// </param>
		public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
		{
			if (preview3D != null)
			{
				if (previewObject == null)
				{
					Document document = Application.ActiveDocument;
					BaseObject parent = Parent as BaseObject;
					if (parent?.Document != null)
					{
						document = parent.Document;
					}

					previewObject = new OuterWall(document, this);
				}
				else
				{
					// Only an existing preview wall gets the new data; a newly built one takes
					// this object's values in its constructor.
					previewObject.ApplyDataToObject(this, eventArgs);
				}

				preview3D.Scene.ClearScene();
				preview3D.Scene.AddObject(previewObject.GetVisualizationObject());
				preview3D.Refresh();
			}
		}

		/// <summary>
		///     Creates a copy of <this>.
		/// </summary>
		public override object
		Clone()
		{
			return new OuterWallProperties(this);
		}

		public override void GetObjectData(SerializationInfo info,
		                                   StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("TransX", translationX);
			info.AddValue("TransY", translationY);
			info.AddValue("LineProps", lineProps);
			info.AddValue("TexTransformBase", textureTransformList);
			info.AddValue("segmentsOnlyUneven", segmentsOnlyUneven);
			info.AddValue("topSurfacePlane", topSurfacePlanar);
			info.AddValue("foundationDepth", foundationDepth);
			info.AddValue("foundationPlanar", foundationPlanar);
			info.AddValue("foundationWidth", foundationWidth);
			info.AddValue("withFoundation", withFoundation);
			info.AddValue("heightIsMinHeight", heightIsMinHeight);
			info.AddValue("withTopPlate", withTopPlate);
			info.AddValue("topPlateHeight", topPlateHeight);
			info.AddValue("topPlateOverhang", topPlateOverhang);
			info.AddValue("spline", spline);
			info.AddValue("topPlateThickness", topPlateThickness);
		}

		/// <summary>
		///     Serializable x value of the translation <see cref="Matrix34.Translation" /> .
		/// </summary>
		public double TranslationX
		{
			get
			{
				return translationX;
			}
			set
			{
				translationX = value;
			}
		}

		/// <summary>
		///     Serializable y value of the translation <see cref="Matrix34.Translation" /> .
		/// </summary>
		public double TranslationY
		{
			get
			{
				return translationY;
			}
			set
			{
				translationY = value;
			}
		}

		/// <summary>
		///     Line properties for <see cref="LineProperties" />.
		/// </summary>
		public LineProperties LineProps
		{
			get
			{
				return lineProps;
			}
		}

		/// <summary>
		///     The base texture <see cref="Transform3D" />.
		/// </summary>
		public Transform3D TextureTransform
		{
			get
			{
				return textureTransform;
			}
		}

		/// <summary>
		///     Serializable value of segments have only to be uneven <see cref="Boolean" />.
		/// </summary>
		public bool SegmentsOnlyUneven
		{
			get
			{
				return segmentsOnlyUneven;
			}
			set
			{
				segmentsOnlyUneven = value;
			}
		}

		/// <summary>
		///     Serializable value of the foundation depth <see cref="Double" />.
		/// </summary>
		public double FoundationDepth
		{
			get
			{
				return foundationDepth;
			}
			set
			{
				foundationDepth = value;
			}
		}

		/// <summary>
		///     Returns the BaseMaterial
		/// </summary>
		public IAECMaterial BaseMaterial
		{
			get
			{
				// Slot 0 is the base material; with no materials the library default is returned.
				if (Materials.Count > 0)
				{
					return Materials[0];
				}

				return AECMaterial.Default;
			}
		}

		/// <summary>
		///     Returns the TopMaterial
		/// </summary>
		public IAECMaterial TopMaterial
		{
			get
			{
				// The top material falls back to slot 0 when only one material is present.
				if (Materials.Count > 1)
				{
					return Materials[1];
				}

				if (Materials.Count > 0)
				{
					return Materials[0];
				}

				return AECMaterial.Default;
			}
		}

		/// <summary>
		///     Get list of TextureTransforms.
		/// </summary>
		public override Transform3DList TextureTransformList
		{
			get
			{
				return textureTransformList;
			}
		}

		/// <summary>
		///     Serializable value of the top surface of the wall is planar <see cref="Boolean" />.
		/// </summary>
		public bool TopSurfacePlanar
		{
			get
			{
				return topSurfacePlanar;
			}
			set
			{
				topSurfacePlanar = value;
			}
		}

		/// <summary>
		///     Serializable value of the foundations are planar <see cref="Boolean" />.
		/// </summary>
		public bool FoundationPlanar
		{
			get
			{
				return foundationPlanar;
			}
			set
			{
				foundationPlanar = value;
			}
		}

		/// <summary>
		///     Serializable value of the height <see cref="Double" />.
		/// </summary>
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

		/// <summary>
		///     Serializable value of the width <see cref="Double" />.
		/// </summary>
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

		/// <summary>
		///     is serializable flag <see cref="Boolean" />.
		/// </summary>
		public bool HeightIsMinHeight
		{
			get
			{
				return heightIsMinHeight;
			}
			set
			{
				heightIsMinHeight = value;
			}
		}

		/// <summary>
		///     The FoundationWidth that is a serializable value <see cref="Double" />.
		/// </summary>
		public double FoundationWidth
		{
			get
			{
				return foundationWidth;
			}
			set
			{
				foundationWidth = value;
			}
		}

		/// <summary>
		///     Serializable value of the existence of the top plate <see cref="Boolean" />.
		/// </summary>
		public bool WithTopPlate
		{
			get
			{
				return withTopPlate;
			}
			set
			{
				withTopPlate = value;
			}
		}

		/// <summary>
		///     Serializable value of the existence of the foundation <see cref="Boolean" />.
		/// </summary>
		public bool WithFoundation
		{
			get
			{
				return withFoundation;
			}
			set
			{
				withFoundation = value;
			}
		}

		/// <summary>
		///     Serializable value of the TopPlateheight <see cref="Double" />.
		/// </summary>
		public double TopPlateHeight
		{
			get
			{
				return topPlateHeight;
			}
			set
			{
				topPlateHeight = value;
			}
		}

		/// <summary>
		///     Serializable value of the TopPlateOverhang <see cref="Double" />.
		/// </summary>
		public double TopPlateOverhang
		{
			get
			{
				return topPlateOverhang;
			}
			set
			{
				topPlateOverhang = value;
			}
		}

		/// <summary>
		///     Serializibale value of spline.
		/// </summary>
		public bool Spline
		{
			get
			{
				return spline;
			}
			set
			{
				spline = value;
			}
		}

		/// <summary>
		///     Serializable flag if the wall should be created as simple solids.
		/// </summary>
		public bool UseSimpleSolids
		{
			// Always false; there is no setter.
			get
			{
				return false;
			}
		}

		/// <summary>
		///     Serializable value of the top plate thickness <see cref="Double" />.
		/// </summary>
		public double TopPlateThickness
		{
			get
			{
				return topPlateThickness;
			}
			set
			{
				topPlateThickness = value;
			}
		}

		/// <summary>
		///     Create the default material for this object.
		/// </summary>
		public override void CreateDefaultMaterials()
		{
			if (materials.Count > 0)
			{
				// Visual resources of the old materials are released before the list is emptied.
				materials.DisposeVisuMaterials();
				materials.Clear();
			}

			// Order sets the slots: 0 is the wall, and 1 and 2 are the same foundation default
			// created twice, so each slot has its own instance.
			AECMaterial material = AECManager.MaterialDatabase
			                          .CreateMaterial(
			                                          AECManager.MaterialDatabase
			                                                    .GetDefaultMaterialName("aecMatOuterWall"), false, true);
			if (material != null)
			{
				materials.Add(material);
			}

			material = AECManager.MaterialDatabase
			              .CreateMaterial(
			                              AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatFoundationCommon"),
			                              false, true);
			if (material != null)
			{
				materials.Add(material);
			}

			material = AECManager.MaterialDatabase
			              .CreateMaterial(
			                              AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatFoundationCommon"),
			                              false, true);
			if (material != null)
			{
				materials.Add(material);
			}
		}

		/// <summary>
		///     Creates the path segments from poly path.
		/// </summary>
		/// <param name="changeSegments">Smooth segments.</param>
		/// <param name="userWidth">An user specified width for path segments creation.</param>
		public override void CreateSegments(bool changeSegments, double userWidth = 0.0)
		{
			// Whatever the caller passes is replaced: with a top plate the width grows by the
			// overhang on both sides, such as 0.3 + 2 * 0.02 = 0.34.
			userWidth = WithTopPlate ? width + (2.0 * TopPlateOverhang) : width;

			// old list
			Segments.Clear();

			// One list of segments is built for each path; a poly path with n points gives n - 1
			// line segments, indexed k within path i.
			for (int i = 0; i < SegmentedPath.Count; ++i)
			{
				Poly3 poly = SegmentedPath[i];
				if (poly == null)
				{
					// A null path stops the whole loop, leaving Segments with only the paths built
					// before it.
					return;
				}

				BaseList<PathSegment> lineSegmentList = new BaseList<PathSegment>();
				for (int k = 0; k < poly.PointCount - 1; k++)
				{
					OuterWallSegment seg =
						new
							OuterWallSegment(
							                 new
								                 Line3(
								                       poly.Points[k], poly.Points[k + 1]), userWidth > 0 ? userWidth : width,
							                 k, i);
					lineSegmentList.Add(seg);
				}

				Segments.Add(lineSegmentList);
			}
		}
	}
}
