/*
 * Holds the report values of one named roof surface: three area numbers, a list of holes and four
 * bitmaps. Each Bitmap method is a combined getter and setter that picks its action by whether the
 * argument is null.
 */
namespace FenviVan.MelvaTix.IxreTia
{
    using System.Collections.Generic;
    using System.Drawing;

    public class ValueSurCommon
    {
        private Bitmap mBmpMainView;
        private Bitmap mBmpCompArea;
        private Bitmap mBmpInnrArea;
        private Bitmap mBmpOutrArea;
        public string name = "";
        public string parent = "";
        public string comment = "";
        public double valCompArea;
        public double valInnrArea;
        public double valOutrArea;
        /// <summary>
        /// Starts as an empty list in the constructor.
        /// </summary>
        public List<ValueSurHole> holes;

        public ValueSurCommon(string name)
        {
            this.holes = new List<ValueSurHole>();
            this.name = name;
        }

        /// <summary>
        /// Passing a bitmap stores it and returns null, while passing null returns the stored
        /// bitmap. A stored bitmap therefore cannot be cleared through this method, and the other
        /// three Bitmap methods follow the same rule.
        /// </summary>
        public Bitmap BitmapMainView(Bitmap bmp)
        {
            if (bmp == null)
            {
                return this.mBmpMainView;
            }
            this.mBmpMainView = bmp;
            return null;
        }

        public Bitmap BitmapCompArea(Bitmap bmp)
        {
            if (bmp == null)
            {
                return this.mBmpCompArea;
            }
            this.mBmpCompArea = bmp;
            return null;
        }

        public Bitmap BitmapOutrArea(Bitmap bmp)
        {
            if (bmp == null)
            {
                return this.mBmpOutrArea;
            }
            this.mBmpOutrArea = bmp;
            return null;
        }

        public Bitmap BitmapInnrArea(Bitmap bmp)
        {
            if (bmp == null)
            {
                return this.mBmpInnrArea;
            }
            this.mBmpInnrArea = bmp;
            return null;
        }
    }
}
