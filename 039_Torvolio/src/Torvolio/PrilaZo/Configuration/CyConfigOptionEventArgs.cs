namespace Torvolio.PrilaZo.Configuration
{
    /// <summary>
    /// Event data for a change of a <see cref="CyConfigOption"/>.
    /// </summary>
    public class CyConfigOptionEventArgs : CyConfigBaseEventArgs
    {
        public CyConfigOptionEventArgs(CyConfigOption option, CyConfigBaseAction action)
            : base(option, action)
        {
        }

        /// <summary>Gets the option that changed.</summary>
        public CyConfigOption Option
        {
            get { return this.Item as CyConfigOption; }
        }
    }
}
