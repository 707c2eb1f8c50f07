/*
 * Captures a room's floor, DIN 277 and WoFlV areas with their formulas, its contour and DIN 277
 * volumes, its boundary type, localized room type and name. All of these are read once in the
 * constructor, so afterwards the values no longer follow the room. Every property has a setter,
 * and StoryInfo reads these objects for its sums. The formula getters hide null as an empty
 * string, except AreaFormulaDin277.
 */
using Infragistics.Win.UltraWinTree;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;

using Torvolio.CyCore;
using Torvolio.CyCore.Quantities;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.PlugIns.Quantities.Export
{
    public class RoomInfo
    {
        private string areaFormulaFloor;
        private double areaFloor;
        private string name;
        private double wallArea;
        private RoomAreaProperties.BoundaryType bounds;
        private string roomType;
        private double areaWoFlV;

        private double areaDin277;
        private double volumeDin277;

        private double volumeContour;
        private string areaFormulaDin277;
        private string areaFormulaWoFlV;
        private string volumeFormulaDin277;

        /// <summary>
        /// Each area result that GetAreaResult returns as null leaves the matching area at 0 and
        /// its formula null. The category and its LocalizedName option are looked up before the
        /// WoFlV step, but the room type is only stored at the end.
        /// </summary>
        public RoomInfo(BRoom room)
        {
            AreaResult result =
                room.GetAreaResult((BRoom.AreaType)(BRoom.AreaType.Floor));
            if (result != null)
            {
                this.areaFloor = result.Area;
                this.areaFormulaFloor = result.Formula;
            }
            this.volumeContour = room.GetVolume(new object[] { BRoom.VolumeType.Contour });

            result =
                room.GetAreaResult((BRoom.AreaType)(BRoom.AreaType.Din277));
            if (result != null)
            {
                this.areaDin277 = result.Area;
                this.areaFormulaDin277 = result.Formula;
            }
            this.volumeDin277 = room.GetVolume(new object[] { BRoom.VolumeType.Din277 });
            VolumeResult vresult = room.GetVolumeResult(BRoom.VolumeType.Din277);
            if (vresult != null)
            {
                this.volumeFormulaDin277 = vresult.Formula;
            }

            // The room type text comes from the LocalizedName option of the AecTables category
            // that matches the room's AreaTypeEntry.
            CyConfigCategory sub = AECManager.AecTables.FindCategory(room.AreaProps.AreaTypeEntry);
            CyConfigOption typeOption = sub.Options["LocalizedName"];

            this.bounds = room.AreaProps.Bounds;

            result = room.GetAreaResult((BRoom.AreaType)(BRoom.AreaType.WoFlV));
            if (result != null)
            {
                RoomAreaProperties areaProps = room.Properties.GetTypedObject(
                    typeof(RoomAreaProperties)) as RoomAreaProperties;

                // The WoFlV area is scaled by the room's ContributionFactor, or taken as is when
                // the room has no RoomAreaProperties. For an area of 20 and a factor of 0.5, the
                // stored area is 10 and the formula becomes "(f) * 0.5", where f is the original
                // formula; the factor is printed in the current culture.
                this.areaWoFlV = result.Area * (areaProps != null ? areaProps.ContributionFactor : 1);
                if (areaProps != null)
                {
                    // A factor of exactly 1 keeps the formula unwrapped.
                    if (areaProps.ContributionFactor == 1)
                    {
                        this.areaFormulaWoFlV = result.Formula;
                    }
                    else
                    {
                        this.areaFormulaWoFlV = "(" + result.Formula + ") * " + areaProps.ContributionFactor.ToString();
                    }
                }
                else
                {
                    this.areaFormulaWoFlV = result.Formula;
                }
            }

            this.roomType = typeOption.Value.ToString();
            this.name = room.Props.ObjectName;
        }

        /// <summary>
        /// Unlike the other formula getters, this one returns the stored value unchanged, null
        /// included.
        /// </summary>
        public string AreaFormulaDin277
        {
            get
            {
                return this.areaFormulaDin277;
            }
            set
            {
                this.areaFormulaDin277 = value;
            }
        }

        public string AreaFormulaWoFlV
        {
            get
            {
                if (this.areaFormulaWoFlV == null)
                    return string.Empty;
                return this.areaFormulaWoFlV;
            }
            set
            {
                this.areaFormulaWoFlV = value;
            }
        }

        public string AreaFormulaFloor
        {
            get
            {
                if (this.areaFormulaFloor == null)
                    return string.Empty;
                return this.areaFormulaFloor;
            }
            set
            {
                this.areaFormulaFloor = value;
            }
        }

        public double AreaWoFlV
        {
            get
            {
                return this.areaWoFlV;
            }
            set
            {
                this.areaWoFlV = value;
            }
        }

        public double AreaDin277
        {
            get
            {
                return this.areaDin277;
            }
            set
            {
                this.areaDin277 = value;
            }
        }

        public double VolumeDin277
        {
            get
            {
                return this.volumeDin277;
            }
            set
            {
                this.volumeDin277 = value;
            }
        }

        public double VolumeContour
        {
            get
            {
                return this.volumeContour;
            }
            set
            {
                this.volumeContour = value;
            }
        }

        public double AreaFloor
        {
            get
            {
                return this.areaFloor;
            }
            set
            {
                this.areaFloor = value;
            }
        }

        /// <summary>
        /// Floor area minus WoFlV area, computed on each read: a floor area of 20 with a WoFlV area
        /// of 10 gives 10.
        /// </summary>
        public double SubstractionAreaWoFlV
        {
            get
            {
                return this.AreaFloor - this.AreaWoFlV;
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

        public string RoomType
        {
            get
            {
                return this.roomType;
            }
            set
            {
                this.roomType = value;
            }
        }

        /// <summary>
        /// The constructor never sets this, so it stays 0 until assigned.
        /// </summary>
        public double WallArea
        {
            get
            {
                return this.wallArea;
            }
            set
            {
                this.wallArea = value;
            }
        }
        public RoomAreaProperties.BoundaryType Bounds
        {
            get
            {
                return this.bounds;
            }
            set
            {
                this.bounds = value;
            }
        }

        public string VolumeFormulaDin277
        {
            get
            {
                if (this.volumeFormulaDin277 == null)
                    return string.Empty;

                // Formulas longer than 1750 characters are cut to their first 1750.
                if (this.volumeFormulaDin277.Length > 1750)
                    return this.volumeFormulaDin277.Substring(0, 1750);

                return this.volumeFormulaDin277;
            }
            set
            {
                this.volumeFormulaDin277 = value;
            }
        }
    }
}
