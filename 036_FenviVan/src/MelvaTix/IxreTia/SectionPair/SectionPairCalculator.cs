/*
 * Builds a two-dimensional cross-section drawing of a roof from a left and a right Section, or
 * from a single Section, and adds it to sketchDynamic. The drawing covers creases with their
 * rafters, purlins, battens, tie pieces, eaves caps, ceiling, wall and dimension lines.
 * CreateSectionPair drives the work in a fixed order. It clears the sketch and stores the
 * highlight indices, then builds a computed parent-roof calculator for a shed dormer, then runs
 * ComputeSection, which fixes crease widths where the two rafter axes meet. Finally it draws the
 * dormer's back section and calls DrawSectionPair. All state lives in public fields, and the right
 * section is drawn mirrored. The protected virtual Draw* methods are the points where a subclass
 * can change how each primitive is drawn.
 */
using System;
using System.IO;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyRoof;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Sketches;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI;
using FenviVan.MelvaTix;

namespace FenviVan.MelvaTix.IxreTia.SectionPair
{
	/// <summary>
	/// State is held in public fields, so callers can set sections and flags directly before
	/// calling ComputeSection or CreateSectionPair.
	/// </summary>
	public class SectionPairCalculator
	{
		#region constructors

		/// <summary>
		/// Leaves both sections null, so ComputeSection returns false until mSecLeft or mSecRight
		/// is assigned.
		/// </summary>
		public SectionPairCalculator()
			: base()
		{
		}

		/// <summary>
		/// Only stores the references: unlike the three-argument constructor it does not call Init,
		/// set Mirroring or set a roof, so mTheRoofBuffer stays null.
		/// </summary>
		public SectionPairCalculator(Section secLeft, Section secRight)
			: base()
		{
			mSecLeft = secLeft;
			mSecRight = secRight;
		}

		/// <summary>
		/// Calls Init on each section with its partner and sets Mirroring false on the left and
		/// true on the right; the mirrored flag is what makes later drawing code flip the right
		/// section horizontally.
		/// </summary>
		public SectionPairCalculator(Section secLeft, Section secRight, Elements.Roof.BaseRoofShape roof)
		{
			mSecLeft = secLeft;
			mSecRight = secRight;
			mDormerWithShed = false;
			mDormerOffset = new Vector2();

			// Here both fields refer to the same roof object; only the copy constructor gives
			// mTheRoofBuffer a separate clone of the parent roof.
			mTheRoofBuffer = roof;
			mTheParentRoofRef = roof;

			if (secLeft != null)
			{
				mSecLeft.Init(mSecRight);
				mSecLeft.Mirroring = false; // neumethode ins Section verschieben
			}
			if (secRight != null)
			{
				mSecRight.Init(mSecLeft);
				mSecRight.Mirroring = true; // neumethode ins Section verschieben
			}
		}

		/// <summary>
		/// Deep copy: it clones the sections, the parent roof with its children and the dormer
		/// parent section, but shares the parent roof reference itself.
		/// </summary>
		public SectionPairCalculator(SectionPairCalculator source)
		{
			if (source.mSecLeft != null)
				mSecLeft = (Section)source.mSecLeft.Clone();
			if (source.mSecRight != null)
				mSecRight = (Section)source.mSecRight.Clone();

			mTheParentRoofRef = source.mTheParentRoofRef;
			if (mTheParentRoofRef != null)
			{
				// The clone becomes the buffer that NeedComputeSectionSurface and
				// GetHipCreaseWidthFromSurface search by BaseObjectReference, so it is passed
				// together with the original roof and the cloned sections to
				// GetSectionGuidsFromClonedRoof.
				mTheRoofBuffer = mTheParentRoofRef.CloneWithChildren(null, true, null, true) as Elements.Roof.BaseRoofShape;
				Elements.Roof.BaseRoofShape.GetSectionGuidsFromClonedRoof(mTheParentRoofRef, mSecLeft, mSecRight, mTheRoofBuffer);
			}

			if (source.mDormerParentSection != null)
				mDormerParentSection = (Section)source.mDormerParentSection.Clone();

			mDormerWithShed = source.mDormerWithShed;

			// Links the two new clones to each other explicitly, so each cloned section's
			// OppoSection is the other clone.
			if (mSecLeft != null && mSecRight != null)
			{
				mSecLeft.OppoSection = mSecRight;
				mSecRight.OppoSection = mSecLeft;
			}
			mCeilingHeight = source.mCeilingHeight;
			// Keeps a null offset null and otherwise stores a clone, so the copy never shares the
			// Vector2 instance.
			mDormerOffset = source.mDormerOffset == null ? null : source.mDormerOffset.Clone() as Vector2;
			mSetStandards = source.mSetStandards;
			mSectionExchanged = source.mSectionExchanged;
		}

		#endregion constructors

		#region drawing methods shortcuts

		/// <summary>
		/// Shortcut for a solid, one-unit-wide outline.
		/// </summary>
		private void DrawPolyline(Poly2 polyLineSrc, Color col, bool transparent)
		{
			DrawPrimitive(polyLineSrc, col, 1, PenStyle.Solid, transparent);
		}

		private void DrawPolyline(Poly2 polyLineSrc, Color col, float BorderWidth, bool transparent)
		{
			DrawPrimitive(polyLineSrc, col, BorderWidth, PenStyle.Solid, transparent);
		}

		/// <summary>
		/// Adds a filled polygon to sketchDynamic, returning early when poly is null. When
		/// transparent, the fill alpha drops to 110 and the border becomes black at alpha 160; for
		/// example, Orange (255,165,0) becomes (110,255,165,0). Otherwise the border is opaque
		/// black. Any exception, including one from a polygon with fewer than two points, goes to
		/// Globals.ShowError.
		/// </summary>
		protected virtual void DrawPrimitive(Poly2 poly, Color col, float BorderWidth, PenStyle penStyle, bool transparent)
		{
			try
			{
				if (poly == null) return;

				SketchPolygon polylineSketch = new SketchPolygon(sketchDynamic, poly);
				Color BorderColor = Color.Black;

				if (transparent)
				{
					col = Color.FromArgb(110, col.R, col.G, col.B);
					BorderColor = Color.FromArgb(160, 000, 000, 000);
				}

				polylineSketch.Filling.FillColor = col;
				polylineSketch.Filling.BackColor = col;

				polylineSketch.LineProps.Width = BorderWidth;
				polylineSketch.LineProps.PenStyle = penStyle;
				polylineSketch.LineProps.LineColor = BorderColor;

                // The dialog page linked to the primitive is read from the second point's Tag,
                // which is why DrawTieUnderRidge nulls those tags and DrawTie copies them onto
                // clipped results.
                var userElement = poly.Points[1].Tag as CyUserDialogPage;
                sketchDynamic.AddPrimitive(polylineSketch, userElement);
			}
			catch (Exception e)
			{
				Globals.ShowError(e);
			}
		}

		/// <summary>
		/// Draws the two diagonals 0–2 and 1–3 as black lines, marking a purlin cross-section with
		/// an X; it needs at least four points and does nothing for a polygon whose area is under
		/// 0.00001.
		/// </summary>
		void DrawCrossOverPolyline(Poly2 polyLineSrc, bool transparent)
		{
			if (Util.Abs(polyLineSrc.Area) < 0.00001)
				return;
			Poly2 left = new Poly2();
			left.Points.Add(new Vector2(polyLineSrc.Points[0]));
			left.Points.Add(new Vector2(polyLineSrc.Points[2]));
			DrawPolyline(left, Color.Black, transparent);

			Poly2 right = new Poly2();
			right.Points.Add(new Vector2(polyLineSrc.Points[1]));
			right.Points.Add(new Vector2(polyLineSrc.Points[3]));
			DrawPolyline(right, Color.Black, transparent);
		}

