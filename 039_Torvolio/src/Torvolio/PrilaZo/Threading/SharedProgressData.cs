/*
 * Progress state shared between a worker and its display, with every access going through the read
 * and write locks inherited from SharedData. The current and overall tracks each have a maximum, a
 * progress value and a text. The progress setters turn a raw count into a whole percentage of the
 * matching maximum, while Step, StepOverall and the SetRaw methods store values with no
 * conversion. Aborted is a plain locked flag.
 */
using System.Windows.Forms;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.PrilaZo.Threading
{
    public class SharedProgressData : SharedData
    {

        public int CurrentMaximum
        {
            get { return LockedCopy(ref currentMaximum); }
            set { LockedSet(ref currentMaximum, ref value); }
        }

        public int OverallMaximum
        {
            get { return LockedCopy(ref overallMaximum); }
            set { LockedSet(ref overallMaximum, ref value); }
        }

        public int CurrentProgress
        {
            get
            {
                ReadLock();
                // A maximum of zero or less is raised to 1 here, and the stored percentage is then
                // returned as it is.
                if (currentMaximum <= 0)
                {
                    currentMaximum = 1;
                }

                int query100 = currentProgress;
                ReadRelease();
                return query100;
            }
            set
            {
                WriteLock();
                // Example: value 25 with maximum 50 stores 50, and value 1 with maximum 3 gives
                // 33.3 and stores 33 because the cast truncates. A negative value stores 0. A
                // maximum of zero or less is treated as 1, so value 3 then stores 300.
                float tween = value;

                if (tween < 0)
                {
                    tween = 0.0F;
                }

                currentProgress = ((0.0F == tween) ? 0 : (int)((tween / (float)(currentMaximum <= 0 ? 1 : currentMaximum)) * 100));
                WriteRelease();
            }
        }

        public int OverallProgress
        {
            get
            {
                ReadLock();
                if (overallMaximum <= 0)
                {
                    overallMaximum = 1;
                }

                int query100 = overallProgress;
                ReadRelease();
                return query100;
            }
            set
            {
                WriteLock();
                // Same conversion as CurrentProgress, measured against overallMaximum.
                float tween = value;

                if (tween < 0)
                {
                    tween = 0.0F;
                }

                overallProgress = ((0.0F == tween) ? 0 : (int)((tween / (float)(overallMaximum <= 0 ? 1 : overallMaximum)) * 100));
                WriteRelease();
            }
        }

        public string CurrentText
        {
            get { return LockedCopy(ref currentText); }
            set { LockedSet(ref currentText, ref value); }
        }

        public string OverallText
        {
            get { return LockedCopy(ref overallText); }
            set { LockedSet(ref overallText, ref value); }
        }

        public bool Aborted
        {
            get { return LockedCopy(ref aborted); }
            set { LockedSet(ref aborted, ref value); }
        }

        /// <summary>
        /// Steps the CurrentProgress field by incrementing it 1
        /// </summary>
        public void Step()
        {
            WriteLock();
            // Adds 1 to the stored value, which after the setter is a percentage, not a count.
            currentProgress++;
            WriteRelease();
        }

        /// <summary>
        /// Steps the OverallProgress by incrementing it 1 and resetting the CurrentProgress field to 0
        /// </summary>
        public void StepOverall()
        {
            WriteLock();
            overallProgress++;
            // Starting a new overall step restarts the current track at 0.
            currentProgress = 0;
            WriteRelease();
        }

        /// <summary>
        /// Sets the CurrentProgress raw (not percent) with no adjustments
        /// </summary>
        public void SetRawProgress(int currentProgress)
        {
            WriteLock();
            this.currentProgress = currentProgress;
            WriteRelease();
        }

        /// <summary>
        /// Sets the OverallProgress raw (not percent) with no adjustments
        /// </summary>
        public void SetRawProgressOverall(int currentOverallProgress)
        {
            WriteLock();
            overallProgress = currentOverallProgress;
            WriteRelease();
        }

        private int currentMaximum;
        private int currentProgress;
        private int overallMaximum;
        private int overallProgress;
        private string overallText;
        private string currentText;
        private bool aborted;
    }
}
