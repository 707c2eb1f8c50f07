/*
 * Keeps a stiffness matrix as one list of (column, value) items per row and solves a system with
 * it by conjugate gradients. The indexer reads through each row's GetValue, which gives 0 for any
 * column that is not stored, and writes through CoordToValue, which adds, overwrites or removes
 * items. Init must run before any element access, because it creates the row array. CGIteVektor
 * reaches the matrix only through FemFunctions_CGIteVektorMultiMatVect, which walks the stored
 * items; the other static helpers do the vector steps and pass scalars back by ref. Progress and
 * cancellation go through ReportStatus and StopIfCancelByUser from the base class.
 */
#pragma warning disable 1591

using System;
using System.Collections.Generic;

namespace DraraLio.FemMath
{
    /// <summary>
    /// Разреженная матрица жесткости, хранение по строкам
    /// </summary>
    public class StiffnessMatrixSLI : StiffnessMatrixBase
    {
        /// <summary>
        /// One matrix row: an unordered list of stored items plus the smallest and largest column
        /// ever added, used to skip a scan.
        /// </summary>
        private class SparseRow
        {
            #region fields
            //минимальный столбец
            private int min = Int32.MaxValue;
            //максимальный столбец
            private int max = Int32.MinValue;
            /// <summary>
            /// Items stay in insertion order, and the solver's product loop goes through them in
            /// that order; CoordToValue and fill_zero also reach this list directly.
            /// </summary>
            internal List<SparseItem> columns = new List<SparseItem>();
            #endregion fields
            /// <summary>
            /// Элемент строки
            /// </summary>
            /// <param name="j">столбец</param>
            /// <returns>элемент или null</returns>
            public SparseItem GetItem(int j)
            {
                // min starts at Int32.MaxValue and max at Int32.MinValue, so on an empty row every
                // j fails one of these checks and no scan happens.
                if (j < min) return null;
                if (j > max) return null;

                // Linear scan; the first item with this column wins, and CoordToValue adds a
                // column only after GetItem has found none.
                foreach (SparseItem ca in columns)
                {
                    if (ca.column == j)
                        return ca;
                }
                return null;
            }
            /// <summary>
            /// Значение элемента
            /// </summary>
            /// <param name="j">столбец</param>
            /// <returns>значение элемента</returns>
            public double GetValue(int j)
            {
                // An absent entry reads as 0.0, so callers cannot tell a stored zero (left by
                // fill_zero) from a missing one.
                if (j < min) return 0.0;
                if (j > max) return 0.0;

                foreach (SparseItem ca in columns)
                {
                    if (ca.column == j)
                        return ca.value;
                }
                return 0;
            }
            /// <summary>
            /// //Запись в строку нового элемента
            /// </summary>
            /// <param name="j">столбец</param>
            /// <param name="val">значение</param>
            public void init(int j, double val)
            {
                //Запись в строку нового элемента
                columns.Add(new SparseItem(val, j));
                // min and max only ever widen; removing an item in CoordToValue leaves them
                // unchanged, so they are an outer bound, not the exact range.
                min = Math.Min(min, j);
                max = Math.Max(max, j);
            }
            /// <summary>
            /// Проверка элемента по столбцу
            /// </summary>
            /// <param name="j">столбец</param>
            /// <returns></returns>
            public bool HasElement(int j)
            {
                if (j < min) return false;
                if (j > max) return false;

                foreach (SparseItem ca in columns)
                {
                    if (ca.column == j)
                        return false;
                }
                return true;
            }
        }
        /// <summary>
        /// Класс для хранения элемента
        /// </summary>
        private class SparseItem
        {
            /// <summary>
            /// value
            /// </summary>
            public double value;
            /// <summary>
            /// col
            /// </summary>
            public int column;
            /// <summary>
            /// SparseItem
            /// </summary>
            /// <param name="value">значение</param>
            /// <param name="column">столбец</param>
            public SparseItem(double value, int column)
            {
                this.value = value;
                this.column = column;
            }
        }

