using System;
using System.Windows.Forms;
using Torvolio.CyCore.Tools;
using Cursor = Torvolio.CyCore.Cursors.Cursor;
using Torvolio.CyMath;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyCore.Graphics3D
{
	/// <summary>
	/// Edits a material in a 3D view: a click on a construction element opens the material
	/// dialog (<see cref="MaterialHandler"/>) on a copy of the material under the cursor; when the
	/// dialog is confirmed the element's material takes the edited values as one undo step.
	/// </summary>
	public class ToolEditMaterial : Tool
	{
		public ToolEditMaterial(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode)
			: base(doc, foil, undoText, cursor, exclusiveMode)
		{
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

			IMaterial editedMaterial = material.Clone(true);
			MaterialHandler handler = new MaterialHandler(editedMaterial);
			if (handler.ShowDialog() == DialogResult.OK)
			{
				hitObject.Document.ReplaceMaterialOnBaseObject(hitObject, material, editedMaterial, args.HitPosition, null, null, true);
			}
			// the element's material took the values (the undo entry keeps its own copy)
			SceneManager.DisposeMaterial(editedMaterial);
			return Result.Done;
		}
	}
}
