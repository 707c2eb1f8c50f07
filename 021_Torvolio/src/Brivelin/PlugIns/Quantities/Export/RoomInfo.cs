/*
 * Captures, from one BRoom, the values a quantities export reports. These are the floor area and
 * contour volume, the Din277 area and volume, the WoFlV area, the boundary type and a localized
 * room type name, each area with its formula text. All values are read once in the constructor and
 * then held as plain fields, which the properties expose and let callers overwrite.
 */
#region Using
using Brivelin.CyAEC;
using Brivelin.CyAEC.Model;
using Brivelin.CyAEC.Collections;
using Brivelin.CyCore;
using Brivelin.CyCore.Quantities;
using Brivelin.PrilaZo.Configuration;
#endregion Using

namespace Brivelin.PlugIns.Quantities.Export
{
    public class RoomInfo
    {
        string areaFormulaFloor;
        double areaFloor;
        string name;
        string roomType;
        /// <summary>
        /// Not filled by the constructor; it stays 0 unless WallArea is set.
        /// </summary>
        double wallArea;
        RoomAreaProperties.BoundaryType bounds;
        string areaFormulaDin277;
        double areaDin277;
        string areaFormulaWoFlV;
        double areaWoFlV;
        double volumeContour;
        string volumeFormulaDin277;
        double volumeDin277;
        

        public RoomInfo(BRoom room)
        {
            /* Contour area (Polygon) */
            CyConfigCategory category;
            CyConfigOption tmpConfig;
            AreaResult areaContour;


            

            // The Main and Area results, and the category found further down, are used without a
            // null check, so the constructor throws when any of them is missing.
            areaContour = room.GetAreaResult(BRoom.AreaType.Main);
            volumeContour = room.GetVolume(BRoom.VolumeType.Contour);

            this.areaFloor = areaContour.Area;
            this.areaFormulaFloor = areaContour.Formula;

            /* Area Din277 */
            AreaResult areaDin277 = room.GetAreaResult(BRoom.AreaType.Area);

            this.areaDin277 = areaDin277.Area;
            this.areaFormulaDin277 = areaDin277.Formula;

            VolumeResult volumeDin277 = room.GetVolumeResult(BRoom.VolumeType.DIN277);
            // The volume number comes from GetVolume, while only the formula comes from the result
            // object. That object may be null, and then the formula stays null.
            this.volumeDin277 = room.GetVolume(BRoom.VolumeType.DIN277);

            /* Volume Din277 */
            if (volumeDin277 != null)
            {
                this.volumeFormulaDin277 = volumeDin277.Formula;
            }

            /* RoomType */
            category = AECManager.AecTables.FindCategory(room.AreaProps.AreaTypeEntry);
            // The option's value is turned into text only at the end, where it becomes roomType.
            tmpConfig = category.Options["LocalizedName"];

            this.bounds = room.AreaProps.Bounds;

            /* AreaWoFlV */
            AreaResult areaWoFlV = room.GetAreaResult(BRoom.AreaType.WoFlV);

            // Without a WoFlV result the area stays 0 and its formula stays null.
            if (areaWoFlV != null)
            {
                this.areaWoFlV = areaWoFlV.Area;
                this.areaFormulaWoFlV = areaWoFlV.Formula;

            }

            //Name
            this.roomType = tmpConfig.Value.ToString();
            this.name = room.Props.ObjectName;

        }

        #region PropEdit-Properties

        public string AreaFormulaDin277 { get => areaFormulaDin277; set => areaFormulaDin277 = value; }
        public string AreaFormulaWoFlV { get => areaFormulaWoFlV; set => areaFormulaWoFlV = value; }
        public string AreaFormulaFloor { get => areaFormulaFloor; set => areaFormulaFloor = value; }
        public double AreaWoFlV { get => areaWoFlV; set => areaWoFlV = value; }
        public double AreaDin277 { get => areaDin277; set => areaDin277 = value; }
        public double VolumeDin277 { get => volumeDin277; set => volumeDin277 = value; }
        public double VolumeContour { get => volumeContour; set => volumeContour = value; }
        public double AreaFloor { get => areaFloor; set => areaFloor = value; }
        /// <summary>
        /// Floor area minus WoFlV area, recomputed on each read. Example: floor 20.0 and WoFlV 18.5
        /// give 1.5; without a WoFlV result it equals the floor area.
        /// </summary>
        public double SubstractionAreaWoFlV { get => (AreaFloor - AreaWoFlV); }
        public string Name { get => name; set => name = value; }
        public string RoomType { get => roomType; set => roomType = value; }
        public double WallArea { get => wallArea; set => wallArea = value; }
        public RoomAreaProperties.BoundaryType Bounds { get => bounds; set => bounds = value; }

        public string VolumeFormulaDin277
        {
            get
            {
                // Formulas over 1750 characters are cut to their first 1750; null and shorter text
                // pass through unchanged. The setter stores the full text.
                if (volumeFormulaDin277 != null && volumeFormulaDin277.Length > 1750)
                {
                    return volumeFormulaDin277.Substring(0, 1750);
                }
                else
                {
                    return volumeFormulaDin277;
                }
            }
            set => volumeFormulaDin277 = value;
        }

        #endregion PropEdit-Properties

    }
}
