using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;


namespace Torvolio.CaltaRa.Model
{
	/// <summary>
	/// Tool that highlights the storey outline contour under the cursor and finishes with that
	/// contour as its result.
	/// </summary>
	public class ToolChooseContour : ToolOnePoint
	{
		protected CyMath.Collections.Poly2List outlineContours;
		protected int currentContour = -1;
		/// <summary>
		/// Used when no storey is found for the foil. OutlineContours is then null and every click
		/// fails.
		/// </summary>
		private readonly double applicableBottomZ = 0D;
		private readonly double applicableHeight = 2.8D;

		
		public ToolChooseContour(Document doc, BFoil foil, string undoText) :
			base(doc, foil, undoText, null, ExclusiveMode.Exclusive)
		{
			BStory storey = AECManager.GetStoryFromFoil(this.document, this.foil);
			if (storey != null)
			{	// If level is available we get its outline contours and
				// applicable level height
				outlineContours = storey.GetOutlineContours();
				this.applicableBottomZ = storey.Level;
				this.applicableHeight = storey.Height;
			}
			this.ToolConstraintStack.Push(new ToolConstraintChooseContour());
			this.cursor = new CursorChooseObject(this);
		}


		/// <summary>
		/// Gets the outline contours of the selected level.
		/// </summary>
		public CyMath.Collections.Poly2List OutlineContours
		{
			get
			{
				return this.outlineContours;
			}
		}


		/// <summary>
		/// Gets or sets the current level.
		/// </summary>
		internal int CurrentContour
		{
			get
			{
				return this.currentContour;
			}
			set
			{
				// Redraw happens only on change. GeometryRemoved makes the views drop the previous
				// highlight.
				if (this.currentContour != value)
				{	// Redraw level outline contour
					this.currentContour = value;
					this.UpdateAllViews(ViewUpdateReason.GeometryRemoved);
					this.UpdateCursor();
				}
			}
		}


		protected virtual void UpdateCursor()
		{
			this.Cursor.Lines3DClear();
			this.Cursor.Cursor3D = null;
			// Cursor geometry is cleared first, so an index of -1 (no contour under the cursor)
			// leaves no highlight.
			if (this.currentContour < 0 || outlineContours == null)
			{
				return;
			}
			CyMath.Geo3D.Poly3 p = new CyMath.Geo3D.Poly3(outlineContours[currentContour], applicableBottomZ);
			p.Closed = true;
			this.Cursor.Lines3DAddPoly(p);

			CySolid.Solid s = new CySolid.Solid();
			// Extrudes the outline upward by the storey height. For example, level 3.0 and height
			// 2.8 give a prism from 3.0 to 5.8.
			s.Sweep(p, new CyMath.Vector3(0, 0, this.applicableHeight), 0, 0, 0);
			CyVisu.Collections.IMaterialList mats = new CyVisu.Collections.MaterialList(1);
			CyVisu.Public.IMaterial m = CyVisu.Public.SceneManager.CreateBaseMaterial();
			m.BaseColor = new CyVisu.Color4(0, 1, 0);
			m.Transparency = 0.4;
			mats.Add(m);
			this.Cursor.Cursor3D = s.VisualizationObject(mats);

			CursorChooseObject cco = this.Cursor as CursorChooseObject;
			if(cco != null)
			{	// Position 2D text box below the face outline contour
				CyMath.Vector3 textPos = p.GetCenter();
				textPos.z = this.applicableBottomZ;
				cco.Pos3D.CopyValuesFrom(textPos);
			}
		}


		protected override Result TransferPoint(CyMath.Vector3 point)
		{
			// The base result is ignored; success depends only on a contour being under the point.
			base.TransferPoint(point);
			if (currentContour >= 0 && this.outlineContours != null)
			{	// Construction of gable foil has to be possible only if the gable contour
				// is available.
				resultingObject = this.outlineContours[this.currentContour];
				return Result.SuccessFinished;
			}
			// Clicking outside every contour fails and does not finish the tool.
			return Result.Failed;
		}


		public override void SetStatusbarText()
		{
			Application.StatusbarText = ResourceHelper.GetString("strStatusChooseContour");
		}

	}
}
