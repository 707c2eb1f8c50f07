namespace Torvolio.CaltaRa.Elements
{
    /// <summary>
    /// Wall types are handled specially in building creation when the
    /// "automatic connections" setting is on.
    /// </summary>
    public enum WallType
    {
        /// <summary>
        /// Outer is the default value 0. The values follow the declared order, so new members go at
        /// the end.
        /// </summary>
        Outer,
        CarryingInner,
        NotCarryingInner,
        LightWeight,
        Moveable,
        DivideRoom,
        Dormer,
        UnderBeam,
        UpstandBeam,
        FacadeElements,
        StripFoundation,
        Half_Timbered,
        Circular,
        // named by the ACP loader
        BearerHorizontal,
        BearerVertical,
        Chimney,
        Default,
        Exterior,
        Interior,
        // The callers name these; each has its own value.
        BearerBottomBoard, Column, Corner, Curtain, DivideRoomWall, DoubleInclined, Lightweight, Normal, Skew, Solid,
        // 014 ConstructionalParts.BearerBuildingAndFoundationTools.cs starts the under beam's tool (its guid and text "BearerUnderBeam") with Bearer and
        // the upstand beam's ("BearerUpstandBeam") with BearerUpstand.
        Bearer = UnderBeam,
        BearerUpstand = UpstandBeam,
    }
}
