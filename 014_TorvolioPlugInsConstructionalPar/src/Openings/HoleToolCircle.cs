/*
 * Creates a circular opening in a wall or ceiling from two clicked points: Points[0] is the
 * centre, and its distance to Points[1] is the radius. The insertion object is set from outside
 * through CurrentInsertionObject and copied into insertionObject on every click. Once the base
 * circle tool reports a finish, the radius is validated, an elliptic contour with equal radii is
 * built and HoleToolUtil.CreateAndInsertHole inserts it. The clicked points are cleared
 * afterwards, so the tool is ready for the next circle.
 */
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Collections;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

using Application = Torvolio.CyCore.Application;
using Cursor = Torvolio.CyCore.Cursors.Cursor;

namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
	/// <summary>
	/// Represents a tool to create a circle shaped opening.
	/// </summary>
   public class HoleToolCircle
      : ToolCircle, IHoleTool
   {
      /// <summary>
      /// Chooses between the wall and ceiling branches in the constructor and in TransferPoint, and
      /// picks both the constraint and the base properties list.
      /// </summary>
      private HoleType holeType;
		private BasePropertiesCollList baseProps;
		private BConstructionalElement insertionObject;
		/// <summary>
		/// Written only through the CurrentInsertionObject setter; TransferPoint reads it and
		/// copies it into insertionObject.
		/// </summary>
		private BConstructionalElement firstTryInsertionObject;

		/// <summary>
		/// Constructs a tool to create a circular shaped opening.
		/// </summary>
		/// <param name="doc">Reference to document.</param>
		/// <param name="foil">Reference to foil to create the tool in.</param>
		/// <param name="undoText">Undo text.</param>
		/// <param name="cursor">Used cursor.</param>
		/// <param name="exclusiveMode">Exclusive mode of the tool.</param>
		/// <param name="holeType">Hole type.</param>
		public HoleToolCircle (Document doc, BFoil foil, string undoText,
            Cursor cursor, ExclusiveMode exclusiveMode, HoleType holeType)
			: base(doc, foil, undoText, cursor, exclusiveMode, 2, ToolCircle.CircleType.Diametral, false)
		{
			restrictToWorkingPlane = false;
         this.holeType = holeType;
         switch (holeType)
         {
            case HoleType.Wall:
               Tool.EnsureVisibiliy (Application.ActiveView, typeof (BaseWall));
               break;

            case HoleType.Ceiling:
               Tool.EnsureVisibiliy (Application.ActiveView, typeof (BaseCeiling));
               break;
         }

			// Pushes a HoleToolConstraint for this hole type onto ToolConstraintStack.
			ToolConstraintStack.Push(new HoleToolConstraint(holeType));

			// When no entry is registered, a single default entry is added, so the list holds at
			// least one item after construction.
			baseProps = Application.BaseProps.FindBasePropertiesList(typeof(BaseHole), (int)holeType);
			if (baseProps.Count == 0)
			{
				Logging.Log(this, "HoleToolCircle", "No base properties registered!", LoggingType.ErrorDebug);
				baseProps.Add(new BaseHoleProperties(HoleType.Ceiling));
			}

			insertionObject = null;
			firstTryInsertionObject = null;

			// Without a supplied cursor, the tool falls back to its default cursor.
			if (cursor == null)
			{
				CreateDefaultCursor();
			}
		}

		#region Operations

		/// <summary>
		/// Transfers the clicked point to the tool.
		/// </summary>
		/// <param name="point">Clicked point.</param>
		/// <returns>Result of the operation.</returns>
		protected override Tool.Result TransferPoint(Vector3 point)
		{
			// A first click with no insertion object is rejected with a message and no point is
			// stored.
			if ((Count == 0) && (firstTryInsertionObject == null))
			{
            MessageBox.Show(Application.MDIWindow, ResourceHelper.GetString ("msgHoleWithoutInsertionObject"),
               ResourceHelper.GetString ("strHoleHowCircle"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				return Tool.Result.None;
			}

			// The setter can change or clear the object between clicks, so the latest value is
			// taken on each click.
			insertionObject = firstTryInsertionObject;

			// There is an insertion object available. Transfer the point.
			Tool.Result result = base.TransferPoint(point);

			// Compares only the result kinds, so any finish-kind result from the base tool
			// triggers hole creation.
			if (ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.Finish))
			{
				// If the object was cleared before the finishing click, both points are discarded
				// and the circle starts over.
				if (insertionObject == null)
				{
               MessageBox.Show(Application.MDIWindow, ResourceHelper.GetString ("msgHoleWithoutInsertionObject"),
                  ResourceHelper.GetString ("strHoleHowCircle"), MessageBoxButtons.OK, MessageBoxIcon.Error);
					Points.Clear();
					Count = 0;
					return Tool.Result.None;
				}

            BaseCeiling ceiling = null;
            BaseWall wall = null;

				switch (holeType)
				{
					case HoleType.Wall:
						wall = insertionObject as BaseWall;
						break;

					case HoleType.Ceiling:
						ceiling = insertionObject as BaseCeiling;
						break;
				}

				// For example, a centre of (0,0,0) and a second point of (3,4,0) give a radius of
				// 5.
				double radius = Points[0].GetDistanceTo (Points[1]);

            // Builds a check circle around the reference normal for the hole type and rejects it
            // when the radius fails validation, discarding both points.
            Circle3 check =  new Circle3 (Points[0], radius, HoleToolUtil.RefNormal (holeType, insertionObject, null));
            if (check.UserValidation (Circle3.UserValidationFlags.VALIDATION_NORMAL_RADIUS, true) == false)
            {// The circle is too small.
               Points.Clear ();
               Count = 0;
               return Tool.Result.None;
            }

            // The view plane is passed only when the current view is 2D; otherwise it stays null.
            Plane viewPlane = null;
            ViewMan2D view2D = currentViewMap.ViewMan as ViewMan2D;
				if (view2D != null)
				{
               viewPlane = view2D.ViewPlane;
            }

            // The contour origin is moved back by one radius on both axes, so radius 5 gives an
            // origin of (-5,-5).
            BaseOpeningElementContour oc = new BaseOpeningElementContour ();
            oc.Origin.x = -radius;
            oc.Origin.y = -radius;
            oc.AddEllipse (radius, radius);

				switch (holeType)
				{
					case HoleType.Wall:
                  // If the object is not a wall, no hole is created, but the points are still
                  // cleared below.
                  if (wall != null)
                  {
                     HoleToolUtil.CreateAndInsertHole (document, foil, undoText, wall, oc, Points[0], baseProps, holeType, viewPlane);
                  }
						break;

					case HoleType.Ceiling:
                  if (ceiling != null)
                  {
                     HoleToolUtil.CreateAndInsertHole (document, foil, undoText, ceiling, oc, Points[0], baseProps, holeType, viewPlane);
                  }
						break;

					// Other hole types reset the points and return the base result instead of
					// None.
					default:
						Points.Clear ();
						Count = 0;
						return result;
				}

				Points.Clear ();
				Count = 0;

				return Tool.Result.None;
			}

			// Intermediate clicks that do not finish the circle report None.
			return Tool.Result.None;
		}

		#endregion

		#region Properties

		/// <summary>
		/// List of used base properties.
		/// </summary>
		public override BasePropertiesCollList Properties
		{
			// Returns the list found or filled in the constructor.
			get
			{
				return baseProps;
			}
		}

		/// <summary>
		/// Current insertion object.
		/// </summary>
		public BConstructionalElement CurrentInsertionObject
		{
			// Returns the pending object set from outside, not the copy used during the current
			// click.
			get
			{
				return firstTryInsertionObject;
			}
			set
			{
				firstTryInsertionObject = value;
			}
		}

		#endregion
	}
}
