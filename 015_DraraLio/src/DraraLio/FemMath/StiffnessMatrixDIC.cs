using System;
using System.Collections.Generic;

namespace DraraLio.FemMath
{
    /// <summary>
    /// class of matrix for storing: 
    ///      - dictionary  "columns x elements"
    /// </summary>
    public class StiffnessMatrixDIC : StiffnessMatrixBase
    {
        #region Implement of class RowDictionary for storing non-zero column of one row
        // class RowDictionary for storing non-zero column of one row
        private class RowDictionary : Dictionary<int, double>
        {
            public RowDictionary()
            {
            }     // RowDictionary

            /// <summary>
            /// return value stored on position "column"
            /// </summary>
            /// <param name="column"> index of column </param>
            /// <returns> value on position "column" </returns>
            public double GetElement(int column)
            {
                // An absent column reads as 0.0, so callers cannot tell a missing entry from a
                // stored zero.
                if (!ContainsKey(column))
                    return 0.0;

                return this[column];

            }     // GetElement

            /// <summary>
            /// return True if value on position "column" different from zero
            /// </summary>
            /// <param name="column"> index of column </param>
            /// <returns> True -> for non-zero value </returns>
            public bool IsExistElement(int column)
            {
                // A key whose value is exactly 0.0 counts as absent. Such keys are left behind by
                // fill_zero.
                if (!ContainsKey(column))
                    return false;

                if (this[column] == 0.0)
                    return false;

                return true;

            }     // IsExistElement

        }     // class RowDictionary
        #endregion

        #region Class attributes

        /// <summary>
        /// One dictionary per row, holding only the columns written for that row. Array slot i-1
        /// holds row i, and column keys are stored exactly as passed, so they are one-based.
        /// </summary>
        RowDictionary[] ck;                     // non-zero values in stiffness matrix

        private string str_inner_dimension = "";        // inner dimension of system
        private string str_required_err = "";           // required error
        private string str_it_number = "";              // number of iteration
        private string str_achieved_err = "";           // achieved error
        private string str_achieved_it = "";            // achieved number of iteration

        #endregion

        #region Class constructors/destructors
        /// <summary>
        /// default constructor
        /// </summary>
        public StiffnessMatrixDIC()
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

        }     // StiffnessMatrixDIC()

        /// <summary>
        /// default destructor
        /// </summary>
        ~StiffnessMatrixDIC()
        {
            if (ck != null)
            {
                // release memory in dictionary
                foreach (RowDictionary temp in ck)
                    temp.Clear();

                // release index
                ck = null;
            }     // if (ck)
        }     // ~StiffnessMatrixDIC()

        #endregion

        #region Class functions

        /// <summary>
        /// allocate of stiffness matrix
        /// </summary>
        /// <param name="cnt_rows"> number of these rows </param>
        /// <param name="cnt_columns"> number of these columns </param>
        public override void Init(int cnt_rows, int cnt_columns)
        {
            // allocate the array for pointers on rows
            ck = new RowDictionary[cnt_rows];

            // allocate array on every row
            for (int i = 0; i < ck.Length; i++)
            {
                // Every row gets an empty dictionary up front, so row lookups never see null after
                // Init.
                ck[i] = new RowDictionary();
            }     // for i

            // new value of dimensions
            rows = cnt_rows;
            columns = cnt_columns;
        }     // Init(...)


        /// <summary>
        /// value of rows of the matrix
        /// </summary>
        public override int Rows
        {
            get { return rows; }
        }     // Rows()


        /// <summary>
        /// value of columns of the matrix
        /// </summary>
        public override int Columns
        {
            get { return columns; }
        }     // Columns()


        /// <summary>
        /// getting the value from indexes
        /// </summary>
        /// <param name="i"> index i </param>
        /// <param name="j"> index j </param>
        /// <returns> K(i,j) </returns>
        public override double this[int i, int j]
        {
            // Only the row is shifted to a zero-based slot. The column goes to the dictionary
            // unchanged.
            get { return ck[i - 1].GetElement(j); }
            set { SetElement(i, j, value); }
        }     // getter/setter


