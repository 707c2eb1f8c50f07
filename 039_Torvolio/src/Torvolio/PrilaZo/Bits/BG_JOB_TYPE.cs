namespace Torvolio.PrilaZo.Bits
{
    /// <summary>
    /// Job types of the BITS service; JobType uses the same values.
    /// </summary>
    public enum BG_JOB_TYPE
    {
        BG_JOB_TYPE_DOWNLOAD = 0,
        BG_JOB_TYPE_UPLOAD = 1,
        BG_JOB_TYPE_UPLOAD_REPLY = 2,
    }
}
