using System;
using System.Collections.Generic;
using System.Linq;

namespace DraraLio.FemMath
{
    /// <summary>
    /// class of asymetric band matrix
    /// </summary>
    public class StiffnessMatrixSparse : StiffnessMatrixBase
    {
        #region class attributes

        /// <summary>
        /// Read by Rows; set only in Init.
        /// </summary>
        private int matrix_height;       // number of rows
        private int matrix_width;        // number of columns

        // A matrix in Compressed Column Storage - arrays
        internal int[] index;           // indexes
        /// <summary>
        /// Compressed column storage. Column j occupies positions index[j] to index[j+1]-1. rows[k]
        /// is the zero-based row of data[k].
        /// </summary>
        internal int[] rows;            // Compressed Column Storage of  matrix A
        internal double[] data;         // Compressed Column Storage of  matrix A

        /// <summary>
        /// rs_start[i] maps a column j to the position in data of entry (i, j). It is rebuilt by
        /// FillSparsePointer.
        /// </summary>
        RowStarts[] rs_start;          // start indexes for rows
        /// <summary>
        /// Per-column map from row to value, used only during assembly. FillSparsePointer sets it
        /// to null, after which the indexer can no longer read or write.
        /// </summary>
        ColumnValues[] r_nop;          // dictionaries -> temporary storage of K matrix

        private string str_inner_dimension = "";        // inner dimension of system
        private string str_required_err = "";           // required error
        private string str_it_number = "";              // number of iteration
        private string str_achieved_err = "";           // achieved error
        private string str_achieved_it = "";            // achieved number of iteration
        private string str_info = "";                   // informations about solver
        private string str_comments = "";               // comments of method

        #endregion class attributes

        #region Class constructors/destructors
        /// <summary>
        /// default constructor
        /// </summary>
        public StiffnessMatrixSparse()
        {
            str_inner_dimension += XK._00;
            str_inner_dimension += XK._01;
            str_inner_dimension += XK._02;
            str_inner_dimension += XK._03;
            str_inner_dimension += XK._04;
            str_inner_dimension += XK._05;
            str_inner_dimension += XK._06;
            str_inner_dimension += XK._07;
            str_inner_dimension += XK._05;
            str_inner_dimension += XK._06;
            str_inner_dimension += XK._08;
            str_inner_dimension += XK._09;

            str_required_err += XK._00;
            str_required_err += XK._01;
            str_required_err += XK._02;
            str_required_err += XK._03;
            str_required_err += XK._04;
            str_required_err += XK._05;
            str_required_err += XK._06;
            str_required_err += XK._07;
            str_required_err += XK._05;
            str_required_err += XK._00;
            str_required_err += XK._09;
            str_required_err += XK._10;
            str_required_err += XK._11;
            str_required_err += XK._09;

            str_it_number += XK._00;
            str_it_number += XK._01;
            str_it_number += XK._02;
            str_it_number += XK._03;
            str_it_number += XK._04;
            str_it_number += XK._05;
            str_it_number += XK._06;
            str_it_number += XK._07;
            str_it_number += XK._05;
            str_it_number += XK._12;
            str_it_number += XK._09;
            str_it_number += XK._04;

            str_achieved_err += XK._00;
            str_achieved_err += XK._01;
            str_achieved_err += XK._02;
            str_achieved_err += XK._03;
            str_achieved_err += XK._04;
            str_achieved_err += XK._05;
            str_achieved_err += XK._06;
            str_achieved_err += XK._07;
            str_achieved_err += XK._05;
            str_achieved_err += XK._13;
            str_achieved_err += XK._11;
            str_achieved_err += XK._04;

            str_achieved_it += XK._00;
            str_achieved_it += XK._01;
            str_achieved_it += XK._02;
            str_achieved_it += XK._03;
            str_achieved_it += XK._04;
            str_achieved_it += XK._05;
            str_achieved_it += XK._06;
            str_achieved_it += XK._07;
            str_achieved_it += XK._05;
            str_achieved_it += XK._14;
            str_achieved_it += XK._12;
            str_achieved_it += XK._08;
            str_achieved_it += XK._12;
            str_achieved_it += XK._00;
            str_achieved_it += XK._15;
            str_achieved_it += XK._04;
            str_achieved_it += XK._16;

            str_info += XK._21;
            str_info += XK._22;
            str_info += XK._23;
            str_info += XK._24;
            str_info += XK._25;
            str_info += XK._26;
            str_info += XK._27;

            str_comments += XK._28;
            str_comments += XK._29;
            str_comments += XK._30;
            str_comments += XK._25;
            str_comments += XK._22;
            str_comments += XK._27;
            str_comments += XK._31;
            str_comments += XK._32;
            str_comments += XK._25;
            str_comments += XK._22;
            str_comments += XK._24;
            str_comments += XK._25;
            str_comments += XK._27;
            str_comments += XK._31;
            str_comments += XK._33;
            str_comments += XK._34;
            str_comments += XK._33;
            str_comments += XK._35;

        }     // StiffnessMatrixSparse()

