/*
 * Holds the editable settings of a ceiling element (level, thickness, contour line style, texture
 * transform, a material-fill flag and an optional two-vector texture matrix) and moves them
 * between dialogs, stored defaults, serialization and a live 3D preview. The copy constructor,
 * Clone, CopyValuesTo and CopyValuesFrom all end in CopyInternalValues, which writes into the
 * destination's existing line and transform objects. ReadDefaults and WriteDefaults map the same
 * fields to configuration options and to the user material store. The preview methods build a
 * BaseCeiling from these settings and draw it. The texture transform object is created in each
 * constructor and placed inside transformList, so TextureTransform and TextureTransformList reach
 * the same instance.
 */
using System;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Collections;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Controls;
using Torvolio.CyCore.Hatchures;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Controls;

using Torvolio.Preview;

using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Elements.Layer;

namespace Torvolio.CaltaRa.Elements.Ceiling
{
	/// <summary>
	/// The number 10 here appears again in classVersion, in the constructor and in GetObjectData,
	/// and the deserializing constructor branches on DataVersion thresholds 1 and 10.
	/// </summary>
	[Serializable]
	[ClassVersion(10)]
	public class BaseCeilingProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider, ICyDialogPreviewProvider
	{
		/// <summary>
		/// The main constructor defaults level to -0.2 and thickness to 0.2; CeilingElementTool
		/// puts cursor points at the ceiling's Level plus half its Thickness.
		/// </summary>
		private double level;
		private double thickness;
		private readonly LineProperties lineProps;
		private TorvolioPreview preview;
		private BaseCeiling objectPreview;
		/// <summary>
		/// Kept readonly so the entry held in transformList stays this same object; copying and
		/// defaults overwrite its values instead of replacing it.
		/// </summary>
		private readonly Transform3D texTransform;
		private readonly Transform3DList transformList = new Transform3DList(1);
		private bool useMaterialFillProps;
		/// <summary>
		/// Null when unset; serialization and copying use only entries 0 and 1.
		/// </summary>
		private Vector3[] texMat = null;
		private const int classVersion = 10;

		#region constructor

		public BaseCeilingProperties(bool createDefaultMaterials)
			: base(typeof(BaseCeiling), 0)
		{
			DataVersion = 10;

			thickness = 0.2;
			level = -0.2;

			// Starts from a copy of the default line style and switches it to dotted.
			lineProps = new LineProperties(LineProperties.Default);
			lineProps.PenStyle = PenStyle.Dot;

			texTransform = new Transform3D();
			transformList.Add(texTransform);

			useMaterialFillProps = false;

			// With false no material is created here; ReadDefaults later fills an empty list from
			// user materials or the database default.
			if (createDefaultMaterials)
				CreateDefaultMaterials();
		}

		#endregion

		#region copy constructor

		public BaseCeilingProperties(BaseCeilingProperties source)
			: base(source)
		{
			if (source == null)
				throw new BaseArgumentNullException(
					"source", "Trying to initialize a 'BaseCeilingProperties' object using a null reference.");

			// A fresh LineProperties and Transform3D are needed first because CopyInternalValues
			// copies values into the destination's existing instances rather than assigning them.
			lineProps = new LineProperties();

			texTransform = new Transform3D();
			transformList.Add(texTransform);
			source.CopyInternalValues(this);
		}

		#endregion

		#region deserializing constructor

