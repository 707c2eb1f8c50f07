namespace Torvolio.PrilaZo.Configuration
{
    /// <summary>
    /// Event data for a change of a whole <see cref="CyConfig"/>.
    /// </summary>
    public class CyConfigEventArgs : CyConfigBaseEventArgs
    {
        public CyConfigEventArgs(CyConfig config, CyConfigBaseAction action)
            : base(config, action)
        {
        }

        /// <summary>Gets the configuration that changed.</summary>
        public CyConfig Config
        {
            get { return this.Item as CyConfig; }
        }
    }
}
