using System;
using System.Windows.Forms;
using Torvolio;

namespace Torvolio.PlugIns.PowerPlan
{
    /// <summary>
    /// Flags enum: values are distinct powers of two so settings combine with bitwise OR, e.g.
    /// SnapOnWall | NoObject3D = 18. New members need the next free bit (32).
    /// </summary>
    [Flags]
    public enum PowerItemPlaceSettings
    {
        SnapOnOther = 1,
        SnapOnWall = 2,
        SnapNowhere = 4,
        OnlyOnWall = 8,
        NoObject3D = 16,
    }


    public enum PowerRepTransferSettings
    {
        Object,
        Room,
        Story,
        Building,
    }

    public enum PowerSymbolChangeReason
    {
        AddVertical,
        AddHorizontal,
        Delete,
        SizeChanged,
        // the move tool stacks a snapped symbol onto its neighbour under New (078 WallSnapMoveTool.cs), as the wizard's
        // snapping does under AddVertical (078 PowerPlanWizard.cs)
        New = AddVertical,
    }

    /// <summary>
    /// Members take implicit values in declaration order from zero, so insert new kinds only at the
    /// end if values are stored.
    /// </summary>
    public enum PowerSymbolType
    {
        Socket1,
        Socket2,
        Socket3,
        Socket4,
        SocketWW,
        SocketFan,
        SocketCookingHood,
        SocketPhone,
        Radiator,
        Boiler,
        Lamp,
        LampWall,
        CommonDevice,
        Oven,
        ElectricCooker,
        Freezer,
        Dishwasher,
        FridgeFreezer,
        CoolingDevice,
        Microwave,
        Switch,
        Switch2,
        Switch3,
        SocketWaterHeater,
        ClothesDryer,
        WashingMachine,
        FuseBox,
        SocketIroningStation,
        /// <summary>
        /// The ceiling outlet; a socket whose direction does not follow a wall.
        /// </summary>
        Socket,
    }
}
