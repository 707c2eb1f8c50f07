namespace Torvolio.PrilaZo.Bits
{
    /// <summary>
    /// Job priorities of the BITS service; JobPriority uses the same values.
    /// </summary>
    public enum BG_JOB_PRIORITY
    {
        BG_JOB_PRIORITY_FOREGROUND = 0,
        BG_JOB_PRIORITY_HIGH = 1,
        BG_JOB_PRIORITY_NORMAL = 2,
        BG_JOB_PRIORITY_LOW = 3,
    }
}
