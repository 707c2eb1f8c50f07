namespace Torvolio.PrilaZo.Bits
{
    /// <summary>
    /// Kind of a transfer job. Values match BG_JOB_TYPE, so the two are cast into each other.
    /// </summary>
    public enum JobType
    {
        Download = 0,
        Upload = 1,
        UploadReply = 2,
    }
}
