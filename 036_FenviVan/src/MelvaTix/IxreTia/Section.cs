/*
 * Section is a roof section whose creases are Crease objects. CalcCreases handles the creases in
 * list order: crease 0 is placed from the wall, and each later crease is placed from the one
 * before it, which also receives its resulting width. The ridge purlin is positioned against the
 * opposite section's last crease when one is linked. Three edge parts hang off the section: a
 * projection edge bound to crease 0, ridge straps bound to the last crease, and an eaves cap bound
 * to the section. Init creates them or binds them again. Copying and serialization carry these
 * parts and the reference to the owning roof section object.
 */
using System;
using System.Drawing;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements;
using FenviVan.MelvaTix.Elements.Roof;

namespace FenviVan.MelvaTix.IxreTia
{
	[Serializable]
	public class Section:RoofSection
	{
		/// <summary>
		/// Each edge part may be null until Init, CopyValuesFrom or its property getter creates it.
		/// </summary>
		private EavesCap edge_eaves_cap = null;
		private ProjectionEdge edge_projection = null;
		private TiePiece edge_ridge_straps = null;
		/// <summary>
		/// When true, MirrorPosition measures drawOffset from the far side, and Init(Section)
		/// leaves the opposite section's tie pieces untouched.
		/// </summary>
		private bool mirroring;
		private object tag = null;
		private double drawOffset = 0.0;
		/// <summary>
		/// Id of the roof section object inside the parent roof that this section stands for.
		/// AddDormer uses it, and it is serialized as BaseObjectReference.
		/// </summary>
		private System.Guid parentReference = Guid.Empty;

		public Section(Line3 refLine, bool mirroring)
			:base(refLine)
		{
			// The section starts with exactly one crease, made through NewCrease so that it is a
			// Crease.
			this.RoofCreases.Clear();
			this.RoofCreases.Add(this.NewCrease());
			this.mirroring = mirroring;
		}

		/// <summary>
		/// Converts a plain RoofSection. Each copied crease is replaced by a Crease with the same
		/// values and overhang, and its eaves height is recomputed from its height. Parent links
		/// are then set.
		/// </summary>
		public Section(RoofSection source, System.Guid baseObjectReference)
			:base(source)
		{
			// The creases copied by the base constructor are captured before roofCreases is
			// replaced, so the loop reads them rather than the new empty list.
			RoofCreaseList list = this.RoofCreases;
			this.roofCreases = new RoofCreaseList();
		
			foreach (RoofCrease rc in list)
			{
				Crease crease = new Crease(this);
				crease.CopyValuesFrom(rc);
				crease.Overhang = rc.Overhang;
				crease.EavesHeight = crease.GetEavesHeight(crease.Height);
				this.roofCreases.Add(crease);
			}
			this.SetParents();
			this.parentReference =  baseObjectReference;
		}
		
		public Section(Section source):
			base(source)
		{
			// CopyValuesFrom clones the edge parts onto this section's creases; SetParents then
			// fixes the crease, purlin and jamb parents.
			this.CopyValuesFrom(source);
			this.SetParents();
		}

		/// <summary>
		/// Reads back the three values GetObjectData writes, under the same keys. The eaves cap,
		/// mirroring, tag and draw offset keep their field defaults, and the eaves cap is created
		/// on demand later.
		/// </summary>
		protected Section(SerializationInfo info, StreamingContext sc):
			base(info, sc)
		{
			this.edge_projection = (ProjectionEdge)info.GetValue("Edge", typeof(ProjectionEdge));
			this.edge_ridge_straps = (TiePiece)info.GetValue("RidgeStraps", typeof(TiePiece));
			this.parentReference = (Guid)info.GetValue("BaseObjectReference", typeof(Guid));
		}

		/// <summary>
		/// Key names must stay in step with the deserialization constructor.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData (info, context);
			info.AddValue("Edge", this.edge_projection);
			info.AddValue("RidgeStraps", this.edge_ridge_straps);
			info.AddValue("BaseObjectReference", this.parentReference);
		}

		/// <summary>
		/// Makes the base class create Crease objects, which the casts throughout this class rely
		/// on.
		/// </summary>
		public override RoofCrease NewCrease()
		{
			return new Crease(this);
		}

		/// <summary>
		/// The first call creates each edge part; later calls bind the existing ones again. Crease
		/// 0 must exist or the index throws, while LastCrease gives null when there are no creases.
		/// </summary>
		public void Init()
		{
			if(this.edge_projection == null)
			{
				this.edge_projection = new ProjectionEdge(this.RoofCreases[0] as Crease);
			}
			else
			{
				this.edge_projection.Init(this.RoofCreases[0] as Crease);
			}
			if(this.edge_ridge_straps == null)
			{
				this.edge_ridge_straps = new TiePiece(this.LastCrease, eTiePieceType.eRidgeStraps);
			}
			else
			{
				this.edge_ridge_straps.Init(this.LastCrease);
			}
			if(this.edge_eaves_cap == null)
			{
				this.edge_eaves_cap = new EavesCap(this);
			}
			else
			{
				this.edge_eaves_cap.Init(this);
			}
		}