        /// <summary>
        /// default destructor
        /// </summary>
        ~StiffnessMatrixSparse()
        {
            if (rs_start != null)
            {
                // release memor in rs_start
                foreach (RowStarts r in rs_start)
                    r.Clear();
                // release arrays
                rs_start = null;
            }     // if (rs_start)

            if (r_nop != null)
            {
                // release memory in r_nop
                foreach (ColumnValues c in r_nop)
                    c.Clear();
                // release arrays
                r_nop = null;
            }     // if (r_nop)

            // release index
            index = null;
            rows = null;
            data = null;
        }     // ~StiffnessMatrixSparse()

        #endregion Class constructors/destructors

        #region virtual functions from base class
        /// <summary>
        /// allocate stiffness matrix
        /// </summary>
        /// <param name="cnt_rows"> number of these rows </param>
        /// <param name="cnt_columns"> number of these columns </param>
        public override void Init(int cnt_rows, int cnt_columns)
        {
            // new value of dimensions
            matrix_height = cnt_rows;
            matrix_width = cnt_columns;

            // allocate the array for pointers on rows
            rs_start = new RowStarts[cnt_rows];

            // allocate array on every row
            for (int i = 0; i < cnt_rows; i++)
            {
                // One map per row, filled only when the compressed arrays are built.
                rs_start[i] = new RowStarts();
            }     // for i

            // allocate the array for dictionaries
            r_nop = new ColumnValues[cnt_columns];

            // allocate array on every row
            for (int i = 0; i < cnt_columns; i++)
            {
                // One map per column, keyed by zero-based row.
                r_nop[i] = new ColumnValues();
            }     // for i

        }     // virtual fnc from base class

        /// <summary>
        /// allocate stiffness matrix and set value
        /// </summary>
        /// <param name="A"> 2D array with values </param>
        public override void Init(double[,] A)
        {
            // memory allocaton
            Init(A.GetLength(0), A.GetLength(1));

            // load data
            for (int i = 0; i < matrix_height; i++)
                for (int j = 0; j < matrix_width; j++)
                {
                    // Goes through the one-based indexer, hence the +1 on both indices.
                    this[i + 1, j + 1] = A[i, j];
                }     // foreach (double a in A)
        }     // virtual fnc from base class

        /// <summary>
        /// allocate of stiffness matrix
        /// </summary>
        /// <param name="A"> 2D array with values </param>
        public void Init_column_by_column(double[,] A)
        {
            // memory allocaton
            Init(A.GetLength(0), A.GetLength(1));

            // load data
            for (int j = 0; j < matrix_width; j++)
                for (int i = 0; i < matrix_height; i++)
                {
                    // Same contents as Init(A); only the write order differs, column by column.
                    this[i + 1, j + 1] = A[i, j];
                }     // foreach (double a in A)
        }     // virtual fnc from base class

        /// <summary>
        /// value of rows of the matrix
        /// </summary>
        public override int Rows
        {
            get { return matrix_height; }
        }     // Rows()


        /// <summary>
        /// value of columns of the matrix
        /// </summary>
        public override int Columns
        {
            get { return matrix_width; }
        }     // Columns()

