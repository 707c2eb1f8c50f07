// Stand-in for the Windows background transfer service (BITS): one file of a job, its remote and
// local name and the bytes moved; the data goes to a temporary file until the job is completed.
using Torvolio.PrilaZo.Bits;

namespace BitsService
{
    public class BackgroundCopyFile : IBackgroundCopyFile
    {
        internal BackgroundCopyFile(string remoteName, string localName)
        {
            RemoteName = remoteName;
            LocalName = localName;
            BytesTotal = ulong.MaxValue;
        }

        internal string RemoteName { get; private set; }

        internal string LocalName { get; private set; }

        /// <summary>Where the data waits until the job is completed.</summary>
        internal string TemporaryName
        {
            get { return LocalName + ".bitstmp"; }
        }

        /// <summary>ulong.MaxValue until the size of the remote file is known.</summary>
        internal ulong BytesTotal { get; set; }

        internal ulong BytesTransferred { get; set; }

        internal bool Completed { get; set; }
    }
}