		/// <summary>
		/// Draws the jamb wall as a rectangle 4.0 high and JambWallDistance wide at the origin,
		/// mirrored for the right section. When the section has exactly one crease and no opposite
		/// section, it also draws two light-grey lines and three dotted red markers. The lines are
		/// 3 units long and start at the crease's LayerDistance minus Projection: with
		/// LayerDistance 2 and Projection 0.5 they run from x 1.5 to 4.5, one at y 4.0 and one at y
		/// 0.5.
		/// </summary>
		void DrawJamb(Section sec)
		{
			double jambDist = sec.JampSillProps.JambWallDistance;
			double length = 4.0;

			Poly2 jambWallPoly = new Poly2();
			jambWallPoly.Points.Add(new Vector2(0, 0));
			jambWallPoly.Points.Add(new Vector2(0, length));
			jambWallPoly.Points.Add(new Vector2(jambDist, length));
			jambWallPoly.Points.Add(new Vector2(jambDist, 0));
			PairMath.MirroringHor(sec.Mirroring, sec.MirrorPosition, jambWallPoly);
			DrawPolyline(jambWallPoly, Color.LightGray, false);

			if (sec.RoofCreases.Count == 1 && sec.OppoSection == null)
			{
				double crPointX = (sec.RoofCreases[0] as Crease).LayerDistance;
				double Projection = (sec.RoofCreases[0] as Crease).Projection;
				Vector2 aboveP1 = new Vector2(crPointX - Projection, 4.0);
				Vector2 downP1 = new Vector2(crPointX - Projection, 0.5);
				Vector2 downP2 = new Vector2(3 + (crPointX - Projection), 0.5);
				Vector2 aboveP2 = new Vector2(3 + (crPointX - Projection), 4.0);

				Poly2 aboveFalseT = new Poly2();
				aboveFalseT.Points.Add(aboveP1);
				aboveFalseT.Points.Add(aboveP2);
				PairMath.MirroringHor(sec.Mirroring, sec.MirrorPosition, aboveFalseT);
				DrawPolyline(aboveFalseT, Color.LightGray, false);

				Poly2 downFalseT = new Poly2();
				downFalseT.Points.Add(downP1);
				downFalseT.Points.Add(downP2);
				PairMath.MirroringHor(sec.Mirroring, sec.MirrorPosition, downFalseT);
				DrawPolyline(downFalseT, Color.LightGray, false);


				// Verglasung
				Poly2 leftBorderOvrd = new Poly2();
				Poly2 middleBorderOvrd = new Poly2();
				Poly2 rightBorderOvrd = new Poly2();

				leftBorderOvrd.Points.Add(new Vector2(aboveP2.x, aboveP2.y + 0.5));
				leftBorderOvrd.Points.Add(new Vector2(aboveP2.x, aboveP2.y - 0.5));
				PairMath.MirroringHor(sec.Mirroring, sec.MirrorPosition, leftBorderOvrd);
				DrawPrimitive(leftBorderOvrd, Color.Red, 1, PenStyle.Dot, false);

				// This marker is centred at y = (4.0 − 0.5) / 2 = 1.75, so it spans 1.25 to 2.25;
				// the other two span one unit around y 4.0 and y 0.5.
				middleBorderOvrd.Points.Add(
					 new Vector2(aboveP2.x, (aboveP2.y - downP2.y) / 2 + 0.5));
				middleBorderOvrd.Points.Add(
					 new Vector2(aboveP2.x, (aboveP2.y - downP2.y) / 2 - 0.5));
				PairMath.MirroringHor(sec.Mirroring, sec.MirrorPosition, middleBorderOvrd);
				DrawPrimitive(middleBorderOvrd, Color.Red, 1, PenStyle.Dot, false);

				rightBorderOvrd.Points.Add(new Vector2(downP2.x, downP2.y + 0.5));
				rightBorderOvrd.Points.Add(new Vector2(downP2.x, downP2.y - 0.5));
				PairMath.MirroringHor(sec.Mirroring, sec.MirrorPosition, rightBorderOvrd);
				DrawPrimitive(rightBorderOvrd, Color.Red, 1, PenStyle.Dot, false);
			}
		}

		/// <summary>
		/// Labels a crease's pitch angle beside its rafter, so the rafter polygon must already be
		/// in sketchDynamic. The rafter line runs from point 0 to the last point, or to point 1 for
		/// a verge. Its midpoint is projected onto a parallel line, which is offset by rafter
		/// height + 0.2·factor for a mirrored section and by −0.6·factor otherwise. The angle label
		/// is placed at that projected point. Zero-length rafters get no label.
		/// </summary>
		protected virtual void CreateCreasePitch(Crease cr, double measureFaktor)
		{
			try
			{
				Poly2 rafterPolyView = PairMath.FindPolygonInSketch(sketchDynamic, cr);
				if (rafterPolyView == null) return;

				int ind2 = rafterPolyView.Points.Count - 1;
				if (cr.IsVerge) ind2 = 1;

				Vector2 p1 = rafterPolyView.Points[0];
				Vector2 p2 = rafterPolyView.Points[ind2];
				Line2 rafterLine = new Line2(p1, p2);

				if (Util.Abs(rafterLine.Length) < 0.00001)
					return;

				Vector2 cPoint = new Vector2(p1.x + (p2.x - p1.x) / 2, p1.y + (p2.y - p1.y) / 2);
				if ((cr.ParentSection as Section).Mirroring)
					rafterLine = rafterLine.CreateParallel(cr.Rafter.Height + 0.2 * measureFaktor);
				else
					rafterLine = rafterLine.CreateParallel(-0.6 * measureFaktor);

				Vector2 projCPoint = new Vector2(rafterLine.PerpendicularPoint(cPoint));

                PairMath.DrawMeasureAngel(sketchDynamic, cr.Pitch, 0, projCPoint, cr.Tag as CyUserDialogPage);
			}
			catch (Exception e)
			{
				Globals.ShowError(e);
			}
		}