        /// <summary>
        /// getting the value from indexes
        /// </summary>
        /// <param name="i"> index i </param>
        /// <param name="j"> index j </param>
        /// <returns> K(i,j) </returns>
        public override double this[int i, int j]
        {
            // Converts one-based indices to the zero-based storage.
            get { return GetElementArray(i - 1, j - 1); }
            set { SetElement(i - 1, j - 1, value); }
        }     // virtual fnc from base class

        /// <summary>
        /// nulling for this class
        /// </summary>
        public override void fill_zero()
        {
        }     // virtual fnc from base class
        #endregion virtual functions from base class

        #region Class functions

        // for test
        /// <summary>
        /// set pointer to sparse matrix
        /// </summary>
        public void TEST_SetSparsePointer()
        {
            // vygenerovani CGP
            FillSparsePointer();
        }     // TEST_SetSparsePointer


        /// <summary>
        /// Conjugated gradient method for sparse matrix
        /// </summary>
        /// <param name="U"> vector -> nodal displacement </param>
        /// <param name="externsl_force"> vector -> external force </param>
        /// <param name="eps"> maximal displacement error </param>
        /// <param name="iter"> maximal number of iterations </param>
        /// <returns> number of achieved iteration </returns>
        internal override int CGP_solver(FemVector U, FemVector externsl_force, double eps, int iter)
        {
            // Built here because it is used only in the report printed below.
            string pom_comments = XK._str_author + XK._17 + str_comments;

            // vygenerovani CGP
            ReportStatus(str_info, XK._str_cgp_generate_matrix_A);
            // Converts r_nop into the compressed arrays and drops r_nop. Everything after this
            // uses index, rows and data.
            FillSparsePointer();
            // test vyssi/nizsi pasma
            int bandwidth = 0;
            int disbandwitdh = 0;

            // vysoka pasma
            foreach (RowStarts h in rs_start)
                disbandwitdh = Math.Max(disbandwitdh, h.Count);

            // sloupce - vyska pasma
            for (int j = 0; j < matrix_width; j++)
                bandwidth = Math.Max(bandwidth, index[j + 1] - index[j]);

            // kontrolni vypis sirky pasma
            string str_int = String.Format(XK._18, XK._str_max_placed, bandwidth, disbandwitdh);
            ReportStatus(str_info, str_int);
            ReportStatus(str_info, "");

            // max. velikost pasma je rozdilna - neni symetricke
            if (bandwidth != disbandwitdh)
            {
                ReportStatus(str_info, XK._str_no_symetic);
                ReportStatus(str_info, "");
                return -1;
            }     // if (bandwidth != bandwitdh )

            // zjisteni celkoveho stupnu volnosti
            ReportStatus(str_inner_dimension, matrix_width);
            ReportStatus(str_info, "");

            // vypis metody
            ReportStatus(str_info, XK._str_cgp_method);
            ReportStatus(str_info, pom_comments);
            ReportStatus(str_info, XK._19);
            ReportStatus(str_info, XK._20);
            ReportStatus(str_info, "");

            // Wraps the array returned by GetFld; CgpVector keeps the array it is given.
            CgpVector U_vector = new CgpVector(U.GetFld());        // new class for vector
            CgpVector externsl_force_vector = new CgpVector(externsl_force.GetFld());        // new class for vector
            CgpSolver cgp_denom = new CgpSolver(this);

            // vypocet
            ReportStatus(str_required_err, eps);
            int count_it = 0;                // number of iterations
            double res_error = 0.0;          // error in residuum
            // The iteration cap passed here is iter, and the final error arrives in
            // res_error.
            cgp_denom.CGP_denom(externsl_force_vector, U_vector, eps, iter, ref count_it, out res_error);

            ReportStatus(str_achieved_it, count_it);

            // Counts iterations done; this is the cap when the tolerance was not reached.
            return count_it;                // return number of iterations


        }     // CGP_solver(...)

        #region Vector usage for CGP_solver

