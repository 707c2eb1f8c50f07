using System;
using DraraLio.FemTopology;

namespace DraraLio.Fem2DHeat
{
	/// <summary>
	/// Linear three-node triangle of plane heat conduction; conductivity may differ in x and y.
	/// </summary>
	[Serializable]
	public class EleHeatTriangle3 : FemEleBase
	{
		private bool active;

		public EleHeatTriangle3(int node1, int node2, int node3, int mat, bool active)
			: base(mat, node1, node2, node3)
		{
			this.active = active;
		}

		/// <summary>
		/// Inactive elements conduct heat like the others but are not drawn.
		/// </summary>
		public bool Active
		{
			get { return active; }
		}

		/// <summary>
		/// Twice the signed area and the shape function derivatives b (d/dx) and c (d/dy), each
		/// still to be divided by twice the area.
		/// </summary>
		internal static double Derivatives(double[] x, double[] y, double[] b, double[] c)
		{
			b[0] = y[1] - y[2];
			b[1] = y[2] - y[0];
			b[2] = y[0] - y[1];
			c[0] = x[2] - x[1];
			c[1] = x[0] - x[2];
			c[2] = x[1] - x[0];
			return (x[1] - x[0]) * (y[2] - y[0]) - (x[2] - x[0]) * (y[1] - y[0]);
		}

		/// <summary>
		/// Element conduction matrix k[i,j] = (lamX b_i b_j + lamY c_i c_j) / (4 A) * A.
		/// </summary>
		internal double[,] Stiffness(double[] x, double[] y, double lamX, double lamY)
		{
			double[] b = new double[3];
			double[] c = new double[3];
			double twoA = Math.Abs(Derivatives(x, y, b, c));
			double[,] k = new double[3, 3];
			if (twoA < 1e-30)
			{
				return k;
			}
			double f = 1.0 / (2.0 * twoA);
			for (int i = 0; i < 3; i++)
			{
				for (int j = 0; j < 3; j++)
				{
					k[i, j] = (lamX * b[i] * b[j] + lamY * c[i] * c[j]) * f;
				}
			}
			return k;
		}

		/// <summary>
		/// Heat flux density (W/m2) in the element, q = -lambda grad T.
		/// </summary>
		internal FemMath.FemVector HeatFlux(double[] x, double[] y, double[] t, double lamX, double lamY)
		{
			double[] b = new double[3];
			double[] c = new double[3];
			double twoA = Derivatives(x, y, b, c);
			if (Math.Abs(twoA) < 1e-30)
			{
				return new FemMath.FemVector(0.0, 0.0);
			}
			double dTdx = (b[0] * t[0] + b[1] * t[1] + b[2] * t[2]) / twoA;
			double dTdy = (c[0] * t[0] + c[1] * t[1] + c[2] * t[2]) / twoA;
			return new FemMath.FemVector(-lamX * dTdx, -lamY * dTdy);
		}
	}
}