		/// <summary>
		/// Adds dimension lines at three depths below y = 0. The ceiling width sits at −1.4·factor,
		/// the section width at −1·factor and each crease's width at −0.6·factor. The ceiling width
		/// comes from the left section, or from the right when the left is null; with neither,
		/// nothing is drawn. The factor comes from PairMath.GetMeasureFaktor of that width. Each
		/// crease's pitch label is added too, so this must run after the rafters are drawn.
		/// </summary>
		protected virtual void CreateConstMeasure(double xOffset)
		{
			try
			{
				double xmax = 0;
				if (mSecLeft != null)
					xmax = mSecLeft.CeilingWidth;
				else if (mSecRight != null)
					xmax = mSecRight.CeilingWidth;
				else
					return;
				double measureFaktor = PairMath.GetMeasureFaktor(xmax);
				Line2 measSample = new Line2(new Vector2(xOffset, 0), new Vector2(xmax + xOffset, 0));
                PairMath.DrawMeasureLength(sketchDynamic, measSample, -1.4 * measureFaktor, false, (mSecLeft != null ? mSecLeft.Tag : mSecRight.Tag) as CyUserDialogPage);

				if (mSecLeft != null)
				{
					CreateCreasePitch(mSecLeft.EavesCapCrease, measureFaktor);

					Line2 sec = new Line2(new Vector2(xOffset, 0), new Vector2(mSecLeft.SectionWidth + xOffset, 0));
					PairMath.DrawMeasureLength(sketchDynamic, sec, -1 * measureFaktor, false, mSecLeft.Tag as CyUserDialogPage);

					// Left creases are chained left to right from xOffset: widths 2 and 3 with
					// xOffset 0 give measures 0–2 and 2–5.
					double xOrig = 0;
					foreach (RoofCrease Rcr in mSecLeft.RoofCreases)
					{
						Crease cr = (Crease)Rcr;
						Crease Crsaved = cr;

						Line2 crMeas = new Line2(
							 new Vector2(xOffset + xOrig + 0, 0),
							 new Vector2(xOffset + xOrig + cr.SectionWidth, 0)
						);
                        PairMath.DrawMeasureLength(sketchDynamic, crMeas, -0.6 * measureFaktor, false, cr.Tag as CyUserDialogPage);
						xOrig += cr.SectionWidth;

						if (Crsaved != null)
							CreateCreasePitch(Crsaved, measureFaktor);
					}
				}

				if (mSecRight != null)
				{
					CreateCreasePitch(mSecRight.EavesCapCrease, measureFaktor);

					// The right section's width is measured back from its CeilingWidth, without
					// xOffset.
					Line2 sec = new Line2(
						 new Vector2(mSecRight.CeilingWidth - mSecRight.SectionWidth, 0),
						 new Vector2(mSecRight.CeilingWidth, 0)
					);
                    PairMath.DrawMeasureLength(sketchDynamic, sec, -1 * measureFaktor, false, mSecRight.Tag as CyUserDialogPage);

					// Right creases are chained right to left from the right CeilingWidth; with no
					// left section xOrig stays 0, so they are measured leftward from x = 0.
					double xOrig = 0;
					if (mSecLeft != null)
						xOrig = mSecRight.CeilingWidth;

					foreach (RoofCrease Rcr in mSecRight.RoofCreases)
					{
						Crease cr = (Crease)Rcr;
						Crease Crsaved = cr;

						Line2 crMeas = new Line2(
							 new Vector2(xOrig - cr.SectionWidth, 0),
							 new Vector2(xOrig, 0)
						);
                        PairMath.DrawMeasureLength(sketchDynamic, crMeas, -0.6 * measureFaktor, false, cr.Tag as CyUserDialogPage);
						xOrig -= cr.SectionWidth;

						if (Crsaved != null)
							CreateCreasePitch(Crsaved, measureFaktor);
					}
				}
			}
			catch (Exception e)
			{
				Globals.ShowError(e);
			}
		}

		/// <summary>
		/// Draws the ridge tie piece only when both the straps and the ridge purlin are to be
		/// created.
		/// </summary>
		void DrawTieUnderRidge(Section sec, bool transparent)
		{
			if (sec == null)
				return;
			if (!sec.RidgeStraps.Create || !sec.RidgePurlin.ToCreate)
				return;

			Poly2 tiePiecePoly = sec.RidgeStraps.CreateTiePiecePoly(0.0, false, null, null, null);
			if (tiePiecePoly == null)
				return;
			PairMath.MirroringHor(sec.Mirroring, sec.MirrorPosition, tiePiecePoly);

			// Clearing the tags makes DrawPrimitive attach no dialog page to this tie piece.
			tiePiecePoly.Points[0].Tag = null; //Zuschnittstegmaá autom. Darstellung no
			tiePiecePoly.Points[1].Tag = null;

			// For the above or default location the tie piece is cut to the overlap with the last
			// crease's ridge purlin polygon, and only the first resulting contour is drawn.
			if (sec.RidgeStraps.Location == eTiePieceLocation.eAbove || sec.RidgeStraps.Location == eTiePieceLocation.eDefault)
			{
				TemplatePurlin createdPurlin = null;
				Poly2Ex polyEx1 = null;
				Poly2 finalPoly = null;


				Crease lastCr = sec.LastCrease;
				createdPurlin = sec.RidgePurlin;
				polyEx1 = new Poly2Ex(lastCr.GetPurlinPoly(createdPurlin, lastCr, true));

				finalPoly = new Poly2(new Poly2Ex(Poly2Clipper.Clip(Poly2Clipper.OperationType.eIntersection, new Poly2Ex(tiePiecePoly), new Poly2Ex(polyEx1))).Contours[0]);
				DrawPolyline(finalPoly, Color.Gold, transparent);
				return;
			}
			DrawPolyline(tiePiecePoly, Color.Gold, transparent);
		}

		/// <summary>
		/// Draws the ridge tie piece uncut through the DrawTiePiece hook, after checking each link
		/// of sec, RidgePurlin, RidgeStraps, Create and ToCreate; exceptions are logged, not shown.
		/// </summary>
		void DrawTieUSingle(Section sec)
		{
			try
			{
				if (sec != null)
				{
					if (sec.RidgePurlin != null)
					{
						if (sec.RidgeStraps != null)
						{
							if (sec.RidgeStraps.Create)
							{
								if (sec.RidgePurlin.ToCreate)
								{
									Poly2 tiePiecePoly = sec.RidgeStraps.CreateTiePiecePoly(0.0, false, null, null, null);
                                    PairMath.MirroringHor(sec.Mirroring, sec.MirrorPosition, tiePiecePoly);
									DrawTiePiece(tiePiecePoly, false, sec.RidgeStraps);
								}
							}
						}
					}
				}
			}
			catch (Exception e)
			{
                Logging.Log(this, e.StackTrace, LoggingType.Error);
			}
		}

		/// <summary>
		/// Draws the tie pieces of every non-verge crease opaque through DrawTiePiece; the three
		/// drill lists are created only to satisfy CreateTiePiecePoly and are discarded.
		/// </summary>
		void DrawTieUnder(Section sec)
		{
			if (sec == null)
				return;

			foreach (RoofCrease Rcr in sec.RoofCreases)
			{
				Crease cr = (Crease)Rcr;
				if (!cr.IsVerge)
				{
					foreach (TiePiece E in cr.TiePieces)
					{
						Poly2 drawTiePoly = E.CreateTiePiecePoly(sec.MirrorPosition, sec.Mirroring, new Poly2List(), new Poly2List(), new Poly2List());
						DrawTiePiece(drawTiePoly, false, E);
					}
				}
			}
		}

		/// <summary>
		/// Draws each non-verge crease's tie pieces, followed by their rafter drills, drills toward
		/// the rafter, and purlin drills.
		/// </summary>
		void DrawTie(Section sec, bool transparent)
		{
			if (sec == null)
				return;

			foreach (RoofCrease Rcr in sec.RoofCreases)
			{
				Crease cr = (Crease)Rcr;
				if (!cr.IsVerge)
				{
					foreach (TiePiece E in cr.TiePieces)
					{
						Poly2List rafterDrillPolys = new Poly2List();
						Poly2List drillsToRafter = new Poly2List();
						Poly2List purlinDrillPolys = new Poly2List();
						Poly2 poly = E.CreateTiePiecePoly(sec.MirrorPosition, sec.Mirroring, rafterDrillPolys, drillsToRafter, purlinDrillPolys);

						// && binds tighter than ||, so eAbove alone enters the clip branch while
						// eDefault also needs PurlinIndex > -1.
						if (E.Location == eTiePieceLocation.eAbove || E.Location == eTiePieceLocation.eDefault && E.PurlinIndex > -1)
						{
							TemplatePurlin createdPurlin1 = null;
							TemplatePurlin createdPurlin2 = null;
							Poly2Ex polyEx1 = null;
							Poly2 finalPoly = null;

							// The tie piece is first cut to the overlap with its own purlin,
							// mirrored like the parent section; when the opposite crease and
							// purlin are found, the result is cut again by the opposite purlin.
							createdPurlin1 = cr.Purlins[E.PurlinIndex];
							Poly2 polyOfPurlin = cr.GetPurlinPoly(createdPurlin1, cr, false);
							PairMath.MirroringHor((cr.ParentSection as Section).Mirroring, (cr.ParentSection as Section).MirrorPosition, polyOfPurlin);
							polyEx1 = new Poly2Ex(polyOfPurlin);
							finalPoly = new Poly2(new Poly2Ex(Poly2Clipper.Clip(Poly2Clipper.OperationType.eIntersection, new Poly2Ex(poly), new Poly2Ex(polyEx1))).Contours[0]);

							int oppCrIndx = E.FindOppositeCreaseIndex();
							if (oppCrIndx > -1)
							{
								int oppPrIndx = E.FindOppositePurlinIndex(sec.OppoSection.RoofCreases[oppCrIndx] as Crease);
								if (oppPrIndx > -1)
								{
									createdPurlin2 = sec.OppoSection.RoofCreases[oppCrIndx].Purlins[oppPrIndx];
									Crease oppCr = sec.OppoSection.RoofCreases[oppCrIndx] as Crease;
									Poly2 polyOfOppPurlin = oppCr.GetPurlinPoly(createdPurlin2, oppCr, false);
									PairMath.MirroringHor((oppCr.ParentSection as Section).Mirroring, (oppCr.ParentSection as Section).MirrorPosition, polyOfOppPurlin);
									polyEx1 = new Poly2Ex(polyOfOppPurlin);
									finalPoly = new Poly2Ex(Poly2Clipper.Clip(Poly2Clipper.OperationType.eIntersection, new Poly2Ex(finalPoly), new Poly2Ex(polyEx1))).Contours[0];
								}
							}

							// Clipping produces new points, so the original tags of points 0 and 1
							// are restored; DrawPrimitive reads the dialog page from point 1.
							finalPoly.Points[0].Tag = poly.Points[0].Tag;
							finalPoly.Points[1].Tag = poly.Points[1].Tag;

							DrawPolyline(finalPoly, Color.Gold, transparent);
						}
						else
							DrawPolyline(poly, Color.Gold, transparent);

						DrawRafterDrill(rafterDrillPolys, transparent, E);
						DrawRafterDrill(drillsToRafter, transparent, E);
						foreach (Poly2 purlinDrillPoly in purlinDrillPolys)
							DrawPurlinDrill(purlinDrillPoly, transparent, E);
					}
				}
			}
		}