        /// <summary>
        /// v = K * U
        /// </summary>
        internal void Multiplication_of_vector(CgpVector U, CgpVector v)
        {
            // The result is accumulated, so it is zeroed first. Assumes v has at least
            // matrix_width slots.
            for (int i = 0; i < matrix_width; i++)
                v[i] = 0;

            // Scatter: each stored entry of column j adds data*U[j] into its row.
            for (int j = 0; j < matrix_width; j++)
                for (int i = index[j]; i < index[j + 1]; i++)
                    v[rows[i]] = v[rows[i]] + data[i] * U[j];
        }     // Multiplication_of_vector()

        /// <summary>
        /// v = K^T * U
        /// </summary>
        internal void Transposed_multiplication_of_vector(CgpVector U, CgpVector v)
        {
            for (int i = 0; i < matrix_width; i++)
                v[i] = 0;

            // Gather: column j collects data*U[row] into v[j], which gives K^T*U with the same
            // storage.
            for (int j = 0; j < matrix_width; j++)
                for (int i = index[j]; i < index[j + 1]; i++)
                    v[j] = v[j] + data[i] * U[rows[i]];
        }     // Transposed_multiplication_of_vector()

        #endregion Vector usage for CGP_solver

        #region Class functions - other functions

        /// <summary>
        /// set element specified by i, j
        /// </summary>
        /// <param name="i"> row </param>
        /// <param name="j"> column </param>
        /// <param name="value"> value </param>
        private void SetElement(int i, int j, double value)
        {
            // An existing entry is overwritten even with 0. Such zeros are purged later in
            // FillSparsePointer.
            if (r_nop[j].ContainsKey(i))
            {
                // the value exist - rewrite the existent value
                r_nop[j][i] = value;
            }
            else
            {
                // the value doesn't exist - create new item
                if (value != 0)
                {
                    // write new value
                    r_nop[j].Add(i, value);
                }     // if (value)
            }     // if (nop[j]
        }     // SetElement(...)

        /// <summary>
        /// return value of stiffness matrix
        /// </summary>
        /// <param name="i"> index of row </param>
        /// <param name="j"> index of cloumn </param>
        /// <returns> cij </returns>
        private double GetElementArray(int i, int j)
        {
            if (r_nop[j].ContainsKey(i))
            {
                return r_nop[j][i];
            }     // if 
            else
            {
                return 0.0;
            }     // else                        
        }     // GetElement()

        /// <summary>
        /// fill sparse pointers for CGP
        /// </summary>
        private void FillSparsePointer()
        {
            // throws out all zero values
            foreach (ColumnValues dictionary in r_nop)
            {
                // Keys to drop are collected first, because removing while enumerating the same
                // dictionary throws.
                ColumnValues pom_dict = new ColumnValues();

                foreach (KeyValuePair<int, double> pair in dictionary)
                {
                    if (pair.Value == 0)
                    {
                        // item to remove stored in temporary array
                        pom_dict.Add(pair.Key, pair.Value);
                    }
                }     // foreach item


                // removing item in array
                foreach (KeyValuePair<int, double> pair in pom_dict)
                {
                    dictionary.Remove(pair.Key);
                }     // foreach item to remove

            }     // foreach dictionary

            // number of not null items
            int count_item = 0;

            // sum of not null items
            foreach (ColumnValues dictionary in r_nop)
            {
                // Counted after the zeros are removed, so this is the exact number of stored
                // values.
                count_item += dictionary.Count;
            }     // foreach dictionary

            // allocate the memory 
            List<double> pom_data = new List<double>(count_item);
            List<int> pom_index = new List<int>(count_item);
            // A fresh per-row map, so a rebuild never keeps stale positions.
            RowStarts[] pom_rs_start = new RowStarts[matrix_height];

            for (int i = 0; i < matrix_height; i++)
                pom_rs_start[i] = new RowStarts();


            // Compressed Column Storage of A
            index = new int[matrix_width + 1];

            // sort in dictionary of columns
            for (int j = 0; j < matrix_width; j++)
            {
                // sort stiffness matrix in dictionaries
                var lst = r_nop[j].OrderBy(q => q.Key);

                // Column j starts at the current count, also when it has no entries; flip_flop
                // marks the first entry of column j.
                index[j] = pom_data.Count;
                int flip_flop = 0;
                foreach (var pair in lst)
                {
                    int i = pair.Key;

                    // inner counter
                    int index_i = pom_data.Count;

                    // write in list
                    pom_data.Add(pair.Value);
                    pom_index.Add(i);

                    // save in rs_start
                    pom_rs_start[i].Add(j, index_i);

                    // write pointers pro CCS
                    if (flip_flop == 0)
                    {
                        index[j] = index_i;
                    }     // if (flip_flop == 0)

                    flip_flop++;

                }     // foreach (KeyValuePair<int,double> item)
            }     // for (int j=0; j<cn;j++)

            // save the last item
            index[matrix_width] = pom_data.Count;

            // remove old dictionaries
            for (int i = 0; i < matrix_width; i++)
                r_nop[i].Clear();
            // From here on the indexer throws, because r_nop is gone.
            r_nop = null;

            // load to arrays
            data = pom_data.ToArray();
            pom_data = null;            // List I
            ClearGCMemory();

            rows = pom_index.ToArray();

            rs_start = pom_rs_start;

            pom_rs_start = null;        // array
            pom_index = null;           // List II
            ClearGCMemory();

        }     // FillSparsePointer()

