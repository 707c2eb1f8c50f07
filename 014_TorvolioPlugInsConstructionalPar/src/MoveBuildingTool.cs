/*
 * Lets the user drag a whole building to a new place in the plan. The constructor gathers every
 * movable object of the building from all stories and foils. It then builds an outline from the
 * stories' contours, or from the constructional elements in a 2D view; without an outline the tool
 * ignores clicks. The reference point is either the centre of the outline's box or the first
 * clicked point. While the mouse moves, the vector from the reference point to the cursor is kept
 * with z held at 0 and shown in the options control. The next click moves all collected objects,
 * the building included, by that vector.
 */
using System;
using System.Collections.Generic;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyVisu.Public;
using MouseEventArgs = System.Windows.Forms.MouseEventArgs;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Elements;

namespace Torvolio.PlugIns.ConstructionalParts
{
	namespace Building
    {
		public class MoveBuildingTool : Tool
		{
			private readonly BBuilding building;
            private readonly BaseObjectCollList objects = new BaseObjectCollList();

            /// <summary>
            /// Rotation axis (z) and base direction (y), exposed through Axis and BaseAxis and read
            /// by CalculateAngle; neither is reassigned.
            /// </summary>
            private readonly Vector3 axis = new Vector3(0.0, 0.0, 1.0);
            private readonly Vector3 baseAxis = new Vector3(0.0, 1.0, 0.0);

            /// <summary>
            /// Null until the reference point is known, either from the outline's box centre in the
            /// constructor or from the first TransferPoint; the null checks on it tell these two
            /// phases apart.
            /// </summary>
            private Vector3 referencePoint;

            /// <summary>
            /// Updated in place by UpdateTranslation rather than replaced, so the object handed out
            /// by Translation keeps showing the current values.
            /// </summary>
            protected readonly Vector3 translation = new Vector3();
            /// <summary>
            /// Null when no outline could be built; TransferPoint then answers every click with
            /// Processing and does nothing else.
            /// </summary>
            private Poly3List outlines;