        #region fields
        //столбец в строке и значение
        SparseRow[] rowItems;
        /// <summary>
        /// Status texts for CGIteVektor, filled once in the constructor and sent on each matching
        /// ReportStatus call.
        /// </summary>
        string msgStart = "";
        string msgEpsilon = "";
        string msgIteration = "";
        string msgResidual = "";
        string msgFinish = "";
        #endregion fields
        #region constructors
        /// <summary>
        /// Default Constructor
        /// </summary>
        public StiffnessMatrixSLI()
        {
            // Each text is built by appending pieces in the order shown; changing the order
            // changes the message.
            msgStart += A.OO.L(8616);
            msgStart += A.OO.L(8619);
            msgStart += A.OO.L(8622);
            msgStart += A.OO.L(8625);
            msgStart += A.OO.L(8628);
            msgStart += A.OO.L(8631);
            msgStart += A.OO.L(8634);
            msgStart += A.OO.L(8637);
            msgStart += A.OO.L(8631);
            msgStart += A.OO.L(8634);
            msgStart += A.OO.L(8640);
            msgStart += A.OO.L(8643);
            msgEpsilon += A.OO.L(8616);
            msgEpsilon += A.OO.L(8619);
            msgEpsilon += A.OO.L(8622);
            msgEpsilon += A.OO.L(8625);
            msgEpsilon += A.OO.L(8628);
            msgEpsilon += A.OO.L(8631);
            msgEpsilon += A.OO.L(8634);
            msgEpsilon += A.OO.L(8637);
            msgEpsilon += A.OO.L(8631);
            msgEpsilon += A.OO.L(8616);
            msgEpsilon += A.OO.L(8643);
            msgEpsilon += A.OO.L(8646);
            msgEpsilon += A.OO.L(8649);
            msgEpsilon += A.OO.L(8643);
            msgIteration += A.OO.L(8616);
            msgIteration += A.OO.L(8619);
            msgIteration += A.OO.L(8622);
            msgIteration += A.OO.L(8625);
            msgIteration += A.OO.L(8628);
            msgIteration += A.OO.L(8631);
            msgIteration += A.OO.L(8634);
            msgIteration += A.OO.L(8637);
            msgIteration += A.OO.L(8631);
            msgIteration += A.OO.L(8652);
            msgIteration += A.OO.L(8643);
            msgIteration += A.OO.L(8628);
            msgResidual += A.OO.L(8616);
            msgResidual += A.OO.L(8619);
            msgResidual += A.OO.L(8622);
            msgResidual += A.OO.L(8625);
            msgResidual += A.OO.L(8628);
            msgResidual += A.OO.L(8631);
            msgResidual += A.OO.L(8634);
            msgResidual += A.OO.L(8637);
            msgResidual += A.OO.L(8631);
            msgResidual += A.OO.L(8655);
            msgResidual += A.OO.L(8649);
            msgResidual += A.OO.L(8628);
            msgFinish += A.OO.L(8616);
            msgFinish += A.OO.L(8619);
            msgFinish += A.OO.L(8622);
            msgFinish += A.OO.L(8625);
            msgFinish += A.OO.L(8628);
            msgFinish += A.OO.L(8631);
            msgFinish += A.OO.L(8634);
            msgFinish += A.OO.L(8637);
            msgFinish += A.OO.L(8631);
            msgFinish += A.OO.L(8658);
            msgFinish += A.OO.L(8652);
            msgFinish += A.OO.L(8640);
            msgFinish += A.OO.L(8652);
            msgFinish += A.OO.L(8616);
            msgFinish += A.OO.L(8661);
            msgFinish += A.OO.L(8628);
            msgFinish += A.OO.L(3979);
        }

        /// <summary>
        /// Деструктор
        /// </summary>
        ~StiffnessMatrixSLI()
        {
            // Init may never have run, so rowItems can still be null here.
            if (rowItems != null)
            {
                foreach (SparseRow l in rowItems)
                {
                    l.columns.Clear();
                }
                rowItems = null;
            }
        }
        #endregion constructors

        /// <summary>
        /// Init
        /// </summary>
        /// <param name="cnt_rows">row</param>
        /// <param name="cnt_columns">line</param>
        public override void Init(int cnt_rows, int cnt_columns)
        {
            //инить оперативной памяти для строк
            rowItems = new SparseRow[cnt_rows];
            // Every row gets a fresh empty SparseRow, so calling Init again drops all earlier
            // entries; cnt_columns is only stored and does not bound the column numbers accepted
            // later.
            for (int i = 0; i < rowItems.Length; i++)
            {
                rowItems[i] = new SparseRow();
            }
            rows = cnt_rows;
            columns = cnt_columns;
        }

        /// <summary>
        /// Количество строк в матрице
        /// </summary>
        public override int Rows
        {
            get { return rows; }
        }

        /// <summary>
        /// Количество столбцов в матрице
        /// </summary>
        public override int Columns
        {
            get { return columns; }
        }

        /// <summary>
        /// Доступ к элементам матрицы жесткости
        /// </summary>
        /// <param name="i"></param>
        /// <param name="j"></param>
        /// <returns></returns>
        public override double this[int i, int j]
        {
            // Rows are 1-based (i - 1 picks the array slot); a row outside 1..Rows throws, while
            // any column number is accepted and reads 0 when not stored.
            get { return rowItems[i - 1].GetValue(j); }
            set { CoordToValue(i, j, value); }
        }

