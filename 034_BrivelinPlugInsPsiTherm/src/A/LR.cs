/*
 * Builds and cleans a 2D finite-element net for the heat model, then feeds it to a
 * HeatConduction2D solver. The instance lists regions (ii), elements (ij), numbered nodes (ik) and
 * two boundary-column lists (il, im). Passes such as T, BL, LL and AL weld nearly coincident nodes
 * where edges of two regions run opposite, and drop elements that collapse. JoinBorders and
 * SetupBorderElements split elements where open edges only partly overlap. asw and the refining V
 * shrink or split elements, and PairEdges re-links twin edges. P then numbers the nodes through
 * SetGlobalRef and hands nodes, materials, elements and boundary segments to the solver in its
 * ExternStep001 to ExternStep004 order. The static tolerances are shared by every instance and can
 * be rescaled by V(double). MeshEvent subscribers receive progress and timing messages.
 */
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Brivelin.PlugIns.PsiTherm;
using Brivelin.PlugIns.PsiTherm.Calculation;
using Brivelin.PlugIns.PsiTherm.Elements;
using Brivelin.PlugIns.PsiTherm.Elements.Boundarys;
using Brivelin.PlugIns.PsiTherm.Elements.SuperElements;
using Brivelin.PlugIns.PsiTherm.Mesh;
using Brivelin.PlugIns.PsiTherm.Resources;
using DraraLio;
using DraraLio.Fem2DHeat;
using DraraLio.FemMath;
using DraraLio.FVM;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Threading;

namespace A
{
	internal partial class LR
	{
		public delegate void TM(Mesh2DEventArgs args);

		/// <summary>
		/// Mutable static tolerance shared by all instances. V(double) sets it to 1E-06 times the
		/// scale, and P puts it back to 1E-08 before numbering nodes.
		/// </summary>
		public static double ip = 1E-08;
		public const double ib = 1E-08;

		/// <summary>
		/// First tolerance that asx passes to Vector2.OverlapingTwoLines when it looks for open
		/// edges that overlap; V(double) scales it.
		/// </summary>
		public static double iq = 1E-05;
		public const double ic = 1E-07;

		/// <summary>
		/// Second OverlapingTwoLines tolerance in asx, and the edge-match tolerance of the
		/// detail-mode branch of PairEdges.
		/// </summary>
		public static double ir = 1E-07;
		public const double id = 1E-05;

		public static double it = 1E-05;
		public const double ie = 1E-05;

		/// <summary>
		/// Short-edge limit for asw. V(double) sets it to three times the new ip, so a scale of 1
		/// gives 3E-06.
		/// </summary>
		public static double iu = 1E-07;
		public const double ig = 100.0;

		public const double ih = 1E-07;

		internal static double iv = 1.0;
		/// <summary>
		/// Chooses the region-aware node lookup in SetGlobalRef and the forward-scan pairing in
		/// PairEdges, and turns on the "MeshDetail" messages.
		/// </summary>
		private bool detailMode;
		/// <summary>
		/// Backing delegate of MeshEvent. The add and remove accessors replace it atomically, so
		/// every raise reads whatever list of handlers is current.
		/// </summary>
		private LR.TM meshEventHandler;
		/// <summary>
		/// Regions of the net. Their order fixes the solver's material numbers in P, and each
		/// region keeps its own Elements and Nodes lists.
		/// </summary>
		public List<ForeignRegion> ii = new List<ForeignRegion>();
		/// <summary>
		/// The working element list. Every pass edits it in place, and K and P read the region
		/// lists built from it.
		/// </summary>
		public List<KM> ij = new List<KM>();
		/// <summary>
		/// Nodes that SetGlobalRef numbers. A node's jb is its index here, and the solver gets jb +
		/// 1.
		/// </summary>
		public List<MeshNode> ik = new List<MeshNode>();
		/// <summary>
		/// Boundary columns that P uses for every mode except fValue.
		/// </summary>
		public List<BoundaryColum> il = new List<BoundaryColum>();
		/// <summary>
		/// Boundary columns that P uses when the mode is eMeshCalcType.fValue.
		/// </summary>
		public List<BoundaryColum> im = new List<BoundaryColum>();
		/// <summary>
		/// View handed to InitWithSingleTemperature in L. While it is null, L does nothing.
		/// </summary>
		protected IView hz;
		/// <summary>
		/// Owning detail element. It supplies PsiProps (mode and solver type), and L forwards the
		/// single-temperature start to it.
		/// </summary>
		protected PsiDetailElement ia;

		/// <summary>
		/// Only the owner element is stored here; hz and the lists start empty.
		/// </summary>
		public LR(PsiDetailElement element)
		{
			this.ia = element;
		}

		public event TM MeshEvent
		{
			// Lock-free add: it combines the handler into the value it read, and CompareExchange
			// stores the result only if the field still holds that value. Otherwise it loops with
			// the newer value, so concurrent subscriptions are not lost.
			add
			{
				LR.TM handler = this.meshEventHandler;
				while (true)
				{
					LR.TM previous = handler;
					LR.TM combined = (LR.TM)global::System.Delegate.Combine(previous, value);
					handler = global::System.Threading.Interlocked.CompareExchange<LR.TM>(ref this.meshEventHandler, combined, previous);
					if ((object)handler == previous)
					{
						break;
					}
				}
			}
			// Same compare-and-swap loop as add, but with Delegate.Remove. Removing a handler that
			// was never added leaves the list as it was.
			remove
			{
				LR.TM handler = this.meshEventHandler;
				while (true)
				{
					LR.TM previous = handler;
					LR.TM reduced = (LR.TM)global::System.Delegate.Remove(previous, value);
					handler = global::System.Threading.Interlocked.CompareExchange<LR.TM>(ref this.meshEventHandler, reduced, previous);
					if ((object)handler == previous)
					{
						break;
					}
				}
			}
		}

		/// <summary>
		/// Empties regions, elements and nodes before a new net is built. The boundary-column lists
		/// il and im are left as they are.
		/// </summary>
		public void V()
		{
			this.ii.Clear();
			this.ij.Clear();
			this.ik.Clear();
		}

		/// <summary>
		/// Rescales the static tolerances. For example, scale 2 gives ip 2E-06, iq 2E-05, ir 2E-07,
		/// it 2E-05 and iu 6E-06. iu is derived from the new ip, so ip must be set first.
		/// </summary>
		public static void V(double scale)
		{
			LR.ip = 1E-06 * scale;
			LR.iq = 1E-05 * scale;
			LR.ir = 1E-07 * scale;
			LR.it = 1E-05 * scale;
			LR.iu = LR.ip * 3.0;
		}

		/// <summary>
		/// Forwards prepared event arguments to the subscribers; without subscribers nothing
		/// happens.
		/// </summary>
		public void V(Mesh2DEventArgs args)
		{
			if (this.meshEventHandler != null)
			{
				this.meshEventHandler(args);
			}
		}

		/// <summary>
		/// Wraps message and data in a Mesh2DEventArgs with this instance as the sender.
		/// </summary>
		public void V(string message, object data)
		{
			if (this.meshEventHandler != null)
			{
				this.meshEventHandler(new Mesh2DEventArgs(message, this, data));
			}
		}

		public void V(string message, object data, string detail)
		{
			if (this.meshEventHandler != null)
			{
				this.meshEventHandler(new Mesh2DEventArgs(message, this, data));
			}
		}

		/// <summary>
		/// Starts the owner from a single temperature on this net. The as cast yields null when
		/// this instance is not a FemMesh2D, and the call's result is not kept.
		/// </summary>
		public virtual void L()
		{
			if (this.ia == null || this.hz == null)
			{
				return;
			}
			bool updated = this.ia.InitWithSingleTemperature(this as FemMesh2D, this.hz);
		}