			public MoveBuildingTool(IViewMap viewMap, Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode, bool withReferencePoint)
				: base(doc, foil, undoText, cursor, exclusiveMode)
			{
				exclusivityMode	 = ExclusiveMode.ExclusiveOfRZ;	// set a base class variable
				startViewMap	 = viewMap;						// set a base class variable

				// For any other foil nothing is collected, outlines stays null and no cursor is
				// set here.
				if (this.foil is BFoilAEC)
				{
					BEnvironment env = AECManager.GetEnvironment(document);
					this.building = env.CurrentBuilding;

					// CollectObjects must run first, because CalculateOutlines falls back to the
					// collected objects' 2D polygons.
					this.CollectObjects();
                    this.CalculateOutlines();

					
					if (        withReferencePoint == false
					         && this.outlines != null)
					{
						Poly2List poly2List = new Poly2List();
						foreach (Poly3 poly3 in this.outlines)
						    poly2List.Add(new Poly2(poly3, Util.AxisType.axisZ) );

						// Centre of the projected outlines' box: a hull spanning x 0..10 and y
						// 0..6 gives (5, 3).
						Vector2 bbCenter = poly2List.GetBBox().GetCenter();
						this.referencePoint = new Vector3(bbCenter);
                        lastTransferPoint = new Vector3(this.referencePoint);

                        // set cursor
                        this.cursor = new CursorBaseObject(this, this.objects, this.referencePoint);

                        // Vectors for toggling
                        BBox3 ourBBox3 = new BBox3();
						// Only the first outline's box is used; on the convex hull path there is
						// exactly one outline.
						ourBBox3.AddBounds(this.outlines[0].GetBBox());
						Vector3 min = ourBBox3.min;
						Vector3 max = ourBBox3.max;

						// Each offset is the reference point minus a bottom corner of the box. If
						// one of them is the active ToggleOffset, UpdateTranslation yields cursor
						// minus that corner. With reference (5,3,0) and min (0,0,0) the offset is
						// (5,3,0), and p - (5,3,0) + (5,3,0) = p, which puts that corner on the
						// cursor.
						toggleOffsets.Add(this.referencePoint - new Vector3(min.x, min.y, min.z));
						toggleOffsets.Add(this.referencePoint - new Vector3(max.x, min.y, min.z));
						toggleOffsets.Add(this.referencePoint - new Vector3(max.x, max.y, min.z));
						toggleOffsets.Add(this.referencePoint - new Vector3(min.x, max.y, min.z));

						optionsControl	= new ToolMoveBuildingOptionsControl(this, false, false, true);
					}
					else
					{
                        // Standard cursor to select reference point
                        this.cursor = new CursorStandard(this, CursorStandard.CursorType.longCross);
                    }
				}
			}
			/// <summary>
			/// Gets the axis.
			/// </summary>
			public Vector3 Axis
			{
				get { return this.axis; }
			}
			/// <summary>
			/// Gets the base axis.
			/// </summary>
			public Vector3 BaseAxis
			{
				get { return this.baseAxis; }
			}
			/// <summary>
			/// Gets the start point.
			/// </summary>
			public Vector3 StartPoint
			{
				get { return this.referencePoint; }
			}
			/// <summary>
			/// Gets the current translation.
			/// </summary>
			public Vector3 Translation
			{
				get { return this.translation; }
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

				// First click while no reference point exists: fix it at the current point, then
				// build the same toggle offsets, options control and cursor as the constructor's
				// automatic path.
				if (this.referencePoint == null)
				{
					this.referencePoint = new Vector3(currentPoint);

					// Vectors for toggling
					BBox3 ourBBox3 = new BBox3();
					ourBBox3.AddBounds(this.outlines[0].GetBBox());
					Vector3 min = ourBBox3.min;
					Vector3 max = ourBBox3.max;

					toggleOffsets.Add(this.referencePoint - new Vector3(min.x, min.y, min.z));
					toggleOffsets.Add(this.referencePoint - new Vector3(max.x, min.y, min.z));
					toggleOffsets.Add(this.referencePoint - new Vector3(max.x, max.y, min.z));
					toggleOffsets.Add(this.referencePoint - new Vector3(min.x, max.y, min.z));

					this.optionsControl = new ToolMoveBuildingOptionsControl(this, false, false, true);

					UpdateAllViews(ViewUpdateReason.reasonAccu);

					this.cursor = new CursorBaseObject(this, this.objects, this.referencePoint);

					UpdateAllViews(ViewUpdateReason.reasonQuick);
					return Result.Processing;
				}
				else
				{
				    // Second click: the clicked point itself is not used; the objects move by the
				    // translation computed at the last mouse move, and the tool ends.
				    this.ApplyTranslation();
				    UpdateAllViews(ViewUpdateReason.reasonAccu);
					return Result.CalledEndToolAutomatically;
				}
			}
			/// <summary>
			/// Called by event OnMouseMove.
			/// </summary>
			/// 
			/// <param name="viewMap">the view map.</param>
			///
			/// <param name="sender">Source of the event</param>
			///
			/// <param name="e">Mouse event information</param>
			///
			/// <remarks>Redefiniert Torvolio.CyCore.Tools.Tool.</remarks>
			public override Result OnMouseMove(object sender, MouseEventArgs e, IViewMapGeo viewMap)
			{
				Result result = base.OnMouseMove(sender, e, viewMap);

				// Recomputed on every move; before a reference point exists UpdateTranslation
				// leaves the translation unchanged.
				this.UpdateTranslation(this.currentPoint);

				// The cast gives null until an options control of this type exists, and then no
				// values are pushed.
				ToolMoveBuildingOptionsControl control = this.optionsControl as ToolMoveBuildingOptionsControl;
				if (control != null)
				{
					control.CurrentDX = this.translation.x;
					control.CurrentDY = this.translation.y;
				}

				return result;
			}
			/// <summary>
			/// Sets the statusbar text.
			/// </summary>
			///
			/// <remarks>Implements Torvolio.CyCore.Tools.Tool.</remarks>
			public override void SetStatusbarText()
			{
				// Only the prompt for a reference point is set; once the point exists the status
				// text is left as it is.
				if (this.referencePoint == null)
				{
					Application.StatusbarText = ResourceHelper.GetString("strReferencePoint");
					return;
				}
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
					ApplyTranslation();

				// A finish that is not aborted always reports Processing; an aborted one passes on
				// the base class result.
				if (aborted == false)
					return Result.Processing;

				return result;
			}

			/// <summary>
			/// Returns the angle in radians, in the range 0 to 2π, between the base axis and the
			/// direction from the reference point to point, with the component along the axis
			/// removed. It returns 0 when there is no reference point or the direction is too
			/// short.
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
				// The value Normalize returns is compared with Epsilon, so a point on the
				// reference point yields 0 instead of a direction of no length.
				if (d.Normalize() < double.Epsilon)
					return 0.0;