        /// <summary>
        /// nulling for this class
        /// </summary>
        public override void fill_zero()
        {
            if (ck != null)
            {
                foreach (RowDictionary k in ck)
                {
                    // The keys are copied into a list first, because assigning through the indexer
                    // while enumerating Keys invalidates the enumerator. Entries stay in place
                    // with value 0.0, so the stored pattern survives for the next assembly.
                    foreach (int key in new List<int>(k.Keys))
                    {
                        k[key] = 0.0;
                    }     // foreach (key in k)
                }     // foreach (RowDictionary k in ck)
            }     // if ck !=null 
        }     // nulling for this class()


        /// <summary>
        /// return aproximate size of matrix data in bytes
        /// </summary>
        public override long GetSizeOfMemory()
        {
            // Rough estimate: 8 bytes, plus 24 per row, plus 20 per stored entry. For example,
            // 1000 rows holding 5000 entries give 8 + 24000 + 100000 = 124008.
            long result = 8;        // arrays of row
            long kk_object_const = 24;
            long dictionary_const = 20;

            // Requires Init to have run; ck is null before that.
            foreach (RowDictionary i in ck)
            {
                // constant for RowDictionary class
                result = result + kk_object_const;
                // for dictionary
                result = result + (i.Count * dictionary_const);
            }     // foreach RowDictionary i
            return result;
        }    // GetSizeOfMemory()
        #endregion

        #region Class functions - problem solvers

        /// <summary>
        /// Conjugated gradient method for dictionary
        /// </summary>
        /// <param name="U"> vector -> nodal displacement </param>
        /// <param name="externsl_force"> vector -> external force </param>
        /// <param name="eps"> maximal displacement error </param>
        /// <param name="iter"> maximal number of iterations </param>
        /// <returns> number of achieved iteration </returns>
        internal override int CGP_solver(FemVector U, FemVector externsl_force, double eps, int iter)
        {
            // update celkoveho poctu celkovych stupnu volnosti
            int total_dofs = Rows;          // pocet radku matice

            // test on inner dimension
            ReportStatus(str_inner_dimension, total_dofs);
            // local variables and arrays
            FemVector v = new FemVector(total_dofs);            // residuum vector
            FemVector g = new FemVector(total_dofs);            // directive vector
            FemVector y = new FemVector(total_dofs);            // K * directive vector
            double norm_f = 0.0;            // norm of external force vector
            // v starts as a copy of f, which is the residual for a zero start. norm_f receives
            // |f|^2 because it starts at 0.0.
            CGP_method_vector_norm(externsl_force, total_dofs, v, ref norm_f);

            // residuum squares of errors
            int count_it = 0;
            // rr, r1 and r0 hold squared residual norms. Each pass shifts them by one iteration
            // before the new rr is computed.
            double rr = norm_f;             // norm (r_i)
            double r1 = norm_f;             // norm (r_i-1)
            double r0 = norm_f;             // norm (r_i-2)
            // eps2 is |f|, the scale that makes every reported and tested error relative.
            double eps2 = Math.Sqrt(norm_f);// |f|
            double eps1 = eps2;             // norm  approximate r1
            double coeff1 = 0.0;            // d_i = r_i-1 + coefi * d_i-1
            double coeff2 = 0.0;            // u = u + coef2 * d

            // minimal error between displayed values
            double screen_min = double.MaxValue;

            // required error
            ReportStatus(str_required_err, eps);

            // main loop 
            while (count_it < iter && norm_f != 0.0)
            {
                count_it++;

                // define residuum 2 times ago as residuum from last iteration
                r0 = r1;
                // define last residuum
                r1 = rr;

                // display relative error
                if (eps1 < screen_min)
                    screen_min = eps1;


                // main loop can be canceled by user
                if (count_it % 25 == 0)
                    StopIfCancelByUser();
                // Every 50 iterations this reports the best relative error seen in that window,
                // then resets the window.
                if (count_it % 50 == 0)
                {
                    ReportStatus(str_it_number, count_it);
                    ReportStatus(str_achieved_err, (screen_min / eps2));
                    screen_min = double.MaxValue;
                }


                // Order matters. First the new direction g, then y = K*g, then step = r1/(g.y),
                // then U and v are updated, and only then is the new rr taken from the updated v.
                CGP_method_v_(total_dofs, v, g, count_it, r1, r0, ref coeff1);
                multiplication_K_v(total_dofs, g, y);
                CGP_method_dot_product_vv(total_dofs, g, y, r1, out coeff2);
                CGP_method_vectors(U, total_dofs, v, g, y, coeff2);
                CGP_method_vector_norm(total_dofs, v, out rr);
                eps1 = Math.Sqrt(rr);
                // Stops when |r| < eps*|f|. For example, |f| = 200 and eps = 1e-6 stop once |r|
                // drops below 2e-4.
                if (eps1 < (eps * eps2))
                {
                    ReportStatus(str_achieved_err, (eps1 / eps2));
                    break;      // achive needed error
                }
            }     // while (count_it < iter)

            // achieved iterations
            ReportStatus(str_achieved_it, count_it);

            // Equals iter when the tolerance was never reached.
            return count_it;

        }     // CGP_solver(...)


