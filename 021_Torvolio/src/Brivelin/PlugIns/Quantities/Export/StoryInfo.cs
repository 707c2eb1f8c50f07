/*
 * Holds one BStory's name, its area with formula and its volume with formula. It also holds a list
 * of RoomInfo entries that callers fill through RoomListDin277. The constructor reads only the
 * story itself. The room sums are computed again on every read from whatever the list holds at
 * that moment.
 */
#region Using
using System.Collections.Generic;
using Brivelin.CyAEC;
using Brivelin.CyAEC.Collections;
using Brivelin.CyAEC.Model;


using Brivelin.CyCore;
using Brivelin.CyCore.Quantities;
using Brivelin.PrilaZo.Configuration;
#endregion Using
namespace Brivelin.PlugIns.Quantities.Export
{
    #region Room and Story information
    /// <summary>
    /// Holds formated information about a single BStory
    /// </summary>
    public class StoryInfo
    {
        /// <summary>
        /// Starts empty; the constructor adds no rooms.
        /// </summary>
        List<RoomInfo> roomList = new List<RoomInfo>();

        string name;

        string areaFormula;
        double area;

        double volume;
        string volumeFormula;

        public StoryInfo(BStory story)
        {
            //Ermittle Name und Fläche
            AreaResult areaResult = story.GetAreaResult();
            name = story.Props.ObjectName;
            areaFormula = areaResult.Formula;
            area = areaResult.Area;

            VolumeResult volumeResult = story.GetVolumeResult();
            // Without a volume result or a solid, the volume stays 0 and the formula stays null.
            if (volumeResult != null && volumeResult.Solid != null)
            {
                volume = volumeResult.Solid.Volume();
                volumeFormula = volumeResult.Formula;
            }
        }


        public string Name { get => name; set => name = value; }
        public string AreaFormula { get => areaFormula; set => areaFormula = value; }
        public double Area { get => area; set => area = value; }
        public List<RoomInfo> RoomListDin277 { get => roomList; set => roomList = value; }
        /// <summary>
        /// SumA, SumB and SumC add up the AreaDin277 of rooms whose Bounds is A, B or C
        /// respectively. Example: rooms A 10.0, A 5.0 and B 3.0 give SumA 15.0, SumB 3.0 and SumC
        /// 0.0.
        /// </summary>
        public double SumA
        {
            get {
                double TmpSum = 0.0;
                foreach (RoomInfo roomInfo in roomList){
                    if (roomInfo.Bounds == RoomAreaProperties.BoundaryType.A)
                    {
                        TmpSum += roomInfo.AreaDin277;
                    }
                }
                return TmpSum;
            }}
        public double SumB
        {
            get
            {
                double TmpSum = 0.0;
                foreach (RoomInfo roomInfo in roomList)
                {
                    if (roomInfo.Bounds == RoomAreaProperties.BoundaryType.B)
                    {
                        TmpSum += roomInfo.AreaDin277;
                    }
                }
                return TmpSum;
            }}
        public double SumC
        {
            get
            {
                double TmpSum = 0.0;
                foreach (RoomInfo roomInfo in roomList)
                {
                    if (roomInfo.Bounds == RoomAreaProperties.BoundaryType.C)
                    {
                        TmpSum += roomInfo.AreaDin277;
                    }
                }
                return TmpSum;
            }}




        /// <summary>
        /// Read-only; set only by the constructor, from the solid.
        /// </summary>
        public double Volume { get => volume; }

        public string VolumeFormula
        {
            get {
                
                // Uses the same 1750-character cut as RoomInfo.VolumeFormulaDin277; the stored
                // formula itself is not shortened.
                if (volumeFormula != null && volumeFormula.Length>1750)
                {
                    return volumeFormula.Substring(0,1750);
                }
                else
                {
                    return volumeFormula;
                }
            }
            set => volumeFormula = value;
        }

        /// <summary>
        /// Sums VolumeDin277 over all rooms regardless of their Bounds; an empty list gives 0.
        /// </summary>
        public double NetRoomVolume
        {
            get
            {
                double TmpSum = 0.0;
                foreach (RoomInfo roomInfo in roomList)
                {
                    TmpSum += roomInfo.VolumeDin277;

                }
                return TmpSum;
            }
        }
    }
    #endregion
}
