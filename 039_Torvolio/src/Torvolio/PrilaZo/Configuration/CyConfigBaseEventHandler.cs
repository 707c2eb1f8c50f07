namespace Torvolio.PrilaZo.Configuration {
    /// <summary>
    /// Handler of the Changed events of configuration elements and collections.
    /// </summary>
    public delegate void CyConfigBaseEventHandler(object sender, CyConfigBaseEventArgs e);
}
