// Stand-in for the Windows background transfer service (BITS): the enumerator over a snapshot of
// the service's jobs that EnumJobs returns.
using System.Collections.Generic;
using Torvolio.PrilaZo.Bits;

namespace BitsService
{
    public class JobEnumerator : IEnumBackgroundCopyJobs
    {
        private readonly List<IBackgroundCopyJob> jobs;
        private int position;

        internal JobEnumerator(List<IBackgroundCopyJob> jobs)
        {
            this.jobs = jobs;
        }

        public void Next(uint celt, out IBackgroundCopyJob rgelt, out uint pceltFetched)
        {
            if (celt == 0 || position >= jobs.Count)
            {
                rgelt = null;
                pceltFetched = 0;
                return;
            }
            rgelt = jobs[position++];
            pceltFetched = 1;
        }
    }
}