        /// <summary>
        /// Занулить матрицу, перед новой деталью - витком кильки!
        /// </summary>
        public override void fill_zero()
        {
            if (rowItems != null)
            {
                // Values are zeroed but the items stay, so the sparsity pattern survives for the
                // next assembly and GetSizeOfMemory does not shrink.
                foreach (SparseRow l in rowItems)
                {
                    foreach (SparseItem ca in l.columns)
                    {
                        ca.value = 0.0;
                    }
                }
            }
        }
        /// <summary>
        /// Простой код для получения сколько байт памяти жрет матрица
        /// </summary>
        /// <returns>сколько байт памяти жрет матрица</returns>
        public override long GetSizeOfMemory()
        {
            //в sli формате
            long mem = 8 /* for fld */;
            // The estimate is 8 bytes, plus 24 per row, plus 20 per stored item; for 3 rows
            // holding 2 items each it gives 8 + 3*24 + 6*20 = 200.
            long ololo = 8 * 3 /* for 3 doubles=value,index i and j */;
            long ololo2 = (8 + 4 + 4 + 4) /*value=double,column=int32 и служебные поля*/;
            for (int i = 0; i < this.rowItems.Length; i++)
            {
                mem += ololo/*for storing of line*/;
                mem += rowItems[i].columns.Count * ololo2/*for storing of item line*/;
            }
            return mem;
        }
        /// <summary>
        /// Conjugate gradient solve: ud is updated in place and the number of passes is returned.
        /// The residual starts as PQ, which equals the true residual only when ud starts at zero.
        /// </summary>
        internal override int CGIteVektor(FemVector ud, FemVector PQ, double dEpsTemp, int iIterations)
        {
            int n = Rows;
            ReportStatus(msgStart, n);

            FemVector r = new FemVector(n);
            FemVector p = new FemVector(n);
            FemVector w = new FemVector(n);

            //Startpunkt u wird 0
            double rho = 0.0;
            //Startvektor r = b
            FemFunctions_CGIteVektor1(PQ, n, r, ref rho);
            // iter counts completed passes from zero, so the returned value equals iIterations
            // when the tolerance was never met.
            int iter = 0;
            double rhoalt = rho, rhoalt2 = rho, rhoaltZ = rho;
            double norm2 = Math.Sqrt(rho);
            double alpha = 0.0, Betha = 0.0;
            double step_pomadi = norm2;
            double min = double.MaxValue;
            //iteration
            ReportStatus(msgEpsilon, dEpsTemp);
            // The only other way out of the loop is the relative-residual break below.
            while (iter < iIterations)
            {
                iter++;
                rhoaltZ = rhoalt2;
                rhoalt2 = rhoalt;
                // min holds the smallest residual norm seen since the last report, taken before
                // this pass updates step_pomadi.
                if (min > step_pomadi)
                {
                    min = step_pomadi;
                }
                if (iter % 25 == 0)
                {
                    StopIfCancelByUser();
                }
                // Every 50th pass reports the pass number and min / norm2, the best relative
                // residual in that window, and then resets the window.
                if (iter % 50 == 0)
                {
                    ReportStatus(msgIteration, iter);
                    ReportStatus(msgResidual, min / norm2);
                    min = double.MaxValue;
                }

                // The search direction, the product w = A*p, the step alpha, and the updates to ud
                // and r must run in this order, because each step reads the vectors the previous
                // one wrote.
                FemFunctions_CGIteVektor2(n, r, p, iter, rhoalt2, rhoaltZ, ref Betha);
                FemFunctions_CGIteVektorMultiMatVect(n, p, w);
                FemFunctions_CGIteVektorAlpha(n, p, w, rhoalt2, ref alpha);
                FemFunctions_CGIteVektor3(ud, n, r, p, w, alpha);
                rhoalt = 0.0;
                FemFunctions_CGIteVektor4(r, n, ref rhoalt);
                // step_pomadi is the Euclidean norm of the new residual.
                step_pomadi = Math.Sqrt(rhoalt);
                // Relative stop test: with norm2 = 10 and dEpsTemp = 1e-6, the loop ends once the
                // residual norm falls below 1e-5.
                if (step_pomadi < dEpsTemp * norm2)
                {
                    ReportStatus(msgResidual, step_pomadi / norm2);
                    break;
                }
            }//while
            ReportStatus(msgFinish, iter);
            return iter;
        }