        /// <summary>
        /// module of CGP_method for vector
        /// </summary>
        /// <param name="number_dofs"> number of degrees of freedom </param>
        /// <param name="vector"> vector </param>
        /// <param name="result"> result = |v|^2 </param>
        private static void CGP_method_vector_norm(int number_dofs, FemVector vector, out double result)
        {
            // Squared norm; the caller takes the square root where needed.
            result = 0.0;
            for (int i = 1; i <= number_dofs; i++)
            {
                result = result + vector[i] * vector[i];
            }     // for
        }     // CGP_method_vector_norm(...)

        /// <summary>
        /// copy of force into vector, result = result + |v|^2
        /// </summary>
        /// <param name="force"> force </param>
        /// <param name="number_dofs"> number of degrees of freedom </param>
        /// <param name="vector"> vector </param>
        /// <param name="result"> result = result + |v|^2 </param>
        private static void CGP_method_vector_norm(FemVector force, int number_dofs, FemVector vector, ref double result)
        {
            // Overwrites vector with force and adds |force|^2 to result, so result must start at
            // 0.0 for a plain norm.
            for (int i = 1; i <= number_dofs; i++)
            {
                vector[i] = force[i];
                result = result + vector[i] * vector[i];
            }     // for
        }     // CGP_method_vector_norm(...)

        /// <summary>
        /// F.eq. u = u + coef * d, v = v - coef * K * d
        /// </summary>
        /// <param name="displacement"> u </param>
        /// <param name="number_dofs"> controled number of dofs </param>
        /// <param name="vector"> v </param>
        /// <param name="distance"> d </param>
        /// <param name="directive"> K * d </param>
        private static void CGP_method_vectors(FemVector displacement, int number_dofs, FemVector vector, FemVector distance, FemVector directive, double coeff)
        {
            // Updates u by coeff*d and the residual by -coeff*K*d in a single pass over one-based
            // indices 1..number_dofs.
            for (int i = 1; i <= number_dofs; i++)
            {
                displacement[i] = displacement[i] + coeff * distance[i];
                vector[i] = vector[i] - coeff * directive[i];
            }     // for i
        }     // CGP_method_vectors(...)

        /// <summary>
        /// module of CGP_method for vector
        /// </summary>
        /// <param name="number_dofs"> number of degrees of freedom </param>
        /// <param name="first_vector"> first vector </param>
        /// <param name="second_vector"> second vector </param>
        /// <param name="first_norm"> numerator </param>
        /// <param name="second_norm"> result = first_norm / (first_vector . second_vector) </param>
        private static void CGP_method_dot_product_vv(int number_dofs, FemVector first_vector, FemVector second_vector, double first_norm, out double second_norm)
        {
            second_norm = 0.0;
            for (int i = 1; i <= number_dofs; i++)
            {
                second_norm = second_norm + first_vector[i] * second_vector[i];
            }     // for
            // Returns first_norm/(a.b). A zero dot product yields infinity or NaN under
            // floating-point rules.
            second_norm = first_norm / second_norm;

        }     // CGP_method_dot_product_vv(...)