		/// <summary>
		/// Links the opposite section. When this section is not mirrored, it removes from the
		/// opposite creases any tie piece that overlays one of this section's tie pieces, so a
		/// shared tie is kept only here.
		/// </summary>
		public void Init(Section oppositeSection)
		{
			this.OppoSection = oppositeSection;
			if(this.Mirroring == false && this.OppoSection != null)
			{
				foreach(Crease myCrease in this.RoofCreases)
				{
					foreach(TiePiece myTiePiece in myCrease.TiePieces)
					{
						foreach(Crease otCrease in this.OppoSection.RoofCreases)
						{
							foreach(TiePiece otTiePiece in otCrease.TiePieces)
							{
								if(TiePiece.IsOverlayed(myTiePiece, otTiePiece))
								{
									// The break leaves the inner loop right after Remove, so the
									// changed collection is not enumerated further. For each of
									// this section's tie pieces, at most one match is removed per
									// opposite crease.
									otCrease.TiePieces.Remove(otTiePiece);
									break;
								}
							}
						}
					}
				}

			}
			// Edge parts are bound after pruning, so they see the final tie pieces.
			this.Init();
		}

		/// <summary>
		/// Builds a new roof of the parent's kind holding only a clone of the roof section object
		/// this section references. It returns that clone's section data, parented to the new roof,
		/// or null when any step finds nothing or throws.
		/// </summary>
		public override RoofSection CreateClonedSectionWithOneSectionRoof()
		{
			try
			{
				BaseRoofShape parentRoof = this.ParentObject as BaseRoofShape;
				if (parentRoof == null) return null;
				RoofStyleProperties rsp = null;
				// Style properties are cloned from the parent's first property set with their
				// section list emptied, or created fresh when no clone is obtained.
				RoofStyleProperties originalProps = parentRoof.Properties[0] as RoofStyleProperties;
				if (originalProps != null) 
				{
					rsp = originalProps.Clone() as RoofStyleProperties;
					if (rsp != null) 
					{
						rsp.RoofSections.Clear();
					}
				}
				if (rsp == null) 
				{
					rsp = new RoofStyleProperties();
				}
				BaseRoofShape roof = parentRoof.NewRoof(null, false) as BaseRoofShape;
				if (roof == null) return null;
				roof.Properties.Add(rsp);
				roof.Document = parentRoof.Document;

				// The clone comes from the roof section object found by BaseObjectReference, not
				// from this object.
				BaseRoofSection current = parentRoof.FindRoofSection(this.BaseObjectReference).CloneWithChildren(null, true, typeof(BaseRoofSurface)) as BaseRoofSection;
				if (current == null) return null;
				roof.AddChildElement(current, false);
				// This points the returned data at the new one-section roof instead of the
				// original one.
				current.SectionProperties.Data.ParentObject = roof;
				return current.SectionProperties.Data;
			}
			catch(Exception ex)
			{
				Logging.Log(null, ex);
				return null;
			}
		}


		/// <summary>
		/// Binds crease 0, the inferior purlin and both jamb property sets to this section, then
		/// resets crease 0's layer. Its distance becomes 0 and its layer height equals its height,
		/// which for a non-barge crease is first taken from GetHeightAboutWall.
		/// </summary>
		public override void SetParents()
		{
			this.RoofCreases[0].ParentSection = this;
			this.InferiorPurlin.ParentCrease = this.RoofCreases[0];
			this.JampSillProps.ParentCrease = this.RoofCreases[0];
			this.JampPurlProps.ParentCrease = this.RoofCreases[0];
			
			Crease crease = this.RoofCreases[0] as Crease;
			if (crease != null)
			{
				if (crease.Typ != eCreaseTyp.eBarge)
				{
					crease.Height = crease.GetHeightAboutWall();
				}
				crease.LayerDistance = 0;
				crease.LayerHeight = crease.Height;
			}
			// Base parent setup runs after crease 0 has been reset.
			base.SetParents ();
		}