		protected virtual void DrawTiePiece(Poly2 tiePiecePoly, bool transparent, TiePiece tieP)
		{
			DrawPolyline(tiePiecePoly, Color.Gold, transparent);
		}

		protected virtual void DrawPurlinDrill(Poly2 purlinDrillPoly, bool transparent, TiePiece tp)
		{
			DrawPolyline(purlinDrillPoly, Color.Black, 2F, transparent);
		}

		/// <summary>
		/// The first drill polygon is filled white and every later one black.
		/// </summary>
		protected virtual void DrawRafterDrill(Poly2List rafterDrillPolys, bool transparent, TiePiece tp)
		{
			Color faceDrillColor = Color.White;
			foreach (Poly2 rafterDrillPoly in rafterDrillPolys)
			{
				DrawPolyline(rafterDrillPoly, faceDrillColor, transparent);
				faceDrillColor = Color.Black;
			}
		}

		/// <summary>
		/// A projection edge is drawn only when the edge is enabled and the inferior purlin is of
		/// location type eAbove; Create fills the edge outline and two screw-hole polygons, which
		/// are drawn afterwards.
		/// </summary>
		void DrawProjectEdge(Section sec, bool transparent)
		{
			if (sec == null)
				return;
			if ((sec.Edge.CreateProjectionEdge) && (sec.InferiorPurlin.LocationType == ePurlinLocationType.eAbove))
			{
				Poly2 projectEdgePoly = new Poly2();
				Poly2 screwHole1 = new Poly2();
				Poly2 screwHole2 = new Poly2();
				sec.Edge.Create(projectEdgePoly, ref screwHole1, ref screwHole2, sec.Mirroring, sec.MirrorPosition);

				DrawProjectionEdge(projectEdgePoly, transparent, sec.Edge);
				DrawEdgeBolt(screwHole1, transparent, sec.Edge);
				DrawEdgeBolt(screwHole2, transparent, sec.Edge);
			}
		}

		protected virtual void DrawProjectionEdge(Poly2 edgePoly, bool transparent, ProjectionEdge edge)
		{
			DrawPolyline(edgePoly, Color.Orange, transparent);
		}

		protected virtual void DrawEdgeBolt(Poly2 edgeBoltPoly, bool transparent, ProjectionEdge edge)
		{
			DrawPolyline(edgeBoltPoly, Color.Black, transparent);
		}

		/// <summary>
		/// Draws the ridge purlin from the last crease's purlin polygon, then its diagonal cross
		/// through DrawCrossOverPolyline.
		/// </summary>
		void DrawRidgePurlin(Section sec, Color col, bool transparent)
		{
			if (sec == null)
				return;
			if (!sec.RidgePurlin.ToCreate)
				return;

			TemplatePurlin createdPurlin = sec.RidgePurlin;
			if (!createdPurlin.ToCreate)
				return;

			Crease lastCr = sec.RoofCreases[sec.RoofCreases.Count - 1] as Crease;
			Poly2 createdPurlinPoly = new Poly2();
			createdPurlinPoly = lastCr.GetPurlinPoly(createdPurlin, lastCr, true);
			DrawRidgePurlin(createdPurlinPoly, col, transparent, createdPurlin);
			DrawCrossOverPolyline(createdPurlinPoly, transparent);
		}

		protected virtual void DrawRidgePurlin(Poly2 purlinPoly, Color col, bool transparent, TemplatePurlin purlin)
		{
			DrawPolyline(purlinPoly, col, transparent);
		}

		/// <summary>
		/// Draws one crease. A verge crease shows only its rafter. Other creases show purlins,
		/// rafter, optional double-roof rafter and battens. For the last crease the opposite
		/// section's last crease is passed in, so the rafter and double roof are shaped against it.
		/// </summary>
		void DrawSinglePitch(Section sec, int CreIndex, Color col, bool transparent)
		{
			try
			{
				Section s = sec;
				if (s == null) return;
				Crease cr = s.RoofCreases[CreIndex] as Crease;
				Crease oppCr = null;

				Poly2 rafter = new Poly2();
				Poly2 ridgeInclRaftPoly = new Poly2();
				Poly2List purlinPolys = new Poly2List();
				Poly2List lathingPolys = new Poly2List();

				if (cr.IsVerge)
				{
					cr.CreateRafterView(s.MirrorPosition, s.Mirroring, rafter, 0, oppCr);
					DrawRafter(rafter, col, transparent, cr);
					return;
				}

				if (CreIndex + 1 == s.RoofCreases.Count) // i.e. last crease
				{
					if(s.OppoSection!=null)
						oppCr = s.OppoSection.LastCrease;
				}

				cr.CreateRafterView(s.MirrorPosition, s.Mirroring, rafter, 0, oppCr);
				cr.CreatePurlinPolys(s.MirrorPosition, s.Mirroring, purlinPolys);

				cr.Battens.Create(s.MirrorPosition, s.Mirroring, lathingPolys);
				cr.CreateDoubleRoofView(s.MirrorPosition, s.Mirroring, ridgeInclRaftPoly, 0, oppCr);

				// Two passes over the purlin polygons add eAbove purlins before the rafter and
				// eBelow purlins after it. In crease 0 the first polygon is the inferior purlin,
				// and purlinCounter2 indexes cr.Purlins for the rest. With polygons [inferior, a,
				// b], a maps to Purlins[0] and b maps to Purlins[1]. In later creases polygon n
				// maps to Purlins[n].
				int purlinCounter1 = 0; int purlinCounter2 = 0;
				foreach (Poly2 p in purlinPolys)
				{
					if (CreIndex == 0 && purlinCounter1 == 0)
					{
						if (s.InferiorPurlin.BurrType == ePurlinBurrType.eAbove)
						{
							DrawInferiorPurlin(p, transparent, p.Points[0].Tag as TemplatePurlin);
							DrawCrossOverPolyline(p, transparent);
						}
						purlinCounter1++;
					}
					else
					{
						if (cr.Purlins[purlinCounter2].BurrType == ePurlinBurrType.eAbove)
						{
							DrawCentrePurlin(p, transparent, p.Points[0].Tag as TemplatePurlin);
							DrawCrossOverPolyline(p, transparent);
						}
						purlinCounter2++;
						purlinCounter1++;
					}
				}

				DrawRafter(rafter, col, transparent, cr);
				if (cr.WithDoubleRoof)
					DrawDoubleRafter(ridgeInclRaftPoly, col, transparent, cr);

				purlinCounter1 = 0; purlinCounter2 = 0;
				foreach (Poly2 p in purlinPolys)
				{
					if (CreIndex == 0 && purlinCounter1 == 0)
					{
						if (s.InferiorPurlin.BurrType == ePurlinBurrType.eBelow)
						{
							DrawInferiorPurlin(p, transparent, p.Points[0].Tag as TemplatePurlin);
							DrawCrossOverPolyline(p, transparent);
						}
						purlinCounter1++;
					}
					else
					{
						if (cr.Purlins[purlinCounter2].BurrType == ePurlinBurrType.eBelow)
						{
							DrawCentrePurlin(p, transparent, p.Points[0].Tag as TemplatePurlin);
							DrawCrossOverPolyline(p, transparent);
						}
						purlinCounter2++;
						purlinCounter1++;
					}
				}
				DrawLathing(lathingPolys, transparent, cr.Battens);
			}
			catch (Exception e)
			{
				Globals.ShowError(e);
			}
		}