		protected BaseCeilingProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			level = (double)info.GetValue("Level", typeof(double));
			thickness = (double)info.GetValue("Thickness", typeof(double));
			lineProps = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));

			texTransform = (Transform3D)info.GetValue(
				"TexTransform", typeof(Transform3D));

			transformList.Add(texTransform);

			// DataVersion is read after the base constructor has run; data older than version 1
			// has no UseMaterialFillProps entry and gets false.
			if (DataVersion >= 1)
			{
				useMaterialFillProps = info.GetBoolean("UseMaterialFillProps");
			}
			else
			{
				useMaterialFillProps = false;
			}

			// texMat is stored from version 10 on and kept only when both vectors are non-null, so
			// after loading it is either null or a two-element array.
			if (DataVersion >= 10)
			{
				Vector3 texMat0 = (Vector3)info.GetValue("texMat0", typeof(Vector3));
				Vector3 texMat1 = (Vector3)info.GetValue("texMat1", typeof(Vector3));
				if (texMat0 != null && texMat1 != null)
				{
					texMat = new Vector3[] { texMat0, texMat1 };
				}
			}
		}

		#endregion

		#region interface CyDialogData

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
				throw new BaseArgumentNullException("destination");

			// Copying onto itself returns before base.CopyValuesTo runs.
			if (destination == this)
				return;

			BaseCeilingProperties props = destination as BaseCeilingProperties;

			if (props == null)
				throw new BaseArgumentException("Parameter has not type 'BaseCeilingProperties'.", "destination");

			// Base values are copied first, then the ceiling-specific fields.
			base.CopyValuesTo(destination);

			this.CopyInternalValues(props);
		}

		public override void CopyValuesFrom(CyDialogData source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source");

			if (source == this)
				return;

			if (source as BaseCeilingProperties == null)
				throw new BaseArgumentException("Parameter has not type 'BaseCeilingProperties'.", "source");

			// Delegates to the source's CopyValuesTo so the copy rules live in one place; the type
			// check comes first so the error names the source parameter.
			source.CopyValuesTo(this);
		}

		#endregion

		#region interface ICyDialogPageProvider

		/// <summary>
		/// Adds no pages itself: both events are raised in order with the same arguments so
		/// handlers can add pages, and the result is always true.
		/// </summary>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);

			// post "AddingDialogPages" event
			this.FireAddingDialogPages(eventArgs);

			// post "AddedDialogPages" event
			this.FireAddedDialogPages(eventArgs);

			return true;
		}

		#endregion

		#region interface ICyDialogDefaultsProvider

		/// <summary>
		/// Each option overrides the current value only when present and non-null, except
		/// TexTransform, which resets to identity when missing. Example: a category holding only
		/// Thickness = 0.3 keeps level, sets thickness to 0.3 and resets the texture matrix.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (configCategory != null)
			{
				CyConfigOption configOption = configCategory.Options["Level"];
				if (configOption != null && configOption.Value != null)
				{
					level = (double)configOption.Value;
				}

				configOption = configCategory.Options["Thickness"];
				if (configOption != null && configOption.Value != null)
				{
					thickness = (double)configOption.Value;
				}

				lineProps.ReadDefaults(eventArgs);

				configOption = configCategory.Options["TexTransform"];

				if (configOption != null && configOption.Value != null)
				{
					Matrix4 newTexTransform = (Matrix4)configOption.Value;
					texTransform.Matrix = newTexTransform;
				}
				else
				{
					texTransform.Matrix = Matrix4.identityMatrix;
				}

				configOption = configCategory.Options["UseMaterialFillProps"];
				if (configOption != null && configOption.Value != null)
				{
					useMaterialFillProps = (bool)configOption.Value;
				}
			}

			// Materials are filled even without a category: first the user material stored for
			// this type, then the database default.
			if (materials.Count == 0)
			{
				AECMaterial material = AECManager.UserMaterials[UniqueTypeDescription, 0, 0];
				if (material != null)
				{
					materials.Add(material);
				}
			}

			if (materials.Count == 0)
				CreateDefaultMaterials();

			// Returns false when no category was given, even though materials may have been filled
			// above.
			return configCategory != null;
		}

		/// <summary>
		/// Writes the fields ReadDefaults reads, stores the current Material as this type's user
		/// material, and returns the result of persisting the configuration.
		/// </summary>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (configCategory == null)
				return false;

			CyConfigOption configOption = configCategory.Options["Level", true];
			if (configOption != null)
			{
				configOption.Value = level;
			}

			configOption = configCategory.Options["Thickness", true];
			if (configOption != null)
			{
				configOption.Value = thickness;
			}

			lineProps.WriteDefaults(eventArgs);

			configOption = configCategory.Options["TexTransform", true];
			if (configOption != null)
			{
				configOption.Value = texTransform.Matrix;
			}

			configOption = configCategory.Options["UseMaterialFillProps", true];
			if (configOption != null)
			{
				configOption.Value = useMaterialFillProps;
			}

            AECManager.UserMaterials.Add(new AECMaterialContainerElement(
				UniqueTypeDescription, 0, 0, Material as AECMaterial));
			AECManager.UserMaterials.Write();

			return configCategory.Configuration.PersistChanges();
		}

		#endregion

		#region interface ICyDialogPreviewProvider

		public TorvolioPreview Preview3D
		{
			set { preview = value; }
			get { return preview; }
		}

		public object PreviewObject
		{
			get { return objectPreview; }
		}

		/// <summary>
		/// Builds the preview ceiling once from a clone of the parent ceiling's contour, so the
		/// preview does not edit the real outline; with no parent ceiling it passes a null contour.
		/// Does nothing while no preview is set.
		/// </summary>
		public void CreatePreviewObject()
		{
			if (preview != null)
			{
				if (objectPreview == null)
				{
					BaseCeiling ceiling = Parent as BaseCeiling;
					if (ceiling != null)
					{
						objectPreview = new BaseCeiling((Poly2)ceiling.Contour.Clone(), DialogDataObjects);
					}
					else
					{
						objectPreview = new BaseCeiling(null, DialogDataObjects);
					}
				}

				// The scene is cleared before adding, so repeated calls show a single object.
				preview.Scene.ClearScene();
				preview.Scene.AddObject(objectPreview.CreateVisualizationObject());
				preview.ShowAll();
			}
		}

		/// <summary>
		/// Unlike CreatePreviewObject, an existing preview ceiling gets the dialog data applied and
		/// is redrawn through GetVisualizationObject and Refresh; a newly built one is shown as
		/// constructed.
		/// </summary>
		public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
		{
			if (preview != null)
			{
				if (objectPreview == null)
				{
					BaseCeiling ceiling = Parent as BaseCeiling;
					if (ceiling != null)
					{
						objectPreview = new BaseCeiling((Poly2)ceiling.Contour.Clone(), DialogDataObjects);
					}
					else
					{
						objectPreview = new BaseCeiling(null, DialogDataObjects);
					}
				}
				else
				{
					objectPreview.ApplyDataToObject(this, eventArgs);
				}

				preview.Scene.ClearScene();
				preview.Scene.AddObject(objectPreview.GetVisualizationObject());
				preview.Refresh();
			}
		}

		#endregion

		#region vorgegebene Standardmaterialien erzeugen

		/// <summary>
		/// Replaces the whole list: existing entries have their visual materials disposed before
		/// clearing, then one ceiling default material is added if the database creates it,
		/// otherwise the list stays empty.
		/// </summary>
		public override void CreateDefaultMaterials()
		{
			if (materials.Count > 0)
			{
				materials.DisposeVisuMaterials();
				materials.Clear();
			}

			AECMaterial material = AECManager.MaterialDatabase.CreateMaterial(
				AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatCeilingCommon"), false, true);
			if (material != null)
				materials.Add(material);
		}

		#endregion

		#region texture transform info

		/// <summary>
		/// The one-element list whose entry is texTransform itself.
		/// </summary>
		public override Transform3DList TextureTransformList
		{
			get { return transformList; }
		}

		#endregion

		#region interface IClonable

		public override object Clone()
		{
			return new BaseCeilingProperties(this);
		}

		#endregion

		#region interface ISerializable

		/// <summary>
		/// DataVersion is set to 10 before the base writes it, so the stored version matches the
		/// keys below; texMat0 and texMat1 are written as null when texMat is unset.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			DataVersion = 10;
			base.GetObjectData(info, context);
			info.AddValue("Level", level);
			info.AddValue("Thickness", thickness);
			info.AddValue("LineProps", lineProps);
			info.AddValue("TexTransform", texTransform);
			info.AddValue("UseMaterialFillProps", useMaterialFillProps);
			info.AddValue("texMat0", texMat != null ? texMat[0] : null);
			info.AddValue("texMat1", texMat != null ? texMat[1] : null);
		}

		#endregion

		#region Events

		/// <summary>
		/// Takes the new thickness from the event and asks the dialog to refresh so the value is
		/// shown.
		/// </summary>
		public void OnThicknessChanged(ThicknessChangedEventArgs e)
		{
			Thickness = e.Thickness;
			FireUpdateDialog(null);
		}

		#endregion

		#region public properties and methods

		[AssignableProperty(
			typeof(ResourceHelper), "strLevel", AssignablePropertyType.Behavior)]
		public double Level
		{
			get { return level; }
			set { level = value; }
		}

		[AssignableProperty(
			typeof(ResourceHelper), "strThickness", AssignablePropertyType.Behavior)]
		public double Thickness
		{
			get { return thickness; }
			set { thickness = value; }
		}

		[AssignableProperty(
			typeof(ResourceHelper), "strContourLineProps", AssignablePropertyType.Geometric)]
		public LineProperties LineProps
		{
			get { return lineProps; }
		}

		public HatchFillProperties FillProps
		{
			get
			{
				// First material's fill style, or the default hatch fill when the list is empty.
				return (materials.Count > 0) ? materials[0].FillStyle : HatchFillProperties.Default;
			}
		}

		[AssignableProperty(
			typeof(ResourceHelper), "strTextureTransform", AssignablePropertyType.Visualization)]
		public Transform3D TextureTransform
		{
			get { return texTransform; }
		}

		[AssignableProperty(
			typeof(ResourceHelper), "strUseMaterialFillProps", AssignablePropertyType.Behavior)]
		public bool UseMaterialFillProps
		{
			get { return useMaterialFillProps; }
			set { useMaterialFillProps = value; }
		}

		[AssignableProperty(typeof(ResourceHelper), "strMaterial", AssignablePropertyType.Visualization)]
		public IAECMaterial Material
		{
			get
			{
				// First entry of Materials, or AECMaterial.Default when there is none.
				return (Materials.Count > 0) ? Materials[0] : AECMaterial.Default;
			}
		}

		/// <summary>
		/// Hands out the array itself, so changing its entries changes these properties.
		/// </summary>
		public Vector3[] TexMat
		{
			get { return texMat; }
			set { texMat = value; }
		}

		#endregion

		#region private methods

		/// <summary>
		/// Writes into dest's existing lineProps and texTransform, which must stay the same
		/// objects. texMat entries are copied into new Vector3 instances, and dest's array is
		/// created only when it is null.
		/// </summary>
		private void CopyInternalValues(BaseCeilingProperties dest)
		{
			dest.level = level;
			dest.thickness = thickness;
			lineProps.CopyValuesTo(dest.lineProps);
			texTransform.CopyValuesTo(dest.texTransform);

			dest.useMaterialFillProps = useMaterialFillProps;

			if (texMat != null)
			{
				if (dest.texMat == null)
					dest.texMat = new Vector3[2];
				dest.texMat[0] = new Vector3(texMat[0]);
				dest.texMat[1] = new Vector3(texMat[1]);
			}
		}

		#endregion
	}
}