		/// <summary>
		/// Only in psiTherm_Module mode: for each region owned by an ISuperElement, FixElements is
		/// rebuilt from the geometry of that region's current elements. It therefore needs the
		/// Elements lists that K fills.
		/// </summary>
		internal void H()
		{
			if (this.ia.PsiProps.Modus != ePsiThermModus.psiTherm_Module)
			{
				return;
			}
			foreach (ForeignRegion region in this.ii)
			{
				ISuperElement superElement = region.Owner as ISuperElement;
				if (superElement != null)
				{
					SuperElementBaseProperties superProps = superElement.SuperProps;
					superProps.FixElements.Clear();
					foreach (KM element in region.Elements)
					{
						superProps.FixElements.Add(new FemEleCoords(element.L()));
					}
				}
			}
		}

		/// <summary>
		/// Collects every edge without a twin (hf null) into openEdges, which is cleared first. It
		/// then links the first matching pairs within 1E-07 of each other. The edges that get
		/// paired stay in openEdges on return.
		/// </summary>
		protected void PairOpenEdges(List<WM> openEdges)
		{
			openEdges.Clear();
			foreach (KM element in this.ij)
			{
				foreach (WM edge in element.hm)
				{
					if (edge.hf == null)
					{
						openEdges.Add(edge);
					}
				}
			}
			// Greedy pairing: every edge is tested against a shrinking pool, and once a match
			// links both sides, the two leave the pool so no later edge can claim them.
			WM partner = null;
			List<WM> unpaired = new List<WM>(openEdges);
			foreach (WM edge in openEdges)
			{
				partner = null;
				if (edge.hf == null)
				{
					foreach (WM candidate in unpaired)
					{
						if (edge.L(candidate, 1E-07))
						{
							partner = candidate;
							edge.hf = candidate;
							candidate.hf = edge;
							break;
						}
					}
				}
				if (partner != null)
				{
					bool removedEdge = unpaired.Remove(edge);
					bool removedPartner = unpaired.Remove(partner);
				}
			}
		}

		/// <summary>
		/// Lets each region work out its neighbourhoods. This is done region by region, with no
		/// data passed between them here.
		/// </summary>
		protected void PrepareRegions()
		{
			foreach (ForeignRegion region in this.ii)
			{
				region.AssignNeighbourhoods();
			}
		}

		/// <summary>
		/// Rebuilds every region's Elements list from ij, using each element's hj as its region. A
		/// hj of another type makes the cast throw, and a null hj fails on .Elements.
		/// </summary>
		protected void K()
		{
			foreach (ForeignRegion region in this.ii)
			{
				region.Elements = new List<KM>();
			}
			foreach (KM element in this.ij)
			{
				((ForeignRegion)element.hj).Elements.Add(element);
			}
		}

