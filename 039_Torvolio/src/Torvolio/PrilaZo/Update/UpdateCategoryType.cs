namespace Torvolio.PrilaZo.Update {
    /// <summary>
    /// Update categories; members numbered from zero in order.
    /// </summary>
    public enum UpdateCategoryType {
        Updates,
        PlugIns,
        AddOns,
    }
}