        #endregion

        #region Classes of dictionaries

        // start indexes of items in one row
        class RowStarts : Dictionary<int, int> { }
        // values of one column
        class ColumnValues : Dictionary<int, double> { }

        #endregion

        #region Class of CgpVector - CGP vector

        /// <summary>
        /// class for CGP vector
        /// </summary>
        internal class CgpVector
        {
            /// <summary>
            /// constructor
            /// </summary>
            /// <param name="source"> array of values </param>
            public CgpVector(double[] source)
            {
                // Keeps the given array itself, so writes through this vector change the caller's
                // array.
                this.values = source;
            }     // CgpVector

            /// <summary>
            /// constructor
            /// </summary>
            /// <param name="count"> required number of items </param>
            /// <param name="value"> value of items </param>
            public CgpVector(int count, double value)
            {
                values = new double[count];
                for (int i = 0; i < count; i++)
                    values[i] = value;
            }     // CgpVector

            /// <summary>
            /// constructor
            /// </summary>
            /// <param name="count"> required number of items </param>
            public CgpVector(int count)
            {
                values = new double[count];
                for (int i = 0; i < count; i++)
                    values[i] = 0.0;
            }     // CgpVector

            /// <summary>
            /// return value specified by index
            /// </summary>
            public double this[int i]
            {
                get { return values[i]; }
                set { values[i] = value; }
            }     // this[i]

            /// <summary>
            /// change values
            /// </summary>
            /// <param name="source"> array of new values </param>
            public void CopyFrom(CgpVector source)
            {
                // Lengths must match; otherwise an exception is thrown and nothing is copied.
                if (values.Length != source.values.Length)
                {
                    throw new Exception(XK._str_UKK);
                }     // if 

                for (int i = 0; i < source.values.Length; i++)
                {
                    values[i] = source.values[i];
                }     // for i
            }     // CopyFrom(...)

            /// <summary>
            /// number of items
            /// </summary>
            public int Length()
            {
                return values.Length;
            }     // Length()

            /// <summary>
            /// array of values
            /// </summary>
            private double[] values;

        }     // class CgpVector

        #endregion

        #region Class of CgpSolver - CGP methond

        /// <summary>
        /// class for CGP method
        /// </summary>
        internal class CgpSolver
        {
            // base class
            private readonly StiffnessMatrixSparse thisMatrix;
            /// <summary>
            /// Captured once at construction; all loops here run over this many entries.
            /// </summary>
            private readonly int thisColumns;

            #region Class constructors
            public CgpSolver(StiffnessMatrixSparse matrix)
            {
                this.thisMatrix = matrix;
                this.thisColumns = matrix.Columns;
            }     // CgpSolver
            #endregion Class constructors

            #region Private functions - vector usage
            private void MultiplyVector(CgpVector source, CgpVector result, int transposed)
            {
                // Any non-zero flag selects K^T*source; zero selects K*source.
                if (transposed != 0)
                    this.thisMatrix.Transposed_multiplication_of_vector(source, result);
                else
                    this.thisMatrix.Multiplication_of_vector(source, result);
            }     // MultiplyVector(...)

