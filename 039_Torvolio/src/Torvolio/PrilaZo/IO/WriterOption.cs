namespace Torvolio.PrilaZo.IO
{
    /// <summary>
    /// Keys of the <see cref="WriterOptions"/> that writers read.
    /// </summary>
    public static class WriterOption
    {
        /// <summary>
        /// Key of the option (bool) that tells a document writer whether to write a backup copy
        /// of the file it replaces.
        /// </summary>
        public const string WriteBackupDataKey = "WriteBackupData";
    }
}
