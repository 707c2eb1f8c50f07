using System;
using System.Runtime.Serialization;

namespace DraraLio.FemMath
{
    /// <summary>
    /// Класс FemMatrix - описывает матрицу прямоугольного типа и
    /// реализует основные операции с ней (сложение, вычитание,
    /// умножение, извлечения строк и столбцов)
    /// </summary>
    [Serializable]
    public class FemMatrix : ISerializable, ICloneable
    {
        #region fields
        //строки
        private int rows;
        //столбцы
        private int columns;
        //поле
        private double[] fld;
        #endregion fields
        #region constructors
        /// <summary>
        /// Инициаллизирует поле и определяет размерность
        /// </summary>
        /// <param name="rows">строки</param>
        /// <param name="columns">столбцы</param>
        public FemMatrix(int rows, int columns)
        {
            // The storage is sized only after both dimensions are set, because Init reads rows and
            // columns.
            this.rows = rows;
            this.columns = columns;
            Init();
        }

        /// <summary>
        /// Инициаллизирует поле, определяет размерность и заполняет все поле
        /// fillValue
        /// </summary>
        /// <param name="rows">строки</param>
        /// <param name="columns">столбцы</param>
        /// <param name="fillValue">заполняющий элемент</param>
        public FemMatrix(int rows, int columns, Double fillValue)
        {
            this.rows = rows;
            this.columns = columns;
            Init(fillValue);
        }

        /// <summary>
        /// Conctruction for clone
        /// </summary>
        /// <param name="src"></param>
        public FemMatrix(FemMatrix src)
        {
            // A null source leaves rows and columns at 0 and fld null, so Fill and the indexer
            // then throw on that instance.
            if (src == null) return;
            rows = src.rows;
            columns = src.columns;
            Init();
            // Copies element by element into a newly allocated array, so the clone shares no
            // storage with the source.
            for (int k = 0; k < src.fld.Length; k++)
                fld[k] = src.fld[k];
        }
        /// <summary>
        /// для сериализации
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        public FemMatrix(SerializationInfo info, StreamingContext context)
        {
            // The keys must match the names written in GetObjectData. fld is taken as stored and
            // is not checked against rows * columns.
            this.rows = (int)info.GetValue("rows", typeof(int));
            this.columns = (int)info.GetValue("columns", typeof(int));
            fld = (double[])info.GetValue("fld", typeof(double[]));
        }
        #endregion constructors
        /// <summary>
        /// количество строк
        /// </summary>
        public int Rows 
        {
            get { return rows; }
        }
        /// <summary>
        /// количество столбцов
        /// </summary>
        public int Columns
        {
            get { return columns; }
        }
        #region ICloneable Members

        /// <summary>
        /// Создает копию матрицы
        /// </summary>
        /// <returns>копия</returns>
        public object Clone()
        {
            return new FemMatrix(this);
        }

        #endregion

        #region ISerializable Members
        /// <summary>
        /// GetObjectData для сериализации
        /// </summary>
        /// <param name="info">info</param>
        /// <param name="context">context</param>
        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // These three keys are the whole serialized state and are read back by the
            // SerializationInfo constructor.
            info.AddValue("rows", rows);
            info.AddValue("columns", columns);
            info.AddValue("fld", fld);
        }

        #endregion