            private void Precondition(CgpVector source, CgpVector result)
            {
                for (int i = 0; i < this.thisColumns; i++)
                {
                    double diagonal = 0.0;

                    // Searches column i of the compressed arrays for the diagonal entry (row ==
                    // i).
                    for (int j = this.thisMatrix.index[i]; j < this.thisMatrix.index[i + 1]; j++)
                    {
                        if (this.thisMatrix.rows[j] == i)
                        {
                            diagonal = this.thisMatrix.data[j];
                            break;
                        }     // if (this.thisMatrix.rows[j] == i) 
                    }     // for (int j = this.thisMatrix.index[i]; j < this.thisMatrix.index[i + 1]; j++)

                    // Jacobi scaling. For example, source 6 with diagonal 3 gives 2. A zero or
                    // missing diagonal passes the value through unscaled.
                    result[i] = (diagonal != 0.0) ? (source[i] / diagonal) : source[i];
                }     // for (int i = 0; i < this.thisColumns; i++)
            }     // Precondition(...)

            private double Norm(CgpVector vector)
            {
                int count = vector.Length();
                double sum = 0.0;
                for (int i = 0; i < count; i++)
                {
                    sum += this.Square(vector[i]);
                }     // for (int i = 0; i < count; i++)

                // Euclidean norm, with the square root applied, unlike the squared norms in the
                // dictionary solver.
                return Math.Sqrt(sum);

            }     // Norm(...)

            private double Square(double value)
            {
                return value * value;
            }     // Square()

            #endregion Private functions - vector usage

            #region Internal functions - CGP (Conjugate Gradient Method)
            /// <summary>
            /// CGP method
            /// </summary>
            /// <param name="externsl_force"> external force </param>
            /// <param name="displacement"> displacement </param>
            /// <param name="eps"> required precision </param>
            /// <param name="max_iter"> number of iterations </param>
            /// <param name="count_it"> number of achieved iterations </param>
            /// <param name="error">  error </param>
            internal void CGP_denom(CgpVector externsl_force, CgpVector displacement, double eps, int max_iter, ref int count_it, out double error)
            {
                error = 0.0;
                // This starting value is never used, because iteration 1 builds directions without
                // dividing by rho_old.
                double rho = 1.0;
                double rho_new;
                int count = externsl_force.Length();
                CgpVector direction = new CgpVector(count);
                CgpVector shadow_direction = new CgpVector(count);
                CgpVector residuum = new CgpVector(count);
                CgpVector shadow_residuum = new CgpVector(count);
                CgpVector precond_residuum = new CgpVector(count);
                CgpVector precond_shadow = new CgpVector(count);

                count_it = 0;

                // The residual r = f - K*u uses the current displacement, so a non-zero starting
                // guess is honoured.
                this.MultiplyVector(displacement, residuum, 0);

                for (int i = 0; i < count; i++)
                {
                    residuum[i] = externsl_force[i] - residuum[i];
                    // The shadow residual starts equal to the residual, which is the usual
                    // biconjugate-gradient start.
                    shadow_residuum[i] = residuum[i];
                }     // for (i = 0; i < count; i++)
                this.thisMatrix.ReportStatus(this.thisMatrix.str_achieved_err, 1.0);
                // Errors are measured relative to the preconditioned force norm. For example, a
                // norm of 50 with a preconditioned residual norm of 0.5 gives an error of 0.01.
                this.Precondition(externsl_force, precond_residuum);
                double force_norm = this.Norm(precond_residuum);
                // This overwrites the scratch use from the line above with the preconditioned
                // initial residual.
                this.Precondition(residuum, precond_residuum);

                double min_error = double.MaxValue;

                while (count_it < max_iter)
                {
                    count_it = count_it + 1;

                    // breakable
                    if (count_it % 10 == 0)
                    {
                        this.thisMatrix.StopIfCancelByUser();
                        this.thisMatrix.ReportStatus(this.thisMatrix.str_it_number, count_it);
                    }


                    // Must be recomputed before UpdateDirections, because Step reuses
                    // precond_shadow as scratch space.
                    this.Precondition(shadow_residuum, precond_shadow);
                    // Computes rho = z.r~ and the new direction pair from the previous rho.
                    CgpSolver.UpdateDirections(
                        count_it, rho, out rho_new, count, direction, shadow_direction,
                        shadow_residuum, precond_residuum, precond_shadow);
                    // Step hands rho_new back out as rho, which becomes rho_old for the next
                    // iteration.
                    this.Step(displacement, out rho, rho_new, count, direction, shadow_direction,
                        residuum, shadow_residuum, precond_residuum, precond_shadow);
                    // Step overwrote precond_residuum with K*d, so it is rebuilt from the new
                    // residual before the error is measured.
                    this.Precondition(residuum, precond_residuum);
                    error = this.Norm(precond_residuum) / force_norm;
                    min_error = Math.Min(error, min_error);
                    // Every 20 iterations this reports the best error in that window, then resets
                    // the window.
                    if (count_it % 20 == 0)
                    {
                        this.thisMatrix.ReportStatus(this.thisMatrix.str_achieved_err, min_error);
                        min_error = double.MaxValue;
                    }
                    // Stops as soon as the relative preconditioned residual reaches eps. Otherwise
                    // the loop ends at max_iter and error keeps the last value.
                    if (error <= eps)
                    {
                        this.thisMatrix.ReportStatus(this.thisMatrix.str_achieved_err, error);
                        return;
                    }
                }     // while (count_it < max_iter)

            }     // CGP_denom(...)

