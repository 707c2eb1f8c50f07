/*
 * Joins loose 2D line segments into end-to-end chains, then turns those chains into merged lines
 * and polygons. The constructor stores the input segments. Process calls BuildChains, which copies
 * each segment into a LinkNode and walks forward and backward from a start node through endpoints
 * that meet within 0.00001. During that walk it flips segments so each points along the chain and
 * links neighbours through Next and Previous. Process then appends merged straight runs to the
 * line list and, for chains of more than two segments, polygons to the polygon list. The segments
 * are cloned first, so flipping never changes the caller's lines.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CyMath;

namespace MelviZa.Core
{
	class LineChainBuilder
	{
		
		private List<Torvolio.CyMath.Geo2D.Line2> lines = new List<Torvolio.CyMath.Geo2D.Line2>();

		
		const double LineTolerance = 0.00001;

		
		const double PointTolerance = 0.00001;

		public LineChainBuilder(List<Torvolio.CyMath.Geo2D.Line2> input)
		{
			lines.AddRange(input);
		}

		
		/// <summary>
		/// True when the library's overlap test passes with the given tolerances, or when both
		/// endpoints coincide in either order.
		/// </summary>
		private bool AreOverlapping(Torvolio.CyMath.Geo2D.Line2 ls0, Torvolio.CyMath.Geo2D.Line2 ls1)
		{
			if (Torvolio.CyMath.Vector2.OverlapingTwoLines(ls0.p1, ls0.p2, ls1.p1, ls1.p2, 0.00001, -0.0001))
			{
				return true;
			}
			if (ls0.p1.NearEqual(ls1.p1) && ls0.p2.NearEqual(ls1.p2))
			{
				return true;
			}
			if (ls0.p1.NearEqual(ls1.p2) && ls0.p2.NearEqual(ls1.p1))
			{
				return true;
			}
			return false;
		}

		
		/// <summary>
		/// Line2 is a reference type, so swapping the endpoints changes the node's own line in
		/// place.
		/// </summary>
		private void Reverse(Torvolio.CyMath.Geo2D.Line2 ls)
		{
			Torvolio.CyMath.Vector2 vector = ls.p1;
			ls.p1 = ls.p2;
			ls.p2 = vector;
		}

		
		/// <summary>
		/// Returns the first other node, in list order, whose start or end lies on this node's end
		/// point; the Index check skips the node itself, and the caller flips the match when its
		/// end is the one that met.
		/// </summary>
		private LinkNode FindNext(LinkNode topo, List<LinkNode> neigberlist)
		{
			foreach (LinkNode msAuxiliary2 in neigberlist)
			{
				LinkNode msAuxiliary = msAuxiliary2;
				if (msAuxiliary.Index != topo.Index)
				{
					if (topo.Line.p2.NearEqual(msAuxiliary.Line.p1, 0.00001))
					{
						return msAuxiliary;
					}
					if (topo.Line.p2.NearEqual(msAuxiliary.Line.p2, 0.00001))
					{
						return msAuxiliary;
					}
				}
			}
			return null;
		}

		
		/// <summary>
		/// The same search at this node's start point, used for the backward walk; the caller flips
		/// the match when its start is the one that met.
		/// </summary>
		private LinkNode FindPrevious(LinkNode topo, List<LinkNode> neigberlist)
		{
			foreach (LinkNode msAuxiliary2 in neigberlist)
			{
				LinkNode msAuxiliary = msAuxiliary2;
				if (msAuxiliary.Index != topo.Index)
				{
					if (topo.Line.p1.NearEqual(msAuxiliary.Line.p1, 0.00001))
					{
						return msAuxiliary;
					}
					if (topo.Line.p1.NearEqual(msAuxiliary.Line.p2, 0.00001))
					{
						return msAuxiliary;
					}
				}
			}
			return null;
		}

		
		/// <summary>
		/// Each pass starts at the first unused node, walks forward and then backward, and puts the
		/// backward nodes in reverse order in front of the forward ones. Example: A (0,0)-(1,0), B
		/// (2,0)-(1,0), C (2,0)-(2,1). From A, the end (1,0) meets B's end, so B is flipped to
		/// (1,0)-(2,0). Then (2,0) meets C's start, which gives the chain A, B, C.
		/// </summary>
		private List<List<LinkNode>> BuildChains()
		{
			int count = lines.Count;
			LinkNodeList nodes = new LinkNodeList();
			int index = 0;
			foreach (Torvolio.CyMath.Geo2D.Line2 ls in lines)
			{
				nodes.Add(new LinkNode()
				{
					Index = index++,
					Line = ls.Clone() as Torvolio.CyMath.Geo2D.Line2
				});
			}
			LinkNodeList remaining = new LinkNodeList();
			remaining.AddRange(nodes);
			int pass = 0;
			List<List<LinkNode>> chains = new List<List<LinkNode>>();
			while (true)
			{
				pass++;
				List<LinkNode> chain = new List<LinkNode>();
				LinkNodeList forward = new LinkNodeList();
				LinkNodeList backward = new LinkNodeList();
				// The start node stays in the remaining list during the forward walk. A closed
				// loop therefore leads back to it, and it is appended a second time with the last
				// node's Next set.
				LinkNode start = remaining[0];
				LinkNode current = start;
				forward.Add(start);
				int steps = 0;
				if (remaining.Count > 0)
				{
					LinkNode next = null;
					do
					{
						// steps caps each walk at the number of input segments.
						steps++;
						next = FindNext(current, remaining);
						if (next != null)
						{
							if (current.Line.p2.NearEqual(next.Line.p2))
							{
								Reverse(next.Line);
							}
							current.Next = next;
							next.Previous = current;
							current = next;
							bool removed = remaining.Remove(current);
							forward.Add(current);
						}
					}
					while (steps < count && next != null);
				}
				steps = 0;
				current = start;
				if (remaining.Count > 0)
				{
					LinkNode previous = null;
					do
					{
						steps++;
						previous = FindPrevious(current, remaining);
						if (previous != null)
						{
							if (current.Line.p1.NearEqual(previous.Line.p1))
							{
								Reverse(previous.Line);
							}
							current.Previous = previous;
							previous.Next = current;
							current = previous;
							bool removed = remaining.Remove(current);
							backward.Add(current);
						}
					}
					while (steps < count && previous != null);
				}
				int backwardIndex = backward.Count - 1;
				while (backwardIndex >= 0)
				{
					chain.Add(backward[backwardIndex]);
					backwardIndex--;
				}
				int forwardIndex = 0;
				while (forwardIndex < forward.Count)
				{
					chain.Add(forward[forwardIndex]);
					forwardIndex++;
				}
				chains.Add(chain);
				// Nodes with no link on either side are still unused; nodes already placed in a
				// chain are skipped.
				remaining.Clear();
				foreach (LinkNode node in nodes)
				{
					if (node.Next != null || node.Previous != null || chains.Any(c => c.Contains(node)))
					{
						continue;
					}
					remaining.Add(node);
				}
				// Stops after one pass per segment, or when no unused segment is left.
				if (pass >= count)
				{
					break;
				}
				int remainingCount = remaining.Count;
				if (remainingCount < 1)
				{
					break;
				}
			}
			return chains;
		}

		
		/// <summary>
		/// Clears only the polygon list, while merged lines are appended to lls. Returns false when
		/// there are no input segments and true otherwise, even if no polygon is produced.
		/// </summary>
		public bool Process(List<Torvolio.CyMath.Geo2D.Poly2> plys, List<Torvolio.CyMath.Geo2D.Line2> lls)
		{
			plys.Clear();
			if (lines.Count < 1)
			{
				return false;
			}
			List<List<LinkNode>> chains = new List<List<LinkNode>>();
			chains = BuildChains();
			foreach (List<LinkNode> chain in chains)
			{
				if (chain.Count <= 0)
				{
					continue;
				}
				// Works on a clone, so stretching its end leaves the chain nodes unchanged. When a
				// following segment's end point lies within 0.00001 of the current line by
				// GetDistanceTo, the line is stretched to that point; otherwise a new line starts.
				Torvolio.CyMath.Geo2D.Line2 line = chain[0].Line.Clone() as Torvolio.CyMath.Geo2D.Line2;
				lls.Add(line);
				int index = 1;
				while (index < chain.Count)
				{
					if (Math.Abs(line.GetDistanceTo(chain[index].Line.p2)) <= 0.00001)
					{
						line.p2.CopyValuesFrom(chain[index].Line.p2);
					}
					else
					{
						line = chain[index].Line.Clone() as Torvolio.CyMath.Geo2D.Line2;
						lls.Add(line);
					}
					index++;
				}
			}
			// Each polygon uses every segment's start point, plus the last end point when the
			// chain is open. Chains of two or fewer segments are skipped, and so are polygons left
			// with two or fewer points after RemoveUnnecessaryPoints.
			foreach (List<LinkNode> chain in chains)
			{
				if (chain.Count <= 2)
				{
					continue;
				}
				Torvolio.CyMath.Geo2D.Poly2 poly = new Torvolio.CyMath.Geo2D.Poly2();
				foreach (LinkNode node in chain)
				{
					bool added = poly.AddPoint(node.Line.p1);
				}
				LinkNode last = chain[chain.Count - 1];
				if (last.Next == null)
				{
					poly.AddPoint(last.Line.p2);
				}
				poly.RemoveUnnecessaryPoints(0.000001);
				if (poly.Points.Count <= 2)
				{
					continue;
				}
				plys.Add(poly);
			}
			return true;
		}

		
		private class LinkNode
		{
			/// <summary>
			/// Position in the input list; it is -1 until BuildChains sets it, and FindNext and
			/// FindPrevious use it to skip the node itself.
			/// </summary>
			public int Index = -1;

			
			public Torvolio.CyMath.Geo2D.Line2 Line;

			
			public LinkNode Next;

			
			/// <summary>
			/// The neighbour endpoint that matched, recorded by LinkNext and TryLinkNext.
			/// </summary>
			public Torvolio.CyMath.Vector2 NextPoint;

			
			public LinkNode Previous;

			
			public Torvolio.CyMath.Vector2 PreviousPoint;

			public LinkNode()
			{
			}

			
			/// <summary>
			/// Links m after this node when the two ends meet, or before it when the two starts
			/// meet; m's line is flipped in either case so the directions agree.
			/// </summary>
			public void LinkReversed(LinkNode m)
			{
				Torvolio.CyMath.Geo2D.Line2 ls = m.Line;
				if (this.Next == null && this.Line.p2.NearEqual(ls.p2, 0.00001))
				{
					Torvolio.CyMath.Vector2 vector = ls.p2;
					ls.p2 = ls.p1;
					ls.p1 = vector;
					this.Next = m;
					return;
				}
				if (this.Previous == null && this.Line.p1.NearEqual(ls.p1, 0.00001))
				{
					Torvolio.CyMath.Vector2 vector1 = ls.p2;
					ls.p2 = ls.p1;
					ls.p1 = vector1;
					this.Previous = m;
				}
			}

			/// <summary>
			/// Links m after this node when m's start or end meets this node's end, and records the
			/// matched point; an existing Next link is kept.
			/// </summary>
			public void LinkNext(LinkNode m)
			{
				Torvolio.CyMath.Geo2D.Line2 ls = m.Line;
				if (this.Next == null && this.Line.p2.NearEqual(ls.p1, 0.00001))
				{
					this.Next = m;
					this.NextPoint = ls.p1;
					return;
				}
				if (this.Next == null && this.Line.p2.NearEqual(ls.p2, 0.00001))
				{
					this.Next = m;
					this.NextPoint = ls.p2;
				}
			}

			
			/// <summary>
			/// Links the same way as LinkNext while Next is empty; otherwise it makes no link.
			/// </summary>
			public void TryLinkNext(LinkNode m)
			{
				Torvolio.CyMath.Geo2D.Line2 ls = m.Line;
				if (this.Next == null)
				{
					if (this.Line.p2.NearEqual(ls.p1, 0.00001))
					{
						this.Next = m;
						this.NextPoint = ls.p1;
						return;
					}
					if (this.Next == null && this.Line.p2.NearEqual(ls.p2, 0.00001))
					{
						this.Next = m;
						this.NextPoint = ls.p2;
						return;
					}
				}
				if (this.Previous == null && this.Line.p1.NearEqual(ls.p1, 0.00001))
				{
					return;
				}
				if (this.Previous != null)
				{
					return;
				}
				bool flag = this.Line.p1.NearEqual(ls.p2, 0.00001);
			}
		}

		private class LinkNodeList : List<LinkNode>
		{
			public LinkNodeList()
			{
			}
		}
	}
}
