// Stand-in for Rhino.Licensing.LicenseExpiredException: a validly signed licence whose expiration has passed.
using System;

namespace Rhino.Licensing
{
    public class LicenseExpiredException : Exception
    {
        public LicenseExpiredException(string message)
            : base(message)
        {
        }
    }
}
