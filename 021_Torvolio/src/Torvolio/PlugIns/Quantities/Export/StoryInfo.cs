/*
 * Captures a story's name, area and volume with their formulas when constructed, and holds the
 * RoomInfo objects that callers add to RoomListDin277. Missing results become 0 and empty
 * formulas, so the formula strings start out non-null. The sum properties are computed from the
 * current list on each read. SumA, SumB and SumC add up DIN 277 room areas by boundary type, and
 * NetRoomVolume adds the DIN 277 volumes of all listed rooms.
 */
using System.Collections.Generic;


using Torvolio.PlugIns.Quantities.Export;
using Infragistics.Win.UltraWinTree;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;

using Torvolio.CyCore;
using Torvolio.CyCore.Quantities;

namespace Torvolio.PlugIns.Quantities.Export
{
    public class StoryInfo
    {
        private string name;
        private string areaFormula;
        private double area;
        private readonly double volume;

        private string volumeFormula;

        /// <summary>
        /// Starts empty and the constructor never fills it; the setter replaces the list object.
        /// </summary>
        private List<RoomInfo> roomListDin277 = new List<RoomInfo>();

        public StoryInfo(BStory story)
        {
            AreaResult result = 
                story.GetAreaResult();
            this.name = story.Props.ObjectName;
            // A formula is kept only when both the result and its Formula are non-null.
            if (result != null && result.Formula != null)
            {
                this.areaFormula = result.Formula;
            }
            else
            {
                this.areaFormula = string.Empty;
            }

            if (result != null)
            {
                this.area = result.Area;
            }
            else
            {
                this.area = 0;
            }

            VolumeResult volumeResult =
                story.GetVolumeResult();
            // The volume comes from the result's solid, so a result without a solid leaves the
            // volume at 0 and the formula empty, even if the result has a formula.
            if (volumeResult != null && volumeResult.Solid != null)
            {
                this.volume = volumeResult.Solid.Volume();
                this.volumeFormula = volumeResult.Formula ?? string.Empty;
            }
            else
            {
                this.volumeFormula = string.Empty;
            }
        }

        public string Name
        {
            get
            {
                return this.name;
            }
            set
            {
                this.name = value;
            }
        }

        public string AreaFormula
        {
            get
            {
                return this.areaFormula;
            }
            set
            {
                this.areaFormula = value;
            }
        }

        public double Area
        {
            get
            {
                return this.area;
            }
            set
            {
                this.area = value;
            }
        }

        public List<RoomInfo> RoomListDin277
        {
            get
            {
                return this.roomListDin277;
            }
            set
            {
                this.roomListDin277 = value;
            }
        }
        
        /// <summary>
        /// The three boundary sums test distinct Bounds values, so a room counts toward at most one
        /// of them. For rooms Enclosed 12, Enclosed 8 and Shown 5, SumA is 20, SumB is 5 and SumC
        /// is 0.
        /// </summary>
        public double SumA
        {
            get
            {
                double sum = 0;
                foreach (RoomInfo roomInfo in this.roomListDin277)
                {
                    if (roomInfo.Bounds == RoomAreaProperties.BoundaryType.Enclosed)
                    {
                        sum += roomInfo.AreaDin277;
                    }
                }
                return sum;
            }
        }
        public double SumB
        {
            get
            {
                double sum = 0;
                foreach (RoomInfo roomInfo in this.roomListDin277)
                {
                    if (roomInfo.Bounds == RoomAreaProperties.BoundaryType.Shown)
                    {
                        sum += roomInfo.AreaDin277;
                    }
                }
                return sum;
            }
        }
        public double SumC
        {
            get
            {
                double sum = 0;
                foreach (RoomInfo roomInfo in this.roomListDin277)
                {
                    if (roomInfo.Bounds == RoomAreaProperties.BoundaryType.Unbounded)
                    {
                        sum += roomInfo.AreaDin277;
                    }
                }
                return sum;
            }
        }

        public double Volume
        {
            get
            {
                return this.volume;
            }
        }

        public string VolumeFormula
        {
            get
            {
                // Longer formulas are cut to their first 1750 characters, the same limit RoomInfo
                // uses.
                if (this.volumeFormula.Length > 1750)
                    return this.volumeFormula.Substring(0, 1750);

                return this.volumeFormula;
            }
            set
            {
                this.volumeFormula = value;
            }
        }
        
        /// <summary>
        /// Unlike the area sums, this includes every listed room regardless of its Bounds.
        /// </summary>
        public double NetRoomVolume
        {
            get
            {
                double sum = 0;
                foreach (RoomInfo roomInfo in this.roomListDin277)
                {
                    sum += roomInfo.VolumeDin277;
                }
                return sum;
            }
        }

    }
}
