using System;
using System.Runtime.Serialization;
using System.Text;
using System.Windows.Forms;

using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;

using Torvolio.PrilaZo;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo.Configuration;

using FenviVan.MelvaTix.Tools;
using Torvolio.CyCore.Graphics3D;

namespace FenviVan.MelvaTix.Elements.Common
{
	/// <summary>
	/// Base class for all beam elements' settings. Defines the standard settings for all kind of beams.
	/// </summary>
	[Serializable]
	public abstract class ComponentBaseProperties : AECProperties, ICyDialogDefaultsProvider
	{
		/// <summary>
		/// Bit set of ComponentManuelFlags values; a set bit means that setting was changed by hand
		/// and automatic updates must leave it alone.
		/// </summary>
		int manuelFlags;
		Transform3D textureTransform = new Transform3D();
		
		/// <summary>
		/// Initializes a new instance of <see cref="ComponentBaseProperties"/>.
		/// </summary>
		/// <param name="baseObjectType"></param>
		public ComponentBaseProperties(Type baseObjectType, int subType) : base(baseObjectType, subType)
		{
		}
		
		/// <summary>
		/// Initializes a new instance of <see cref="ComponentBaseProperties"/> with <see cref="ComponentBaseProperties"/> values.
		/// </summary>
		/// <param name="source"></param>
		public ComponentBaseProperties(ComponentBaseProperties source)
			: base((AECProperties)source)
		{
			CopyValuesFrom(source);
		}
		
		/// <summary>
		/// Initializes a new instance of <see cref="ComponentBaseProperties"/> with serialized data.
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
		protected ComponentBaseProperties(SerializationInfo info, StreamingContext context): base(info, context)
		{
			// The keys "TexTransform" and "manuelStatus" must match those written in
			// GetObjectData, or deserializing stored files fails.
			textureTransform = (Transform3D)info.GetValue("TexTransform", typeof(Transform3D));
			manuelFlags = (int)info.GetValue("manuelStatus", typeof(int));
		}
		
		/// <summary>
		/// Creates a copy of this instance.
		/// </summary>
		/// <returns></returns>
		public abstract override object Clone();
		
		/// <summary>
		/// Serializes this instance.
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			// Only the key string ties this to the deserializing constructor; renaming it on one
			// side breaks reading.
			info.AddValue("TexTransform", textureTransform);  // the 2D texture mapping transformation matrix
			info.AddValue("manuelStatus", this.manuelFlags);
		}
		
		/// <summary>
		/// Copies all data from the source <see cref="CyDialogData"/> into this dialog data.
		/// </summary>
		/// <param name="source"></param>
		public override void CopyValuesFrom(CyDialogData source)
		{
			// Any other CyDialogData type is rejected with an exception rather than copied partly.
			ComponentBaseProperties com = source as ComponentBaseProperties;
			if (com == null)
			{
				throw new Torvolio.PrilaZo.BaseArgumentException("Parameter has not type 'ComponentBaseProperties'.", "source");
			}
			// Base values are copied before the manual flags; the texture transform is not copied
			// here.
			base.CopyValuesFrom(source);
			this.ManuelStatus = com.ManuelStatus;
		}
		
		/// <summary>
		/// Reads the defaults.
		/// </summary>
		/// <param name="eventArgs"></param>
		/// <returns></returns>
		public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory configCat = eventArgs.ConfigCategory;
			
			bool ok = true;
			
			if (configCat != null)
			{
				// A user material stored under this dialog item name and subtype takes priority
				// over the database default.
				AECMaterial mat = AECManager.UserMaterials[configCat.ItemName, this.BaseObjectSubType, 0];
				if (mat == null)
				{
					// Falls back to the database default beam material when the user has stored
					// none.
					mat = (AECMaterial)AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatBeam"), false, true);
				}
				
				if (mat != null)
				{
					this.materials.Add((IAECMaterial)mat);
				}
			}
			else
			{
				// Without a config category no user material is read, but the default material
				// below still gets created.
				ok = false;
			}
			
			// default material is default
			if (this.materials.Count == 0)
			{
				CreateDefaultMaterials();
			}
			
