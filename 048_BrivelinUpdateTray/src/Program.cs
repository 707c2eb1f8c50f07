using System;
using System.Windows.Forms;

namespace Brivelin.UpdateTray
{
  /// <summary>
  /// The update tray: a small program the main program starts while downloads are in progress; it
  /// shows the update status from the notification area until it is ended.
  /// </summary>
  static class Program
  {
    [STAThread]
    static void Main()
    {
      Application.EnableVisualStyles();
      Application.SetCompatibleTextRenderingDefault(false);
      Application.Run(new TrayIcon());
    }
  }
}