				Vector3 crossProduct = this.axis.CrossProduct(this.baseAxis);
				// After normalizing, the dot product with the base axis is the cosine, so acos
				// gives 0..π; the sign test below extends this to the full turn.
				double ourAngle = Math.Acos(this.baseAxis.DotProduct(d));
				while (ourAngle < 0.0)
					ourAngle += Math.PI * 2.0;
				while (ourAngle > Math.PI * 2.0)
					ourAngle -= Math.PI * 2.0;
				if (ourAngle < double.Epsilon)
					return 0.0;
				// With axis z and base y, axis × baseAxis is (-1,0,0). A point one unit in +x
				// gives acos(0) = π/2, and since the dot with (1,0,0) is negative, the result
				// becomes 3π/2. A point one unit in -x stays at π/2.
				if (crossProduct.DotProduct(d) < 0.0)
					ourAngle = Math.PI * 2.0 - ourAngle;
				return ourAngle;
			}
			/// <summary>
			/// Calculates the outlines of the building.
			/// </summary>
			private void CalculateOutlines()
			{
			    // Every story's outline contours are pooled and reduced to their convex hull,
			    // stored as one polygon at z 0.0.
			    Poly2List ourPolyList = new Poly2List();
				for (int i = 0; i < building.Stories.Count; i++)
				{
					Poly2List storyOutlines = this.building.Stories[i].GetOutlineContours();
					if (storyOutlines != null && storyOutlines.Count > 0)
					    ourPolyList.AddRange(storyOutlines);
				}

				if (    ourPolyList.Count>0)
				{
				    this.outlines = new Poly3List();
				    this.outlines.Add(new Poly3(ourPolyList.ConvexHull(), 0.0));
				}
                else
				{
					// Fallback when no story has contours: one 2D polygon per collected
					// constructional element, built only in a 2D view; in any other view outlines
					// stays null.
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
			/// Moves the collected objects by the current translation.
			/// </summary>
			private void ApplyTranslation()
			{
				// View managers are switched off during the move and switched back on only if the
				// disable call returned true; the finally block does this even when MoveObjects
				// throws.
				bool active = document.DisableAllViewMans(ViewManEnableToggleFlags.DisableComponentManager);
				try
				{
				    int count = this.objects.Count;

                    // MoveObjects takes one vector per object; each entry is a separate copy of
                    // the same translation.
                    Vector3List translationList = new Vector3List(count);

				    for (int i = 0; i < count; i++)
				        translationList.Add(new Vector3(translation));

					document.MoveObjects(this.objects, translationList, true);
				}
				finally
				{
			        if (active == true)
				        document.EnableAllViewMans(true);
				}

			    UpdateAllViews(ViewUpdateReason.reasonAccu);
			}
			/// <summary>
			/// Collects the movable objects of the building.
			/// </summary>
			private void CollectObjects()
			{
				// fill our list with the objects
				this.objects.Clear();
				// Walks story, then foil, then object; every entry of a story's foil list is cast
				// to BFoil and then to BGroup.
				foreach (BStory story in this.building.Stories)
				{
					foreach (IBaseObject baseObject in story.Foils.BaseObjectList)
					{
						foreach (IBaseObject foilObject in ((BGroup)(BFoil)baseObject).BaseObjectList)
						{
							BaseObject theObject = (BaseObject)foilObject;
							AECElement aecElement = theObject as AECElement;

							// AEC elements that are part of a tree are left out.
							if (aecElement == null || aecElement.IsPartOfTree == false)
							{
								try
								{
									// test first for mutability
									if (    theObject.IsMutableBy(Modifications.MovedByPoints) == false
									     && theObject.IsMutableBy(Modifications.MovedByVectors) == false)
										continue;
									// then for parent
									BaseObject mutationParent = theObject.GetMutationParent(Modifications.Move);
									// An object is kept only if it can be moved by points or by
									// vectors. It is skipped when its move mutation parent can
									// itself be moved that way, leaving the parent to carry it.
									if (    mutationParent != null
									     && (mutationParent.IsMutableBy(Modifications.MovedByPoints) == true || mutationParent.IsMutableBy(Modifications.MovedByVectors) == true))
									{
										continue;
									}
									this.objects.Add(theObject);
								}
								catch(Exception e)
								{
									// A failing check is logged and only that object is left out;
									// collection goes on.
									Logging.Log(this, e);
								}
							}
						}
					}
				}

				// The building itself is always added last, after all story objects.
				this.objects.Add(this.building);
			}

            private void UpdateTranslation(Vector3 p)
            {
                // Before the reference point exists the translation is not touched.
                if (this.referencePoint == null)
                    return;

                // With a zero toggle offset, reference (5,3,0) and cursor (12,7,2) give (7,4,2);
                // the next line sets z to 0, so the move stays in the plan.
                this.translation.CopyValuesFrom(p - this.referencePoint + this.ToggleOffset);
                this.translation.z=0;
            }
        }
	}
}
