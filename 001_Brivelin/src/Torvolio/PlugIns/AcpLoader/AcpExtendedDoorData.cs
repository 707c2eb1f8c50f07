using System;
using System.IO;
using System.Runtime.Serialization;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;

namespace Torvolio.PlugIns.AcpLoader
{
	// Holds the extended properties of an AecDoor instance.
	[Serializable()]
	public class AcpExtendedDoorData : CyDialogData, ICyDialogDefaultsProvider
	{
		#region Data
		/// <summary>
		/// The leading "*\" prefix keeps the default file relative, to be resolved against the door
		/// catalog paths by ObjectFile.
		/// </summary>
		private static readonly string defaultInsideFile = string.Format("*\\{0}", ResourceHelper.GetString("filDefaultDoorInside"));
		private static readonly string defaultOutsideFile = string.Format("*\\{0}",	ResourceHelper.GetString("filDefaultDoorOutside"));
		#endregion
		private bool isInside;
		private string objectFile;
		private double doorOverlap;
		private double doorRebate;
		private DoorFrameType frameType;
		private double frameWidth;
		private double frameDepth;
		private double revealDepth;
		private readonly AECMaterial frameMaterial;
		private readonly Transform3D frameTexTransform;

		public AcpExtendedDoorData(bool inside)
		{
			isInside = inside;
			// Inside doors start with an enclosing frame, 0.02 overlap and -0.01 rebate; outside
			// doors start with no frame and zero overlap and rebate.
			objectFile = inside ? defaultInsideFile : defaultOutsideFile;
			doorOverlap = inside ? 0.02 : 0.0;
			doorRebate = inside ? -0.01 : 0.0;
			frameType = inside ? DoorFrameType.Enclosing : DoorFrameType.None;
			frameWidth = 0.06;
			frameDepth = 0.01;
			revealDepth = 0.01;
			frameMaterial = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatDoorFrame"), false, true);
			frameTexTransform = new Transform3D();
		}

		/// <summary>
		/// The material and transform are cloned first because CopyDataTo copies into the
		/// destination's existing objects rather than assigning them.
		/// </summary>
		public AcpExtendedDoorData(AcpExtendedDoorData source) : base(source)
		{
			if (source == null) {
				throw new BaseArgumentNullException("source");
			}
			frameMaterial = new AECMaterial(source.frameMaterial);
			frameTexTransform = new Transform3D(source.frameTexTransform);
			source.CopyDataTo(this);
		}

		protected AcpExtendedDoorData(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			isInside = info.GetBoolean("inside");
			objectFile = info.GetString("objectFile");
			doorOverlap = info.GetDouble("doorOverlap");
			doorRebate = info.GetDouble("doorRebate");
			frameType = (DoorFrameType)info.GetValue("frameType", typeof(DoorFrameType));
			frameWidth = info.GetDouble("frameWidth");
			frameDepth = info.GetDouble("frameDepth");
			revealDepth = info.GetDouble("revealDepth");
			frameMaterial = (AECMaterial)info.GetValue("frameMaterial", typeof(AECMaterial));
			frameTexTransform = (Transform3D)info.GetValue("frameTexTransform", typeof(Transform3D));
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null) {
				throw new BaseArgumentNullException("destination");
			}
			if (destination == this) {
				return;
			}
			AcpExtendedDoorData source = destination as AcpExtendedDoorData;
			if (source == null) {
				throw new BaseArgumentException("Parameter has not type 'AcpExtendedDoorData'.", "destination");
			}
			CopyDataTo(source);
		}

