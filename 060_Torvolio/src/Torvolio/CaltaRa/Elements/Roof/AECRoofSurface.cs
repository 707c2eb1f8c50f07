/*
 * Defines an abstract roof-surface element and a static helper that copies a roof surface into
 * another coordinate frame. On this base, RoofSurface and ParentRoofSectionData return null and
 * ignore writes until a subclass overrides them. The helper rebuilds the outer boundary, each hole
 * and each rung point by point through the given matrix. Each copied edge gets fresh edge info
 * that points back to its source edge. Tags, the rung index and the crease are carried over.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;

namespace Torvolio.CaltaRa.Elements.Roof
{
	[Serializable]
	public abstract class AECRoofSurface : AECElement, ISerializable
	{
		public AECRoofSurface(Document doc)
			: base(doc)
		{
		}

		public AECRoofSurface(AECRoofSurface src)
			: base(src)
		{
		}

		public AECRoofSurface(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		public virtual CyRoofSurface RoofSurface
		{
			get
			{
				return null;
			}
			set
			{
			}
		}

		public virtual RoofSection ParentRoofSectionData
		{
			get
			{
				return null;
			}
		}

		/// <summary>
		/// Returns null for a null source, and also when any step throws; in that case the
		/// exception is logged first. Each new point is the source point passed through
		/// matrixInv.MultPoint, so the copy lives in the frame that matrixInv maps into.
		/// </summary>
		public static CyRoofSurface SurfacePolyCloneFrom(CyRoofSurface source, Matrix34 matrixInv)
		{
			try
			{
				if (source == null)
				{
					return null;
				}
				CyRoofSurface cyRoofSurface = new CyRoofSurface();
				foreach (Vector3 point in source.Points)
				{
					// Points of a roof surface are cast to CyRoofEdge. A point of another type
					// makes the cast throw, which ends in the catch and a null result.
					CyRoofEdge cyRoofEdge = (CyRoofEdge)(object)point;
					Vector3 p = matrixInv.MultPoint(new Vector3(cyRoofEdge));
					CyRoofEdgeInfo cyRoofEdgeInfo = new CyRoofEdgeInfo(cyRoofSurface);
					cyRoofEdgeInfo.TypeID = cyRoofEdge.Info.TypeID;
					cyRoofEdgeInfo.IsActive = cyRoofEdge.Info.IsActive;
					// CrossReference keeps a link from the new edge back to the edge it was copied
					// from.
					cyRoofEdgeInfo.CrossReference = cyRoofEdge;
					cyRoofSurface.Add(new CyRoofEdge(p.x, p.y, p.z, cyRoofEdgeInfo));
				}
				if (source.Holes != null)
				{
					foreach (Poly3 hole in source.Holes)
					{
						CyRoofSurface cyRoofSurface2 = (CyRoofSurface)(object)hole;
						CyRoofSurface cyRoofSurface3 = new CyRoofSurface();
						foreach (Vector3 point2 in cyRoofSurface2.Points)
						{
							CyRoofEdge cyRoofEdge2 = (CyRoofEdge)(object)point2;
							Vector3 p = matrixInv.MultPoint(new Vector3(cyRoofEdge2));
							CyRoofEdgeInfo cyRoofEdgeInfo2 = new CyRoofEdgeInfo(cyRoofSurface3);
							// Hole edges may carry no Info; such a copy keeps the values of a
							// fresh CyRoofEdgeInfo.
							if (cyRoofEdge2.Info != null)
							{
								cyRoofEdgeInfo2.TypeID = cyRoofEdge2.Info.TypeID;
								cyRoofEdgeInfo2.IsActive = cyRoofEdge2.Info.IsActive;
							}
							cyRoofEdgeInfo2.CrossReference = cyRoofEdge2;
							cyRoofSurface3.Add(new CyRoofEdge(p.x, p.y, p.z, cyRoofEdgeInfo2));
						}
						((Poly3W)cyRoofSurface3).Tag = ((Poly3W)cyRoofSurface2).Tag;
						cyRoofSurface.AddHole(cyRoofSurface3);
					}
				}
				if (source.Rungs != null)
				{
					foreach (Poly3 rung in source.Rungs)
					{
						CyRoofSurface cyRoofSurface4 = (CyRoofSurface)(object)rung;
						CyRoofSurface cyRoofSurface5 = new CyRoofSurface();
						foreach (Vector3 point3 in cyRoofSurface4.Points)
						{
							CyRoofEdge cyRoofEdge3 = (CyRoofEdge)(object)point3;
							Vector3 p = matrixInv.MultPoint(new Vector3(cyRoofEdge3));
							CyRoofEdgeInfo cyRoofEdgeInfo3 = new CyRoofEdgeInfo(cyRoofSurface5);
							cyRoofEdgeInfo3.TypeID = cyRoofEdge3.Info.TypeID;
							cyRoofEdgeInfo3.IsActive = cyRoofEdge3.Info.IsActive;
							cyRoofEdgeInfo3.CrossReference = cyRoofEdge3;
							cyRoofSurface5.Add(new CyRoofEdge(p.x, p.y, p.z, cyRoofEdgeInfo3));
						}
						// The copied rung keeps the source rung's RungIndex as well as its Tag.
						cyRoofSurface5.RungIndex = cyRoofSurface4.RungIndex;
						((Poly3W)cyRoofSurface5).Tag = ((Poly3W)cyRoofSurface4).Tag;
						cyRoofSurface.AddRung(cyRoofSurface5);
					}
				}
				// Crease and Tag of the whole surface are set last, after every boundary, hole and
				// rung edge has been added.
				cyRoofSurface.Crease = source.Crease;
				((Poly3W)cyRoofSurface).Tag = ((Poly3W)source).Tag;
				return cyRoofSurface;
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex);
				return null;
			}
		}
	}
}
