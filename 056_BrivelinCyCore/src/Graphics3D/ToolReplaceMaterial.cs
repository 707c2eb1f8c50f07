using System;
using Torvolio.CyCore.Tools;
using Cursor = Torvolio.CyCore.Cursors.Cursor;
using Torvolio.CyMath;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyCore.Graphics3D
{
	/// <summary>
	/// Carries a material (or only its texture) from one place to others in a 3D view: the first
	/// click on a construction element takes the material under the cursor; every further click
	/// gives the material under the cursor of the element clicked the taken material (or its
	/// texture), each as one undo step. The tool goes on until it is cancelled.
	/// </summary>
	public class ToolReplaceMaterial : Tool
	{
		private readonly bool replaceTexture;
		private IMaterial sourceMaterial;

		public ToolReplaceMaterial(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode, bool replaceTexture)
			: base(doc, foil, undoText, cursor, exclusiveMode)
		{
			this.replaceTexture = replaceTexture;
			this.restrictToWorkingPlane = false;
			this.flags |= ToolFlags.NoPointConstruction;
		}

		protected override Result TransferPoint(Vector3 point)
		{
			base.TransferPoint(point);

			IViewMapGeo viewMap = this.currentViewMap as IViewMapGeo;
			if (viewMap == null)
			{
				return Result.GoOn;
			}

			ObjectDetectionArgs args = new ObjectDetectionArgs();
			args.IncludeTypes.Add(typeof(BConstructionalElement));
			BaseObject hitObject = viewMap.ObjectUnderCursor(this.currentPixPoint, args) as BaseObject;
			if (hitObject == null)
			{
				return Result.GoOn;
			}
			Transform3D textureTransform = null;
			IMaterial material = viewMap.MaterialUnderCursor(this.currentPixPoint, ref textureTransform);
			if (material == null)
			{
				return Result.GoOn;
			}

			if (this.sourceMaterial == null)
			{
				// the first click takes the material
				this.sourceMaterial = material.Clone(true);
				return Result.GoOn;
			}

			if (this.replaceTexture)
			{
				hitObject.Document.ReplaceTextureOnBaseObject(hitObject, material, this.sourceMaterial.BaseTexture, args.HitPosition, true, null, null, true);
			}
			else
			{
				hitObject.Document.ReplaceMaterialOnBaseObject(hitObject, material, this.sourceMaterial, args.HitPosition, null, null, true);
			}
			return Result.GoOn;
		}

		public override void OnDeactivate(Result result)
		{
			base.OnDeactivate(result);
			if (this.sourceMaterial != null)
			{
				SceneManager.DisposeMaterial(this.sourceMaterial);
				this.sourceMaterial = null;
			}
		}
	}
}