        /// <summary>
        /// alpha = rhoalt2 / (p·w), the step length along p that makes the new residual orthogonal
        /// to p.
        /// </summary>
        private static void FemFunctions_CGIteVektorAlpha(int n, FemVector p, FemVector w, double rhoalt2, ref double alpha)
        {
            //alpha = rho / (p * w)
            alpha = 0.0;
            for (int i = 1; i <= n; i++)
                alpha = alpha + p[i] * w[i];

            alpha = rhoalt2 / alpha;
        }

        /// <summary>
        /// The solution and the residual are updated together, so r keeps matching PQ - A*ud when
        /// ud started at zero.
        /// </summary>
        private static void FemFunctions_CGIteVektor3(FemVector ud, int n, FemVector r, FemVector p, FemVector w, double alpha)
        {
            //u_k+1
            for (int i = 1; i <= n; i++)
            {
                ud[i] = ud[i] + alpha * p[i];
                r[i] = r[i] - alpha * w[i];
            }
        }

        /// <summary>
        /// r gets a copy of PQ, and the squared norm of PQ is added onto the rho passed in, which
        /// CGIteVektor sets to 0 first.
        /// </summary>
        private static void FemFunctions_CGIteVektor1(FemVector PQ, int n, FemVector r, ref double rho)
        {
            for (int i = 1; i <= n; i++)
            {
                r[i] = PQ[i];
                rho = rho + (r[i] * r[i]);
            }
        }

        private static void FemFunctions_CGIteVektor4(FemVector r, int n, ref double rhoalt)
        {
            int i;
            //rho_k+1 = ||r_k+1||
            rhoalt = 0.0;
            for (i = 1; i <= n; i++)
            {
                rhoalt = rhoalt + r[i] * r[i];
            }
        }

        /// <summary>
        /// On pass 1 rhoalt2 and rhoaltZ both equal rho, so Betha is 1 and p, still all zeros,
        /// becomes r; on pass 2 p is set directly to the current r.
        /// </summary>
        private static void FemFunctions_CGIteVektor2(int n, FemVector r, FemVector p, int Iter, double rhoalt2, double rhoaltZ, ref double Betha)
        {
            //iteration
            if (2 == Iter)
            {
                for (int i = 1; i <= n; i++)
                    p[i] = r[i];
                return;
            }
            else
            {
                // From pass 3 on, Betha is the ratio of the last two squared residual norms, and
                // the previous direction is added to r with that weight.
                Betha = rhoalt2 / rhoaltZ;
                //Searchvektor p = r + Beta*p
                for (int i = 1; i <= n; i++)
                {
                    p[i] = r[i] + (Betha * p[i]);
                }
            }
        }

        private void FemFunctions_CGIteVektorMultiMatVect(int n, FemVector p, FemVector w)
        {
            //Matrix X Vektor (A*p Problem)
            double sum;

            int i;
            for (i = 1; i <= n; i++)
            {
                SparseRow row = GetRow(i);
                sum = 0.0;
                //ленточный профиль
                foreach (SparseItem ca in row.columns)
                {
                    // Only stored items contribute, and ca.column is passed to p's 1-based indexer
                    // unchanged.
                    sum = sum + (ca.value * p[ca.column]);
                }
                w[i] = sum;
            }
        }

        #region functions
        /// <summary>
        /// Установить элемент по номеру столбца и строки
        /// </summary>
        /// <param name="i">номер строки</param>
        /// <param name="j">номер столбца</param>
        /// <param name="val">значение</param>
        private void CoordToValue(int i, int j, double val)
        {
            // Writes keep one item per column: an existing item is overwritten or removed, and a
            // new item is added only for a nonzero value.
            SparseItem item = rowItems[i - 1].GetItem(j);
            if (item != null)
            {
                //noncero to put
                if (val != 0.0)
                    item.value = val;
                else
                {
                    // Writing 0.0 to a stored entry deletes it, so the row keeps no item for that
                    // column after the write.
                    rowItems[i - 1].columns.Remove(item);
                }
            }
            else
            {
                // Writing 0.0 to an absent entry stores nothing.
                if (val != 0.0)
                    rowItems[i - 1].init(j, val);
            }
        } //function
        private double GetElement(int i, int j)
        {
            return rowItems[i - 1].GetValue(j);
        } //property
        private bool HasElementAt(int i, int j)
        {
            return rowItems[i - 1].HasElement(j);
        } //property
        /// <summary>
        /// Rows are numbered from 1, as in the indexer.
        /// </summary>
        private SparseRow GetRow(int i)
        {
            return rowItems[i - 1];
        }
        #endregion functions
    }
}
