/*
 * Saves a status file to a temp path and reads it back through the constructor that takes the
 * path. The file holds one update status and one news status, each with fields set. The test
 * checks that statuses are found by id, news statuses by date, and that unknown keys give null.
 */
using System;
using System.IO;
using Torvolio.PrilaZo.Update;
using Xunit;

namespace Torvolio.PrilaZo.Tests
{
    public class UpdateStatusFileTests
    {
        [Fact]
        public void StatusFileGivesBackEachStatusByIdAndEachNewsStatusByDate()
        {
            string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".xml");
            DateTime date = new DateTime(2010, 5, 1, 12, 30, 0);
            try
            {
                StatusInfoFile file = new StatusInfoFile();
                file.Path = path;
                StatusInfo status = new StatusInfo("{A1}_1.2.0.0");
                status.UpdateStatus = UpdateStatusType.DownloadFailed;
                status.LocalFile = "addon.msi";
                status.DownloadProgress = 0.25;
                file.Infos.Add(status);
                NewsStatus news = new NewsStatus(date);
                news.DontShowAgain = true;
                news.LastShown = date.AddDays(3);
                file.NewsStats.Add(news);
                // Write saves to the Path set above, and the read below depends on that file
                // existing.
                Assert.True(file.Write());

                StatusInfoFile read = new StatusInfoFile(path);
                // The id lookup ignores case: the lowercase "{a1}" finds the status that was
                // stored under "{A1}".
                StatusInfo back = read.Infos["{a1}_1.2.0.0"];
                Assert.Equal(UpdateStatusType.DownloadFailed, back.UpdateStatus);
                Assert.Equal("addon.msi", back.LocalFile);
                Assert.Equal(0.25, back.DownloadProgress);
                // An id with no stored status gives null rather than an exception.
                Assert.Null(read.Infos["{A1}_1.3.0.0"]);
                Assert.True(read.NewsStats[date].DontShowAgain);
                Assert.Equal(date.AddDays(3), read.NewsStats[date].LastShown);
                Assert.Null(read.NewsStats[date.AddDays(1)]);
            }
            finally
            {
                File.Delete(path);
            }
        }
    }
}
