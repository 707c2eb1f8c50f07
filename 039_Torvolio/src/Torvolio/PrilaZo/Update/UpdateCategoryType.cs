namespace Torvolio.PrilaZo.Update {
    /// <summary>
    /// Update categories; members numbered from zero in order.
    /// </summary>
    public enum UpdateCategoryType {
        Updates,
        PlugIns,
        AddOns,
        // 039 UpdateManager.cs HasAnyFillableEntries skips, of the Updates category, the entries that update no installed
        // component; 056 CommonInfoDialog.cs FillInfoListBox skips them in the same new-updates list under Core
        Core = Updates,
    }
}
