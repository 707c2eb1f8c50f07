namespace Torvolio.PrilaZo.Threading {
    /// <summary>
    /// Unknown is zero, the default before any state is set.
    /// </summary>
    public enum ThreadBaseState {
        Unknown,
        Running,
        Stopped,
        InCycle,
        Idle,
        Exiting,
    }
}
