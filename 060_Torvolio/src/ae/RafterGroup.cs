using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyRoof;
using Torvolio.CaltaRa.Elements.Roof;

namespace ae
{
	/// <summary>
	/// The roof sections whose rafters are laid out together: one section on its own or two
	/// opposite sections whose rafters meet across the ridge.
	/// </summary>
	abstract class RafterGroup
	{
		/// <summary>
		/// Rafters count as standing across a reference edge when the cosine of the angle between
		/// them is at most this, about 0.1 degree off the right angle.
		/// </summary>
		protected const double PerpendicularTolerance = 0.0017;

		public RoofSection mSec1;
		public RoofSection mSec2;

		protected RafterGroup(RoofSection sec1, RoofSection sec2)
		{
			mSec1 = sec1;
			mSec2 = sec2;
		}

		/// <summary>
		/// The rafter pairs of the group.
		/// </summary>
		public abstract RafterPairList RafterComputeAxisArray();

		/// <summary>
		/// Adds the rafter axes of every crease of the section.
		/// </summary>
		protected static void RafterComputeAxisArrayOneSection(RoofSection section, ref RayXYZArray rafterRays)
		{
			foreach (RoofCrease crease in section.RoofCreases)
			{
				if (crease.RafterAxisField != null)
				{
					rafterRays.AddRange(crease.RafterAxisField);
				}
			}
		}

		/// <summary>
		/// Whether the ray stands across the direction within PerpendicularTolerance.
		/// </summary>
		protected static bool IsAcross(Vector3 direction, RayXYZ ray)
		{
			return Math.Abs(Vector3.DotProduct(direction, Vector3.Normalize(ray.Dir))) <= PerpendicularTolerance;
		}

		/// <summary>
		/// Adds copies of the crease's roof surfaces (with their holes), moved by the matrix when
		/// one is given; the crease's own surfaces stay unchanged.
		/// </summary>
		public static void GetRoofSurfaces(Matrix34 matrix, RoofCrease crease, Poly3List surfaces)
		{
			Poly3List creaseSurfaces = crease.GetSurfaces();
			if (creaseSurfaces == null)
				return;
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
						{
							TransformPoints(matrix, hole);
						}
					}
				}
				surfaces.Add(copy);
			}
		}

		/// <summary>
		/// Adds the roof surfaces of all creases of the section, as GetRoofSurfaces does for one
		/// crease.
		/// </summary>
		public static void GetRoofSurfaces(Matrix34 matrix, RoofSection section, Poly3List surfaces)
		{
			foreach (RoofCrease crease in section.RoofCreases)
			{
				GetRoofSurfaces(matrix, crease, surfaces);
			}
		}

		private static void TransformPoints(Matrix34 matrix, Poly3 poly)
		{
			for (int i = 0; i < poly.Points.Count; i++)
			{
				poly.Points[i] = matrix.MultPoint(poly.Points[i]);
			}
		}
	}
}