			return ok;
		}
		
		/// <summary>
		/// Writes the defaults.
		/// </summary>
		/// <param name="eventArgs"></param>
		/// <returns></returns>
		public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			bool ok = true;
			
			CyConfigCategory configCat = eventArgs.ConfigCategory;
			
			if (configCat != null)
			{
				// Only the first material is stored as the user default; further entries are not
				// written.
				if (this.materials.Count > 0)
				{
					AECManager.UserMaterials.Add(new AECMaterialContainerElement(configCat.ItemName, this.BaseObjectSubType, 0, this.materials[0] as AECMaterial));
					AECManager.UserMaterials.Write();
				}
			}
			else
			{
				ok = false;
			}
			
			return ok;
		}
		
		/// <summary>
		/// Get or Set the flags of the settings that were changed manually and are not calculated automatically.
		/// </summary>
		public int ManuelStatus
		{
			get
			{
				return manuelFlags;
			}
			set
			{
				manuelFlags = value;
			}
		}
		
		/// <summary>
		/// This element's 2D mapping transformation.
		/// </summary>
		public Transform3D TextureTransform
		{
			get
			{
				return textureTransform;
			}
		}
		
		/// <summary>
		/// Gets or sets the material of this element.
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strTransmitMaterial", AssignablePropertyType.Material)]
		public IAECMaterial Material
		{
			get
			{
				// With an empty list the shared default is returned, so callers always get a
				// non-null material.
				if (this.Materials.Count > 0)
				{
					return this.Materials[0];
				}
				return AECMaterial.Default;
			}
			set
			{
				// Only slot 0 is replaced; other materials in the list stay as they are.
				if (this.Materials.Count > 0)
				{
					this.Materials[0] = value;
				}
				else
				{
					this.Materials.Add(value);
				}
			}
		}
		
		/// <summary>
		/// Sets the specified manuel status flag.
		/// </summary>
		/// <param name="flag"></param>
		public void SetManuelFlag(ComponentManuelFlags flag)
		{
			FlagSet.SetFlag(ref manuelFlags, (int)flag);
		}
		
		/// <summary>
		/// Removes the specified manuel status flag.
		/// </summary>
		/// <param name="flag"></param>
		public void RemoveManuelFlag(ComponentManuelFlags flag)
		{
			// Works on a local copy because the property value cannot be passed by ref.
			int m = manuelFlags;
			FlagSet.RemoveFlag(ref m, (int)flag);
			manuelFlags = m;
		}
		
		/// <summary>
		/// Removes geometrical,rotated,transformed and removed_CNC manuel flags.
		/// This method is used by geometrical-changing tools.
		/// </summary>
		public void RemoveAllGeometricalFlags()
		{
			// Material and other non-geometric flags stay set, so a hand-picked material survives
			// geometry edits.
			RemoveManuelFlag(ComponentManuelFlags.geometrical);
			RemoveManuelFlag(ComponentManuelFlags.rotated);
			RemoveManuelFlag(ComponentManuelFlags.transformed);
			RemoveManuelFlag(ComponentManuelFlags.removed_CNC);
		}
		
		/// <summary>
		/// Returns true, if the specified configuration has been set manually.
		/// </summary>
		public bool IsManuel(ComponentManuelFlags flag)
		{
			// True when any bit of the given flag is set; a combined flag matches if one part is
			// set.
			return FlagSet.AnyFlagsSet(manuelFlags, (int)flag);
		}
		
		/// <summary>
		/// Creates the default material.
		/// </summary>
		public override void CreateDefaultMaterials()
		{
			// Visual materials are disposed before clearing so the old entries do not keep render
			// resources.
			if (materials.Count > 0)
			{
				materials.DisposeVisuMaterials();
				materials.Clear();
			}
			
			// default material is default
			string matName = ResourceHelper.GetString("aecMatBeam");
			AECMaterial mat = AECManager.MaterialDatabase.CreateMaterial(matName, false, true);
			
			// If creation fails the list stays empty, and Material then falls back to
			// AECMaterial.Default.
			if (mat != null)
			{
				materials.Add((IAECMaterial)mat);
			}
		}
	}
}
