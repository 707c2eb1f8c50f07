/*
 * Groups a facade's wall infos with a bitmap and a name. The copy constructor gives the copy its
 * own bitmap and list, while the FacadeWallInfo items stay shared with the source.
 */
using System.Collections.Generic;
using System.Drawing;

namespace Torvolio.PlugIns.QuantitySurvey.Facade
{
    public class FacadeWallInfoCollection
    {
        public FacadeWallInfoCollection()
        {
            // The defaults avoid nulls: an empty list, a 1 by 1 bitmap and an empty name.
            this.FacadeWallInfos = new List<FacadeWallInfo>();
            this.FacadeBitmap = new Bitmap(1, 1);
            this.FacadeName = string.Empty;
        }

        public FacadeWallInfoCollection(FacadeWallInfoCollection facadeWallInfoCollection)
        {
            this.FacadeBitmap = new Bitmap(facadeWallInfoCollection.FacadeBitmap);
            this.FacadeWallInfos = new List<FacadeWallInfo>(facadeWallInfoCollection.FacadeWallInfos);
            this.FacadeName = facadeWallInfoCollection.FacadeName;
        }

        public List<FacadeWallInfo> FacadeWallInfos { get; set; }
        public Bitmap FacadeBitmap { get; set; }
        public string FacadeName { get; set; }
    }
}
