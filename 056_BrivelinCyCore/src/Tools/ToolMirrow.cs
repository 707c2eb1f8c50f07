/*
 * Mirrors the selected objects about a plane through a picked point; the plane is perpendicular to
 * the y axis for eAxis.x and to the x axis otherwise. The constructor keeps only selected objects
 * that allow MirrowX or MirrowY and hands that list to the cursor. Transferring a point then asks
 * Yes/No/Cancel: Yes inserts mirrored copies and clears the selection, No mirrors the objects
 * themselves, and Cancel changes nothing. Every path ends the tool with Done.
 */
using System.Windows.Forms;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools.MultiSelection;
using Torvolio.PrilaZo;
using Torvolio.CyMath;



namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// Tool for mirroring the selected objects.
	/// </summary>
	public class ToolMirrow : Tool
	{
		public enum eAxis
        {
            x,
            y,
        }

		protected readonly bool withReferencePoint;
		protected BaseObjectCollList transformableObjects = new BaseObjectCollList();
        protected readonly Vector3 translation = new Vector3();
        private Vector3 startPoint = null;
        private eAxis axis;

        public ToolMirrow(Document doc, BFoil foil, eAxis axis, bool withReferencePoint, bool showOptionsControl, bool finishOnMouseUp)
			: base(doc, foil, null, null, Tool.ExclusiveMode.Exclusive)
		{
			this.axis = axis;
			this.withReferencePoint = withReferencePoint;
			this.restrictToWorkingPlane = false;

			this.transformableObjects = new BaseObjectCollList();

			foreach (BaseObject baseObject in this.document.SelectedObjects)
			{
				// An object is skipped only when it allows neither mirror direction.
				if (!baseObject.IsMutableBy(Modifications.MirrowX) &&
					!baseObject.IsMutableBy(Modifications.MirrowY))	// no mirrowing possible
					continue;

				int posDot = this.transformableObjects.Add(baseObject);
			}

			if (startPoint != null)
                currentPoint.CopyValuesFrom(startPoint);

			cursor = new CursorMirrow(this, this.transformableObjects as BaseObjectCollList, new Vector3());
        }

		public override Result Finish(bool aborted)
		{
            return base.Finish(aborted);
        }

		protected override Result TransferPoint(Vector3 point)
		{
			Result result = base.TransferPoint (point);

			// With nothing to mirror, the tool ends without showing the dialog.
			if (this.transformableObjects.Count == 0)
				return Result.Done;

			DialogResult dr = MessageBox.Show(ResourceHelper.GetString(A.PP.L(36982)), ResourceHelper.GetString(A.PP.L(37019)),
				MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);

			if (dr == DialogResult.Cancel)
				return Result.Done;

			// The matrix is built only after Cancel is ruled out, with the transferred point as
			// the mirror plane's origin.
			Matrix4 matrix = this.GetMirrowMatrix(point);

			if (dr == DialogResult.Yes)
			{
				this.document.CopyAndInsert(this.transformableObjects, matrix, Document.UndoMode.CreateItem);
				this.document.SelectObjects(null, true);
			}
			else
			{
				this.document.MirrorObjects(this.transformableObjects, matrix, true);
			}

			return Result.Done;
        }

        
        /// <summary>
		/// Set the info text for the transform operation.
		/// </summary>
		public override void SetStatusbarText()
		{
			// Exceptions from formatting are not caught here and reach the caller.
			Application.StatusbarText = string.Format(A.PP.L(36759),
				ResourceHelper.GetString(A.PP.L(36884)),
				Util.Round(this.translation.x, 2), Util.Round(this.translation.y, 2), Util.Round(this.translation.z, 2),
				ResourceHelper.GetString(A.PP.L(37070)),
				Util.Round(this.translation.Length, 2));
		}

		#region Former AMultiSelectionTool Members used by mirroring operation

		#region Former IMultiSelectionTool Members

		public void InitializeConstrainPoint(Vector3 point)
		{
		}

		public Vector3 GetCurrentPoint(MultiSelectionModification selectionModification)
		{
			if (selectionModification == null)
			{
				return new Vector3(this.currentPoint);
			}

			// The constraint stack may change point through its ref parameter; its return value is
			// not used.
			Vector3 point = selectionModification.MutationOrigin + this.translation;
			
			bool wasConstrained = selectionModification.ToolConstraintStack.ConstrainPoint(this, ref point);
		
			return point;
		}

		#endregion

		#endregion

		public Plane GetPlane(Vector3 point)
        {
            // eAxis.x selects the normal (0, 1, 0); any other value selects (1, 0, 0).
            if (this.axis == eAxis.x)
            {
                return new Plane(new Vector3(0, 1, 0), point);
            }

            return new Plane(new Vector3(1, 0, 0), point);
        }

		public Matrix4 GetMirrowMatrix(Vector3 point)
		{
			Plane plane = this.GetPlane(point);

			Matrix4 matrix = new Matrix4();
			matrix.InitMirrored(point, plane.Normal);

			return matrix;
		}

		#region Public Properties

		public bool WithReferencePoint
		{
			get { return this.withReferencePoint; }
		}

		/// <summary>
		/// This is the same list instance that the cursor was built with.
		/// </summary>
		public BaseObjectCollList MultiSelection
		{
			get { return this.transformableObjects; }
		}

		#endregion

		public virtual Vector3 StartPoint
		{ 
			get { return startPoint; } 
		}

	}
}