        /// <summary>
        /// distance = K * vector
        /// </summary>
        /// <param name="number_dofs"> number of degrees of freedom </param>
        /// <param name="vector"> vector </param>
        /// <param name="distance"> distance </param>
        private void multiplication_K_v(int number_dofs, FemVector vector, FemVector distance)
        {
            double sum;
            for (int row = 1; row <= number_dofs; row++)
            {
                // Goes through the private one-based row indexer.
                RowDictionary kk_row = this[row];
                sum = 0;

                // Visits only stored entries. Each key is a one-based column index into vector.
                foreach (KeyValuePair<int, double> col_val in kk_row)
                    sum += col_val.Value * vector[col_val.Key];

                distance[row] = sum;
            }     // for i
        }     // multiplication_K_v(...)

        /// <summary>
        /// directive vector for next iteration
        /// </summary>
        /// <param name="number_dofs"> number of degrees of freedom </param>
        /// <param name="externsl_force"> residuum </param>
        /// <param name="vector"> directive vector </param>
        private static void CGP_method_v_(int number_dofs, FemVector externsl_force, FemVector vector, int counter, double coef1, double coef2, ref double coef21)
        {
            // At counter 1 the direction starts as a plain copy of the residual. On every other
            // call it is residual + (coef1/coef2) * old direction.
            if (counter == 1)
            {
                for (int i = 1; i <= number_dofs; i++)
                {
                    vector[i] = externsl_force[i];
                }     // for i
                return;
            }     // if

            // The ratio is also handed back through coef21. For example, coef1 = 4 and coef2 = 16
            // give 0.25.
            coef21 = coef1 / coef2;
            for (int i = 1; i <= number_dofs; i++)
            {
                vector[i] = externsl_force[i] + coef21 * vector[i];
            }     // for i

        }     // CGP_method_v_(...)

        #endregion
        #region Class functions - other functions

        /// <summary>
        /// set element specified by i, j
        /// </summary>
        /// <param name="i"> row </param>
        /// <param name="j"> column </param>
        /// <param name="value"> value </param>
        private void SetElement(int i, int j, double value)
        {
            // Row i is one-based; column j is the dictionary key as given.
            RowDictionary k = ck[i - 1];

            // Writing 0 removes an existing key, so entries set through this path are never stored
            // as zero.
            if (k.ContainsKey(j))
            {
                // the value exist - rewrite the existent value
                if (value != 0)
                    k[j] = value;
                else
                    k.Remove(j);
            }
            else
            {
                // the value doesn't exist 
                if (value != 0)
                {
                    // write new value
                    k.Add(j, value);
                }    // if (value)

            }    // if (k.ContainsKey(j))

        }     // SetElement(...)

        /// <summary>
        /// return value of stiffness matrix
        /// </summary>
        /// <param name="i"> index of row </param>
        /// <param name="j"> index of cloumn </param>
        /// <returns> cij </returns>
        private double GetElement(int i, int j)
        {
            return ck[i - 1].GetElement(j);
        }     // GetElement()



        /// <summary>
        /// return True if value of [i,j] exists
        /// </summary>
        /// <param name="i"> index of row </param>
        /// <param name="j"> index of cloumn </param>
        /// <returns> cij </returns>
        private bool ExistElement(int i, int j)
        {
            // Is true only for a stored key with a non-zero value.
            return ck[i - 1].IsExistElement(j);

        }     // ExistElement()

        /// <summary>
        /// return row with index i
        /// </summary>
        private RowDictionary this[int i]
        {
            get
            {
                // One-based row; returns the live dictionary, not a copy.
                return ck[i - 1];
            }     // get
        }     // this[i]

        #endregion

    }     // class StiffnessMatrixDIC

}     // namespace DraraLio.FemMath