        #region indexer
        /// <summary>
        /// Доступ к элементам матрицы
        /// </summary>
        /// <param name="i">строка</param>
        /// <param name="j">столбец</param>
        public double this[int i,int j]
        {
            // Indices are 1-based and storage is row-major. In a 3x4 matrix, element [2,3] is at
            // (2-1)*4 + (3-1) = 6. No bounds check is made against rows or columns, so a column
            // index past the row end reads into the next row.
            get { return fld[(i-1)*columns+(j-1)]; }
            set { fld[(i-1)*columns+(j-1)] = value; }
        }
        #endregion indexer
        /// <summary>
        /// Создать новую размерность (старое поле удаляется)
        /// </summary>
        /// <param name="rows">строки</param>
        /// <param name="columns">столбцы</param>
        public void InitOrder(int rows, int columns)
        {
            // Sizes are assigned before Init, which allocates from them. The old contents are
            // discarded and the new field is all zeros.
            this.rows = rows;
            this.columns = columns;
            Init();
        }
        private void Init()
        {
            // With a zero or negative size no array is allocated and fld keeps its previous value,
            // which is null in a new instance.
            if (rows * columns < 1)
                return;
            // A new double[] is already zero, so the loop below only restates that.
            fld = new double[rows*columns];
            for (int i = 0; i < fld.Length; i++)
                fld[i] = 0.0;
        }
        private void Init(Double val) 
        {
            // Same size rule as Init(): an empty size leaves fld untouched, and no fill value is
            // written.
            if (rows * columns < 1)
                return;
            fld = new double[rows * columns];
            for (int i = 0; i < fld.Length; i++)
                fld[i] = val;
        }
        /// <summary>
        /// Fill - Заполняет поле значением val
        /// </summary>
        public void Fill(double val)
        {
            // Needs fld to be allocated. If the matrix was created with a zero size, this throws.
            for (int i = 0; i < fld.Length; i++)
                fld[i] = val;
        }

        /// <summary>
        /// Trace - проход по элементам матрицы (без вывода)
        /// </summary>
        public void Trace() {
            for (int i = 1; i <= rows; i++)
            {
                for (int j = 1; j <= columns; j++)
                {
                }
            }
        }
        /// <summary>
        /// GetRowVector - Получение строки с индексом rows
        /// </summary>
        /// <param name="row">индекс строки</param>
        /// <returns></returns>
        public FemVector GetRowVector(int row)
        {
            // The result is 1-based like the matrix. row must be in 1..rows.
            FemVector vl = new FemVector(columns);
            for (int i = 1; i <= columns; i++)
                vl[i] = this[row, i];
            return vl;
        }
        /// <summary>
        /// GetColumnVector - Получение столбца с индексом columns
        /// </summary>
        /// <param name="column">индекс столбца</param>
        /// <returns></returns>
        public FemVector GetColumnVector(int column)
        {
            // column must be in 1..columns, and the result has rows entries.
            FemVector vc = new FemVector(rows);
            for (int i = 1; i <= rows; i++)
                vc[i] = this[i, column];
            return vc;
        }
        /// <summary>
        /// Gets the area triangle.
        /// </summary>
        /// <param name="m">The m.</param>
        /// <param name="vnew">The vnew.</param>
        /// <returns></returns>
        internal static double GetAreaTriangle(FemMatrix m, FemVector vnew)
        {
            // матрица содержит данные по вершинам в глобальной 3 мерной 
            // системе координат. Причем в строках с n=1 по n=3 в формате x,y,z
            // vnew - координаты точки которая будет перенесена в точку (0,0,0)
            double area = 0;
            // Each row must be one vertex given as x, y, z. Any other column count is rejected
            // before any work is done.
            if (m.columns != 3)
                throw new Exception(A.OO.L(9032));

            FemVector vi_with_translate_xyz = new FemVector(0, 0, 0);
            // Subtracting vnew and then adding it back in the next line makes vstart equal to the
            // first vertex (up to rounding).
            FemVector vk_with_translate_xyz = FemVector.Subtract(new FemVector(m[1, 1], m[1, 2], m[1, 3]), vnew);
            FemVector vstart = FemVector.Addition(vk_with_translate_xyz, vnew);

            int row_count = m.rows;

            FemVector v1 = new FemVector(3);
            FemVector v2 = new FemVector(3);

            // Walks the closed polygon. The last vertex is paired with the first by wrapping k
            // back to 1. With fewer than 3 rows the edge terms cancel or vanish.
            for (int i = 1; i <= row_count; i++)
            {
                // внутренний цикл
                int k = i + 1;
                if (k > row_count)
                    k = 1;

                v1 = FemVector.Subtract(m.GetRowVector(i), vstart);
                v2 = FemVector.Subtract(m.GetRowVector(k), vstart);

                // The z component of v1 x v2, with both vectors taken from the first vertex, is
                // weighted by (v1.Z + 3*zref + v2.Z)/6, where zref is the z of
                // vk_with_translate_xyz. The sign is flipped on the next line, so
                // counter-clockwise order in x-y gives a negative contribution.
                double trianglepart = (v1.X * v2.Y - v1.Y * v2.X) * (v1.Z + 3.0 * vk_with_translate_xyz.Z + v2.Z) / 6.0;
                trianglepart = -trianglepart;
                area = area + trianglepart;
            }

            return area;
        }

