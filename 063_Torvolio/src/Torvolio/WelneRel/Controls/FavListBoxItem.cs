using System;
using System.Drawing;
using Torvolio.PrilaZo;
using ResourceHelper = Torvolio.CyGUI.ResourceHelper;

namespace Torvolio.WelneRel.Controls
{
    /// <summary>
    /// Hält die Informationen eines Eintrags in <see cref="FavListBox"/> vor.
    /// </summary>
    public class FavListBoxItem
    {
        /// <summary>
        /// One bitmap is shared by all items and must not be disposed by any single item.
        /// </summary>
        private static readonly Image imgFavPath = ResourceHelper.LoadBitmap("imgFavPath16");

        private readonly string favPath;

        /// <summary>
        ///  Konstruktor von <see cref="FavListBoxItem"/>
        /// </summary>
        /// <param name="favPath">Favoritenpfad. Darf nicht null sein.</param>
        public FavListBoxItem(string favPath)
        {
            // Empty paths are rejected as well as null ones.
            if (String.IsNullOrEmpty(favPath))
            {
                throw new BaseArgumentNullException("favPath");
            }

            this.favPath = favPath;
        }

        /// <summary>
        /// Gibt den Favoritenpfad des items.
        /// </summary>
        public string ItemPath
        {
            get
            {
                return this.favPath;
            }
        }

        /// <summary>
        /// Gibt das Bild des Items.
        /// </summary>
        public Image ItemImage
        {
            get
            {
                return imgFavPath;
            }
        }
    }
}