		protected virtual void DrawRafter(Poly2 rafterPoly, Color rafterColor, bool transparent, Crease rafter)
		{
			DrawPolyline(rafterPoly, rafterColor, transparent);
		}

		protected virtual void DrawDoubleRafter(Poly2 rafterPoly, Color rafterColor, bool transparent, Crease rafter)
		{
			DrawPolyline(rafterPoly, rafterColor, transparent);
		}

		protected virtual void DrawCentrePurlin(Poly2 purlinPoly, bool transparent, TemplatePurlin purlin)
		{
			DrawPolyline(purlinPoly, Color.Orange, transparent);
		}

		/// <summary>
		/// A degenerate inferior purlin with area under 0.00001 is not drawn.
		/// </summary>
		protected virtual void DrawInferiorPurlin(Poly2 purlinPoly, bool transparent, TemplatePurlin purlin)
		{
			if (Util.Abs(purlinPoly.Area) >= 0.00001)
				DrawPolyline(purlinPoly, Color.Orange, transparent);
		}

		protected virtual void DrawLathing(Poly2List lathingPolys, bool transparent, Battens lathing)
		{
			foreach (Poly2 p in lathingPolys)
			{
				DrawPolyline(p, Color.Orange, transparent);
			}
		}

		/// <summary>
		/// sec must be non-null here; the eaves cap is drawn only when CreateEavesCap is set, as a
		/// light-yellow rafter with its battens.
		/// </summary>
		void DrawEavesCap(Section sec, bool transparent)
		{
			if (!sec.EavesCapCrease.CreateEavesCap)
				return;
			Poly2 eavesCapPoly = new Poly2();
			Poly2List eavesCapBat = new Poly2List();
			sec.EavesCapCrease.CreateRafterView(sec.MirrorPosition, sec.Mirroring, eavesCapPoly, 0, null);

			sec.EavesCapCrease.Battens.Create(sec.MirrorPosition, sec.Mirroring, eavesCapBat);
			DrawRafter(eavesCapPoly, Color.LightYellow, transparent, sec.EavesCapCrease);
			DrawLathing(eavesCapBat, transparent, sec.EavesCapCrease.Battens);
		}


		/// <summary>
		/// Builds the ceiling as a band below y = 0: width 8 and height 0.25 give (0,−0.25), (0,0),
		/// (8,0), (8,−0.25). A width under 0.00001 draws nothing.
		/// </summary>
		void DrawCeiling(double sectionWidth, double sectionHeight, bool transparent)
		{
			if (Util.Abs(sectionWidth) < 0.00001)
				return;
			Poly2 ceilingPoly = new Poly2();
			ceilingPoly.Points.Add(new Vector2(0, -sectionHeight));
			ceilingPoly.Points.Add(new Vector2(0, 0));
			ceilingPoly.Points.Add(new Vector2(sectionWidth, 0));
			ceilingPoly.Points.Add(new Vector2(sectionWidth, -sectionHeight));
			DrawCeiling(ceilingPoly, transparent, new Vector2(sectionWidth, sectionHeight));
		}

		protected virtual void DrawCeiling(Poly2 ceilingPoly, bool transparent, Vector2 size)
		{
			DrawPolyline(ceilingPoly, Color.LightGray, transparent);
		}

		/// <summary>
		/// Draws the jamb for a section whose single crease is a verge, then the supporting wall,
		/// unless SuppHeight is negative. With eDefault the wall is a rectangle of jambDist by
		/// SuppHeight. With eAbove it is a five-point outline, and any other location type leaves
		/// the outline empty.
		/// </summary>
		void DrawSectionWall(Section sec, bool transparent)
		{
			if (sec == null)
				return;
			if (sec.RoofCreases.Count == 1 && sec.RoofCreases[0].IsVerge)
				DrawJamb(sec);

			double jambDist = sec.JampSillProps.JambWallDistance;
			double suppHeight = sec.InferiorPurlin.SuppHeight;
			if (suppHeight < 0)
				return;

			ePurlinLocationType locationType = sec.InferiorPurlin.LocationType;
			double purlinAngle = sec.InferiorPurlin.AngleX;
			double groundDist = sec.InferiorPurlin.GroundDist;
			Poly2 wallPoly = new Poly2();

			switch (locationType)
			{
				case ePurlinLocationType.eDefault:
					wallPoly.Points.Add(new Vector2(0, 0));
					wallPoly.Points.Add(new Vector2(0, suppHeight));
					wallPoly.Points.Add(new Vector2(jambDist, suppHeight));
					wallPoly.Points.Add(new Vector2(jambDist, 0));
					break;
				case ePurlinLocationType.eAbove:
				{
					double pitchAngle = purlinAngle;
					// purlinAngle minus 90 degrees; the 100-unit lines only need to be long enough
					// to meet the wall and ground lines.
					double perpAngle = Util.DegreesToRadians(Util.RadiansToDegrees(purlinAngle) - 90);
					Line2 innerLine = new Line2(0, 0, 0, 100);
					Line2 outerLine = new Line2(jambDist, 0, jambDist, 100);
					Line2 groundLine = new Line2(0, 0, 100, 0);
					Line2 pitchLine = new Line2(groundDist, suppHeight, groundDist + 100 * Util.Cos(pitchAngle), suppHeight + 100 * Util.Sin(pitchAngle));
					Line2 perpLine = new Line2(groundDist, suppHeight, groundDist + 100 * Util.Cos(perpAngle), suppHeight + 100 * Util.Sin(perpAngle));
					Vector2 intersection = new Vector2();
					Vector2List wallPoints = new Vector2List();

					// The outline runs from the support point along the perpendicular to the outer
					// wall, down to the ground, across to the inner wall and up to the pitch line.
					// Each intersection is copied because IntersectLine keeps writing into the
					// same vector.
					wallPoints.Add(new Vector2(groundDist, suppHeight));
					perpLine.IntersectLine(outerLine, intersection);
					wallPoints.Add(new Vector2(intersection));
					outerLine.IntersectLine(groundLine, intersection);
					wallPoints.Add(new Vector2(intersection));
					innerLine.IntersectLine(groundLine, intersection);
					wallPoints.Add(new Vector2(intersection));
					innerLine.IntersectLine(pitchLine, intersection);
					wallPoints.Add(new Vector2(intersection));

					for (int i = 0; i < 5; i++)
						wallPoly.Points.Add(new Vector2(wallPoints[i].x, wallPoints[i].y));
					break;
				}
			}

			PairMath.MirroringHor(sec.Mirroring, sec.MirrorPosition, wallPoly);
			// A shed dormer's wall is always drawn transparent.
			if (mDormerWithShed)
				transparent = true;
			DrawWall(wallPoly, transparent, jambDist);
		}