        /// <summary>
        /// Gets the area.
        /// </summary>
        /// <param name="m">The m.</param>
        /// <returns></returns>
        internal static double GetArea(FemMatrix m)
        {
            // матрица содержит данные по вершинам в глобальной 3 мерной 
            // системе координат. Причем в строках с n=1 по n=3 в формате x,y,z
            double area = 0;
            // Same vertex layout as GetAreaTriangle: each row is x, y, z of one vertex, in order
            // around the polygon.
            if (m.columns != 3)
                throw new Exception(A.OO.L(9032));

            FemVector vc = new FemVector(0, 0, 0);
            // The first vertex is the reference point. The term for i = 1 has v1 = 0, so its cross
            // term is zero.
            FemVector vi = new FemVector(m[1, 1], m[1, 2], m[1, 3]);

            int row_count = m.rows;

            FemVector v1 = new FemVector(3);
            FemVector v2 = new FemVector(3);

            for (int i = 1; i <= row_count; i++)
            {
                // внутренний цикл
                int k = i + 1;
                if (k > row_count)
                    k = 1;

                // Edges are measured from the first vertex, so the sum is a fan of triangles
                // sharing that vertex.
                v1 = FemVector.Subtract(m.GetRowVector(i), vi);
                v2 = FemVector.Subtract(m.GetRowVector(k), vi);

                // Example in the plane z = 0 with vertices (0,0,0), (1,0,0), (0,1,0): every Z
                // weight is 0, so the result is 0. Only vertices with z away from the reference
                // plane add to the sum.
                double trianglepart = (v1.X * v2.Y - v1.Y * v2.X) * (v1.Z + 3.0 * vi.Z + v2.Z) / 6.0;
                trianglepart = -trianglepart;
                area = area + trianglepart;
            }

            return area;
        }

