using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyRoof;
using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.IxreTia;

namespace ab
{
	/// <summary>
	/// The roof sections whose rafters are laid out together: two opposite sections whose rafters
	/// meet across the ridge, or one section on its own (mSec2 null). Tie pieces are laid along
	/// the base axes of the crease pieces the pair gives.
	/// </summary>
	internal abstract class SectionPair
	{
		public FenviVan.MelvaTix.Elements.Roof.BaseRoofSection mSec1;
		public FenviVan.MelvaTix.Elements.Roof.BaseRoofSection mSec2;

		protected SectionPair(FenviVan.MelvaTix.Elements.Roof.BaseRoofSection s1, FenviVan.MelvaTix.Elements.Roof.BaseRoofSection s2)
		{
			mSec1 = s1;
			mSec2 = s2;
		}

		/// <summary>
		/// The crease pieces of the group: rafters standing in one plane across the reference edge.
		/// </summary>
		public abstract CreasePieceArray CreateRafterPairs();

		/// <summary>
		/// Adds the rafter axes of every crease of the section.
		/// </summary>
		protected static void RafterComputeAxisArrayOneSection(FenviVan.MelvaTix.Elements.Roof.BaseRoofSection sec, ref RayXYZArray rafterRays)
		{
			foreach (BaseRoofCrease crease in sec.FindChildren(typeof(BaseRoofCrease), false))
			{
				if (crease.rafterRays != null)
					rafterRays.AddRange(crease.rafterRays);
			}
		}

		/// <summary>
		/// Adds copies of the roof surfaces of all creases of the section (with their holes), moved
		/// by the matrix when one is given; the creases' own surfaces stay unchanged.
		/// </summary>
		protected static void GetRoofSurfaces(Matrix34 matrix, FenviVan.MelvaTix.Elements.Roof.BaseRoofSection sec, Poly3List surfaces)
		{
			foreach (BaseRoofCrease crease in sec.FindChildren(typeof(BaseRoofCrease), false))
			{
				Poly3List creaseSurfaces = crease.GetSurfacePolys();
				if (creaseSurfaces == null)
					continue;
				foreach (Poly3 surface in creaseSurfaces)
				{
					Poly3 copy = (Poly3)surface.Clone();
					if (matrix != null)
					{
						TransformPoints(matrix, copy);
						CyRoofSurface roofSurface = copy as CyRoofSurface;
						if (roofSurface != null && roofSurface.Holes != null)
						{
							foreach (Poly3 hole in roofSurface.Holes)
								TransformPoints(matrix, hole);
						}
					}
					surfaces.Add(copy);
				}
			}
		}

		/// <summary>
		/// The holes of the group's roof surfaces that a chimney with timber replacement cuts,
		/// i.e. those tagged with a ChimneyReplacementTag.
		/// </summary>
		public Poly3List GetChimneyReplacementHoles()
		{
			Poly3List holes = new Poly3List();
			AddChimneyReplacementHoles(mSec1, holes);
			if (mSec2 != null)
				AddChimneyReplacementHoles(mSec2, holes);
			return holes;
		}

		private static void AddChimneyReplacementHoles(FenviVan.MelvaTix.Elements.Roof.BaseRoofSection sec, Poly3List holes)
		{
			foreach (BaseRoofCrease crease in sec.FindChildren(typeof(BaseRoofCrease), false))
			{
				Poly3List creaseSurfaces = crease.GetSurfacePolys();
				if (creaseSurfaces == null)
					continue;
				foreach (Poly3 surface in creaseSurfaces)
				{
					CyRoofSurface roofSurface = surface as CyRoofSurface;
					if (roofSurface == null || roofSurface.Holes == null)
						continue;
					foreach (Poly3 hole in roofSurface.Holes)
					{
						Poly3W tagged = hole as Poly3W;
						if (tagged != null && tagged.Tag is ChimneyReplacementTag)
							holes.Add(hole);
					}
				}
			}
		}

		private static void TransformPoints(Matrix34 matrix, Poly3 poly)
		{
			for (int i = 0; i < poly.Points.Count; i++)
				poly.Points[i] = matrix.MultPoint(poly.Points[i]);
		}
	}
}
