/*
 * Cursor for placing module symbols that records the user's placement while dragging: a matrix
 * built from mirror steps, a turn angle about Z and a move vector. MirrorX and MirrorY multiply
 * reflections into the matrix and set the mirrored flag, while Angle and Move are set from
 * outside. DrawViewManLines2D passes every preview line through GetMirrorMatrix2 when the cursor
 * is mirrored, the first object is a PsiModuleSymbol and the tool is a ToolModule. Otherwise lines
 * are drawn unchanged, so turn and move show only once mirrored. ModuleTransformToCenter combines
 * the first object's own transformation with GetMirrorMatrix to give its final placement.
 */
using System.Drawing;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using Brivelin.PlugIns.PsiTherm.Elements.Tools;



namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
	/// <summary>
	/// Summary of CursorModule.
	/// </summary>
	public class CursorModule : CursorBaseObject
	{
		/// <summary>
		/// Product of every reflection from MirrorX and MirrorY, identity until the first call;
		/// clearing Mirrored through the property does not reset it.
		/// </summary>
		private Matrix4 matrix;
		private bool bMirrored;
		private Vector3 moveVector;
		private double angle;
		/// <summary>
		/// Set once the place dialog changed rotation or offset.
		/// </summary>
		internal bool modifiedRot;

		public CursorModule(Tool tool, PsiModuleSymbol baseObject, Vector3 refPoint):base(tool, baseObject, refPoint)
		{
			matrix = Matrix4.identityMatrix;
			// Both constructors start from identity with a zero move and angle.
			Initialize();
		}

		public CursorModule(Tool tool, BaseObjectCollList baseObjects, Vector3 refPoint):base(tool, baseObjects, refPoint)
		{
			matrix = Matrix4.identityMatrix;
			Initialize();
		}

		private void Initialize()
		{
			moveVector = new Vector3();
			angle = 0;
		}

		public override void DrawLines2D(System.Drawing.Graphics graphics, IViewMapGeo viewMap, Vector3 point)
		{
			base.DrawLines2D (graphics, viewMap, point);
		}

		/// <summary>
		/// Combines three parts: the mirror matrix shifted to work about the point it sends the
		/// toggle offset to, a turn by -angle about the toggle offset, and the move vector.
		/// GetMirrorMatrix2 uses the same parts but puts the turn before the mirror part, so the
		/// two can differ once both a turn and a reflection are set.
		/// </summary>
		internal Matrix4 GetMirrorMatrix(ToolModule ctToolModule)
		{
			Vector3 nullVec = new Vector3(ctToolModule.ToggleOffset);
			nullVec.Transform(matrix);
			Matrix4 mOffset = Matrix4.Translation(nullVec);
			Matrix4 mOffsetInv = mOffset.Inverse();

			return (mOffsetInv * matrix * mOffset) * Matrix4.Translation(ctToolModule.ToggleOffset.x, ctToolModule.ToggleOffset.y, ctToolModule.ToggleOffset.z) * Matrix4.RotationZ(-angle) 
				* Matrix4.Translation(-ctToolModule.ToggleOffset.x, -ctToolModule.ToggleOffset.y, -ctToolModule.ToggleOffset.z) * Matrix4.Translation(moveVector);
		}

		internal Matrix4 GetMirrorMatrix2(ToolModule ctToolModule)
		{
			Matrix4 rotMatrix = Matrix4.Translation(ctToolModule.ToggleOffset.x, ctToolModule.ToggleOffset.y, ctToolModule.ToggleOffset.z) * Matrix4.RotationZ(-angle) 
				* Matrix4.Translation(-ctToolModule.ToggleOffset.x, -ctToolModule.ToggleOffset.y, -ctToolModule.ToggleOffset.z);
			Vector3 nullVec = new Vector3(ctToolModule.ToggleOffset);
			nullVec.Transform(matrix);
			Matrix4 mOffset = Matrix4.Translation(nullVec);
			Matrix4 mOffsetInv = mOffset.Inverse();
			return rotMatrix * mOffsetInv * matrix * mOffset * Matrix4.Translation(moveVector);
		}

		protected override void DrawViewManLines2D(Graphics graphics, IViewMapGeo viewMap, Vector3 point, Line2List viewManLines)
		{
			if (baseObjects.Count > 0 && bMirrored)
			{
				if (baseObjects[0] is PsiModuleSymbol)	// ist vollig Wurst, welches Element im Gruppencursor gerade das Spiegeln aufgeruden hat, da es fr alle Elemente gltig ist...
				{
					ToolModule ctToolModule = Tool as ToolModule;
					if (ctToolModule != null)
					{
						// This local shadows the matrix field.
						Matrix4 matrix = GetMirrorMatrix2(ctToolModule);
						
						Line2List transLines = new Line2List();
						foreach (Line2 line2 in viewManLines)
						{
							Line2 line2T = new Line2(line2);
							line2T.Transform(matrix);
							transLines.Add(line2T);
						}

						base.DrawViewManLines2D(graphics, viewMap, point, transLines);
						return;
					}
				}
			}
			// Unmirrored cursors, other first objects and other tools draw the lines as given.
			base.DrawViewManLines2D(graphics, viewMap, point, viewManLines);
		}

		internal void MirrorX()
		{
			bMirrored = true;

			Vector3 refPointOnPlane = new Vector3();
			Plane plane = new Plane(new Vector3(0, 1, 0), refPointOnPlane);
			Matrix4 matrixMirror = new Matrix4();
			matrixMirror.InitMirrored(refPointOnPlane, plane.Normal);
			// Multiplying into the field makes successive mirror steps accumulate.
			matrix *= matrixMirror;
		}
		internal void MirrorY()
		{
			bMirrored = true;

			Vector3 refPointOnPlane = new Vector3();
			Plane plane = new Plane(new Vector3(1, 0, 0), refPointOnPlane);
			Matrix4 matrixMirror = new Matrix4();
			matrixMirror.InitMirrored(refPointOnPlane, plane.Normal);
			matrix *= matrixMirror;
		}
		/// <summary>
		/// The full placement of the dragged module: its matrix with its reference point moved to
		/// the origin, then mirrored, turned and moved as the cursor shows it.
		/// </summary>
		internal Matrix4 ModuleTransformToCenter(ToolModule ctToolModule)
		{
			// Only the first object's transformation is used, with its reference point moved to
			// the origin before the mirror, turn and move.
			Matrix4 transform = new Matrix4(((BaseObject)baseObjects[0]).Transformation.Matrix);
			transform *= Matrix4.Translation(-referencePoint);
			return transform * GetMirrorMatrix(ctToolModule);
		}
		internal Vector3 Move
		{
			get{ return moveVector; }
			set{ moveVector = value; }
		}
		internal double Angle
		{
			get{ return angle; }
			set{ angle = value; }
		}
		internal Matrix4 Matrix
		{
			get{ return matrix; }
		}
		internal bool Mirrored
		{
			get{ return bMirrored; }
			set{bMirrored = value; }

		}
	}
}