		protected virtual void DrawWall(Poly2 wallPoly, bool transparent, double size)
		{
			DrawPolyline(wallPoly, Color.LightGray, transparent);
		}

		/// <summary>
        /// function <c>DrawSection</c> draws the given Section-instance "sec".
		/// </summary>
		void DrawSection(Section sec, bool transparent, bool enableActiveTracking)
		{
			if (sec == null)
				return;

			if (!sec.Mirroring)
			{
				DrawTieUnder(sec);
				if (sec.OppoSection != null)
					DrawTieUnder(sec.OppoSection);
			}

			if (!sec.Mirroring)
			{
				DrawTieUSingle(sec);
			}

			if (mSetStandards)
			{
				DrawRidgePurlin(sec, Color.Orange, transparent);
			}

			if (((sec.RidgePurlin.BurrType == ePurlinBurrType.eNone) && enableActiveTracking) && (!sec.Mirroring) && (sec.OppoSection != null))
			{
				DrawRidgePurlin(sec, Color.Orange, transparent);
			}

			// The highlight index is −1 for none; otherwise that crease is skipped in the loop and
			// drawn after it in Yellow, or in LightYellow when transparent.
			int currentHightLightedIndx = -1;
			if (!sec.Mirroring)
				currentHightLightedIndx = mLeftHighlightedIndex;
			else
				currentHightLightedIndx = mRightHighlightedIndex;

			for (int i = 0; i < sec.RoofCreases.Count; i++)
			{
				if (i != currentHightLightedIndx)
					DrawSinglePitch(sec, i, Color.LightYellow, transparent);
			}

			if (currentHightLightedIndx != -1)
			{
				if (!transparent)
					DrawSinglePitch(sec, currentHightLightedIndx, Color.Yellow, transparent);
				else
					DrawSinglePitch(sec, currentHightLightedIndx, Color.LightYellow, transparent); //Not to show in RoofCreasePurlinDlg
			}

			DrawProjectEdge(sec, transparent); //After completing rafters, gableline & Co

			if (sec.Mirroring && (sec.OppoSection != null))
			{
				if ((sec.OppoSection.RidgePurlin.BurrType == ePurlinBurrType.eBelow) && enableActiveTracking)
					DrawRidgePurlin(sec.OppoSection, Color.Orange, transparent);
			}

			if ((enableActiveTracking) && (!sec.Mirroring))
			{
				DrawTieUnderRidge(sec, transparent);
			}

			if (sec.Mirroring && (sec.OppoSection != null))
			{
				DrawTieUnderRidge(sec.OppoSection, transparent);
			}

			DrawTie(sec, transparent);
			if (sec.Mirroring && (sec.OppoSection != null))
			{
				DrawTie(sec.OppoSection, transparent);
			}

			DrawEavesCap(sec, transparent);

			DrawSectionWall(sec, transparent);
		}

		/// <summary>
        /// function <c>DrawSectionPair</c> draws all rafters of section pair. the result of drawing will be
		/// stored in sketchDynamic.
		/// </summary>
		protected void DrawSectionPair()
		{
			if (mDormerWithShed)
			{
				mSecLeft.DrawOffset = DormerOffsetX;
			}
			else
				DrawCeiling(mSecLeft.CeilingWidth, mCeilingHeight, false);
			DrawSection(mSecLeft, false, true);
			DrawSection(mSecRight, false, true);
			CreateConstMeasure(mSecLeft.DrawOffset);
		}

		/// <summary>
		/// Sections count as equal when their crease counts match and every crease's LayerHeight
		/// and Pitch differ by at most 0.0001.
		/// </summary>
		private bool CompareSectionWithSectionClone(Section sec1, Section sec2)
		{
			if (sec1.RoofCreases.Count != sec2.RoofCreases.Count)
				return false;

			for (int i = 0; i < sec1.RoofCreases.Count; i++)
			{
				Crease cr1 = sec1.RoofCreases[i] as Crease;
				Crease cr2 = sec2.RoofCreases[i] as Crease;

				if (Util.Abs(cr1.LayerHeight - cr2.LayerHeight) > 0.0001)
					return false;
				if (Util.Abs(cr1.Pitch - cr2.Pitch) > 0.0001)
					return false;
			}
			return true;
		}

		/// <summary>
		/// Returns true only when the matching section in mTheRoofBuffer differs from sec. It
		/// returns false when standards are set, no clone is found, the two are equal, or an
		/// exception is thrown, including a null mTheRoofBuffer.
		/// </summary>
		private bool NeedComputeSectionSurface(Section sec)
		{
			try
			{
				if (mSetStandards)
					return false;

				Elements.Roof.BaseRoofSection clonedSection = mTheRoofBuffer.FindRoofSection(sec.BaseObjectReference, true);
				if (clonedSection == null)
					return false;

				Section clonedSecData = new Section(clonedSection.SectionProperties.Data.ReferenceEdge, false);
				clonedSection.CreateAndFillSectionData(ref clonedSecData);
				if (CompareSectionWithSectionClone(sec, clonedSecData))
					return false;

				return true;
			}
			catch (Exception e)
			{
                Logging.Log(null, e.StackTrace, LoggingType.Error);
				return false;
			}
		}

		/// <summary>
		/// Returns the crease's width as the largest positive distance of any of its surface points
		/// from the cloned section's reference edge; surface points 0, 2.1 and 3.4 away give 3.4.
		/// The default 4.5 is returned when there is no roof buffer, no section, no crease at
		/// CreaseIndex, no positive distance, or on an exception. As a side effect it copies the
		/// cloned crease's CreaseReference onto cr.
		/// </summary>
		double GetHipCreaseWidthFromSurface(Crease cr)
		{
			double hipWidth = 4.5;
			double dist = -1;
			if (mTheRoofBuffer == null)
				return hipWidth;

			try
			{
				Elements.Roof.BaseRoofSection clonedSection = mTheRoofBuffer.FindRoofSection((mSecLeft != null ? mSecLeft : mSecRight).BaseObjectReference);

				if (clonedSection == null)
					return hipWidth;

				BaseObjectCollList creaseBaseObjList = clonedSection.FindChildren(typeof(Elements.Roof.BaseRoofCrease), false);
				if (creaseBaseObjList.Count < 1)
					return hipWidth;
				if (cr.CreaseIndex >= creaseBaseObjList.Count)
					return hipWidth;
				Elements.Roof.BaseRoofCrease clonedCrease = creaseBaseObjList[cr.CreaseIndex] as Elements.Roof.BaseRoofCrease;
				cr.CreaseReference = clonedCrease.CreaseProperties.Data.CreaseReference;
				Vector2 hipPoint = new Vector2();
				Line2 baseLine = new Line2(clonedSection.SectionProperties.Data.ReferenceEdge);

				foreach (Poly3 pole in cr.GetSurfaces())
				{
					foreach (Vector3 p in (pole as CyRoofSurface).Points)
					{
						CyRoofEdge edge = (CyRoofEdge)p;
						hipPoint.x = edge.x;
						hipPoint.y = edge.y;

						double tmpDist = baseLine.GetDistanceTo(hipPoint);
						// Points at zero or negative distance never count toward the width.
						if (tmpDist <= 0) continue;

						if ((tmpDist > 0) && (tmpDist > dist))
							dist = tmpDist;
					}
				}

				if (dist > 0)
					hipWidth = dist;
				return hipWidth;
			}
			catch (Exception e)
			{
                Logging.Log(null, e.StackTrace, LoggingType.Error);
				return hipWidth;
			}
		}

