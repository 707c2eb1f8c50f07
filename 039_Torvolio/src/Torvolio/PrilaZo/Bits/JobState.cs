namespace Torvolio.PrilaZo.Bits
{
    /// <summary>
    /// State of a transfer job. The values up to Cancelled match BG_JOB_STATE, so a state read
    /// from the service is cast directly.
    /// </summary>
    public enum JobState
    {
        Queued = 0,
        Connecting = 1,
        Transferring = 2,
        Suspended = 3,
        Error = 4,
        TransientError = 5,
        Transferred = 6,
        Acknowledged = 7,
        Cancelled = 8,
        /// <summary>
        /// Not a service state: callers test for a job between resume and queue. The service
        /// queues a resumed job at once, so State never gives it.
        /// </summary>
        Resuming = 9,
    }
}
