/*
 * Program entry point: it removes a leftover updater batch file, enables visual styles, installs
 * the unhandled-exception handler and shows the splash. DoStartup then builds the frame window and
 * runs its message loop. Exceptions that escape startup end in an error dialog, and the splash is
 * closed before Main returns.
 */
using System;
using System.IO;
using System.Windows.Forms;

using jalmenia.net.Splasher;
using jalmenia.net.ExceptionManager;
using jalmenia.net.FrameWork;

namespace jalmenia.net
{
    public class main
    {
        private static FrameWork.FrameWork frameWork;

        /// <summary>
        /// Der Haupteinstiegspunkt für die Anwendung.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            try
            {
                try
                {
                    // Deletes the updater's wait batch file if one was left behind; any failure is
                    // ignored so startup goes on.
                    FileInfo fileInfo = new FileInfo(AutoUpdater.WaitBatName);
                    if (fileInfo.Exists)
                    {
                        File.Delete(fileInfo.FullName);
                    }
                }
                catch
                {
                    // Ignore
                }

                // Called before any form or control is created, which visual styles require.
                Application.EnableVisualStyles();
                Application.DoEvents();

                // Handle the Unhandled exceptions
                UnhandledExceptionManager.AddHandler(false);

                Splasher.Splasher.Show();

                DoStartup(args);
            }
            catch (Exception e)
            {
                // The dialog's result is not used; Main ends after it either way.
                HandledExceptionManager.ShowDialog(e.Message,
                    "When you click OK, (app) will close.",
                    "Restart (app), and try repeating your last action. Try alternative methods of performing the same action.",
                    e,
                    MessageBoxButtons.OKCancel,
                    MessageBoxIcon.Hand);
            }

            Splasher.Splasher.Close();
        }

        /// <summary>
        /// Do the Startup
        /// </summary>
        /// <param name="args"></param>
        private static void DoStartup(string[] args)
        {
            try
            {
                // The constructor scans for plugins and may start a module while the splash is
                // still up; the splash is closed before the frame appears.
                frameWork = new FrameWork.FrameWork(args);
                Splasher.Splasher.Close();
                frameWork.Show();
                // Setting TopMost, pumping messages and clearing it again brings the frame to the
                // front once without leaving it always on top.
                frameWork.TopMost = true;
                Application.DoEvents();
                frameWork.TopMost = false;
            }
            catch (System.ComponentModel.LicenseException)
            {
                // A license exception ends the application without a dialog.
                Application.Exit();
            }
            catch (System.ComponentModel.Win32Exception)
            {
                // Ignore the Win32Exception
            }
            catch (Exception e)
            {
                // A wrapped LicenseException also exits quietly, while every other error is shown.
                // Both cases log to the console and skip the message loop.
                if (!(e.InnerException is System.ComponentModel.LicenseException))
                {
                    HandledExceptionManager.ShowDialog(e.Message, "Loading error, please reinstall.", "Loading error, please reinstall", e, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                }
                else
                {
                    Application.Exit();
                }
                Console.WriteLine("Loading error, please reinstall :\n" + e.ToString());
                return;
            }
            // Reached after success or after a caught LicenseException or Win32Exception.
            // frameWork stays null when the constructor itself threw, and then no loop runs.
            if (frameWork != null)
            {
                Splasher.Splasher.Close();
                // The current module gets the command line before the message loop starts.
                frameWork.DoAfterInvoke(args);
                Application.Run(frameWork);
            }
        }

    }
}
