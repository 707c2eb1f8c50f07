#region Using Directives

using System;
using System.Collections.ObjectModel;

#endregion

namespace Torvolio.PrilaZo.Update
{
    /// <summary>
    /// News statuses of a status file, found by the date of their news entry.
    /// </summary>
    public class NewsStatusCollection : Collection<NewsStatus>
    {
        /// <summary>
        /// The status of the news entry of the given date, or null.
        /// </summary>
        public NewsStatus this[DateTime date]
        {
            get
            {
                foreach (NewsStatus status in this)
                {
                    if ((status != null) && (status.Date == date))
                    {
                        return status;
                    }
                }

                return null;
            }
        }
    }
}
