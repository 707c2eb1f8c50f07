/*
 * Holds roof surface data grouped by story: each story lists roofs, each roof lists surfaces, and
 * each surface lists its holes, which are surfaces too and so carry the same area values and
 * bitmap slots. Each surface also keeps four bitmaps through get-or-set methods: passing a bitmap
 * stores it and returns null, and passing null returns the stored one.
 */
using System.Collections.Generic;
using System.Drawing;

namespace Brivelin.AECPlus.IxreTia
{
    #region Class ValueSurStory

    //------------------------------------------------
    // 屋根の合計（入力データの段数分存在する）
    public class ValueSurStory
    {
        public string name = "";                        // データ段の名称
        public List<ValueSurRoof> roofs = new List<ValueSurRoof>(); // データ段の中の屋根

        public ValueSurStory(string name) => this.name = name;
    }

    //------------------------------------------------
    // 個々の屋根
    public class ValueSurRoof
    {
        public string name = "";                        // 屋根の名称
        public string story = "";                       // 属している段
        public List<ValueSurCommon> surfaces = new List<ValueSurCommon>();

        public ValueSurRoof(string name, string story)
        { this.name = name; this.story = story; }
    }

    //------------------------------------------------
    // 個々の面
    public class ValueSurCommon
    {
        public string name = "";                  // 面の名称
        public string parent = "";                // 親面の名称
        public string comment = "";               // 面のコメント

        public double valCompArea;                // 計画床面積の値(m2)
        public double valInnrArea;                // 軒裏面積の値(m2)
        public double valOutrArea;                // 外周長さの値(m2)

        public List<ValueSurHole> holes = new List<ValueSurHole>();

        /// <summary>
        /// All four slots start null, so reading one before anything is stored returns null.
        /// </summary>
        private Bitmap L = null, F = null, U = null, P = null; // 形参リレー用

        public ValueSurCommon(string name) => this.name = name;

        //--------------------------引数リレー 関係処理
        public Bitmap BitmapMainView(Bitmap bmp)
        {
            // A null argument is the read path, so passing null reads the slot and never clears
            // it.
            if (bmp == null) return L;
            // A new bitmap replaces the previous reference in this slot.
            L = bmp;
            return null;
        }
        public Bitmap BitmapCompArea(Bitmap bmp)
        {
            if (bmp == null) return F;
            F = bmp;
            return null;
        }
        public Bitmap BitmapOutrArea(Bitmap bmp)
        {
            // Each method has its own slot, so bitmaps stored through different methods never
            // overwrite each other.
            if (bmp == null) return P;
            P = bmp;
            return null;
        }
        public Bitmap BitmapInnrArea(Bitmap bmp)
        {
            if (bmp == null) return U;
            U = bmp;
            return null;
        }
    }

    //------------------------------------------------
    // 開口部の構成
    public class ValueSurHole : ValueSurCommon
    {
        /// <summary>
        /// A hole inherits every field, including its own holes list, which starts empty.
        /// </summary>
        public ValueSurHole(string name) : base(name) { }
    }
    #endregion
}
