/*
 * Lets the user turn a whole building about the vertical axis. The constructor takes the building
 * from the foil's story, gathers every rotatable object of its stories and builds an outline. It
 * then either uses the outline's box centre as pivot or waits for a click to pick one. Mouse moves
 * recompute the cursor's angle around the pivot, measured from the y direction, and feed it to the
 * options control. The next click fixes the angle from the clicked point and has the document
 * rotate the collected objects; without an outline, clicks are ignored.
 */
using System;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;
using MouseEventArgs = System.Windows.Forms.MouseEventArgs;

namespace Torvolio.PlugIns.ConstructionalParts
{
	namespace Building
	{
		public class RotateBuildingTool : Tool
		{
			private BBuilding building;
			private BaseObjectCollList objects = new BaseObjectCollList();

			private readonly Vector3 axis = new Vector3(0.0, 0.0, 1.0);
			private readonly Vector3 baseAxis = new Vector3(0.0, 1.0, 0.0);

			/// <summary>
			/// Radians, set on mouse moves, through CurrentAngle and on the final click;
			/// ApplyRotation turns the objects by its negative.
			/// </summary>
			private double angle;
			/// <summary>
			/// Null until the pivot is known; TransferPoint, SetStatusbarText and CalculateAngle
			/// each branch on that.
			/// </summary>
			private Vector3 referencePoint;
			/// <summary>
			/// Null when no outline could be built, in which case TransferPoint does nothing but
			/// return Processing.
			/// </summary>
			private Poly3List outlines;

			public RotateBuildingTool(IViewMap viewMap, Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode, bool withReferencePoint)
				: base(doc, foil, undoText, cursor, exclusiveMode)
			{
				exclusivityMode	 = ExclusiveMode.ExclusiveOfRZ;	// set a base class variable
				startViewMap	 = viewMap;						// set a base class variable

				BFoilAEC aecFoil = this.foil as BFoilAEC;
				if (aecFoil != null)
				{
					this.building = aecFoil.Story.Building;

					// CollectObjects must come first, because the outline fallback reads the
					// collected objects.
					this.CollectObjects();
					this.CalculateOutlines();

					if (        withReferencePoint == false
						     && this.outlines != null)
					{
						Poly2List poly2List = new Poly2List();
						foreach (Poly3 poly3 in this.outlines)
						    poly2List.Add(new Poly2(poly3, Util.AxisType.axisZ));

						// Pivot at the centre of the outlines' box: a hull spanning x 0..10 and y
						// 0..6 gives (5, 3).
						Vector2 bbCenter = poly2List.GetBBox().GetCenter();
						this.referencePoint = new Vector3(bbCenter);
                        lastTransferPoint = new Vector3(this.referencePoint);

                        this.cursor = new RotateBuildingCursor(this, this.objects, this.outlines, this.referencePoint);
					}
					else
					{
						// Standard cursor to select reference point
                        this.cursor = new CursorStandard(this, CursorStandard.CursorType.longCross);
                    }

                    // Made here only for the automatic pivot, even when no outline exists;
                    // otherwise TransferPoint creates it after the pivot click.
                    if (!withReferencePoint)
					    optionsControl	= new ToolRotateOptionsControl(this);
				}
			}
			/// <summary>
			/// Gets the axis.
			/// </summary>
			///
			/// <value>
			/// the axis.
			/// </value>
			public Vector3 Axis
			{
				get { return this.axis; }
			}
			/// <summary>
			/// Gets the base axis.
			/// </summary>
			///
			/// <value>
			/// the base axis.
			/// </value>
			public Vector3 BaseAxis
			{
				get { return this.baseAxis; }
			}
			/// <summary>
			/// Gets the start point.
			/// </summary>
			///
			/// <value>
			/// the start point.
			/// </value>
			public Vector3 StartPoint
			{
				get { return this.referencePoint; }
			}