		/// <summary>
		/// Returns the first region other than exclude that has a contour segment running from end
		/// to start (the reverse direction), or that overlaps start–end per OverlapingTwoLines with
		/// tolerances 0.001 and -0.0001. It returns null when none does.
		/// </summary>
		private static ForeignRegion FindAdjacentRegion(List<ForeignRegion> regions, ForeignRegion exclude, Vector2 start, Vector2 end)
		{
			foreach (ForeignRegion region in regions)
			{
				if (!exclude.Equals(region))
				{
					foreach (var polygon in region.Contours)
					{
						foreach (Poly2 contour in polygon.Contours)
						{
							for (int i = 0; i < contour.Points.Count; i++)
							{
								// The modulo closes each contour: with 4 points, i = 3 pairs with
								// point 0.
								int next = (i + 1) % contour.Points.Count;
								Vector2 point = contour.Points[i];
								Vector2 nextPoint = contour.Points[next];
								if (start.NearEqual(nextPoint))
								{
									if (end.NearEqual(point))
									{
										return region;
									}
								}
								if (Vector2.OverlapingTwoLines(start, end, point, nextPoint, 0.001, -0.0001))
								{
									return region;
								}
							}
						}
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Like FindAdjacentRegion, but it only looks at fix-element regions and their
		/// OuterContour. It accepts a segment in either direction and collects every matching
		/// region once instead of returning the first.
		/// </summary>
		private static List<ForeignRegion> FindAdjacentRegions(List<ForeignRegion> regions, ForeignRegion exclude, Vector2 start, Vector2 end)
		{
			List<ForeignRegion> found = new List<ForeignRegion>();
			foreach (ForeignRegion region in regions)
			{
				if (!exclude.Equals(region))
				{
					ForeignRegion match = null;
					if (region.IsFixElement)
					{
						foreach (Poly2 contour in region.OuterContour.Contours)
						{
							for (int i = 0; i < contour.Points.Count; i++)
							{
								int next = (i + 1) % contour.Points.Count;
								Vector2 point = contour.Points[i];
								Vector2 nextPoint = contour.Points[next];
								if ((start.NearEqual(nextPoint) && end.NearEqual(point))
									|| (start.NearEqual(point) && end.NearEqual(nextPoint))
									|| Vector2.OverlapingTwoLines(start, end, point, nextPoint, 0.001, -0.0001))
								{
									match = region;
								}
								if (match != null)
								{
									if (!found.Contains(match))
									{
										found.Add(match);
									}
									break;
								}
							}
							if (match != null)
							{
								break;
							}
						}
					}
				}
			}
			return found;
		}

		/// <summary>
		/// After a node has moved, re-evaluates the given edge and every edge listed in the node's
		/// L with asp, so that lengths and directions follow the new position.
		/// </summary>
		private static void RefreshEdges(WM edge, MeshNode node)
		{
			edge.asp();
			foreach (WM linked in node.L)
			{
				linked.asp();
			}
		}

		/// <summary>
		/// Merges otherNode into node through atd, then refreshes otherEdge and the edges hanging
		/// on otherNode.
		/// </summary>
		private static void MergeNodes(WM edge, MeshNode node, WM otherEdge, MeshNode otherNode)
		{
			MeshNode copy = new MeshNode(otherNode.F, otherNode.U);
			otherNode.atd(node);
			LR.RefreshEdges(otherEdge, otherNode);
		}

		/// <summary>
		/// Welds nodes across region borders. For every pair of different regions, an edge and
		/// another edge are checked: the edge's hc must be farther than 1E-08 but nearer than the
		/// smaller MinElementSize from the other edge's hd, and the two unit directions must be
		/// opposite. One node is then merged into the other. Finally, the elements that own region
		/// edges are checked and the ones that collapsed are removed.
		/// </summary>
		protected void T()
		{
			// Elements owning any region edge. Only these are checked for collapse after the
			// merges.
			List<KM> touched = new List<KM>();
			foreach (ForeignRegion region in this.ii)
			{
				foreach (WM edge in region.Edges)
				{
					if (!touched.Contains(edge.he))
					{
						touched.Add(edge.he);
					}
					// Edges shorter than 1E-08 are skipped, since dividing by their length would
					// give no usable direction.
					if (edge.hg >= 1E-08)
					{
						Vector2 direction = edge.L() / edge.hg;
						foreach (ForeignRegion other in this.ii)
						{
							if (!region.Equals(other))
							{
								// The snap distance is limited by the smaller MinElementSize of the two
								// regions.
								double maxDistance = Math.Min(region.MinElementSize, other.MinElementSize);
								foreach (WM otherEdge in other.Edges)
								{
									if (otherEdge.hg >= 1E-08)
									{
										double distance = edge.hc.atb(otherEdge.hd);
										if (distance > 1E-08 && distance < maxDistance)
										{
											Vector2 otherDirection = otherEdge.L() / otherEdge.hg;
											// Opposite directions give a dot product of -1. For
											// example, (1,0) and (-1,0) give |-1 + 1| = 0, which
											// passes, while a one-degree deviation gives about
											// 1.5E-04 and fails.
											if (Math.Abs(direction.DotProduct(otherDirection) + 1.0) < 1E-06)
											{
												// The shorter edge's endpoint is the one that moves.
												// IsBoundaryPoint() on a region guards the node that must stay
												// fixed, and when the first choice is guarded the
												// merge goes the other way.
												if (otherEdge.hg < edge.hg + 1E-08)
												{
													Vector2 otherEnd = otherEdge.hd.L();
													Vector2 start = edge.hc.L();
													if (region.IsOnOuterContour(otherEnd))
													{
														if (other.IsOnOuterContour(start))
														{
															if (!other.IsBoundaryPoint(otherEnd))
															{
																LR.MergeNodes(edge, edge.hc, otherEdge, otherEdge.hd);
															}
															else
															{
																if (!region.IsBoundaryPoint(start))
																{
																	LR.MergeNodes(otherEdge, otherEdge.hd, edge, edge.hc);
																}
															}
														}
													}
												}
												else
												{
													Vector2 start = edge.hc.L();
													Vector2 otherEnd = otherEdge.hd.L();
													if (other.IsOnOuterContour(start) && region.IsOnOuterContour(otherEnd))
													{
														if (!region.IsBoundaryPoint(start))
														{
															LR.MergeNodes(otherEdge, otherEdge.hd, edge, edge.hc);
														}
														else
														{
															if (!other.IsBoundaryPoint(otherEnd))
															{
																LR.MergeNodes(edge, edge.hc, otherEdge, otherEdge.hd);
															}
														}
													}
												}
											}
										}
									}
								}
							}
						}
					}
				}
			}
			// An element is dropped when refreshing or reading its polygon throws, when the
			// polygon has fewer than 3 points, or when its area after RemoveDuplicates is below
			// 1E-08. It leaves only ij here, so region Elements lists keep it until K rebuilds
			// them.
			List<KM> degenerate = new List<KM>();
			foreach (KM element in touched)
			{
				try
				{
					element.F();
					Poly2 poly = element.L();
					if (poly.Points.Count < 3)
					{
						degenerate.Add(element);
					}
					else
					{
						poly.RemoveDuplicates();
						if (Math.Abs(poly.Area) < 1E-08)
						{
							degenerate.Add(element);
						}
					}
				}
				catch
				{
					degenerate.Add(element);
				}
			}
			foreach (KM element in degenerate)
			{
				this.ij.Remove(element);
			}
		}

		/// <summary>
		/// Same search as T, limited to pairs in which neither region is a fix element. It moves
		/// nodes with F and asp directly, and IsContourPoint decides which side stays in place.
		/// </summary>
		protected void BL()
		{
			List<KM> touched = new List<KM>();
			foreach (ForeignRegion region in this.ii)
			{
				foreach (WM edge in region.Edges)
				{
					if (!touched.Contains(edge.he))
					{
						touched.Add(edge.he);
					}
					if (edge.hg >= 1E-08)
					{
						Vector2 direction = edge.L() / edge.hg;
						foreach (ForeignRegion other in this.ii)
						{
							if (!region.Equals(other))
							{
								// This pass only pairs regions where neither is a fix element. LL and AL
								// cover pairs in which the other region is a fix element.
								if (!region.IsFixElement && !other.IsFixElement)
								{
									double maxDistance = Math.Min(region.MinElementSize, other.MinElementSize);
									foreach (WM otherEdge in other.Edges)
									{
										if (otherEdge.hg >= 1E-08)
										{
											double distance = edge.hc.atb(otherEdge.hd);
											if (distance > 1E-08 && distance < maxDistance)
											{
												Vector2 otherDirection = otherEdge.L() / otherEdge.hg;
												if (Math.Abs(direction.DotProduct(otherDirection) + 1.0) < 1E-06)
												{
													if (otherEdge.hg < edge.hg + 1E-08)
													{
														Vector2 otherEnd = otherEdge.hd.L();
														if (region.IsOnOuterContour(otherEnd))
														{
															if (other.IsOnOuterContour(edge.hc.L()))
															{
																if (!other.IsContourPoint(otherEnd))
																{
																	// The other edge's hd is not a contour point of its
																	// region, so that node is moved onto edge.hc, and
																	// the edges attached to it are refreshed.
																	edge.hc.F(otherEdge.hd);
																	otherEdge.asp();
																	foreach (WM linked in otherEdge.hd.L)
																	{
																		linked.asp();
																	}
																}
																else
																{
																	otherEdge.hd.F(edge.hc);
																	edge.asp();
																	foreach (WM linked in edge.hc.L)
																	{
																		linked.asp();
																	}
																}
															}
														}
													}
													else
													{
														Vector2 start = edge.hc.L();
														if (other.IsOnOuterContour(start))
														{
															if (region.IsOnOuterContour(otherEdge.hd.L()))
															{
																if (!region.IsContourPoint(start))
																{
																	otherEdge.hd.F(edge.hc);
																	edge.asp();
																	foreach (WM linked in edge.hc.L)
																	{
																		linked.asp();
																	}
																}
																else
																{
																	edge.hc.F(otherEdge.hd);
																	otherEdge.asp();
																	foreach (WM linked in otherEdge.hc.L)
																	{
																		linked.asp();
																	}
																}
															}
														}
													}
												}
											}
										}
									}
								}
							}
						}
					}
				}
			}
			List<KM> degenerate = new List<KM>();
			foreach (KM element in touched)
			{
				try
				{
					element.F();
					Poly2 poly = element.L();
					if (poly.Points.Count < 3)
					{
						degenerate.Add(element);
					}
					else
					{
						poly.RemoveDuplicates();
						if (Math.Abs(poly.Area) < 1E-08)
						{
							degenerate.Add(element);
						}
					}
				}
				catch
				{
					degenerate.Add(element);
				}
			}
			foreach (KM element in degenerate)
			{
				this.ij.Remove(element);
			}
		}

		/// <summary>
		/// Same search as BL, for pairs in which the other region is a fix element. The region's
		/// own kind does not matter, as both cases are listed. IsOuterContourPoint decides which
		/// node stays.
		/// </summary>
		protected void LL()
		{
			List<KM> touched = new List<KM>();
			foreach (ForeignRegion region in this.ii)
			{
				foreach (WM edge in region.Edges)
				{
					if (!touched.Contains(edge.he))
					{
						touched.Add(edge.he);
					}
					if (edge.hg >= 1E-08)
					{
						Vector2 direction = edge.L() / edge.hg;
						foreach (ForeignRegion other in this.ii)
						{
							if (!region.Equals(other))
							{
								if ((!region.IsFixElement && other.IsFixElement) || (region.IsFixElement && other.IsFixElement))
								{
									double maxDistance = Math.Min(region.MinElementSize, other.MinElementSize);
									foreach (WM otherEdge in other.Edges)
									{
										if (otherEdge.hg >= 1E-08)
										{
											double distance = edge.hc.atb(otherEdge.hd);
											if (distance > 1E-08 && distance < maxDistance)
											{
												Vector2 otherDirection = otherEdge.L() / otherEdge.hg;
												if (Math.Abs(direction.DotProduct(otherDirection) + 1.0) < 1E-06)
												{
													if (otherEdge.hg < edge.hg + 1E-08)
													{
														Vector2 otherEnd = otherEdge.hd.L();
														if (region.IsOnOuterContour(otherEnd))
														{
															if (other.IsOnOuterContour(edge.hc.L()))
															{
																if (!other.IsOuterContourPoint(otherEnd))
																{
																	edge.hc.F(otherEdge.hd);
																	otherEdge.asp();
																	foreach (WM linked in otherEdge.hd.L)
																	{
																		linked.asp();
																	}
																}
																else
																{
																	otherEdge.hd.F(edge.hc);
																	edge.asp();
																	foreach (WM linked in edge.hc.L)
																	{
																		linked.asp();
																	}
																}
															}
														}
													}
													else
													{
														Vector2 start = edge.hc.L();
														if (other.IsOnOuterContour(start))
														{
															if (region.IsOnOuterContour(otherEdge.hd.L()))
															{
																if (!region.IsOuterContourPoint(start))
																{
																	otherEdge.hd.F(edge.hc);
																	edge.asp();
																	foreach (WM linked in edge.hc.L)
																	{
																		linked.asp();
																	}
																}
																else
																{
																	edge.hc.F(otherEdge.hd);
																	otherEdge.asp();
																	foreach (WM linked in otherEdge.hc.L)
																	{
																		linked.asp();
																	}
																}
															}
														}
													}
												}
											}
										}
									}
								}
							}
						}
					}
				}
			}
			List<KM> degenerate = new List<KM>();
			foreach (KM element in touched)
			{
				try
				{
					element.F();
					Poly2 poly = element.L();
					if (poly.Points.Count < 3)
					{
						degenerate.Add(element);
					}
					else
					{
						poly.RemoveDuplicates();
						if (Math.Abs(poly.Area) < 1E-08)
						{
							degenerate.Add(element);
						}
					}
				}
				catch
				{
					degenerate.Add(element);
				}
			}
			foreach (KM element in degenerate)
			{
				this.ij.Remove(element);
			}
		}

		/// <summary>
		/// Snaps nodes of a region onto the nodes of a fix-element region using a tighter window: a
		/// quarter of the shorter of the two edges. For example, edges of 0.2 and 0.1 give 0.025.
		/// Both end pairs are tried, edge.hc against otherEdge.hd and edge.hd against otherEdge.hc.
		/// Only the region's own node moves, and only when the edge is not shorter than the other
		/// edge and the node is not an outer contour point.
		/// </summary>
		protected void AL()
		{
			List<KM> touched = new List<KM>();
			foreach (ForeignRegion region in this.ii)
			{
				foreach (WM edge in region.Edges)
				{
					if (!touched.Contains(edge.he))
					{
						touched.Add(edge.he);
					}
					if (edge.hg >= 1E-08)
					{
						Vector2 direction = edge.L() / edge.hg;
						foreach (ForeignRegion other in this.ii)
						{
							if (!region.Equals(other))
							{
								if ((!region.IsFixElement && other.IsFixElement) || (region.IsFixElement && other.IsFixElement))
								{
									foreach (WM otherEdge in other.Edges)
									{
										if (otherEdge.hg >= 1E-08)
										{
											double maxDistance = Math.Min(edge.hg / 4.0, otherEdge.hg / 4.0);
											double distance = edge.hc.atb(otherEdge.hd);
											if (distance > 1E-08 && distance < maxDistance)
											{
												Vector2 otherDirection = otherEdge.L() / otherEdge.hg;
												if (Math.Abs(direction.DotProduct(otherDirection) + 1.0) < 1E-06 && edge.hg > otherEdge.hg - 1E-08)
												{
													Vector2 start = edge.hc.L();
													Vector2 otherEnd = otherEdge.hd.L();
													if (region.IsOnOuterContour(start) && other.IsOnOuterContour(otherEnd) && !region.IsOuterContourPoint(start))
													{
														edge.hc.atd(otherEdge.hd);
														edge.asp();
														foreach (WM linked in edge.hc.L)
														{
															linked.asp();
														}
														// Other edges of the region that end within 1E-05 of
														// the old start position are moved onto the same
														// target node, so no edge keeps pointing at the
														// abandoned spot.
														foreach (WM neighbour in region.Edges)
														{
															if (edge != neighbour)
															{
																if (neighbour.hd.L(start, 1E-05))
																{
																	neighbour.hd.atd(otherEdge.hd);
																	neighbour.asp();
																	foreach (WM linked in neighbour.hd.L)
																	{
																		linked.asp();
																	}
																}
															}
														}
													}
												}
											}
											// The second end pair reuses maxDistance. Its
											// neighbour search uses the looser 0.005 radius on the
											// neighbours' hc.
											distance = edge.hd.atb(otherEdge.hc);
											if (distance > 1E-08 && distance < maxDistance)
											{
												Vector2 otherDirection = otherEdge.L() / otherEdge.hg;
												if (Math.Abs(direction.DotProduct(otherDirection) + 1.0) < 1E-06 && edge.hg > otherEdge.hg - 1E-08)
												{
													Vector2 end = edge.hd.L();
													Vector2 otherStart = otherEdge.hc.L();
													if (region.IsOnOuterContour(end) && other.IsOnOuterContour(otherStart) && !region.IsOuterContourPoint(end))
													{
														edge.hd.atd(otherEdge.hc);
														edge.asp();
														foreach (WM linked in edge.hd.L)
														{
															linked.asp();
														}
														foreach (WM neighbour in region.Edges)
														{
															if (edge != neighbour)
															{
																if (neighbour.hc.L(end, 0.005))
																{
																	neighbour.hc.atd(otherEdge.hc);
																	neighbour.asp();
																	foreach (WM linked in neighbour.hd.L)
																	{
																		linked.asp();
																	}
																}
															}
														}
													}
												}
											}
										}
									}
								}
							}
						}
					}
				}
			}
			List<KM> degenerate = new List<KM>();
			foreach (KM element in touched)
			{
				try
				{
					element.F();
					Poly2 poly = element.L();
					if (poly.Points.Count < 3)
					{
						degenerate.Add(element);
					}
					else
					{
						poly.RemoveDuplicates();
						if (Math.Abs(poly.Area) < 1E-08)
						{
							degenerate.Add(element);
						}
					}
				}
				catch
				{
					degenerate.Add(element);
				}
			}
			foreach (KM element in degenerate)
			{
				this.ij.Remove(element);
			}
		}

		/// <summary>
		/// Collects the open edges, sorts them longest first, and builds the connectors of edges
		/// that partly overlap. The caller then uses both lists through the out parameters.
		/// </summary>
		protected void JoinBorders(out List<WM> openEdges, out List<XR> connectors)
		{
			if (this.detailMode)
			{
				this.V("MeshDetail", Strings.meshJoinBorder, " Running: V(out List<WM> nodewall, out List<XR> connectors)");
			}
			openEdges = this.CollectOpenEdges();
			LR.SortByLength(openEdges);
			connectors = this.asx(openEdges);
		}

		/// <summary>
		/// Returns every edge that has no twin. Each element owning such an edge is refreshed once
		/// with F before the list is returned.
		/// </summary>
		private List<WM> CollectOpenEdges()
		{
			List<KM> touched = new List<KM>();
			List<WM> openEdges = new List<WM>();
			foreach (KM element in this.ij)
			{
				foreach (WM edge in element.hm)
				{
					if (edge.hf == null)
					{
						if (!touched.Contains(edge.he))
						{
							touched.Add(edge.he);
						}
						openEdges.Add(edge);
					}
				}
			}
			foreach (KM element in touched)
			{
				element.F();
			}
			return openEdges;
		}

		/// <summary>
		/// Splits elements along the connectors found by asx. Each split replaces the element in ij
		/// by its first piece at the same index and appends the other pieces. failed is set when a
		/// connector's element can no longer be found in ij or among the pieces created so far.
		/// </summary>
		protected void SetupBorderElements(List<XR> connectors, out bool failed)
		{
			if (this.detailMode)
			{
				this.V("MeshDetail", Strings.meshBordersTogether, " Running : SetupBorderElements(List<XR> connects, out bool success)");
			}
			failed = false;
			List<KM> touched = new List<KM>();
			List<KM> created = new List<KM>();
			foreach (XR connector in connectors)
			{
				KM element = connector.L.he;
				foreach (WM edge in element.hm)
				{
					if (!touched.Contains(edge.he))
					{
						touched.Add(edge.he);
					}
				}
				// When the cell was already split by an earlier connector, its replacement is
				// searched among the pieces created so far (a piece split again leaves them) with
				// the same hr and hq. No match sets failed.
				if (this.ij.IndexOf(element) < 0)
				{
					WM match = null;
					foreach (KM candidate in created)
					{
						if (candidate.hr == element.hr && candidate.hq == element.hq)
						{
							foreach (WM candidateEdge in candidate.hm)
							{
								if (connector.L.U(candidateEdge))
								{
									match = candidateEdge;
									break;
								}
							}
							if (match != null)
							{
								break;
							}
						}
					}
					element = null;
					if (match != null)
					{
						element = match.he;
					}
				}
				if (element == null)
				{
					failed = true;
				}
				else
				{
					// When L returns a single part, nothing is split and ij stays as it was.
					List<KM> parts = element.L(connector.L, connector.jc);
					if (parts.Count > 1)
					{
						created.AddRange(parts);
						created.Remove(element);
						int index = this.ij.IndexOf(element);
						if (index >= 0)
						{
							this.ij[index] = parts[0];
							for (int i = 1; i < parts.Count; i++)
							{
								this.ij.Add(parts[i]);
							}
						}
						else
						{
							failed = true;
						}
					}
				}
			}
		}

		/// <summary>
		/// Removes short edges and collapsed elements. An element with an edge shorter than iu
		/// keeps only its edges longer than iu. With at least 3 left it stays unless its area falls
		/// below 1E-08; otherwise it is dropped. An edge exactly iu long is neither short nor kept.
		/// Elements without short edges are dropped when asq gives below 1E-08, and any exception
		/// drops the element. The result is true if a short edge was seen or an element was
		/// removed.
		/// </summary>
		protected bool asw()
		{
			if (this.detailMode)
			{
				this.V("MeshDetail", Strings.meshRemoveShortEdges, " : bool RemoveShortEdges()");
			}
			List<KM> removable = new List<KM>();
			bool result = false;
			foreach (KM element in this.ij)
			{
				try
				{
					element.F();
					bool hasShortEdge = false;
					foreach (WM edge in element.hm)
					{
						if (edge.hg < LR.iu)
						{
							hasShortEdge = true;
							result = true;
							break;
						}
					}
					if (hasShortEdge)
					{
						List<WM> keptEdges = new List<WM>();
						foreach (WM edge in element.hm)
						{
							if (edge.hg > LR.iu)
							{
								keptEdges.Add(edge);
							}
						}
						if (keptEdges.Count > 2)
						{
							if (keptEdges.Count != element.hm.Length)
							{
								element.hm = new WM[keptEdges.Count];
								for (int i = 0; i < keptEdges.Count; i++)
								{
									element.hm[i] = keptEdges[i];
								}
							}
							if (Math.Abs(element.L().Area) < 1E-08)
							{
								removable.Add(element);
							}
						}
						else
						{
							removable.Add(element);
						}
					}
					else
					{
						element.hs = element.asq();
						if (element.hs < 1E-08)
						{
							removable.Add(element);
						}
					}
				}
				catch
				{
					removable.Add(element);
				}
			}
			// When anything changed, every twin link is rebuilt through PairEdges, since changed
			// edge arrays and removed elements leave stale hf links.
			foreach (KM element in removable)
			{
				// Dropped cells also leave their region's Elements list, so element export does not meet
				// them.
				if (element.hj != null && element.hj is ForeignRegion)
				{
					bool removed = ((ForeignRegion)element.hj).Elements.Remove(element);
				}
				this.ij.Remove(element);
				result = true;
			}
			if (result)
			{
				this.PairEdges(this.ij);
			}
			return result;
		}

		/// <summary>
		/// Runs the ratio refinement on the instance's own element list.
		/// </summary>
		public int V(bool refine, double ratio, int maxCount)
		{
			return LR.V(this.ij, refine, ratio, maxCount);
		}

		/// <summary>
		/// Refines the elements that fail the ratio test (and were split fewer than maxCount times):
		/// each is halved at the middle of its longest edge together with the element across that
		/// edge. Without refine the failing elements are only counted. Returns their number.
		/// </summary>
		public static int V(List<KM> elements, bool refine, double ratio, int maxCount)
		{
			// Each failing element contributes its longest edge, so the return value is the number
			// of failing elements, whether or not refine is set.
			List<WM> longest = LR.CollectLongestEdges(elements, ratio, maxCount);
			if (!refine)
			{
				return longest.Count;
			}
			foreach (WM edge in longest)
			{
				// An earlier split in this loop may already have replaced this edge's element (for
				// example, as the twin of a longer edge), and then the edge is skipped.
				if (!elements.Contains(edge.he))
				{
					continue;
				}
				// The new node is the plain average of the end coordinates. For example, (0,0) and
				// (2,0) give (1,0).
				MeshNode middle = new MeshNode((edge.hc.F + edge.hd.F) / 2.0, (edge.hc.U + edge.hd.U) / 2.0);
				List<WM> split = new List<WM>();
				// A single zero-length entry at the midpoint is the split point handed to the
				// element's L.
				split.Add(new WM(middle, middle, 0.0));
				WM twin = edge.hf;
				List<KM> parts = LR.ReplaceElement(elements, edge.he, edge.he.L(edge, split));
				// The element across the edge is split at the same node, and the pieces are then
				// linked twin to twin wherever an edge of one side matches an edge of the other.
				if (twin != null && elements.Contains(twin.he))
				{
					List<KM> twinParts = LR.ReplaceElement(elements, twin.he, twin.he.L(twin, split));
					foreach (KM part in parts)
					{
						foreach (WM partEdge in part.hm)
						{
							foreach (KM twinPart in twinParts)
							{
								foreach (WM twinEdge in twinPart.hm)
								{
									if (partEdge.L(twinEdge))
									{
										partEdge.hf = twinEdge;
										twinEdge.hf = partEdge;
									}
								}
							}
						}
					}
				}
			}
			// A neighbour whose edge met no part within the tolerance still points at the edge of a
			// replaced element: that link is dropped, as no element of the net holds that edge.
			HashSet<KM> net = new HashSet<KM>(elements);
			foreach (KM element in elements)
			{
				foreach (WM edge in element.hm)
				{
					if (edge.hf != null && !net.Contains(edge.hf.he))
					{
						edge.hf = null;
					}
				}
			}
			return longest.Count;
		}

		/// <summary>
		/// Puts the first part at the old element's index and appends the rest. The element must be
		/// in the list, since an index of -1 would throw. The region's Elements list is updated
		/// only if it held the element.
		/// </summary>
		private static List<KM> ReplaceElement(List<KM> elements, KM element, List<KM> parts)
		{
			int index = elements.IndexOf(element);
			elements[index] = parts[0];
			for (int i = 1; i < parts.Count; i++)
			{
				elements.Add(parts[i]);
			}
			ForeignRegion region = element.hj as ForeignRegion;
			if (region != null && region.Elements.Remove(element))
			{
				region.Elements.AddRange(parts);
			}
			return parts;
		}

		/// <summary>
		/// Returns the connectors of the open edges that another element's open edge meets only
		/// partly, so their elements can be split at its nodes.
		/// </summary>
		protected List<XR> asx(List<WM> openEdges)
		{
			// Every ordered pair of open edges from different elements is tested, so each pair is
			// offered in both directions and either edge can be the one that gets split.
			List<XR> connectors = new List<XR>();
			foreach (WM edge in openEdges)
			{
				foreach (WM other in openEdges)
				{
					if (other.he == edge.he)
					{
						continue;
					}
					if (Vector2.OverlapingTwoLines(edge.hc.L(), edge.hd.L(), other.hc.L(), other.hd.L(), LR.iq, LR.ir))
					{
						LR.AddPartialConnector(connectors, new XR(edge, other));
					}
				}
			}
			return connectors;
		}

		/// <summary>
		/// Picks the longest edge of each element that fails the ratio test L(ratio, hs) and has
		/// asr() below maxCount. Elements with hl set are skipped, and so are those with hn set but
		/// ho not set. On equal lengths the earlier edge wins.
		/// </summary>
		private static List<WM> CollectLongestEdges(List<KM> elements, double ratio, int maxCount)
		{
			List<WM> longest = new List<WM>();
			foreach (KM element in elements)
			{
				if (element.hn && !element.ho)
				{
					continue;
				}
				if (!element.hl)
				{
					element.hs = element.asq();
					if (element.L(ratio, element.hs))
					{
						if (element.asr() < maxCount)
						{
							WM longestEdge = element.hm[0];
							for (int i = 1; i < element.hm.Length; i++)
							{
								if (element.hm[i].hg > longestEdge.hg)
								{
									longestEdge = element.hm[i];
								}
							}
							longest.Add(longestEdge);
						}
					}
				}
			}
			return longest;
		}

		/// <summary>
		/// Same selection without the hn/ho filter and without the split limit.
		/// </summary>
		private static List<WM> CollectLongestEdges(List<KM> elements, double ratio)
		{
			List<WM> longest = new List<WM>();
			foreach (KM element in elements)
			{
				if (!element.hl)
				{
					element.hs = element.asq();
					if (element.L(ratio, element.hs))
					{
						WM longestEdge = element.hm[0];
						for (int i = 1; i < element.hm.Length; i++)
						{
							if (element.hm[i].hg > longestEdge.hg)
							{
								longestEdge = element.hm[i];
							}
						}
						longest.Add(longestEdge);
					}
				}
			}
			return longest;
		}

		/// <summary>
		/// Shell sort by hg, longest first, halving the gap each round. For 10 edges the gaps are
		/// 5, 2 and 1. Equal lengths are not swapped.
		/// </summary>
		private static void SortByLength(List<WM> edges)
		{
			int count = edges.Count;
			for (int gap = count / 2; gap > 0; gap /= 2)
			{
				for (int i = gap; i < count; i++)
				{
					int j = i - gap;
					while (j >= 0 && edges[j].hg < edges[j + gap].hg)
					{
						int k = j + gap;
						WM swap = edges[j];
						edges[j] = edges[k];
						edges[k] = swap;
						j -= gap;
					}
				}
			}
		}

		/// <summary>
		/// Keeps a connector only when the other edge's overlap covers part of this edge and
		/// reaches past one of its ends. positions are edge.L of the other's endpoints scaled by
		/// hg. Overlaps entirely at or before the start, entirely at or past the end, covering the
		/// whole edge, or lying strictly inside are rejected. For example, with hg 1, positions 0.3
		/// and 1.2 are kept, but 0.3 and 0.6 are rejected.
		/// </summary>
		private static void AddPartialConnector(List<XR> connectors, XR connector)
		{
			WM edge = connector.L;
			WM otherEdge = connector.jc[0];
			double startPos = edge.L(otherEdge.hc) * edge.hg;
			double endPos = edge.L(otherEdge.hd) * edge.hg;
			double tolerance = 2E-08;
			double minPos = Math.Min(startPos, endPos);
			double maxPos = Math.Max(startPos, endPos);
			if (maxPos < tolerance)
			{
				return;
			}
			if (minPos > edge.hg - tolerance)
			{
				return;
			}
			if (minPos < tolerance && maxPos > edge.hg - tolerance)
			{
				return;
			}
			if (minPos > tolerance && maxPos < edge.hg - tolerance)
			{
				return;
			}
			connectors.Add(connector);
		}

		/// <summary>
		/// True when either position lies strictly inside the edge, with a margin of 1E-08 from
		/// both ends.
		/// </summary>
		private static bool IsInsideEdge(WM edge, double startPos, double endPos)
		{
			if ((startPos > 1E-08 && startPos < edge.hg - 1E-08) || (endPos > 1E-08 && endPos < edge.hg - 1E-08))
			{
				return true;
			}
			return false;
		}

		/// <summary>
		/// Shell sort by ht, largest first. Values within 1E-09 of each other count as equal and
		/// are not swapped.
		/// </summary>
		private static void SortElements(List<KM> elements)
		{
			int count = elements.Count;
			for (int gap = count / 2; gap > 0; gap /= 2)
			{
				for (int i = gap; i < count; i++)
				{
					int j = i - gap;
					while (j >= 0 && elements[j].ht < elements[j + gap].ht - 1E-09)
					{
						int k = j + gap;
						KM swap = elements[j];
						elements[j] = elements[k];
						elements[k] = swap;
						j -= gap;
					}
				}
			}
		}

		/// <summary>
		/// Sorts elements by the length of the edge at the same index, longest first, swapping both
		/// lists together. edges needs at least as many entries as elements.
		/// </summary>
		private static void SortElementsByEdge(List<KM> elements, List<WM> edges)
		{
			int count = elements.Count;
			for (int gap = count / 2; gap > 0; gap /= 2)
			{
				for (int i = gap; i < count; i++)
				{
					int j = i - gap;
					while (j >= 0 && edges[j].hg < edges[j + gap].hg - 1E-06)
					{
						int k = j + gap;
						KM swapElement = elements[j];
						elements[j] = elements[k];
						elements[k] = swapElement;
						WM swapEdge = edges[j];
						edges[j] = edges[k];
						edges[k] = swapEdge;
						j -= gap;
					}
				}
			}
		}

		/// <summary>
		/// Re-links twins from scratch: every hf is cleared and every hg recomputed from the edge's
		/// endpoints before matching. The default branch matches against a shrinking pool with
		/// tolerance 1E-07. The detail branch scans only later edges with tolerance ir and reports
		/// progress every tenth of the edges.
		/// </summary>
		private void PairEdges(List<KM> elements)
		{
			if (this.detailMode)
			{
				string message = string.Format("{0} {1} {2} ..", Strings.meshMeshing, elements.Count, Strings.meshElements);
				this.V("MeshDetail", message);
			}
			List<WM> edges = new List<WM>();
			foreach (KM element in elements)
			{
				foreach (WM edge in element.hm)
				{
					edge.hf = null;
					edge.hg = edge.hd.atb(edge.hc);
					if (edge.hf == null)
					{
						edges.Add(edge);
					}
				}
			}
			if (!this.detailMode)
			{
				WM partner = null;
				List<WM> unpaired = new List<WM>(edges);
				int processed = 0;
				// step is edges.Count / 10, which is 0 for fewer than 10 edges; the detail branch
				// below takes at least 1, so its modulo never divides by zero.
				int step = edges.Count / 10;
				foreach (WM edge in edges)
				{
					if (this.detailMode && ++processed % step == 0)
					{
						this.V("MeshDetail", string.Format(". {0} %", processed));
					}
					partner = null;
					if (edge.hf == null)
					{
						foreach (WM candidate in unpaired)
						{
							if (edge.L(candidate, 1E-07))
							{
								partner = candidate;
								edge.hf = candidate;
								candidate.hf = edge;
								break;
							}
						}
					}
					if (partner != null)
					{
						unpaired.Remove(edge);
						unpaired.Remove(partner);
					}
				}
			}
			else
			{
				int processed = 0;
				// Math.Max keeps step at least 1, so 7 edges give step 1 and a message for every
				// edge.
				int step = Math.Max(edges.Count / 10, 1);
				int total = edges.Count;
				for (int i = 0; i < total; i++)
				{
					if (++processed % step == 0)
					{
						this.V("MeshDetail", string.Format(". {0} %", processed));
					}
					if (edges[i].hf == null)
					{
						WM edge = edges[i];
						for (int j = i + 1; j < total; j++)
						{
							WM candidate = edges[j];
							if (edge.L(candidate, LR.ir))
							{
								edge.hf = candidate;
								candidate.hf = edge;
								break;
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Refines (ratio 6, practically no split limit) outside module mode, then prepares and
		/// smooths each region's nodes with 8 rounds and limit 0.001. Any exception is logged with
		/// its stack trace and turns the result into false.
		/// </summary>
		public bool asz()
		{
			bool result;
			try
			{
				this.V("StopWatch Start", null);
				if (this.ia.PsiProps.Modus != ePsiThermModus.psiTherm_Module)
				{
					this.V(true, 6.0, 99999);
				}
				foreach (ForeignRegion region in this.ii)
				{
					region.PrepareNodes();
				}
				double total = 0.0;
				foreach (ForeignRegion region in this.ii)
				{
					total += region.Smooth(8, 0.001);
				}
				this.V("StopWatch End", null);
				result = true;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
				result = false;
			}
			return result;
		}

		/// <summary>
		/// Returns an existing node that atc matches. Otherwise it numbers the new node with the
		/// next index of ik, clears its L list and adds it. Each call scans the whole list, so
		/// numbering n nodes costs about n² comparisons.
		/// </summary>
		public MeshNode V(MeshNode node)
		{
			foreach (MeshNode existing in this.ik)
			{
				if (existing.atc(node))
				{
					return existing;
				}
			}
			node.jb = this.ik.Count;
			if (node.L != null)
			{
				node.L.Clear();
			}
			this.ik.Add(node);
			return node;
		}

		/// <summary>
		/// Nodes with iy set or iz true, and elements without a ForeignRegion, use the global
		/// lookup. Otherwise the element's region is searched first, then the global list. A new
		/// node joins both lists, so later elements of the same region find it in the smaller list.
		/// </summary>
		public MeshNode V(KM element, MeshNode node)
		{
			if (node.iy != null || node.iz)
			{
				return this.V(node);
			}
			ForeignRegion region = element.hj as ForeignRegion;
			if (region == null)
			{
				return this.V(node);
			}
			foreach (MeshNode existing in region.Nodes)
			{
				if (existing.atc(node))
				{
					return existing;
				}
			}
			foreach (MeshNode existing in this.ik)
			{
				if (existing.atc(node))
				{
					return existing;
				}
			}
			node.jb = this.ik.Count;
			if (node.L != null)
			{
				node.L.Clear();
			}
			this.ik.Add(node);
			region.Nodes.Add(node);
			return node;
		}

		/// <summary>
		/// Like V(MeshNode), but the match uses L with an explicit tolerance instead of atc.
		/// </summary>
		public MeshNode V(MeshNode node, double tolerance)
		{
			foreach (MeshNode existing in this.ik)
			{
				if (existing.L(node, tolerance))
				{
					return existing;
				}
			}
			node.jb = this.ik.Count;
			if (node.L != null)
			{
				node.L.Clear();
			}
			this.ik.Add(node);
			return node;
		}

		/// <summary>
		/// The base class supplies no finite-volume model. Overrides can return one for the given
		/// mode.
		/// </summary>
		public virtual IFvmHeat2D U(eMeshCalcType mode)
		{
			return null;
		}

		/// <summary>
		/// Builds the model with boundaries and discards the open-edge list.
		/// </summary>
		public virtual HeatConduction2D P(eMeshCalcType mode, BackgroundWorker worker = null, DoWorkEventArgs workArgs = null)
		{
			List<WM> openEdges = null;
			return this.P(mode, true, out openEdges, worker, workArgs);
		}

		/// <summary>
		/// Builds the solver input in the order the HeatConduction2D steps expect. The counts are
		/// set first, then the nodes, materials, elements and boundaries. Every index handed to the
		/// solver is 1-based.
		/// </summary>
		public virtual HeatConduction2D P(eMeshCalcType mode, bool setBoundaries, out List<WM> openEdges, BackgroundWorker worker = null, DoWorkEventArgs workArgs = null)
		{
			openEdges = new List<WM>();
			this.V("StopWatch Start", null);
			HeatConduction2D heat = null;
			// PsiTherm.al picks the solver. 1 gives an Invalid solver without worker. 0 and 2 to 5
			// use the configured SolveType, with Invalid replaced and stored back as
			// SkylineMatrix. Any other value gives an Invalid solver that keeps the worker.
			switch (PsiTherm.al)
			{
			case 1:
				heat = new HeatConduction2D(StiffnessMatrixBase.SolverType.Invalid);
				break;
			case 0:
			case 2:
			case 3:
			case 4:
			case 5:
				if (this.ia.PsiProps.SolveType == StiffnessMatrixBase.SolverType.Invalid)
				{
					this.ia.PsiProps.SolveType = StiffnessMatrixBase.SolverType.SkylineMatrix;
				}
				heat = new HeatConduction2D(this.ia.PsiProps.SolveType, worker, workArgs);
				break;
			default:
				heat = new HeatConduction2D(StiffnessMatrixBase.SolverType.Invalid, worker, workArgs);
				break;
			}
			// ip goes back to its default before numbering, undoing any earlier V(double) scaling.
			// iu keeps its scaled value.
			LR.ip = 1E-08;
			// Renumbers all nodes, fills openEdges, and returns the triangle count the solver
			// needs, with each 4-edge element counting as 2.
			int triangleCount = this.SetGlobalRef(openEdges);
			heat.ExternStep001_Init(this.ik.Count, triangleCount, this.ii.Count, openEdges.Count);
			foreach (MeshNode node in this.ik)
			{
				heat.ExternStep002_SetNodeCoord(node.jb + 1, node.F, node.U);
			}
			// Materials are numbered 1, 2, … in region order. Orthotropic regions pass both Lambda
			// and LambdaY.
			int material = 1;
			foreach (ForeignRegion region in this.ii)
			{
				HeatConduction2D.eMaterialInfoFlags flags = 0;
				if (region.SuperElement.IsModule)
				{
					flags |= HeatConduction2D.eMaterialInfoFlags.Modul;
				}
				if (!region.SuperElement.IsOrthotropic)
				{
					heat.ExternStep003_SetMaterial(material++, region.SuperElement.LambdaMaterial, (long)flags);
				}
				else
				{
					heat.ExternStep003_SetMaterial(material++, region.SuperElement.Lambda, region.SuperElement.LambdaY, (long)flags);
				}
			}
			int elementIndex = 1;
			// material restarts at 1 so each region's elements get the same number its material
			// got above, as both loops walk ii in the same order.
			material = 1;
			foreach (ForeignRegion region in this.ii)
			{
				if (region.SuperElement.IsModule)
				{
					foreach (KM element in region.Elements)
					{
						// Elements of module regions are always passed as inactive; elsewhere an
						// element is active unless hl is set.
						LR.AddElement(heat, material, ref elementIndex, element, mode, false);
					}
				}
				else
				{
					foreach (KM element in region.Elements)
					{
						LR.AddElement(heat, material, ref elementIndex, element, mode, !element.hl);
					}
				}
				material++;
			}
			if (setBoundaries)
			{
				List<BoundaryColum> boundaries = this.il;
				if (mode == eMeshCalcType.fValue)
				{
					boundaries = this.im;
				}
				LR.V(boundaries, heat, openEdges, true);
			}
			this.V("StopWatch End", heat);
			return heat;
		}

		/// <summary>
		/// Assigns each open edge to the first boundary column FindBoundary accepts. Unmatched
		/// edges become boundary 1 with type 2 and zero values. Columns that have edges then get
		/// consecutive numbers after that, while segments are numbered 1, 2, … across all
		/// boundaries. Columns without edges keep their previous psiNumber.
		/// </summary>
		internal static void V(List<BoundaryColum> boundaries, HeatConduction2D heat, List<WM> openEdges, bool lettering)
		{
			List<WM> unassigned = new List<WM>();
			Dictionary<BoundaryColum, List<WM>> boundaryEdges = new Dictionary<BoundaryColum, List<WM>>();
			foreach (BoundaryColum boundary in boundaries)
			{
				boundaryEdges[boundary] = new List<WM>();
			}
			foreach (WM edge in openEdges)
			{
				// The match tolerance is 0.0005 unless the edge is shorter than a third of that.
				// For example, an edge of 0.0001 gets 0.00005, so a tiny edge cannot match a line
				// far longer than itself.
				double tolerance = 0.0005;
				if (tolerance > edge.hg * 1.5)
				{
					tolerance = edge.hg * 0.5;
				}
				Vector2 start = edge.hc.L();
				Vector2 end = edge.hd.L();
				BoundaryColum boundary = LR.FindBoundary(boundaries, start, end, tolerance);
				if (boundary != null)
				{
					boundaryEdges[boundary].Add(edge);
				}
				else
				{
					unassigned.Add(edge);
				}
			}
			int boundaryIndex = 1;
			int segmentIndex = 1;
			if (unassigned.Count > 0)
			{
				foreach (WM edge in unassigned)
				{
					heat.ExternStep004_SetBoundary(segmentIndex++, boundaryIndex, edge.hc.jb + 1, edge.hd.jb + 1, 2, 0.0, 0.0);
				}
				boundaryIndex++;
			}
			// With lettering, every boundary element's labels are cleared first, so labels from an
			// earlier build do not remain.
			if (lettering)
			{
				foreach (BoundaryColum boundary in boundaries)
				{
					BoundaryElement boundaryElement = boundary.owner as BoundaryElement;
					if (boundaryElement != null)
					{
						boundaryElement.LetteringList.Clear();
					}
				}
			}
			foreach (BoundaryColum boundary in boundaries)
			{
				BoundaryElement boundaryElement = boundary.owner as BoundaryElement;
				if (boundaryElement != null && lettering && boundaryElement.LetteringList.Count < 1)
				{
					boundaryElement.InitLettering();
				}
				if (boundaryEdges[boundary].Count > 0)
				{
					boundary.psiNumber = boundaryIndex;
					// A convective column holds the coefficient 1/Rs and the surrounding
					// temperature; the heat model takes the temperature and the resistance Rs.
					double value = boundary.bcValue;
					double rs = 0.0;
					if (boundary.bcTyp == BCType.fvalue02_Flow)
					{
						value = boundary.bcTemp;
						// For example, a bcValue of 25 gives rs = 0.04. A bcValue of 0 gives an
						// infinite rs by double division.
						rs = 1.0 / boundary.bcValue;
					}
					foreach (WM edge in boundaryEdges[boundary])
					{
						heat.ExternStep004_SetBoundary(segmentIndex++, boundaryIndex, edge.hc.jb + 1, edge.hd.jb + 1, boundary.bcTyp, value, rs);
					}
					if (boundaryElement != null && lettering)
					{
						boundaryElement.SetLettering(boundary.line, boundaryIndex);
					}
					boundaryIndex++;
				}
			}
		}

		/// <summary>
		/// Clears and rebuilds ik. Each edge's hc is replaced by the shared node from the lookup.
		/// Each edge's hd is then set to the following entry's hc, so both ends of consecutive
		/// edges hold the same node object. Edges without a twin are collected as open. An element
		/// with neither 3 nor 4 edges throws.
		/// </summary>
		private int SetGlobalRef(List<WM> openEdges)
		{
			if (this.detailMode)
			{
				this.V("MeshDetail", Strings.meshGlobalRef, " Running: private int SetGlobalRef()");
			}
			this.ik.Clear();
			int triangleCount = 0;
			if (!this.detailMode)
			{
				int processed = 0;
				// step is ij.Count / 10 and may be 0, but the progress test inside only runs when
				// detailMode is set, and that case takes the other branch.
				int step = this.ij.Count / 10;
				foreach (KM element in this.ij)
				{
					foreach (WM edge in element.hm)
					{
						edge.hc = this.V(edge.hc);
						if (edge.hf == null)
						{
							openEdges.Add(edge);
						}
					}
					for (int i = 1; i < element.hm.Length; i++)
					{
						// Closes the ring: edge i-1 ends where entry i starts, and the last edge
						// ends at the first edge's start node.
						element.hm[i - 1].hd = element[i].hc;
					}
					element.hm[element.hm.Length - 1].hd = element.hm[0].hc;
					if (element.hm.Length == 3)
					{
						triangleCount++;
					}
					else
					{
						if (element.hm.Length != 4)
						{
							throw new Exception("Too much nodes: " + element.hm.Length);
						}
						triangleCount += 2;
					}
					if (this.detailMode && ++processed % step == 0)
					{
						this.V("MeshDetail", string.Format(". {0} %", processed));
					}
				}
			}
			else
			{
				int processed = 0;
				int step = Math.Max(this.ij.Count / 10, 1);
				// The region node lists are cleared so the region-aware lookup only finds nodes
				// numbered in this run.
				foreach (ForeignRegion region in this.ii)
				{
					region.Nodes.Clear();
				}
				foreach (KM element in this.ij)
				{
					foreach (WM edge in element.hm)
					{
						edge.hc = this.V(element, edge.hc);
						if (edge.hf == null)
						{
							openEdges.Add(edge);
						}
					}
					for (int j = 1; j < element.hm.Length; j++)
					{
						element.hm[j - 1].hd = element[j].hc;
					}
					element.hm[element.hm.Length - 1].hd = element.hm[0].hc;
					if (element.hm.Length == 3)
					{
						triangleCount++;
					}
					else
					{
						if (element.hm.Length != 4)
						{
							throw new Exception("Too much nodes: " + element.hm.Length);
						}
						triangleCount += 2;
					}
					if (this.detailMode && ++processed % step == 0)
					{
						this.V("MeshDetail", string.Format(". {0} %", processed));
					}
				}
			}
			return triangleCount;
		}

		/// <summary>
		/// Same renumbering as SetGlobalRef, with a tolerance-based node match and without region
		/// node lists or progress messages.
		/// </summary>
		private int SetGlobalRef(List<WM> openEdges, double tolerance)
		{
			this.ik.Clear();
			int triangleCount = 0;
			foreach (KM element in this.ij)
			{
				foreach (WM edge in element.hm)
				{
					edge.hc = this.V(edge.hc, tolerance);
					if (edge.hf == null)
					{
						openEdges.Add(edge);
					}
				}
				for (int i = 1; i < element.hm.Length; i++)
				{
					element.hm[i - 1].hd = element[i].hc;
				}
				element.hm[element.hm.Length - 1].hd = element.hm[0].hc;
				{
					if (element.hm.Length == 3)
					{
						triangleCount++;
					}
					else
					{
						if (element.hm.Length != 4)
						{
							throw new Exception("Too much nodes: " + element.hm.Length);
						}
						triangleCount += 2;
					}
				}
			}
			return triangleCount;
		}

		/// <summary>
		/// Returns the first column whose line overlaps the segment per OverlapingTwoLines, or
		/// whose end points match the segment's ends in either order within the tolerance. It
		/// returns null when none does.
		/// </summary>
		private static BoundaryColum FindBoundary(List<BoundaryColum> boundaries, Vector2 start, Vector2 end, double tolerance)
		{
			foreach (BoundaryColum boundary in boundaries)
			{
				if (Vector2.OverlapingTwoLines(start, end, boundary.line.p1, boundary.line.p2, tolerance, -tolerance))
				{
					return boundary;
				}
				if (start.NearEqual(boundary.line.p1, tolerance))
				{
					if (end.NearEqual(boundary.line.p2, tolerance))
					{
						return boundary;
					}
				}
				if (start.NearEqual(boundary.line.p2, tolerance))
				{
					if (end.NearEqual(boundary.line.p1, tolerance))
					{
						return boundary;
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Sends an element to the solver as one or two triangles and stores their solver numbers
		/// in hk. A 4-edge element is cut along its shorter diagonal; the first diagonal is kept
		/// unless it is longer by at least 0.0001. For example, diagonals of 1.0 and 1.2 give
		/// triangles (0,1,2) and (2,3,0).
		/// </summary>
		private static void AddElement(HeatConduction2D heat, int material, ref int elementIndex, KM element, eMeshCalcType mode, bool active)
		{
			if (element.hm.Length == 3)
			{
				heat.ExternStep004_SetElement(elementIndex++, element.hm[0].hc.jb + 1, element.hm[1].hc.jb + 1, element.hm[2].hc.jb + 1, material, active);
				element.hk = new SolverElementNumbers(elementIndex - 1);
				return;
			}
			if (element.hm.Length == 4)
			{
				double diagonal = element.hm[0].hc.atb(element.hm[2].hc);
				// After SetGlobalRef, hm[0].hd and hm[2].hd are the second and fourth corners, so
				// this is the other diagonal.
				double otherDiagonal = element.hm[0].hd.atb(element.hm[2].hd);
				if (diagonal < otherDiagonal + 0.0001)
				{
					heat.ExternStep004_SetElement(elementIndex++, element.hm[0].hc.jb + 1, element.hm[1].hc.jb + 1, element.hm[2].hc.jb + 1, material, active);
					heat.ExternStep004_SetElement(elementIndex++, element.hm[2].hc.jb + 1, element.hm[3].hc.jb + 1, element.hm[0].hc.jb + 1, material, active);
					element.hk = new SolverElementNumbers(elementIndex - 2, elementIndex - 1);
					return;
				}
				heat.ExternStep004_SetElement(elementIndex++, element.hm[0].hc.jb + 1, element.hm[1].hc.jb + 1, element.hm[3].hc.jb + 1, material, active);
				heat.ExternStep004_SetElement(elementIndex++, element.hm[1].hc.jb + 1, element.hm[2].hc.jb + 1, element.hm[3].hc.jb + 1, material, active);
				element.hk = new SolverElementNumbers(elementIndex - 2, elementIndex - 1);
				return;
			}
			throw new Exception("Too much nodes: " + element.hm.Length);
		}

		/// <summary>
		/// Boolean wrapper. As a class it is passed by reference, so a value set through one holder
		/// is seen through every holder of the same instance.
		/// </summary>
		private class Flag
		{
			private bool value;

			public bool Value
			{
				get
				{
					return this.value;
				}
				set
				{
					this.value = value;
				}
			}
		}
	}
}
