using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace DraraLio.FemMath
{
    /// <summary>
    /// Класс StiffnessMatrixBase служит предком для других разреженных
    /// классов матриц
    /// </summary>
    public abstract class StiffnessMatrixBase
    {
        /// <summary>
        /// SolverType
        /// </summary>
        public enum SolverType
        {
            /// <summary>
            /// solv_default
            /// </summary>
            solv_default = 0,
            /// <summary>
            /// solv_dynamicLineMatrixCGIte
            /// </summary>
            solv_dynamicLineMatrixCGIte = 1,
            /// <summary>
            /// solv_CGIte_with_precondition
            /// </summary>
            solv_CGIte_with_precondition = 2,
            /// <summary>
            /// no solver chosen yet
            /// </summary>
            Invalid = -1,
            /// <summary>
            /// direct solve, skyline storage
            /// </summary>
            SkylineMatrix = 3,
            /// <summary>
            /// direct solve, Cholesky of the row storage
            /// </summary>
            SLICHOLESKY = 4,
            /// <summary>
            /// direct solve
            /// </summary>
            DIRECT = 5,
        }
        #region fields
        protected int rows;
        protected int columns;

        /// <summary>
        /// The delegate is kept private behind the custom event accessors, so only ReportStatus can
        /// raise it.
        /// </summary>
        MeFemThermEvents.OnCalculateEventHandler _onCalculate = null;
        #endregion fields
        #region constructors
        /// <summary>
        /// Default Constructor
        /// </summary>
        public StiffnessMatrixBase() { }

        /// <summary>
        /// Occurs when [on calculate].
        /// </summary>
        public event MeFemThermEvents.OnCalculateEventHandler OnCalculate
        {
            // A handler added here takes precedence over Worker in ReportStatus.
            add { _onCalculate += value; }
            remove { _onCalculate -= value; }
        }
        #endregion constructors
        #region Class Properties
        /// <summary>
        /// Объект класса для обратной связи, бэкграунд воркер - для показа
        /// в Viewer-ах процесса транспонирования и инвертирования
        /// </summary>
        public BackgroundWorker Worker { get; set; }

        /// <summary>
        /// Must be assigned through e_ before a Worker-driven solve, because StopIfCancelByUser
        /// writes Cancel into it.
        /// </summary>
        DoWorkEventArgs doWorkArgs = null; 

        internal DoWorkEventArgs e_
        {
            get { return doWorkArgs; }
            set { doWorkArgs = value; }
        }
        #endregion
        #region functions
        /// <summary>
        /// Init
        /// </summary>
        /// <param name="cnt_rows">rows</param>
        /// <param name="cnt_columns">cols</param>
        public virtual void Init(int cnt_rows, int cnt_columns)
        {
            // The base class only records sizes. Derived classes allocate storage in their
            // overrides.
            rows = cnt_rows;
            columns = cnt_columns;
        }
        /// <summary>
        /// Init
        /// </summary>
        /// <param name="A">Init From Classical Double fld[rows, cols]</param>
        public virtual void Init(double[,] A)
        {
            //rows and cols
            Init(A.GetLength(0), A.GetLength(1));
            // Writes through the virtual 1-based indexer, so the derived storage decides whether
            // zeros are kept.
            for (int i = 0; i < this.Rows; i++)
            {
                for (int j = 0; j < this.Columns; j++)
                {
                    this[i + 1, j + 1] = A[i, j];
                }
            }
        }
        /// <summary>
        /// Количество строк в матрице
        /// </summary>
        public virtual int Rows
        {
            get { return rows; }
        }
        /// <summary>
        /// Количество столбцов в матрице
        /// </summary>
        public virtual int Columns
        {
            get { return columns; }
        }
        /// <summary>
        /// Доступ к элементам матрицы жесткости
        /// </summary>
        /// <param name="i">row</param>
        /// <param name="j">col</param>
        public virtual double this[int i, int j]
        {
            // The base class stores nothing: reads give 0 and writes are dropped.
            get
            {
                return 0;
            }
            set
            {
            }
        }
        /// <summary>
        /// Занулить матрицу, перед новой деталью - витком кильки!
        /// </summary>
        public virtual void fill_zero()
        {
        }
        /// <summary>
        /// Простой код для получения сколько байт памяти жрет матрица
        /// </summary>
        /// <returns>сколько байт памяти жрет матрица</returns>
        public virtual long GetSizeOfMemory()
        {
            return 0;
        }
        /// <summary>
        /// Application main tester for sparse solver tester
        /// </summary>
        /// <param name="x"></param>
        /// <param name="b"></param>
        /// <param name="tol"></param>
        /// <param name="kmax"></param>
        /// <returns></returns>
        public virtual int TEST_SolveCG(FemVector x, FemVector b, double tol, int kmax)
        {
            // Passes straight to the solver. x is both the start vector and the result.
            return CGIteVektor(x, b, tol, kmax);
        }
        /// <summary>
        /// -1 marks a matrix type that has no solver.
        /// </summary>
        internal virtual int CGIteVektor(FemVector ud, FemVector PQ, double dEpsTemp, int iIterations)
        {
            return -1;
        }
        /// <summary>
        /// -1 marks a matrix type that has no conjugate gradient solver.
        /// </summary>
        internal virtual int CGP_solver(FemVector U, FemVector externsl_force, double eps, int iter)
        {
            return -1;
        }
        /// <summary>
        /// Вывод любых сообщений в лог статуса
        /// </summary>
        /// <param name="info">сообщения</param>
        internal void ReportStatus(MeFemEventArgs info)
        {
            // When an OnCalculate handler exists, only it is called and Worker is skipped.
            if (_onCalculate != null)
            {
                _onCalculate(info);
                return;
            }

            if (Worker != null)
            {
                // Progress is always 0, and the message travels in UserState. DoEvents pumps the
                // UI message loop so the display updates during long loops on the UI thread.
                Worker.ReportProgress(0, info);
                System.Windows.Forms.Application.DoEvents();
            }
        }
        internal void ReportStatus(string s, object val)
        {
            // Same routing as the overload above, with the message wrapped here.
            if (_onCalculate != null)
            {
                _onCalculate(new MeFemEventArgs(s, this, val));
                return;
            }

            if (Worker != null)
            {
                Worker.ReportProgress(0, new MeFemEventArgs(s, this, val));
                Application.DoEvents();
            }
        }
        /// <summary>
        /// Если нажат Cancel то остановит все. Необходимо вызывать в методах 
        /// где имеется много циклов
        /// </summary>
        protected void StopIfCancelByUser()
        {
            // Cancelling sets Cancel on the DoWorkEventArgs and unwinds the solver by an
            // exception, so no partial result is returned.
            if (Worker != null)
            {
                if (Worker.CancellationPending == true)
                {
                    doWorkArgs.Cancel = true;
                    throw new FemExceptionCancelByUser();
                }
            }
        }
        /// <summary>
        /// Очистить память  - для сбора мусора
        /// </summary>
        protected void ClearGCMemory()
        {
            // Collect, wait for finalizers, then collect again, so objects released by finalizers
            // are reclaimed too. The two memory readings are not used afterwards.
            long GCmemold = System.GC.GetTotalMemory(true);
            System.GC.Collect();
            System.GC.WaitForPendingFinalizers();
            System.GC.Collect();
            long GCmem = System.GC.GetTotalMemory(true);
        }
        /// <summary>
        /// Проход по элементам матрицы (без вывода)
        /// </summary>
        public void Trace()
        {
            for (int i = 1; i <= rows; i++)
            {
                for (int j = 1; j <= columns; j++)
                {
                }
            }
        }
        #endregion functions
    }

    /// <summary>
    /// Матрица в классическом (плотном) формате
    /// </summary>
    internal class StiffnessMatrixFull : StiffnessMatrixBase
    {
        protected double[] db;

        /// <summary>
        /// default
        /// </summary>
        public StiffnessMatrixFull() { }

        /// <summary>
        /// Деструктор
        /// </summary>
        ~StiffnessMatrixFull()
        {
            db = null;
        }

        /// <summary>
        /// Init
        /// </summary>
        /// <param name="cnt_rows">row</param>
        /// <param name="cnt_columns">line</param>
        public override void Init(int cnt_rows, int cnt_columns)
        {
            // Dense row-major storage of rows * columns doubles, all starting at zero.
            db = new double[cnt_rows * cnt_columns];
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
        public override double this[int i, int j]
        {
            get
            {
                // 1-based row-major, the same layout as FemMatrix.
                return db[(i - 1) * columns + (j - 1)];
            }
            set
            {
                db[(i - 1) * columns + (j - 1)] = value;
            }
        }
        /// <summary>
        /// Занулить матрицу, перед новой деталью - витком кильки!
        /// </summary>
        public override void fill_zero()
        {
            for (int i = 0; i < db.Length; i++)
                db[i] = 0.0;
        }
        /// <summary>
        /// Простой код для получения сколько байт памяти жрет матрица
        /// </summary>
        /// <returns>сколько байт памяти жрет матрица</returns>
        public override long GetSizeOfMemory()
        {
            // 8 bytes per double plus 8. The product is computed in long, so very large sizes do
            // not wrap.
            return ((long)columns * rows * 8) + 8;
        }
        /// <summary>
        /// Conjugate gradients on this dense matrix. ud is updated in place, while r starts as PQ
        /// itself, which equals the residual only when ud starts at zero.
        /// </summary>
        internal override int CGIteVektor(FemVector ud, FemVector PQ, double dEpsTemp, int iIterations)
        {
            int n = Rows;
            ReportStatus(A.OO.L(9136), n);

            FemVector r = new FemVector(n);
            FemVector p = new FemVector(n);
            FemVector w = new FemVector(n);

            int i, j;

            //Startpunkt u wird 0
            double rho = 0.0;
            //Startvektor r = b
            for (i = 1; i <= n; i++)
            {
                r[i] = PQ[i];
                rho += (r[i] * r[i]);
            }
            //iteration
            int iter = 1;
            // rhoalt holds the current squared residual, and rhoalt2/rhoaltZ hold the two previous
            // ones for beta.
            double rhoalt = rho, rhoalt2 = rho, rhoaltZ = rho, alpha;
            double norm2 = Math.Sqrt(rho);
            ReportStatus(A.OO.L(9161), null);
            // Stops when ||r|| <= dEpsTemp * ||b||. iter starts at 1, so at most iIterations - 1
            // steps run. A zero PQ fails the test at once and returns 1.
            while ((Math.Sqrt(rhoalt) > dEpsTemp * norm2) && (iter < iIterations))
            {
                iter++;
                rhoaltZ = rhoalt2;
                rhoalt2 = rhoalt;
                ReportStatus(A.OO.L(9190), iter);
                // Cancellation is checked every 25 steps to keep the check cheap.
                if (iter % 25 == 0)
                {
                    StopIfCancelByUser();
                }
                // The first pass has no previous direction, so p starts as the residual.
                if (iter == 2)
                {
                    for (i = 1; i <= n; i++)
                    {
                        p[i] = r[i];
                    }
                }
                else
                {
                    // beta = ||r_k||^2 / ||r_{k-1}||^2.
                    double temp = rhoalt2 / rhoaltZ;
                    for (i = 1; i <= n; i++)
                    {
                        p[i] = r[i] + temp * p[i];
                    }
                }
                //Matrix X Vektor (A*p Problem)
                for (i = 1; i <= n; i++)
                {
                    w[i] = 0.0;
                    for (j = 1; j <= n; j++)
                    {
                        w[i] += (this[i, j] * p[j]);
                    }
                }
                //alpha_k
                alpha = 0.0;
                for (i = 1; i <= n; i++)
                    alpha += p[i] * w[i];
                // alpha = ||r||^2 / (p . Ap). The matrix must be symmetric positive definite so
                // this denominator stays positive.
                alpha = rhoalt2 / alpha;
                //u_k+1
                for (i = 1; i <= n; i++)
                {
                    ud[i] = ud[i] + alpha * p[i];
                    r[i] = r[i] - alpha * w[i];
                }
                //rho_k+1 = ||r_k+1||
                rhoalt = 0.0;
                for (i = 1; i <= n; i++)
                    rhoalt += r[i] * r[i];
            }//while
            double temp2 = Math.Sqrt(rhoalt) / norm2;
            ReportStatus(A.OO.L(9215), iter);
            return iter;
        }//method
    }//class
}
