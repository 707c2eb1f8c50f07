#region Using Directives

using System;

#endregion

namespace Torvolio.PrilaZo.Update
{
    /// <summary>
    /// What the user did with one news entry, kept in the news status file under the entry's date.
    /// </summary>
    public class NewsStatus
    {
        #region Construct/initialize/dispose

        public NewsStatus(DateTime date)
        {
            this.mDate = date;
            this.mLastShown = DateTime.MinValue;
        }

        #endregion

        #region Properties

        public DateTime Date
        {
            get { return this.mDate; }
        }

        public bool DontShowAgain
        {
            get { return this.mDontShowAgain; }
            set { this.mDontShowAgain = value; }
        }

        public DateTime LastShown
        {
            get { return this.mLastShown; }
            set { this.mLastShown = value; }
        }

        #endregion

        #region Members

        private readonly DateTime mDate;
        private bool mDontShowAgain;
        private DateTime mLastShown;

        #endregion
    }
}