		public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (configCategory == null) {
				return false;
			}
			// Fallbacks here are the outside-door values whatever isInside is, and the frame sizes
			// 0.08, 0.06 and 0.02 differ from the constructor's 0.06, 0.01 and 0.01.
			objectFile = configCategory.GetValue("objectFile", defaultOutsideFile);
			doorOverlap = configCategory.GetValue("doorOverlap", 0.0);
			doorRebate = configCategory.GetValue("doorRebate", 0.0);
			frameType = configCategory.GetValue("frameType", DoorFrameType.None);
			frameWidth = configCategory.GetValue("frameWidth", 0.08);
			frameDepth = configCategory.GetValue("frameDepth", 0.06);
			revealDepth = configCategory.GetValue("revealDepth", 0.02);
			// The frame material comes from the user material store, not the config category; when
			// no entry exists the current material is kept.
			AECMaterial material = AECManager.UserMaterials[GetUserMaterialKey(), !isInside ? 1 : 0, 0];
			if (material != null) {
				frameMaterial.CopyValuesFrom(material);
			}
			// Reads option "TexTransform" as a Matrix4, while WriteDefaults stores the whole
			// Transform3D under "frameTexTransform".
			CyConfigOption texTransformOption = configCategory.Options["TexTransform"];
			if (texTransformOption != null && texTransformOption.Value != null) {
				Matrix4 texTransform = (Matrix4)texTransformOption.Value;
				frameTexTransform.Matrix = texTransform;
			} else {
				// With no stored option the texture transform resets to identity rather than
				// keeping its current value.
				frameTexTransform.Matrix = Matrix4.identityMatrix;
			}
			return true;
		}

		public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (configCategory == null) {
				return false;
			}
			configCategory.SetValue("objectFile", objectFile);
			configCategory.SetValue("doorOverlap", doorOverlap);
			configCategory.SetValue("doorRebate", doorRebate);
			configCategory.SetValue("frameType", frameType);
			configCategory.SetValue("frameWidth", frameWidth);
			configCategory.SetValue("frameDepth", frameDepth);
			configCategory.SetValue("revealDepth", revealDepth);
			configCategory.SetValue("frameTexTransform", frameTexTransform);
			// The material is written to the user material store under a key built from the inside
			// flag and type name, and that store is saved before the configuration is persisted.
			AECManager.UserMaterials.Add(new AECMaterialContainerElement(GetUserMaterialKey(), !isInside ? 1 : 0, 0, frameMaterial));
			AECManager.UserMaterials.Write();
			return configCategory.Configuration.PersistChanges();
		}

		public override object Clone()
		{
			return new AcpExtendedDoorData(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("inside", isInside);
			info.AddValue("objectFile", objectFile);
			info.AddValue("doorOverlap", doorOverlap);
			info.AddValue("doorRebate", doorRebate);
			info.AddValue("frameType", frameType);
			info.AddValue("frameWidth", frameWidth);
			info.AddValue("frameDepth", frameDepth);
			info.AddValue("revealDepth", revealDepth);
			info.AddValue("frameMaterial", frameMaterial);
			info.AddValue("frameTexTransform", frameTexTransform);
		}

		#region Properties
		#region ObjectFile
		public string ObjectFile {
			get {
				IFileTypeCategory catalog = IOManager.IOCategories[AECCategoryType.Doors];
				// Without a door catalog category the stored string is returned unchanged, which
				// may still be the "*\" relative form.
				return catalog != null ? catalog.DefaultPaths.GetAbsolutePath(objectFile) : objectFile;
			}
			set {
				// Paths that do not name an existing file are ignored and the previous value
				// stays.
				if (File.Exists(value)) {
					IFileTypeCategory catalog = IOManager.IOCategories[AECCategoryType.Doors];
					if (catalog != null) {
						objectFile = catalog.DefaultPaths.GetRelativePath(value);
						// A null relative path means the file lies outside the catalog paths, so
						// the absolute path is stored.
						if (objectFile == null) {
							objectFile = value;
						}
					} else {
						objectFile = value;
					}
				}
			}
		}
		#endregion

		#region DoorOverlap
		public double DoorOverlap {
			get { return doorOverlap; }
			set { doorOverlap = value; }
		}
		#endregion

		#region DoorRebate
		public double DoorRebate {
			get { return doorRebate; }
			set { doorRebate = value; }
		}
		#endregion

		#region FrameType
		public DoorFrameType FrameType {
			get { return frameType; }
			set { frameType = value; }
		}
		#endregion

		#region FrameWidth
		public double FrameWidth {
			get { return frameWidth; }
			set { frameWidth = value; }
		}
		#endregion

		#region FrameDepth
		public double FrameDepth {
			get { return frameDepth; }
			set { frameDepth = value; }
		}
		#endregion

		#region RevealDepth
		public double RevealDepth {
			get { return revealDepth; }
			set { revealDepth = value; }
		}
		#endregion

		#region FrameMaterial
		public AECMaterial FrameMaterial {
			get { return frameMaterial; }
		}
		#endregion

		#region FrameTexTransform
		public Transform3D FrameTexTransform {
			get { return frameTexTransform; }
		}
		#endregion
		#endregion

		/// <summary>
		/// Copies isInside too, so the destination takes on the source's inside or outside role and
		/// material key.
		/// </summary>
		private void CopyDataTo(AcpExtendedDoorData destination)
		{
			destination.isInside = isInside;
			destination.objectFile = objectFile;
			destination.doorOverlap = doorOverlap;
			destination.doorRebate = doorRebate;
			destination.frameType = frameType;
			destination.frameWidth = frameWidth;
			destination.frameDepth = frameDepth;
			destination.revealDepth = revealDepth;
			destination.frameMaterial.CopyValuesFrom(frameMaterial);
			destination.frameTexTransform.CopyValuesFrom(frameTexTransform);
		}
		
		/// <summary>
		/// For an outside door, for example, the result is separator, "1", separator, type full
		/// name, with the empty string in front.
		/// </summary>
		private string GetUserMaterialKey()
		{
			return string.Format("{0}{1}{2}{1}{3}",
				string.Empty, CyConfig.DefaultTypeSubTypeSeparator, !isInside ? 1 : 0, GetType().FullName);
		}
	}
}