            /// <summary>
            /// product and transposed_product receive K*d and K^T*d~. Whatever they held before is
            /// lost.
            /// </summary>
            private void Step(CgpVector displacement, out double rho_old, double rho, int count, CgpVector direction, CgpVector shadow_direction, CgpVector residuum, CgpVector shadow_residuum, CgpVector product, CgpVector transposed_product)
            {
                double denominator = 0.0;
                rho_old = rho;
                this.MultiplyVector(direction, product, 0);
                int i;
                for (i = 0; i < count; i++)
                {
                    denominator += product[i] * shadow_direction[i];
                }     // for (i = 0; i < count; i++)

                // The step length is rho/(K*d . d~). For example, rho = 2 and a denominator of 8
                // give 0.25.
                double alpha = rho / denominator;
                this.MultiplyVector(shadow_direction, transposed_product, 1);
                for (i = 0; i < count; i++)
                {
                    displacement[i] += alpha * direction[i];
                    residuum[i] -= alpha * product[i];
                    // The shadow residual moves along K^T*d~, which keeps the two residual
                    // sequences biorthogonal.
                    shadow_residuum[i] -= alpha * transposed_product[i];
                }     // for i
            }     // Step(...)

            private static void UpdateDirections(int iteration, double rho_old, out double rho, int count, CgpVector direction, CgpVector shadow_direction, CgpVector shadow_residuum, CgpVector precond_residuum, CgpVector precond_shadow)
            {
                rho = 0.0;
                int i = 0;
                while (i < count)
                {
                    rho += precond_residuum[i] * shadow_residuum[i];
                    i++;
                }     // while

                // The first iteration takes the preconditioned residuals directly as search
                // directions.
                if (iteration == 1)
                {
                    i = 0;
                    while (i < count)
                    {
                        direction[i] = precond_residuum[i];
                        shadow_direction[i] = precond_shadow[i];
                        i++;
                    }     // while (i < count)
                }     // if (iteration == 1)
                else
                {
                    // beta = rho/rho_old. For example, 0.5/2 = 0.25 keeps a quarter of each old
                    // direction.
                    double beta = rho / rho_old;
                    i = 0;
                    while (i < count)
                    {
                        direction[i] = beta * direction[i] + precond_residuum[i];
                        shadow_direction[i] = beta * shadow_direction[i] + precond_shadow[i];
                        i++;
                    }     // while (i < count)

                }     // else from if (iteration)
            }     // UpdateDirections(...)

            #endregion Internal functions - CGP (Conjugate Gradient Method)
        }     // class CgpSolver

        #endregion Class of CgpSolver - CGP methond

        #endregion Class functions

    }     // class StiffnessMatrixSparse
}     // namespace DraraLio.FemMath