			/// <summary>
			/// Sets the current angle.
			/// </summary>
			///
			/// <value>
			/// the current angle.
			/// </value>
			public double CurrentAngle
			{
				set
				{
					// Only a change beyond NearEqual's tolerance stores the value and refreshes
					// the status bar.
					if (!Util.NearEqual(this.angle, value))
					{
						this.angle = value;
						SetStatusbarText();
					}
				}
			}
			/// <summary>
			/// Handles transfer point events.
			/// </summary>
			/// <param name="point">the point</param>
			/// <returns>
			/// the result.
			/// </returns>
			///
			/// <remarks>Implementes Torvolio.CyCore.Tools.Tool.</remarks>
			protected override Result TransferPoint(Vector3 point)
			{
				// call base class method
				base.TransferPoint(point);

				if (this.outlines == null)
				    return Result.Processing;

				// First click while no pivot exists: fix it at the current point and switch to the
				// rotation cursor.
				if (this.referencePoint == null)
				{
					this.referencePoint = new Vector3(currentPoint);

					this.optionsControl = new ToolRotateOptionsControl(this);

					UpdateAllViews(ViewUpdateReason.reasonAccu);

					this.cursor = new RotateBuildingCursor(this, this.objects, this.outlines, this.referencePoint);

					UpdateAllViews(ViewUpdateReason.reasonQuick);
					return Result.Processing;
				}
				else
				{
				    // Second click: the angle is taken from the clicked point itself, not from the
				    // last mouse move, before the objects are turned and the tool ends.
				    this.angle = CalculateAngle(point);
				    this.ApplyRotation();
				    return Result.CalledEndToolAutomatically;
				}
			}
			/// <summary>
			/// Called by event OnMouseMove.
			/// </summary>
			///
			/// <param name="viewMap">the view map.</param>
			/// <param name="sender">Source of the event</param>
			/// <param name="e">Mouse event information</param>
			///
			/// <remarks>Redefiniert Torvolio.CyCore.Tools.Tool.</remarks>
			public override Result OnMouseMove(object sender, MouseEventArgs e, IViewMapGeo viewMap)
			{
				Result result = base.OnMouseMove(sender, e, viewMap);

				// Recomputed on every move; it stays 0 while there is no pivot.
				this.angle = CalculateAngle(this.currentPoint);
				ToolRotateOptionsControl control = this.optionsControl as ToolRotateOptionsControl;
				if (control != null)
				    control.CurrentAngle = this.angle;
				return result;
			}
			/// <summary>
			/// Sets the statusbar text.
			/// </summary>
			///
			/// <remarks>Implements Torvolio.CyCore.Tools.Tool.</remarks>
			public override void SetStatusbarText()
			{
				if (this.referencePoint == null)
				{
					Application.StatusbarText = ResourceHelper.GetString("strReferencePoint");
					return;
				}
				// Shown in degrees rounded to one place, so an angle of π/2 shows as 90.
				double degrees = Util.Round(Util.RadiansToDegrees(this.angle), 1);
				Application.StatusbarText = string.Format("{0}: {1} °", ResourceHelper.GetString("strStatusToolAngle"), degrees);
			}
			/// <summary>
			/// Called by Torvolio.CyCore.Tools.Tool.Start () and by Torvolio.CyCore.Tools.Tool.End ().
			/// </summary>
			///
			/// <param name="aborted">aufgrund des Aufrufs von Torvolio.CyCore.Tools.Tool.End</param>
			///
			/// <returns>the result</returns>
			///
			/// <remarks>Redefiniert Torvolio.CyCore.Tools.Tool.</remarks>
			public override Result Finish(bool aborted)
			{
				// super
				Result result = base.Finish(aborted);

				// post-process
				if (        aborted == false
				         && ToolStack.Kind(result) == ToolStack.Kind(Result.CalledEndToolAutomatically))
					ApplyRotation();

				// A finish that is not aborted always reports Processing; an aborted one passes on
				// the base class result.
				if (aborted == false)
					return Result.Processing;

				return result;
			}