		/// <summary>
		/// The dormer goes to the roof section object found by parentReference in the parent roof,
		/// not to this section. Without a parent roof nothing is added, and failures are only
		/// logged.
		/// </summary>
		public override void AddDormer(BaseDormer dormer)
		{
			try
			{
				BaseRoofShape parentRoof = this.ParentObject as BaseRoofShape;
				if (parentRoof == null) return;
				parentRoof.FindRoofSection(this.parentReference).AddChildElement(dormer, false);
			}
			catch(Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		public override void InitCreasesOfSection()
		{
			foreach(Crease crease in this.RoofCreases)
			{
				// Eaves heights are derived from each crease's current height, so heights must
				// already be set.
				crease.EavesHeight = crease.GetEavesHeightRefHeight(crease.Height);
			}
		}

		/// <summary>
		/// Evaluates the libraries the creases take their components from. The creases of this version take
		/// them from their own values, so there is no library to evaluate.
		/// </summary>
		public void EvaluateCreaseLibraries()
		{
		}

		/// <summary>
		/// For each crease with a section height above 1e-05, drops purlins whose top (SuppHeight
		/// plus Size.y) lies above the ridge (Height plus SectionHeight) or below the eaves.
		/// Example: height 2.0 and section height 1.5 put the ridge at 3.5; a purlin at 3.4 with
		/// Size.y 0.2 reaches 3.6 and is removed.
		/// </summary>
		internal void RemoveOppositePurlinsAboveRoof()
		{
			foreach(Crease crease in this.RoofCreases)
			{
				TemplatePurlinCollection removeList = new TemplatePurlinCollection();
				foreach(TemplatePurlin purlin in crease.Purlins)
				{
					if(crease.SectionHeight > 1e-05)
					{
						double ridgeH = crease.Height + crease.SectionHeight;

						if(purlin.SuppHeight + purlin.Size.y > ridgeH || purlin.SuppHeight + purlin.Size.y < crease.EavesHeight)
						{
							removeList.Add(purlin);
						}
					}
				}
				// Removal happens after the scan, so crease.Purlins is not changed while it is
				// being enumerated.
				foreach(TemplatePurlin purlin in removeList)
				{
					crease.Purlins.Remove(purlin);
				}
			}
		}

		/// <summary>
		/// Returns the first crease whose rafter line meets topLine. The last crease matches on any
		/// intersection; other creases match only when the hit is at the rafter's start or end.
		/// interPt is handed to each IntersectLine call. Returns null when nothing matches.
		/// </summary>
		public Crease GetIntersectionPoint(Line2 topLine, Vector2 interPt)
		{
			foreach(Crease crease in this.roofCreases)
			{
				Line2 creaseLine = crease.GetRafterLine();
				Line2.IntersectLineResult result = creaseLine.IntersectLine(topLine, interPt);
				if(result != Line2.IntersectLineResult.eNotFound)
				{
					if(crease.Equals(this.LastCrease))
					{
						return crease;
					}
					else if(result == Line2.IntersectLineResult.eStart || result == Line2.IntersectLineResult.eEnd)
					{
						return crease;
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Sets up crease 0 in CalcCreases. When the last crease has a fixed width (FixWidth 0.001
		/// or more), a non-verge crease of near-zero width gets width 1. Its layer starts at
		/// distance 0 and at its height above the wall, which also becomes its height, and its
		/// eaves height follows from that.
		/// </summary>
		private static void CalcLastCrease(Crease lc)
		{
			if (lc == null) return;
			Section section = lc.ParentSection as Section;
			if (section != null && !section.AutoSectionWidth)
			{
				if (!lc.IsVerge && Util.Abs(lc.SectionWidth) < 0.00001) lc.SectionWidth = 1;
			}
			lc.LayerDistance = 0;
			lc.LayerHeight = lc.GetHeightAboutWall();
			lc.Height = lc.LayerHeight;
			lc.EavesHeight = lc.GetEavesHeight(lc.LayerHeight);
		}

		/// <summary>
		/// Runs the layer computation, then compares the y of the two crease positions. If crease's
		/// position is not at least 0.0001 below prevCrease's, prevCrease is raised by the gap plus
		/// 0.1 in layer and eaves height and the computation is repeated. Example: y values 3.0 and
		/// 2.95 give a delta of 0.15.
		/// </summary>
		private double PositionOnPerpendicular(Crease crease, Crease prevCrease)
		{
			double result = this.PositionOnPerpendicular(crease, prevCrease, true);
			Vector2 prevEaves = crease.GetCreasePos();
			Vector2 creaseEaves = prevCrease.GetCreasePos();
			if(prevEaves.y > creaseEaves.y - 0.0001)
			{
				double delta = (prevEaves.y - creaseEaves.y + 0.1);
				prevCrease.LayerHeight += delta;
				prevCrease.EavesHeight += delta;
				result = this.PositionOnPerpendicular(crease, prevCrease, false);
			}
			return result;
		}

		/// <summary>
		/// Derives prevCrease's layer height and layer distance from where crease's wall-point
		/// rafter line crosses prevCrease's eaves level, shifted out by prevCrease's overhang along
		/// its pitch. dx stays 1.0 unless crease is flatter than prevCrease.
		/// </summary>
		private double PositionOnPerpendicular(Crease crease, Crease prevCrease, bool layerEaves)
		{
			double dx = 1.0;
			// Flatter crease: the overhang line is intersected with the vertical through the eaves
			// point, which gives the layer distance, and with the y axis, which gives the layer
			// height at x 0. dx is that distance minus crease's layer distance.
			if(crease.Pitch < prevCrease.Pitch)
			{
				Line2 prevRafter = new Line2(crease.GetCreaseLine(eDirectionLineRefPoint.eWallPoint, false));
				Line2 eavesLine = new Line2(0.0, prevCrease.EavesHeight, 1.0, prevCrease.EavesHeight);

				Vector2 eavesPt = new Vector2();
				Line2.IntersectLineResult res = prevRafter.IntersectLine(eavesLine, eavesPt);
				if(res != Line2.IntersectLineResult.eNotFound)
				{
					// p1 is the eaves point moved outward by the overhang; p2 is the direction of
					// prevCrease's pitch from Util.Cos and Util.Sin.
					Vector2 p1 = new Vector2(eavesPt.x - prevCrease.Overhang, eavesPt.y);
					Vector2 p2 = new Vector2(Util.Cos(prevCrease.Pitch), Util.Sin(prevCrease.Pitch));
					Line2 eavesOver = new Line2(p1, p1 + p2);

					Vector2 pos = new Vector2();
					Line2 posRafter = new Line2(eavesPt, new Vector2(eavesPt.x, eavesPt.y + 1.0));
					res = eavesOver.IntersectLine(posRafter, pos);
					if(res != Line2.IntersectLineResult.eNotFound)
					{
						Line2 cwLine = new Line2(p1, pos);
						Line2 yAxis = new Line2(0, 0, 0, 1);
						Vector2 cwLayer = new Vector2();
						res = eavesOver.IntersectLine(yAxis, cwLayer);
						if(res != Line2.IntersectLineResult.eNotFound)
						{
							prevCrease.LayerHeight = cwLayer.y;
						}
						prevCrease.LayerDistance = pos.x;
						dx = pos.x - crease.LayerDistance;
					}
				}
			}
			else
			{
				Line2 prevRafter = new Line2(crease.GetCreaseLine(eDirectionLineRefPoint.eWallPoint, false));
				Line2 eavesLine = new Line2(0.0, prevCrease.EavesHeight, 1.0, prevCrease.EavesHeight);

				Vector2 eavesPt = new Vector2();
				Line2.IntersectLineResult res = prevRafter.IntersectLine(eavesLine, eavesPt);
				if(res != Line2.IntersectLineResult.eNotFound)
				{
					Vector2 p1 = new Vector2(eavesPt.x - prevCrease.Overhang, eavesPt.y);
					Vector2 p2 = new Vector2(Util.Cos(prevCrease.Pitch), Util.Sin(prevCrease.Pitch));
					Line2 eavesOver = new Line2(p1, p1 + p2);

					Vector2 cwEavesPt = new Vector2();
					res = prevRafter.IntersectLine(eavesOver, cwEavesPt);
					if(res != Line2.IntersectLineResult.eNotFound)
					{
						Vector2 v1 = new Vector2(eavesPt);
						if(p1.GetDistanceTo (cwEavesPt) > 0.0001)
						{
							Line2 eavesLayer = new Line2(p1, cwEavesPt);
							Vector2 n0 = new Vector2(eavesLayer.PerpendicularPoint(eavesPt));
							Vector2 n1 = new Vector2(eavesPt - n0);
							double d0 = eavesLayer.Length * p2.x;
							double d = 1.0;
							// d is 1 minus the overhang over (line length × p2.x). Example: length
							// 2, p2.x 0.8 and overhang 0.4 give d 0.75. When the denominator is
							// within 1e-05 of zero, d stays 1, which leaves v1 at the eaves point.
							if (Util.Abs(d0) > 1e-05) d = 1 - prevCrease.Overhang / d0;
							v1 = new Vector2(n0 + n1 * d);
						}

						Line2 cwLine = new Line2(v1, v1 + p2);
						Line2 yAxis = new Line2(0, 0, 0, 1);
						Vector2 cwLayer = new Vector2();
						Vector2 cwDistance = new Vector2();
						res = cwLine.IntersectLine(yAxis, cwLayer);
						if(res != Line2.IntersectLineResult.eNotFound && cwLine.IntersectLine(prevRafter, cwDistance) != Line2.IntersectLineResult.eNotFound)
						{
							prevCrease.LayerHeight = cwLayer.y;
							prevCrease.LayerDistance = cwDistance.x;
						}
					}
				}
			}
			return dx;
		}

		/// <summary>
		/// Places crease index (1 or more) from the crease before it. It first sets the layer
		/// height, then the layer distance and dx, and then writes dx as the previous crease's
		/// width and recomputes that crease's height and battens. The previous crease must already
		/// be computed.
		/// </summary>
		private void CalcCreaseRS(int index, Crease crease)
		{
			double dx = 1.0;
			Crease prevCrease = this.RoofCreases[index - 1] as Crease;
			if(prevCrease == null) return;
			if(crease.IsVerge)
			{
				Line2 prevRafter = new Line2(prevCrease.GetCreaseLine(eDirectionLineRefPoint.eWallPoint, false));
				// The y-axis crossing of this horizontal line is the eaves height itself, so a
				// verge crease's layer height becomes EavesHeight when the intersections succeed.
				Line2 eavesLine = new Line2(0.0, crease.EavesHeight, 100.0, crease.EavesHeight);

				Vector2 eavesPt = new Vector2();
				Vector2 p2 = new Vector2();
				Vector2 newLayer = new Vector2();

				Line2.IntersectLineResult res = prevRafter.IntersectLine(eavesLine, eavesPt);
				if(res != Line2.IntersectLineResult.eNotFound)
				{
					Vector2 p1 = new Vector2(eavesPt.x - crease.Overhang, eavesPt.y);
					Vector2 p0 = new Vector2(0.0, 100.0);
					Line2 eavesOver = new Line2(p1, p1 + p0);
					Vector2 pos = new Vector2();

					if(prevRafter.IntersectLine(eavesOver, pos) != Line2.IntersectLineResult.eNotFound)
					{
						Line2 yAxis = new Line2(0.0, 0.0, 0.0, 100.0);
						Vector2 lay = new Vector2();
						if(eavesLine.IntersectLine(yAxis, lay) != Line2.IntersectLineResult.eNotFound)
						{
							crease.LayerHeight = lay.y;
						}
					}
				}
				
			}
			else if(crease.WithGarretRoofPurlin && prevCrease.IsPurlinGarret)
			{
				crease.LayerHeight = crease.GetHeightAboutWall();
			}
			else
			{
				// The earlier crease is passed first here, so this crease is the one whose layer
				// height, eaves height and layer distance PositionOnPerpendicular adjusts.
				dx = this.PositionOnPerpendicular(prevCrease, crease);
			}
			if(crease.IsVerge)
			{
				// Verge: the horizontal run along the previous pitch up to this eaves height, less
				// the previous overhang. Example: eaves 1.0 higher with a pitch tangent of 1 and
				// an overhang of 0.3 gives dx 0.7.
				dx = (crease.EavesHeight - prevCrease.EavesHeight) / Util.Tan(prevCrease.Pitch) - prevCrease.Overhang;
				crease.LayerDistance = dx + prevCrease.LayerDistance;
			}
			else if(crease.WithGarretRoofPurlin || prevCrease.Pitch > crease.Pitch)
			{
				Line2 rafter = new Line2(crease.GetCreaseLine(eDirectionLineRefPoint.eWallPoint, false));
				Line2 prevRafter = new Line2(prevCrease.GetCreaseLine(eDirectionLineRefPoint.eWallPoint, false));
				Vector2 pos1 = new Vector2();
				if(rafter.IntersectLine(prevRafter, pos1) != Line2.IntersectLineResult.eNotFound)
				{
					crease.LayerDistance = pos1.x;
					dx = pos1.x - prevCrease.LayerDistance;
				}
			}
			// A verge's width is never overwritten. dx falls back to 1.0 when no step sets it.
			if(!prevCrease.IsVerge)
			{
				prevCrease.SectionWidth = dx;
				prevCrease.ComputeHeight();
				prevCrease.Battens.Compute();
			}
		}

		/// <summary>
		/// Only creases whose HallPurlins exist and ask for creation are computed. Errors go to
		/// Globals.ShowError.
		/// </summary>
		public void CalcHallPurlins()
		{
			try
			{
				for(int k=0; k<this.RoofCreases.Count; k++)
				{
					Crease crease = this.RoofCreases[k] as Crease;
					if(crease.HallPurlins != null && crease.HallPurlins.CreateHallPurlin)
					{
						crease.HallPurlins.Compute();
					}
				}
			}
			catch(Exception ex)
			{
				Globals.ShowError(ex);
			}
		}

		/// <summary>
		/// Because each crease from index 1 is placed from the previous one, the list order
		/// matters. Each crease then computes its centre purlins, tie pieces and, if requested,
		/// battens. An exception stops the remaining creases.
		/// </summary>
		public override void CalcCreases()
		{
			try
			{
				for(int k=0; k<this.RoofCreases.Count; k++)
				{
					Crease crease = this.RoofCreases[k] as Crease;
					if (crease != null)
					{
						if (k == 0)
						{
							Section.CalcLastCrease(crease);
						}
						else
						{
							this.CalcCreaseRS(k, crease);
						}
						crease.ComputeCentrePurlins();
						crease.ComputeTiePieces();
						if(null != crease.Battens && crease.Battens.CreateBattens)
						{
							crease.Battens.Compute();
						}
					}
				}
			}
			catch(Exception ex)
			{
				Globals.ShowError(ex);
			}
		}
		/// <summary>
		/// Without an opposite section it returns false, placing the ridge purlin at the top of the
		/// last crease only when setStandards is set. Inferior centred purlins are centred on the
		/// last crease's end. Other inferior purlins are placed from where offset rafter lines
		/// meet. Other location types go through the rafter undersides and
		/// ComputeRidgeSupportHeight.
		/// </summary>
		public bool ComputeRidgePurlin(bool setStandards)
		{
			try
			{
				Crease thisCrease = this.LastCrease;
				
				Crease oppoCrease = null;

				if(this.OppoSection == null)
				{
					if(setStandards)
					{
						// Support height is the layer top (layer height plus section height) minus
						// the purlin's Size.y and the vertical wood at its plumb distance. Ground
						// distance is the end of the last crease.
						this.RidgePurlin.SuppHeight = this.LastCrease.LayerHeight + this.LastCrease.SectionHeight - this.RidgePurlin.Size.y - this.LastCrease.GetVertWood(this.RidgePurlin.PlumbDis);
						this.RidgePurlin.GroundDist = this.LastCrease.LayerDistance + this.LastCrease.SectionWidth;
						return false;
						
					}
					else
						return false;
				}

				oppoCrease = this.OppoSection.LastCrease;
				TemplatePurlin rp = this.RidgePurlin;
				if(rp.LocationType == ePurlinLocationType.eInferior)
				{
					if(rp.Alignment == ePurlinAlignment.eCentred)
					{
						// Example: layer distance 4.0, section width 2.0 and purlin width 0.12
						// give a ground distance of 5.94.
						rp.GroundDist = thisCrease.LayerDistance + thisCrease.SectionWidth - rp.Size.x / 2;
						thisCrease.GetSuppHeight(rp);
						return true;
					}
					else
					{

						double thisAngle = thisCrease.Pitch;
						double oppoAngle = oppoCrease.Pitch;
						// Lines rising from 0 and from Size.x at the two pitches meet at cp, the
						// apex over a span as wide as the purlin.
						Line2 thisEaves = new Line2(0.0, 0.0, 10 * Util.Cos(thisAngle), 10 * Util.Sin(thisAngle));
						Line2 oppoEaves = new Line2(rp.Size.x, 0.0, rp.Size.x - 10 * Util.Cos(oppoAngle), 10 * Util.Sin(oppoAngle));
						Vector2 cp = new Vector2();

						if(thisEaves.IntersectLine(oppoEaves, cp) == Line2.IntersectLineResult.eNotFound) return false;

						// The same lines are then moved to the real layer heights minus vertical
						// wood, with the opposite one starting at CeilingWidth. Their crossing x
						// minus cp.x gives the ground distance.
						thisEaves.p1.y = thisCrease.LayerHeight - thisCrease.GetVertWood(rp.PlumbDis);
						thisEaves.p1.x =  0;
						thisEaves.p2.x = thisEaves.p1.x + 100 * Util.Cos(thisAngle);
						thisEaves.p2.y = thisEaves.p1.y + 100 * Util.Sin(thisAngle);
	
						// tDis is the rafter height left below the plumb distance on this side;
						// the opposite side measures its vertical wood at its rafter height minus
						// tDis.
						double tDis = thisCrease.Rafter.Height - rp.PlumbDis;

						oppoEaves.p1.y = oppoCrease.LayerHeight - oppoCrease.GetVertWood(oppoCrease.Rafter.Height - tDis);
						oppoEaves.p1.x = this.CeilingWidth;
						oppoEaves.p2.x = oppoEaves.p1.x - 100 * Util.Cos(oppoAngle);
						oppoEaves.p2.y = oppoEaves.p1.y + 100 * Util.Sin(oppoAngle);

						Vector2 headPos = new Vector2();
						thisEaves.IntersectLine(oppoEaves, headPos);
						rp.GroundDist = headPos.x - cp.x;
						thisCrease.GetSuppHeight(rp);
					}
				}
				else
				{
					// The rafter undersides from both walls meet at headInter. This rafter, offset
					// in parallel by the purlin width, meets the opposite one at baseInter, which
					// is then moved Size.x across this rafter's direction.
					double thisAngle = thisCrease.Pitch;
					double oppoAngle = oppoCrease.Pitch;
					Line2 thisRafter = new Line2();
					Line2 oppoRafter = new Line2();
					Vector2 headInter = new Vector2();
					Vector2 baseInter = new Vector2();
					thisRafter.p1.y = thisCrease.GetHeightAboutWall() - thisCrease.GetVertWood(thisCrease.Rafter.Height);
					thisRafter.p1.x = 0;
					thisRafter.p2.x = thisRafter.p1.x + 1 * Util.Cos(thisAngle);
					thisRafter.p2.y = thisRafter.p1.y + 1 * Util.Sin(thisAngle);
					oppoRafter.p1.y = oppoCrease.GetHeightAboutWall() - oppoCrease.GetVertWood(oppoCrease.Rafter.Height);
					oppoRafter.p1.x = this.CeilingWidth;
					oppoRafter.p2.x = oppoRafter.p1.x - 1 * Util.Cos(oppoAngle);
					oppoRafter.p2.y = oppoRafter.p1.y +  1 * Util.Sin(oppoAngle);
					thisRafter.IntersectLine(oppoRafter, headInter);

					thisRafter = thisRafter.CreateParallel(rp.Size.x);
					thisRafter.IntersectLine(oppoRafter, baseInter);

					baseInter.x = baseInter.x - rp.Size.x * Util.Sin(thisAngle);
					baseInter.y = baseInter.y + rp.Size.x * Util.Cos(thisAngle);

					// Ground distance is the head x less Size.y times the cosine of this pitch. It
					// is reduced further by ccd when baseInter lies more than 1e-05 left of the
					// head.
					double ccd = headInter.x - baseInter.x;
					double d = Util.Cos(thisAngle);
					rp.GroundDist = headInter.x - (rp.Size.y) * d;
					if(ccd > 1e-05) rp.GroundDist -= ccd;
					// In this branch ComputeRidgeSupportHeight stores the support height on the
					// ridge purlin from the new ground distance.
					this.ComputeRidgeSupportHeight();
				}
				return true;
			}
			catch(Exception ex)
			{
				Globals.ShowError(ex);
				return false;
			}
		}

		/// <summary>
		/// A verge last crease gives its eaves height. Otherwise the result is the height above the
		/// wall plus the run to the crease end times the pitch tangent. Example: 2.5 plus (3.0 +
		/// 1.0) × 0.5 gives 4.5. Returns 0 without creases.
		/// </summary>
		public double GetRidgeHeight()
		{
			Crease lastCrease = this.LastCrease;
			if(lastCrease == null) return 0;
			if(lastCrease.IsVerge)
			{
				return lastCrease.EavesHeight;
			}
			else
			{
				double d = lastCrease.LayerDistance;
				double w = lastCrease.SectionWidth;
				return lastCrease.GetHeightAboutWall()  + (d + w) * Util.Tan(lastCrease.Pitch);
			}
		}

		/// <summary>
		/// Copies base values, then the edge parts, which are cloned and bound to this section's
		/// crease 0, last crease and section. Ridge straps and the eaves cap are created fresh when
		/// the source has none. source.Edge creates the source's projection edge if it is missing.
		/// Tag and parent reference are taken over as references.
		/// </summary>
		public void CopyValuesFrom(Section source)
		{
			base.CopyValuesFrom(source);
			this.mirroring = source.mirroring;
			if(source.Edge == null)
			{
				this.edge_projection = new ProjectionEdge(this.RoofCreases[0] as Crease);
			}
			else
			{
				this.edge_projection = source.edge_projection.Clone() as ProjectionEdge;
				this.edge_projection.ParentCrease = this.RoofCreases[0] as Crease;
			}
			if(source.edge_ridge_straps == null)
			{
				this.edge_ridge_straps = new TiePiece(this.LastCrease, eTiePieceType.eRidgeStraps);
			}
			else
			{
				this.edge_ridge_straps = source.edge_ridge_straps.Clone() as TiePiece;
				this.edge_ridge_straps.ParentCrease = this.LastCrease;
			}
			if(source.edge_eaves_cap == null)
			{
				this.edge_eaves_cap = new EavesCap(this);
			}
			else
			{
				this.edge_eaves_cap = source.edge_eaves_cap.Clone() as EavesCap;
				this.edge_eaves_cap.ParentSection = this;
			}
			this.tag = source.tag;
			this.parentReference = source.parentReference;
		}

		/// <summary>
		/// Same edge-part copy as CopyValuesFrom, without the base-class values.
		/// </summary>
		public void CopyValues(Section source)
		{
			this.mirroring = source.mirroring;
			if(source.Edge == null)
			{
				this.edge_projection = new ProjectionEdge(this.RoofCreases[0] as Crease);
			}
			else
			{
				this.edge_projection = source.edge_projection.Clone() as ProjectionEdge;
				this.edge_projection.ParentCrease = this.RoofCreases[0] as Crease;
			}
			if(source.edge_ridge_straps == null)
			{
				this.edge_ridge_straps = new TiePiece(this.LastCrease, eTiePieceType.eRidgeStraps);
			}
			else
			{
				this.edge_ridge_straps = source.edge_ridge_straps.Clone() as TiePiece;
				this.edge_ridge_straps.ParentCrease = this.LastCrease;
			}
			if(source.edge_eaves_cap == null)
			{
				this.edge_eaves_cap = new EavesCap(this);
			}
			else
			{
				this.edge_eaves_cap = source.edge_eaves_cap.Clone() as EavesCap;
				this.edge_eaves_cap.ParentSection = this;
			}
			this.tag = source.tag;
			this.parentReference = source.parentReference;
		}

		public override void CopyValuesTo(RoofSection destination)
		{
			Section des = destination as Section;
			base.CopyValuesTo(des);
			// CopyValuesFrom copies the base values again together with the Section edge parts.
			des.CopyValuesFrom(this);
		}

		/// <summary>
		/// For inferior purlins it returns the last crease's height above the wall without storing
		/// it. Otherwise it stores and returns ground distance × pitch tangent + height above wall
		/// − rafter vertical wood, giving 0 when the cosine is below 1e-05. Example: 4 × 0.5 + 2.5
		/// − 0.2 gives 4.3.
		/// </summary>
		public double ComputeRidgeSupportHeight()
		{
			try
			{
				Crease cs = this.LastCrease;
				TemplatePurlin rp = this.RidgePurlin;
				
				double angle = cs.Pitch;
				if (rp.LocationType == ePurlinLocationType.eInferior)
				{
					return cs.GetHeightAboutWall();
				}
				else
				{
					if (Util.Abs(Util.Cos(angle)) < 1e-05) return 0;
					double d = rp.GroundDist * Util.Tan(angle) + cs.GetHeightAboutWall() - cs.GetVertWood(cs.Rafter.Height);
					rp.SuppHeight = d;
					return d;
				}
			}
			catch(Exception ex)
			{
				Globals.ShowError(ex);
				return 0;
			}
		}

		/// <summary>
		/// Lowers each non-verge crease by delta: its inferior purlin's support height when it has
		/// one, else its eaves height.
		/// </summary>
		public void MoveCompleteSupportHeights(double delta)
		{
			foreach (Crease crease in this.RoofCreases)
			{
				if (!crease.IsVerge)
				{
					if (crease.InfPurlin != null)
					{
						crease.InfPurlin.SuppHeight -= delta;
					}
					else
					{
						crease.EavesHeight -= delta;
					}
				}
			}
		}

		public Guid BaseObjectReference 
		{
			get { return parentReference;}
			set { parentReference = value; }
		}

		public Section OppoSection
		{
			get
			{
				return this.OppositeSection as Section;
			}
			set
			{
				this.OppositeSection = value;
			}
		}
	
		/// <summary>
		/// With an opposite section, this is the distance from the opposite reference edge's start
		/// to its perpendicular foot on this reference edge. Otherwise it is the sum of crease
		/// widths.
		/// </summary>
		public double CeilingWidth
		{
			get
			{
				if(this.OppoSection != null)
				{
					Vector3 v3 = Line3.PerpendicularPoint(this.ReferenceEdge.p1, this.ReferenceEdge.p2, this.OppoSection.ReferenceEdge.p1);
					return this.OppoSection.ReferenceEdge.p1.GetDistanceTo(v3);
				}
				else
				{
					double ws = 0;
					foreach (Crease cs in this.RoofCreases)
					{
						ws += cs.SectionWidth;
					}
					return ws;
				}
			}
		}

		public bool Mirroring
		{
			get
			{
				return this.mirroring;
			}
			set
			{
				this.mirroring = value;
			}
		}
		/// <summary>
		/// Mirrored sections measure the offset from the far side: width 10 and offset 2 give 8.
		/// </summary>
		public double MirrorPosition
		{
			get
			{
				if(this.mirroring == true)
				{
					return this.CeilingWidth - this.drawOffset;
				}
				else
				{
					return this.drawOffset;
				}
			}
		}
		/// <summary>
		/// Created lazily without a parent crease, unlike Init, which binds crease 0.
		/// </summary>
		public ProjectionEdge Edge
		{
			get
			{
				if(this.edge_projection == null)
				{
					this.edge_projection = new ProjectionEdge((Crease)null);
				}
				return this.edge_projection;
			}
			set
			{
				this.edge_projection = value;
			}
		}

		public EavesCap EavesCapCrease
		{
			get
			{
				if(this.edge_eaves_cap == null)
				{
					this.edge_eaves_cap = new EavesCap(this);
				}
				return this.edge_eaves_cap;
			}
			set
			{
				this.edge_eaves_cap = value;
			}
		}

		/// <summary>
		/// Created lazily without a parent crease, unlike Init, which binds the last crease.
		/// </summary>
		public TiePiece RidgeStraps
		{
			get
			{
				if(this.edge_ridge_straps == null)
				{
					this.edge_ridge_straps = new TiePiece(null, eTiePieceType.eRidgeStraps);
				}
				return this.edge_ridge_straps;
			}
			set
			{
				this.edge_ridge_straps = value;
			}
		}

		/// <summary>
		/// Null when there are no creases or the last one is not a Crease.
		/// </summary>
		public Crease LastCrease
		{
			get
			{
				try
				{
					if (this.RoofCreases.Count == 0) return null;
					return this.RoofCreases[this.RoofCreases.Count - 1] as Crease;
				}
				catch(Exception ex)
				{
					Globals.ShowError(ex);
				}
				return null;
			}
		}

		public double SectionWidth
		{
			get
			{
				double sw = 0.0;
				foreach(Crease cs in this.RoofCreases)
				{
					sw += cs.SectionWidth;
				}
				return sw;

			}
		}

		/// <summary>
		/// True when the last crease's FixWidth is below 0.001, and also when reading it throws, as
		/// it does without a last crease.
		/// </summary>
		public bool AutoSectionWidth
		{
			get
			{
				try
				{
					return(this.LastCrease.FixWidth < 0.001);
				}
				catch
				{
					return true;
				}
			}
		}

		public double DrawOffset
		{
			get
			{
				return this.drawOffset;
			}
			set
			{
				this.drawOffset = value;
			}
		}

		public object Tag
		{
			get { return this.tag;}
			set { this.tag = value;}
		}

		public override object Clone()
		{
			Section roof = new Section(this);
			// SetParents runs once more on the finished copy.
			roof.SetParents();
			return roof;
		}

		/// <summary>
		/// Edge parts read defaults only when a config category is given, and the getters create
		/// missing parts first. The method always returns true.
		/// </summary>
		public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			base.ReadDefaults (eventArgs);
			if(eventArgs.ConfigCategory != null)
			{
				this.Edge.ReadDefaults(eventArgs);
				this.RidgeStraps.ReadDefaults(eventArgs);
				this.EavesCapCrease.ReadDefaults(eventArgs);
			}
			return true;
		}

		public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			base.WriteDefaults (eventArgs);
			if(eventArgs.ConfigCategory != null)
			{
				this.Edge.WriteDefaults(eventArgs);
				this.RidgeStraps.WriteDefaults(eventArgs);
				this.EavesCapCrease.WriteDefaults(eventArgs);
			}
			return true;
		}
	}
}