		/// <summary>
		/// Only for a shed dormer with a parent section. It clones the parent section and its
		/// opposite and links the clones to each other. It then builds and computes a calculator
		/// for them on mTheRoofBuffer. In every other case it returns null.
		/// </summary>
		protected SectionPairCalculator CreateParentRoofSection()
		{
			if (!mDormerWithShed || mDormerParentSection == null)
				return null;
			Section parentSec0 = mDormerParentSection.Clone() as Section;
			Section parentSec1 = null;

			if (parentSec0.OppoSection != null)
			{
				parentSec1 = parentSec0.OppoSection.Clone() as Section;
				parentSec0.OppoSection = parentSec1;
				parentSec1.OppoSection = parentSec0;
			}

			SectionPairCalculator parentRoof = new SectionPairCalculator(parentSec0, parentSec1, mTheRoofBuffer);
			parentRoof.ComputeSection();
			return parentRoof;
		}

		/// <summary>
		/// Draws only the parent roof's left section, with its ceiling, transparent behind the
		/// dormer.
		/// </summary>
		protected void CreateBackSectionForDormer(SectionPairCalculator parentRoof)
		{
			if (parentRoof == null)
				return;
			DrawCeiling(parentRoof.mSecLeft.SectionWidth, mCeilingHeight, true);
			DrawSection(parentRoof.mSecLeft, true, true);
		}

		/// <summary>
        /// function <c>CreateSectionPair</c> creates a pair of sections. result of creating could be view in sketchDynamic.
		/// The parent roof section is only created for a dormer; otherwise it is null and no back section is drawn.
		/// </summary>
		public virtual void CreateSectionPair(int LeftHighlightCreaseIndex, int RightHighlightCreaseIndex)
		{
			try
			{
				sketchDynamic.Clear(false);
				sketchDynamic.DecimalPlaces = 3;
				mLeftHighlightedIndex = LeftHighlightCreaseIndex;
				mRightHighlightedIndex = RightHighlightCreaseIndex;

				// ComputeSection for the roof which this dormer stands on
				SectionPairCalculator parentRoof = CreateParentRoofSection();
				ComputeSection(parentRoof); //Also with Dormer

				// show the drawing of base section under the dormer section, only for dormer
				CreateBackSectionForDormer(parentRoof);

				DrawSectionPair();
				sketchDynamic.ZoomAll(20);
			}
			catch (Exception e)
			{
                Logging.Log(null, e.StackTrace, LoggingType.Error);
			}
		}

		/// <summary>
        /// function <c>ComputeSection</c> calculates data for CreateSectionPair().
		/// 1a. cutting of two section if not dormer, 1b. in dormer only one without computing of intesection
		/// 2. correct Length of section if autolength is fixed.
		/// </summary>
		public bool ComputeSection()
		{
			// mNeedComputeSurfaces starts true and is recomputed only in the single-section
			// branch.
			try
			{
				mNeedComputeSurfaces = true;
				if (mSecLeft == null && mSecRight == null)
					return false;

				if (mSecLeft != null && mSecRight != null)
				{
					mSecLeft.SetParents();
					mSecLeft.CalcCreases();
					mSecRight.SetParents();
					mSecRight.CalcCreases();

					// To get lengths of sections under condition of
					// AutoSectionWidth is set, and to check and then correct sections.
					double ridgeDist = mSecLeft.CeilingWidth;
					Crease creLeft = mSecLeft.LastCrease;
					Crease creRight = mSecRight.LastCrease;
					if (creLeft.IsVerge && creRight.IsVerge)
						return false;

					Line2 axisLeft, axisRight;
					Vector2 intersection;
					double intersectionX = 0, ridgeHight = 0;

					double rafLeftLastLayerX = 0;
					if (creLeft.IsVerge)
						rafLeftLastLayerX = creLeft.LayerDistance;

					//RafterLine of crease on left Section
					axisLeft = new Line2();
					axisLeft.p1.y = creLeft.LayerHeight;
					axisLeft.p1.x = rafLeftLastLayerX;
					axisLeft.p2.x = axisLeft.p1.x + 100 * Util.Cos(creLeft.Pitch);
					axisLeft.p2.y = axisLeft.p1.y + 100 * Util.Sin(creLeft.Pitch);
					// A verge axis is replaced by a parallel at distance −Overhang.
					if (creLeft.IsVerge)
						axisLeft.CreateParallel(-creLeft.Overhang, axisLeft);

					//  calculate distance between creases on right and left sections 
					double rafRigtLastLayerX = ridgeDist;
					if (creRight.IsVerge)
						rafRigtLastLayerX = rafRigtLastLayerX - creRight.LayerDistance;

					//RafterLine of crease on right Section
					axisRight = new Line2();
					axisRight.p1.y = creRight.LayerHeight;
					axisRight.p1.x = rafRigtLastLayerX;
					axisRight.p2.x = axisRight.p1.x - 100 * Util.Cos(creRight.Pitch);
					axisRight.p2.y = axisRight.p1.y + 100 * Util.Sin(creRight.Pitch);
					if (creRight.IsVerge)
						axisRight.CreateParallel(-creRight.Overhang, axisRight);

					intersection = new Vector2();
					axisLeft.IntersectLine(axisRight, intersection);

					bool withLengthReplace = false;
					intersectionX = intersection.x;
					// Widths are replaced only when the meeting point lies strictly between the
					// two creases' layer distances and the left section has AutoSectionWidth.
					if ((intersectionX > creLeft.LayerDistance) &&
						(intersectionX < ridgeDist - creRight.LayerDistance))
						if ((creLeft.ParentSection as Section).AutoSectionWidth)
							withLengthReplace = true;

					if (withLengthReplace)
					{
						if ((creLeft.ParentSection as Section).AutoSectionWidth)
						{
							creLeft.SectionWidth = intersection.x - creLeft.LayerDistance;
							creRight.SectionWidth = ridgeDist - intersection.x - creRight.LayerDistance;
							creLeft.ComputeHeight();
							creRight.ComputeHeight();
						}
						else
						{
							if (Util.Abs(creLeft.SectionWidth) < 0.00001)
								if (!creLeft.IsVerge) creLeft.SectionWidth = 4.0;
							if (Util.Abs(creLeft.SectionWidth) < 0.00001)
								if (!creLeft.IsVerge) creLeft.SectionWidth = 4.0;
						}
					}

					// Verge creases always end with width 0, whatever was computed above.
					if (creLeft.IsVerge)
						creLeft.SectionWidth = 0;
					if (creRight.IsVerge)
						creRight.SectionWidth = 0;

					// Ridge purlins, straps, battens, eaves heights and eaves caps are computed
					// after the widths are settled, since they depend on them.
					mSecLeft.ComputeRidgePurlin(false);
					mSecLeft.RidgeStraps.Compute();
					mSecRight.ComputeRidgePurlin(false);
					creLeft.Battens.Compute();
					creRight.Battens.Compute();

					creLeft.EavesHeight = creLeft.GetEavesHeight(creLeft.LayerHeight);
					creRight.EavesHeight = creRight.GetEavesHeight(creRight.LayerHeight);

					mSecLeft.EavesCapCrease.Compute();
					mSecRight.EavesCapCrease.Compute();
				}
				else
				{
					Section sec;
					if (mSecLeft != null) sec = mSecLeft;
					else if (mSecRight != null) sec = mSecRight;
					else return false;

					// Single-section case: the last crease's width can be taken from the roof
					// surface, and a verge returns early with width 0, skipping the standards
					// block.
					Crease cr = sec.LastCrease;

					sec.SetParents();
					sec.CalcCreases();

					mNeedComputeSurfaces = NeedComputeSectionSurface(sec);

					if (sec.AutoSectionWidth && mGetHipSectionWidthFromSurface)
						cr.SectionWidth = GetHipCreaseWidthFromSurface(cr);

					if (cr.IsVerge)
					{
						cr.SectionWidth = 0; cr.EavesHeight = cr.GetEavesHeight();
						return true;
					}
					cr.EavesHeight = cr.GetEavesHeight();
					cr.ComputeCentrePurlins();

					cr.Battens.Compute();
					cr.EavesHeight = cr.GetEavesHeight();
				}

				// With standards set, the left ridge purlin is recomputed with the true flag and
				// its straps follow.
				if (mSetStandards)
				{
					if (mSecLeft != null)
					{
						mSecLeft.ComputeRidgePurlin(true);
						mSecLeft.RidgeStraps.Compute();
					}
				}
				return true;
			}
			catch (Exception e)
			{
                Logging.Log(null, e.StackTrace, LoggingType.Error);
				return false;
			}
		}

