namespace Torvolio.PrilaZo.Bits
{
    /// <summary>
    /// Where a job's error arose. Values match BG_ERROR_CONTEXT, which BitsError casts directly.
    /// </summary>
    public enum ErrorContext
    {
        None = 0,
        UnknownError = 1,
        GeneralQueueManager = 2,
        QueueManagerNotification = 3,
        LocalFile = 4,
        RemoteFile = 5,
        GeneralTransport = 6,
        RemoteApplication = 7,
    }
}
