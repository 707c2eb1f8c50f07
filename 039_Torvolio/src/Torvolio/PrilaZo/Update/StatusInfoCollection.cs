#region Using Directives

using System;
using System.Collections.ObjectModel;

#endregion

namespace Torvolio.PrilaZo.Update
{
    /// <summary>
    /// Component statuses of a status file, found by their unique status id.
    /// </summary>
    public class StatusInfoCollection : Collection<StatusInfo>
    {
        /// <summary>
        /// The status with the given id (case ignored), or null.
        /// </summary>
        public StatusInfo this[string uniqueStatusID]
        {
            get
            {
                foreach (StatusInfo info in this)
                {
                    if ((info != null) && (string.Compare(info.UniqueStatusID, uniqueStatusID, true) == 0))
                    {
                        return info;
                    }
                }

                return null;
            }
        }
    }
}
