// Stand-in for Rhino.Licensing.LicenseNotFoundException: a licence file that is missing or not validly signed.
using System;

namespace Rhino.Licensing
{
    public class LicenseNotFoundException : Exception
    {
        public LicenseNotFoundException(string message)
            : base(message)
        {
        }
    }
}