        /// <summary>
        /// Когда площадь треугольника = 0 тогда выдаст эксепшн =((
        /// m - матрица данных
        /// vnew - координаты точки, которую пытаемся перенести в начало координат 
        /// дабы избежать деления на ноль (площадь треугольников = 0)!!
        /// </summary>
        /// <param name="m">The m.</param>
        /// <param name="vnew">The vnew.</param>
        /// <returns></returns>
        internal static FemVector GetGradientFromArea(FemMatrix m, FemVector vnew)
        {
            // матрица содержит данные по вершинам в глобальной 3 мерной 
            // системе координат. Причем в строках с n=1 по n=3 в формате x,y,z
            // vnew - координаты точки которая будет перенесена в точку (0,0,0)

            if (m.columns != 3)
                throw new Exception(A.OO.L(9032));

            // The gradient starts at zero and accumulates one term per polygon edge.
            FemVector gradient = new FemVector(0.0, 0.0, 0.0);
            // This is the first vertex shifted by vnew. Its components are used below as the
            // offset in the polynomial weights.
            FemVector vi_with_translate_xyz = FemVector.Subtract(new FemVector(m[1, 1], m[1, 2], m[1, 3]), vnew);
            // Adding vnew back restores the first vertex in global coordinates, and the edge
            // vectors below are measured from it.
            FemVector vk_with_translate_xyz = FemVector.Addition(vi_with_translate_xyz, vnew);
            int row_count = m.rows;

            FemVector v1 = new FemVector(3);
            FemVector v2 = new FemVector(3);

            // Same closed traversal as the area routines: the last vertex pairs with the first.
            for (int i = 1; i <= row_count; i++)
            {
                // внутренний цикл
                int k = i + 1;
                if (k > row_count)
                    k = 1;

                v1 = FemVector.Subtract(m.GetRowVector(i), vk_with_translate_xyz);
                v2 = FemVector.Subtract(m.GetRowVector(k), vk_with_translate_xyz);

                // Each component multiplies one component of v1 x v2 by a quadratic in the
                // matching coordinate, divided by 24. The "/ (1)" changes nothing. The offset term
                // enters as 6*c^2 + 4*c*(v1 + v2).
                gradient.X += -(1 / 24.0) / (1) * (v1.Y * v2.Z - v1.Z * v2.Y) *
                              (
                               v1.X * v1.X +
                               4.0 * vi_with_translate_xyz.X * v1.X +
                               v1.X * v2.X +
                               6.0 * vi_with_translate_xyz.X * vi_with_translate_xyz.X +
                               v2.X * v2.X +
                               4 * v2.X * vi_with_translate_xyz.X
                              );
                // The Y term uses the y component of v1 x v2 (v1.Z*v2.X - v1.X*v2.Z) together with
                // the Y coordinates.
                gradient.Y += -(1 / 24.0) / (1) * (v1.Z * v2.X - v1.X * v2.Z) *
                              (
                                6.0 * vi_with_translate_xyz.Y * vi_with_translate_xyz.Y +
                                4.0 * vi_with_translate_xyz.Y * v1.Y +
                                v1.Y * v1.Y +
                                4.0 * vi_with_translate_xyz.Y * v2.Y +
                                v1.Y * v2.Y +
                                v2.Y * v2.Y
                              );
                // The Z term uses the z component of v1 x v2, which is the same cross term the
                // area routines use.
                gradient.Z += -(1 / 24.0) / (1) * (v1.X * v2.Y - v1.Y * v2.X) *
                              (
                                6.0 * vi_with_translate_xyz.Z * vi_with_translate_xyz.Z +
                                4.0 * vi_with_translate_xyz.Z * v1.Z +
                                v1.Z * v1.Z +
                                4.0 * vi_with_translate_xyz.Z * v2.Z +
                                v1.Z * v2.Z +
                                v2.Z * v2.Z
                              );
            }

            return gradient;
        }


