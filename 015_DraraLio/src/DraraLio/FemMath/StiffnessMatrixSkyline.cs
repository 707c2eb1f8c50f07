/*
 * Stores a symmetric matrix as one dictionary per row, keyed by 1-based column, so assembly can
 * set entries in any order and zeros take no space. Init must run before any access. SolveDirect
 * builds a skyline band per row from the lower triangle, factorises it in place as L D L^T, then
 * solves by forward and back substitution. The indexer and both vectors are 1-based.
 */
using System;
using System.Collections.Generic;

namespace DraraLio.FemMath
{
    /// <summary>
    /// Symmetric matrix solved directly: the entries are collected row by row during assembly,
    /// the lower profile (skyline) is built at the solve and factorised as L D L^T.
    /// </summary>
    public class StiffnessMatrixSkyline : StiffnessMatrixBase
    {
        /// <summary>
        /// Element i-1 holds the nonzero entries of matrix row i.
        /// </summary>
        private Dictionary<int, double>[] rowEntries;

        public StiffnessMatrixSkyline()
        {
        }

        public override void Init(int cnt_rows, int cnt_columns)
        {
            rowEntries = new Dictionary<int, double>[cnt_rows];
            for (int i = 0; i < cnt_rows; i++)
            {
                rowEntries[i] = new Dictionary<int, double>();
            }
            rows = cnt_rows;
            columns = cnt_columns;
        }

        public override double this[int i, int j]
        {
            get
            {
                double v;
                return rowEntries[i - 1].TryGetValue(j, out v) ? v : 0.0;
            }
            set
            {
                // Storing zero removes the entry, so an explicit zero never widens the profile
                // that SolveDirect builds.
                if (value == 0.0)
                {
                    rowEntries[i - 1].Remove(j);
                }
                else
                {
                    rowEntries[i - 1][j] = value;
                }
            }
        }

        /// <summary>
        /// Empties the rows but keeps their dictionaries. Before Init there is nothing to clear.
        /// </summary>
        public override void fill_zero()
        {
            if (rowEntries == null)
            {
                return;
            }
            foreach (Dictionary<int, double> row in rowEntries)
            {
                row.Clear();
            }
        }

        public override long GetSizeOfMemory()
        {
            // A rough estimate from fixed byte counts per row and per entry.
            long mem = 8;
            if (rowEntries != null)
            {
                foreach (Dictionary<int, double> row in rowEntries)
                {
                    mem += 24 + row.Count * 24;
                }
            }
            return mem;
        }

        /// <summary>
        /// Solves K u = f; only the lower triangle of K is read. Returns 1, or -1 when a pivot
        /// vanishes (a singular system, e.g. a region without any temperature boundary).
        /// </summary>
        internal int SolveDirect(FemVector u, FemVector f)
        {
            int n = Rows;
            int[] first = new int[n];
            double[][] low = new double[n][];
            double[] d = new double[n];
            for (int i = 0; i < n; i++)
            {
                // first[i] is the 0-based column of the row's leftmost stored entry, never above
                // i. For example, 1-based columns 3 and 5 in row 5 give first = 2 and a band of 3
                // values.
                int fi = i;
                foreach (int col in rowEntries[i].Keys)
                {
                    if (col - 1 < fi)
                    {
                        fi = col - 1;
                    }
                }
                first[i] = fi;
                low[i] = new double[i - fi + 1];
                foreach (KeyValuePair<int, double> e in rowEntries[i])
                {
                    int j = e.Key - 1;
                    // Entries right of the diagonal are skipped, which is why K must be symmetric.
                    if (j <= i)
                    {
                        low[i][j - fi] = e.Value;
                    }
                }
            }
            // The largest diagonal magnitude sets the relative pivot tolerance used below.
            double scale = 0.0;
            for (int i = 0; i < n; i++)
            {
                scale = Math.Max(scale, Math.Abs(low[i][i - first[i]]));
            }
            for (int i = 0; i < n; i++)
            {
                if (i % 500 == 0)
                {
                    StopIfCancelByUser();
                }
                int fi = first[i];
                double[] li = low[i];
                for (int j = fi; j < i; j++)
                {
                    int fj = first[j];
                    double[] lj = low[j];
                    double s = li[j - fi];
                    // Fill-in stays inside the band, because l_ij only needs the columns that both
                    // rows cover, starting at max(fi, fj).
                    for (int k = Math.Max(fi, fj); k < j; k++)
                    {
                        s -= li[k - fi] * lj[k - fj] * d[k];
                    }
                    li[j - fi] = s / d[j];
                }
                double diag = li[i - fi];
                for (int k = fi; k < i; k++)
                {
                    diag -= li[k - fi] * li[k - fi] * d[k];
                }
                // A row without a diagonal entry and without fill-in fails here. For
                // [[4,2],[2,3]]: d0 = 4, l10 = 0.5, d1 = 3 - 0.25*4 = 2.
                if (Math.Abs(diag) <= 1e-14 * scale)
                {
                    return -1;
                }
                d[i] = diag;
                // The unit diagonal of L takes the pivot's slot, and D is kept in d.
                li[i - fi] = 1.0;
            }
            double[] z = new double[n];
            for (int i = 0; i < n; i++)
            {
                double s = f[i + 1];
                for (int k = first[i]; k < i; k++)
                {
                    s -= low[i][k - first[i]] * z[k];
                }
                z[i] = s;
            }
            for (int i = 0; i < n; i++)
            {
                z[i] /= d[i];
            }
            // Solves L^T u = z column by column: each finished z[i] is removed from the earlier
            // unknowns it couples to.
            for (int i = n - 1; i >= 0; i--)
            {
                for (int k = first[i]; k < i; k++)
                {
                    z[k] -= low[i][k - first[i]] * z[i];
                }
            }
            for (int i = 0; i < n; i++)
            {
                u[i + 1] = z[i];
            }
            return 1;
        }
    }
}