		/// <summary>
		/// After the base computation for a dormer, a first crease of type eVerg is extended to the
		/// parent roof. Its rafter line, shifted by DormerOffsetX, is intersected with the parent's
		/// left section. The width becomes max(0.1, hit x − LayerDistance − offset): a hit at 6.2
		/// with LayerDistance 0.5 and offset 3 gives 2.7. That value is also stored as FixWidth.
		/// mSecLeft must be non-null when parentRoof is given.
		/// </summary>
		public bool ComputeSection(SectionPairCalculator parentRoof){
			try
			{
				bool ret = ComputeSection();
				if (ret && parentRoof!=null)
				{
					Crease cr = mSecLeft.RoofCreases[0] as Crease;
					if (cr.Typ == Torvolio.CaltaRa.Elements.Roof.eCreaseTyp.eVerg)
					{
						// Cleared first so that a miss leaves the crease unjointed.
						cr.JointedCrease = null;
						Vector2 ptStart = new Vector2();
						Line2 rafterLine = cr.GetRafterLine();
						rafterLine.p1.x += DormerOffsetX;
						rafterLine.p2.x += DormerOffsetX;
						Crease crParent = parentRoof.mSecLeft.GetIntersectionPoint(rafterLine, ptStart);
						if (crParent != null)
						{
							cr.SectionWidth = cr.FixWidth = Util.Max(0.1, ptStart.x - cr.LayerDistance - DormerOffsetX);
							cr.JointedCrease = crParent;
							mSecLeft.CalcCreases();
							cr.Battens.Compute();
						}
					}
				}
				return ret;
			}
			catch (Exception e)
			{
				Globals.ShowError(e);
				return false;
			}
		}

		/// <summary>
		/// function <c>UpdateSketchDynamic</c> copies sketchDynamic to sketch.
		/// </summary>
		public void UpdateSketchDynamic(SketchDynamic sketch)
		{
			sketch.Clear(false);
			sketch.DecimalPlaces = sketchDynamic.DecimalPlaces;
			foreach (SketchItem item in sketchDynamic.GetPrimitives())
			{
				sketch.AddPrimitive(item.Element, item.Control);
			}
			sketch.ZoomAll(20);
		}

		/// <summary>
		/// Fills outLeft from baseSection1 and outRight from its opposite, with the right one
		/// mirrored. Outside a dormer the section needs a parent roof, or the method returns false.
		/// When the opposite section has the lower index in the roof, the two outputs are swapped
		/// and sectionChanged becomes true. sectionChanged is never set false, so it keeps the
		/// caller's value otherwise. Pairs inside a dormer are not swapped or linked.
		/// </summary>
		public static bool InitSectionPairData(Elements.Roof.BaseRoofSection baseSection1, ref Section outLeft, ref Section outRight, ref bool sectionChanged)
		{
			try
			{
				Elements.Roof.BaseDormerShape dormerShape = null;
				Elements.Roof.BaseRoofShape roof = null;
				outLeft = outRight = null;

				Elements.Roof.BaseRoofSection baseSection2 = baseSection1.OpposideSection;
				dormerShape = baseSection1.FindParent(typeof(Elements.Roof.BaseDormerShape)) as Elements.Roof.BaseDormerShape;
				if (dormerShape == null)
				{
					roof = baseSection1.ParentRoofShape;
					if (roof == null)
						return false;
				}

				if (baseSection1 != null)
				{
					baseSection1.CreateAndFillSectionData(ref outLeft);
					outLeft.Mirroring = false; // neumethode ins Section verschieben
				}
				if (baseSection2 != null)
				{
					baseSection2.CreateAndFillSectionData(ref outRight);
					outRight.Mirroring = true; // neumethode ins Section verschieben
				}
				// correct the position of sections on roof:  roof only on one side, sec1-left, sec2-right
				if (dormerShape == null && roof != null && outLeft != null && outRight != null)
				{
					int ind1 = roof.FindRoofSectionIndex(baseSection1);
					int ind2 = roof.FindRoofSectionIndex(baseSection2);
					if (ind2 < ind1)
					{
						Section tmp = outLeft;
						outLeft = outRight;
						outRight = tmp;
						sectionChanged = true;
					}
					outLeft.OppoSection = outRight;
					outRight.OppoSection = outLeft;
				}
				return true;
			}
			catch (Exception e)
			{
                Logging.Log(null, e.StackTrace, LoggingType.Error);
				return false;
			}
		}

		/// <summary>
		/// Any other section type returns the left section.
		/// </summary>
		public Section GetSection(eSectionType secType)
		{
			switch (secType)
			{
				case eSectionType.eLeft:
					return mSecLeft;
				case eSectionType.eRight:
					return mSecRight;
				default:// default in normal case
					return mSecLeft;
			}
		}


		/// <summary>
		/// Zero without a dormer parent; otherwise the distance from the parent reference edge's
		/// start point to its perpendicular foot on the left section's reference edge. mSecLeft
		/// must then be non-null.
		/// </summary>
		public double DormerOffsetX
		{
			get
			{
				if (mDormerParentSection == null)
					return 0;
				Line3 pos = mSecLeft.ReferenceEdge;
				Line3 posDorm = mDormerParentSection.ReferenceEdge;
				return pos.PerpendicularPoint(posDorm.p1).GetDistanceTo(posDorm.p1);
			}
		}
		#endregion methods

		#region fields

		public Section mSecLeft = null;
		public Section mSecRight = null;
		public Section mDormerParentSection = null;
		/// <summary>
		/// Roof searched by NeedComputeSectionSurface and GetHipCreaseWidthFromSurface.
		/// </summary>
		public Elements.Roof.BaseRoofShape mTheRoofBuffer = null;
		public Elements.Roof.BaseRoofShape mTheParentRoofRef = null;
		public bool mDormerWithShed = false;
		/// <summary>
		/// Depth of the ceiling band drawn below y = 0.
		/// </summary>
		public double mCeilingHeight = 0.25;
		public Vector2 mDormerOffset = null; // only for Dormer
		public bool mSectionExchanged = false; // only for Dormer
		/// <summary>
		/// Crease index drawn highlighted in each section, −1 for none; set by CreateSectionPair.
		/// </summary>
		public int mLeftHighlightedIndex = -1;
		public int mRightHighlightedIndex = -1;
		public bool mNeedComputeSurfaces = false;
		/// <summary>
		/// When true, NeedComputeSectionSurface returns false, ridge purlins are always drawn, and
		/// ComputeSection recomputes the left ridge purlin and straps.
		/// </summary>
		public bool mSetStandards = false;
		/// <summary>
		/// Lets the single-section branch of ComputeSection take an auto-width crease's width from
		/// the roof surface.
		/// </summary>
		public bool mGetHipSectionWidthFromSurface = true;

		// sketch for drawing
		public SketchDynamic sketchDynamic = new SketchDynamic();

		#endregion fields
	}
}