        /// <summary>
        /// Когда площадь треугольника = 0 тогда выдаст эксепшн =((
        /// m - матрица данных
        /// </summary>
        /// <param name="m">The m.</param>
        /// <returns></returns>
        internal static FemVector GetGradientFromArea(FemMatrix m)
        {
            // матрица содержит данные по вершинам в глобальной 3 мерной 
            // системе координат. Причем в строках с n=1 по n=3 в формате x,y,z

            if (m.columns != 3)
                throw new Exception(A.OO.L(9032));

            // Same sum as the vnew overload, with the first vertex used both as origin and as
            // offset.
            FemVector gradient = new FemVector(0.0, 0.0, 0.0);
            // vc is the first vertex. Its coordinates feed the 6*c^2 and 4*c terms directly, so
            // large absolute coordinates make those terms dominate.
            FemVector vc = new FemVector(m[1, 1], m[1, 2], m[1, 3]);
            int row_count = m.rows;

            FemVector v1 = new FemVector(3);
            FemVector v2 = new FemVector(3);

            for (int i = 1; i <= row_count; i++)
            {
                // внутренний цикл
                int k = i + 1;
                if (k > row_count)
                    k = 1;

                v1 = FemVector.Subtract(m.GetRowVector(i), vc);
                v2 = FemVector.Subtract(m.GetRowVector(k), vc);

                gradient.X += -(1 / 24.0) / (1) * (v1.Y * v2.Z - v1.Z * v2.Y) *
                              (
                               v1.X * v1.X +
                               4.0 * vc.X * v1.X +
                               v1.X * v2.X +
                               6.0 * vc.X * vc.X +
                               v2.X * v2.X +
                               4 * v2.X * vc.X
                              );
                gradient.Y += -(1 / 24.0) / (1) * (v1.Z * v2.X - v1.X * v2.Z) *
                              (
                                6.0 * vc.Y * vc.Y +
                                4.0 * vc.Y * v1.Y +
                                v1.Y * v1.Y +
                                4.0 * vc.Y * v2.Y +
                                v1.Y * v2.Y +
                                v2.Y * v2.Y
                              );
                gradient.Z += -(1 / 24.0) / (1) * (v1.X * v2.Y - v1.Y * v2.X) *
                              (
                                6.0 * vc.Z * vc.Z +
                                4.0 * vc.Z * v1.Z +
                                v1.Z * v1.Z +
                                4.0 * vc.Z * v2.Z +
                                v1.Z * v2.Z +
                                v2.Z * v2.Z
                              );
            }

            return gradient;
        }
    }
    /// <summary>
    /// FemVector - Класс векторов
    /// </summary>
    public class FemVector
    {
        #region fields
        //point for rotation etc..
        private Double[] fld;
        /// <summary>
        /// any object for use from any script
        /// </summary>
        public object tag = null;
        #endregion fields
        #region constructors
        /// <summary>
        /// Default Constructor
        /// </summary>
        public FemVector() { }
        /// <summary>
        /// FemVector
        /// </summary>
        /// <param name="l">Размерность вектора</param>
        public FemVector(int l)
        {
            // Allocates l zeros. A default-constructed vector has fld null, so IsEmpty and Count
            // are the only members that handle that state.
            Init(l);
        }
        /// <summary>
        /// FemVector
        /// </summary>
        /// <param name="src">Массив из которого создаётся вектор</param>
        public FemVector(Double[] src)
        {
            // Copies the values, so later changes to src do not reach the vector. A null src
            // throws here.
            Init(src.Length);
            for (int i = 0; i < src.Length; i++)
                fld[i] = src[i];
        }
        /// <summary>
        ///FemVector
        /// </summary>
        /// <param name="x">Значение в соотвествующей размерности </param>
        /// <param name="y">Значение в соотвествующей размерности </param>
        public FemVector(double x, double y)
        {
            Init(2);
            fld[0] = x;
            fld[1] = y;
        }
        /// <summary>
        ///FemVector
        /// </summary>
        /// <param name="x">Значение в соотвествующей размерности </param>
        /// <param name="y">Значение в соотвествующей размерности </param>
        /// <param name="z">Значение в соотвествующей размерности </param>
        public FemVector(double x, double y, double z)
        {
            Init(3);
            fld[0] = x;
            fld[1] = y;
            fld[2] = z;
        }

        /// <summary>
        /// FemVector - конструктор для клонирования
        /// </summary>
        /// <param name="src">что клонируем</param>
        public FemVector(FemVector src)
        {
            // Same deep copy as Clone(). The tag field is not carried over.
            Init(src.fld.Length);
            for (int i = 0; i < src.fld.Length; i++)
                fld[i] = src.fld[i];
        }
        #endregion constructors
        #region static functions
        /// <summary>
        /// DotProduct- Скалярное произведение двух векторов
        /// </summary>
        /// <param name="vl">первый вектор</param>
        /// <param name="vr">второй вектор</param>
        /// <returns></returns>
        public static double DotProduct(FemVector vl, FemVector vr)
        {
            // Reads only components 1 to 3 whatever the length. A 2-component vector throws, and
            // components past the third are ignored.
            double scalar = 0;
            scalar = scalar + vl[1] * vr[1];
            scalar = scalar + vl[2] * vr[2];
            scalar = scalar + vl[3] * vr[3];
            return scalar;
        } // DotProduct
        /// <summary>
        /// GetFld - возвращает поле вектора
        /// </summary>
        /// <returns>возвращает поле вектора</returns>
        public Double[] GetFld()
        {
            return fld;
        }
        /// <summary>
        /// CrossProduct - векторное произведение двух векторов
        /// </summary>
        /// <param name="vl">первый вектор</param>
        /// <param name="vr">второй вектор</param>
        /// <returns>результат</returns>
        public static FemVector CrossProduct(FemVector vl, FemVector vr)
        {
            // The result always has 3 components. Inputs need at least 3.
            FemVector v = new FemVector(3);
            v[1] = vl[2] * vr[3] - vl[3] * vr[2];
            v[2] = vl[3] * vr[1] - vl[1] * vr[3];
            v[3] = vl[1] * vr[2] - vl[2] * vr[1];
            return v;
        }
        /// <summary>
        /// distance from point to line page520
        /// </summary>
        /// <param name="lineP1"></param>
        /// <param name="lineP2"></param>
        /// <param name="point"></param>
        public static double GetDistanceTo(FemVector lineP1, FemVector lineP2,
                                        FemVector point)
        {
            //Vector d=point-Point + (point-Point)*d / |d|^2 *d
            Double u = lineP2.X - lineP1.X;
            Double v = lineP2.Y - lineP1.Y;
            Double w = lineP2.Z - lineP1.Z;
            double v2 = u * u + v * v + w * w;
            // Points closer than 1e-8 apart define no direction, so the call throws instead of
            // dividing by a near-zero length.
            if (v2 < 1e-16)
            {
                throw new InvalidOperationException(A.OO.L(9093));
            }
            // v2 is reused here as the line parameter t, which is not limited to 0..1, so the foot
            // may lie outside the segment.
            v2 = ((point.X - lineP1.X) * u + (point.Y - lineP1.Y) * v + (point.Z - lineP1.Z) * w) / v2;
            FemVector p = new FemVector(lineP1.X + v2 * u, lineP1.Y + v2 * v, lineP1.Z + v2 * w);
            return FemVector.Subtract(point, p).CalcLength();
        }

        /// <summary>
        ///ScalarTripleProduct - just simple! of 3 vectors a*(b x c)
        /// </summary>
        /// <param name="a"></param>
        /// <param name="b"></param>
        /// <param name="c"></param>
        /// <returns></returns>
        public static double ScalarTripleProduct(FemVector a, FemVector b, FemVector c)
        {
            return DotProduct(a, CrossProduct(b, c));
        }

        /// <summary>
        /// Пересекаются ли хоть где то прямые ?
        /// </summary>
        /// <param name="p1">Point1</param>
        /// <param name="p2">Point2</param>
        /// <param name="p3">Point3</param>
        /// <param name="p4">Point4</param>
        /// <returns></returns>
        public static FemVector InterSectionTwoLines(FemVector p1, FemVector p2,
                                        FemVector p3, FemVector p4)
        {
            //page 517
            FemVector d = FemVector.Subtract(p2, p1);
            // Both directions are normalized, so denom below is sin^2 of the angle between the
            // lines.
            FemVector u = FemVector.Subtract(p4, p3);
            FemVector v = d.Normalized();
            FemVector n = u.Normalized();
            FemVector cross = FemVector.CrossProduct(v, n);
            double denom = FemVector.DotProduct(cross, cross);
            // Lines within about 1e-5 rad of parallel (sin^2 < 1e-10) give null. Callers must
            // handle that.
            if (denom < 1e-10)
            {
                return null;
            }
            else
            {
                // num / denom is the distance along the unit direction v from p1, so the result
                // lies on the first line.
                double num = FemVector.ScalarTripleProduct(FemVector.Subtract(p3, p1),
                                                           n, cross);
                double u_ = (num / denom);
                // v came from Normalized() and is a private copy, so scaling it in place does not
                // change d or the inputs.
                v.MultWithScalar(u_);
                return FemVector.Addition(p1, v);
            }
        }
        #endregion static functions
        #region other functions
        /// <summary>
        /// Нормализует вектор
        /// </summary>
        /// <returns>длина вектора до нормализации</returns>
        public double Normalize()
        {
            double l = CalcLength();
            // A vector whose length CalcLength reports as 0 is left unchanged, and 0 is returned
            // instead of dividing by it.
            if (l > 1e-20)
            {
                double negl = 1 / l;
                for (int i = 0; i < fld.Length; i++)
                    fld[i] = fld[i] * negl;
            }
            return l;
        }
        /// <summary>
        /// Возвращает нормализованную копию, не изменяя исходный вектор
        /// </summary>
        /// <returns></returns>
        public FemVector Normalized()
        {
            // Works on a copy, so this vector keeps its values.
            FemVector v = new FemVector(this);
            v.Normalize();
            return v;
        }

        //distance from point to plane
        /// <summary>
        /// ((point - planeP0) * n) / (n * n); для единичной нормали - расстояние со знаком
        /// </summary>
        /// <param name="planeP0"></param>
        /// <param name="planeNormal"></param>
        /// <param name="point"></param>
        public static double GetDistancePlanePoint(FemVector planeP0,
                                        FemVector planeNormal, FemVector point)
        {
            // Example: plane through (0,0,0) with normal (0,0,2) and point (0,0,3) gives d1 = 6,
            // d2 = 4, result 1.5. This equals the signed distance only when the normal has length
            // 1.
            double d1 = FemVector.DotProduct(FemVector.Subtract(point, planeP0), planeNormal);
            double d2 = FemVector.DotProduct(planeNormal, planeNormal);
            // A normal of near-zero length defines no plane, and 0 is returned instead of
            // throwing.
            if (Math.Abs(d2) < 1e-10)
            {
                return 0;
            }
            return d1 / d2;
        }
        /// <summary>
        /// ToString
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // Each value is followed by a space, including the last. An empty vector gives "".
            // Formatting follows the current culture.
            string s = "";
            for (int i = 0; i < fld.Length; i++)
            {
                s += fld[i].ToString();
                s += " ";
            }
            return s;
        }
        /// <summary>
        /// CreateMiddel - Середина между двух векторов
        /// </summary>
        /// <param name="n"></param>
        /// <returns></returns>
        public FemVector CreateMiddel(FemVector n)
        {
            // The result takes its length from n but the loop runs over this vector, so n must be
            // at least as long as this.
            FemVector res = new FemVector(n.fld.Length);
            for (int i = 0; i < fld.Length; i++)
                res.fld[i] = (fld[i] + n.fld[i]) * 0.5;
            return res;
        }
        /// <summary>
        /// Евклидова метрика расстояния между точками
        /// </summary>
        /// <param name="n2"></param>
        /// <returns></returns>
        public double DistanceTo(FemVector n2)
        {
            double Dist2 = 0.0;
            // Runs over this vector's length. n2 must have at least as many components.
            for (int i = 0; i < fld.Length; i++)
            {
                double d = n2.fld[i] - fld[i];
                Dist2 += d * d;
            }
            return Math.Sqrt(Dist2);
        }
        /// <summary>
        /// Вычитание двух векторов
        /// </summary>
        /// <param name="a"></param>
        /// <param name="b"></param>
        /// <returns></returns>
        public static FemVector Subtract(FemVector a, FemVector b)
        {
            // The result length comes from a, and b must have at least that many components.
            // Neither input is modified.
            FemVector res = new FemVector(a.fld.Length);
            for (int i = 0; i < a.fld.Length; i++)
                res.fld[i] = a.fld[i] - b.fld[i];
            return res;
        }
        /// <summary>
        /// Сложение двух векторов
        /// </summary>
        /// <param name="a"></param>
        /// <param name="b"></param>
        /// <returns></returns>
        public static FemVector Addition(FemVector a, FemVector b)
        {
            // The length comes from a. The instance overload below uses b's length instead.
            FemVector res = new FemVector(a.fld.Length);
            for (int i = 0; i < a.fld.Length; i++)
                res.fld[i] = a.fld[i] + b.fld[i];
            return res;
        }
        /// <summary>
        /// Сложение этого вектора с вектором b
        /// </summary>
        /// <param name="b"></param>
        public void Addition(FemVector b)
        {
            // Adds in place over b's length. This vector must be at least that long.
            for (int i = 0; i < b.fld.Length; i++)
                fld[i] += b.fld[i];
        }
        /// <summary>
        /// CalcLength - Вычисление длины вектора
        /// </summary>
        /// <returns></returns>
        public double CalcLength()
        {
            double Sum = 0.0;
            for (int i = 0; i < fld.Length; i++)
                Sum += fld[i] * fld[i];
            // Sums of squares at or below 1e-20 (length about 1e-10) are reported as exactly 0.
            // Normalize relies on this to skip tiny vectors.
            return Sum > 1e-20 ? Math.Sqrt(Sum) : 0;
        }
        /// <summary>
        /// Создает копию текущего вектора
        /// </summary>
        /// <returns></returns>
        public FemVector Clone()
        {
            // Same deep copy as the copy constructor. tag is not copied.
            FemVector v = new FemVector(fld.Length);
            for (int i = 0; i < fld.Length; i++)
                v.fld[i] = fld[i];
            return v;
        }
        /// <summary>
        /// Деструктор
        /// </summary>
        ~FemVector()
        {
            // Only drops the reference. The array is reclaimed by the collector either way.
            fld = null;
        }

        #endregion other functions
        #region inner function
        /// <summary>
        /// Инициаллизация вектора
        /// </summary>
        /// <param name="l">Размерность вектора</param>
        public void Init(int l)
        {
            fld = new double[l];
        }
        /// <summary>
        /// Заполнение нулями
        /// </summary>
        public void fill_zero()
        {
            for (int i = 0; i < fld.Length; i++)
                fld[i] = 0;
        }
        /// <summary>
        /// Заполнение value
        /// </summary>
        /// <param name="val">Значение</param>
        public void fill(double val)
        {
            for (int i = 0; i < fld.Length; i++)
                fld[i] = val;
        }
        #endregion inner function
        #region properties
        /// <summary>
        /// Доступ к элементу вектора по номеру
        /// </summary>
        /// <param name="i">Номер</param>
        public double this[int i]
        {
            // 1-based: this[1] is fld[0]. Index 0 throws.
            get { return fld[i - 1]; }
            set { fld[i - 1] = value; }
        }
        /// <summary>
        /// X чаще всего используется
        /// </summary>
        public Double X
        {
            // X, Y and Z map to indices 0, 1 and 2, and need at least that many components.
            get { return fld[0]; }
            set { fld[0] = value; }
        }
        /// <summary>
        /// Y чаще всего используется
        /// </summary>
        public Double Y
        {
            get { return fld[1]; }
            set { fld[1] = value; }
        }
        /// <summary>
        /// Z чаще всего используется
        /// </summary>
        public Double Z
        {
            get { return fld[2]; }
            set { fld[2] = value; }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is empty.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance is empty; otherwise, <c>false</c>.
        /// </value>
        public bool IsEmpty { get { if (fld == null) return true; return false; } }

        /// <summary>
        /// Gets the count.
        /// </summary>
        /// <value>
        /// The count.
        /// </value>
        public int Count { get { if (fld == null) return 0; return fld.Length; } }

        #endregion properties

        /// <summary>
        /// Умножение вектора на скаляр
        /// </summary>
        /// <param name="val">множитель</param>
        public void MultWithScalar(double val)
        {
            // Scales in place. An empty vector stays empty.
            for (int i = 0; i < fld.Length; i++)
                fld[i] = fld[i] * val;
        }

    }//class
}//namespace
