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
        // 041_Torvolio/src/Brivelin/PlugIns/Converter/ConvControl.cs step and 053 ProgressDialog.cs aSyncListener
        // both update the progress bar from the loader's tick, under Running and under WORKING.
        WORKING = Running,
        // the loaders' step tick (009 CygSceneNodeLoader.cs), fired from inside Run(), for which 039 ThreadBase.cs
        // RunOuter publishes Running; the listeners end the load on any state but Running (053 ProgressDialog.cs,
        // ConvControl.Brivelin.cs).
        Run = Running,
    }
}
