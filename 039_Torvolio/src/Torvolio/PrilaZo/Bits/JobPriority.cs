namespace Torvolio.PrilaZo.Bits
{
    /// <summary>
    /// Priority of a transfer job. Values match BG_JOB_PRIORITY; ForeGround is the highest.
    /// </summary>
    public enum JobPriority
    {
        ForeGround = 0,
        High = 1,
        Normal = 2,
        Low = 3,
    }
}