			/// <summary>
			/// Same computation as in MoveBuildingTool: radians from the y direction around the
			/// pivot, from 0 up to 2π. A point two units in -y gives acos(-1) = π, and since its
			/// dot with (-1,0,0) is 0, it stays π.
			/// </summary>
			public double CalculateAngle(Vector3 point)
			{
				if (this.referencePoint == null || this.axis == null || this.baseAxis == null)
					return 0.0;

				Vector3 d = point - this.referencePoint;
				if (this.axis.NearEqual(Vector3.unitX) == true)
					d.x = 0.0;
				else if (this.axis.NearEqual(Vector3.unitY) == true)
					d.y = 0.0;
				else if (this.axis.NearEqual(Vector3.unitZ) == true)
					d.z = 0.0;
				if (d.Normalize() < double.Epsilon)
					return 0.0;

                Vector3 crossProduct = this.axis.CrossProduct(this.baseAxis);
				double ourAngle = Math.Acos(this.baseAxis.DotProduct(d));
				while (ourAngle < 0.0)
					ourAngle += Math.PI * 2.0;
				while (ourAngle > Math.PI * 2.0)
					ourAngle -= Math.PI * 2.0;
				if (ourAngle < double.Epsilon)
					return 0.0;
				if (crossProduct.DotProduct(d) < 0.0)
					ourAngle = Math.PI * 2.0 - ourAngle;
				return ourAngle;
			}
			/// <summary>
			/// Calculates the outlines of the building.
			/// </summary>
			private void CalculateOutlines()
			{
			    // Every story's contours are pooled and reduced to one convex hull polygon at z
			    // 0.0.
			    Poly2List ourPolyList = new Poly2List();
				for (int i = 0; i < building.Stories.Count; i++)
				{
					Poly2List storyOutlines = this.building.Stories[i].GetOutlineContours();
					if (storyOutlines != null && storyOutlines.Count != 0)
					    ourPolyList.AddRange(storyOutlines);
				}

				if (ourPolyList.Count>0)
				{
				    this.outlines = new Poly3List();
				    this.outlines.Add(new Poly3(ourPolyList.ConvexHull(), 0.0));
				}
                else
				{
					// Fallback without story contours: one 2D polygon per collected constructional
					// element, only in a 2D view; in any other view outlines stays null.
					ViewMan2D vm = startViewMap.ViewMan as ViewMan2D;
					if (vm != null)
					{
						this.outlines = new Poly3List();
						foreach (IBaseObject baseObject in this.objects)
						{
							BConstructionalElement ce = baseObject as BConstructionalElement;
							if (ce != null)
							    this.outlines.Add(new Poly3(ce.GetPoly2D(vm)));
						}
					}
				}
			}
			/// <summary>
			/// Rotates the collected objects by the current angle.
			/// </summary>
			private void ApplyRotation()
			{
				// A near-zero angle skips the document call and the view refresh entirely.
				if (Math.Abs(this.angle) < double.Epsilon)
				    return;

				// View managers are re-enabled only if this call returned true, and the finally
				// block does so even when RotateObjects throws.
				bool active=document.DisableAllViewMans(ViewManEnableToggleFlags.DisableComponentManager);
                try
                {
                    // The objects turn about the pivot around z by the negated angle, the same
                    // sign the cursor's preview uses.
                    document.RotateObjects(this.objects, this.referencePoint, this.axis, -this.angle, true, false, ResourceHelper.GetString("strBuilding"));
                }
                finally
                {
                    if (active==true)
                        document.EnableAllViewMans(true);
                }

			    UpdateAllViews(ViewUpdateReason.reasonAccu);
			}
			/// <summary>
			/// Collects the rotatable objects of the building.
			/// </summary>
			private void CollectObjects()
			{
				// fill our list with the objects
				this.objects.Clear();
				// Same walk as in MoveBuildingTool, but it tests Modifications.Rotate, has no
				// exception handling and does not add the building itself.
				foreach (BStory story in this.building.Stories)
				{
					foreach (IBaseObject baseObject in story.Foils.BaseObjectList)
					{
						foreach (IBaseObject foilObject in ((BGroup)(BFoil)baseObject).BaseObjectList)
						{
							BaseObject theObject = (BaseObject)foilObject;
							AECElement aecElement = theObject as AECElement;

							if (aecElement == null || aecElement.IsPartOfTree == false)
							{
								// test first for mutability
								if (theObject.IsMutableBy(Modifications.Rotate) == false)
									continue;
								// then for parent
								BaseObject mutationParent = theObject.GetMutationParent(Modifications.Rotate);
								// Skipped when the rotate mutation parent is itself rotatable,
								// leaving the parent to carry it.
								if (mutationParent != null && mutationParent.IsMutableBy(Modifications.Rotate) == true)
									continue;
								this.objects.Add(theObject);
							}
						}
					}
				}
			}
		}
	}
}
