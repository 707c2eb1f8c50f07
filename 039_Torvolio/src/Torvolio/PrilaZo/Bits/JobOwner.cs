namespace Torvolio.PrilaZo.Bits
{
    /// <summary>
    /// Whose jobs EnumJobs lists. AllUsers is the service's BG_JOB_ENUM_ALL_USERS flag.
    /// </summary>
    public enum JobOwner
    {
        CurrentUser = 0,
        AllUsers = 1,
    }
}
