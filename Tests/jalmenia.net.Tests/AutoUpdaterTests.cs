/*
 * Tests of the auto-updater. One serves an update list from a temporary folder through a file URL
 * and downloads the newer file. Others check an unreachable list, the request the frame makes to a
 * local listener set as its HTTP proxy, and the wait script that backs up, copies and restarts.
 * Check drives each update check by waiting on the static UpdatesAvailable event for up to 30
 * seconds.
 */
using System;
using System.CodeDom.Compiler;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using Microsoft.CSharp;
using Xunit;

namespace jalmenia.net.Tests
{
    public class AutoUpdaterTests
    {
        static string NewFolder()
        {
            // Each call gets a new GUID-named folder, so tests don't share files.
            string folder = Path.Combine(Path.GetTempPath(), "jalmenia.net.update." + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            return folder;
        }

        static AutoUpdater Check(string url)
        {
            // Waits until the static UpdatesAvailable event is raised with this updater as sender.
            // The sender test ignores events from other updaters, because the event is shared.
            AutoUpdater updater = new AutoUpdater(new AutoUpdateConfig());
            updater.ConfigURL = url;
            ManualResetEvent done = new ManualResetEvent(false);
            EventHandler handler = delegate(object sender, EventArgs e) { if (sender == updater) done.Set(); };
            AutoUpdater.UpdatesAvailable += handler;
            updater.TryAutoUpdate();
            // Fails if no event arrives within 30 seconds.
            Assert.True(done.WaitOne(30000));
            AutoUpdater.UpdatesAvailable -= handler;
            return updater;
        }

        /// <summary>An update list holding a newer PostUpdate and the same version of the Sample library.</summary>
        static string UpdateList()
        {
            string server = NewFolder();
            // Only the PostUpdate file is written under files, so the newer entry is the only one
            // that can be downloaded.
            File.WriteAllText(Path.Combine(server, "updates.xml"), "<Updates>"
                + "<File Name='jalmenia.net.PostUpdate.exe' Version='99.0.0.0' Url='files/jalmenia.net.PostUpdate.exe' />"
                + "<File Name='jalmenia.net.Sample.dll' Version='1.0.0.0' Url='files/jalmenia.net.Sample.dll' /></Updates>");
            Directory.CreateDirectory(Path.Combine(server, "files"));
            File.WriteAllText(Path.Combine(server, "files", "jalmenia.net.PostUpdate.exe"), "new version");
            return new Uri(Path.Combine(server, "updates.xml")).AbsoluteUri;
        }

        [Fact]
        public void CountsOnlyTheNewerFilesAndConfirmingDownloadsThem()
        {
            AutoUpdater updater = Check(UpdateList());
            Assert.Null(updater.AutoUpdateConfig.Exception);
            // Only the PostUpdate entry is counted; the Sample library, at the same version, is
            // left out.
            Assert.Equal(1, updater.AvailableUpdates);
            Assert.Equal("jalmenia.net.PostUpdate.exe", updater.AutoUpdateConfig.Updates[0].Name);

            using (ConfirmAutoUpdate confirm = new ConfirmAutoUpdate(updater.AutoUpdateConfig))
            {
                confirm.Show();
                ((Button)confirm.AcceptButton).PerformClick();
                Assert.Equal(DialogResult.OK, confirm.DialogResult);
            }
            Assert.True(updater.AutoUpdateConfig.RestartRequired);
            Assert.Equal("new version", File.ReadAllText(Path.Combine(AutoUpdater.UpdateFolder, "jalmenia.net.PostUpdate.exe")));
            // Removes the update folder so later runs start empty.
            Directory.Delete(AutoUpdater.UpdateFolder, true);
        }

        [Fact]
        public void AnUnreachableListLeavesNoUpdatesAndKeepsTheException()
        {
            AutoUpdater updater = Check("http://127.0.0.1:1/updates.xml");
            // The check does not throw: no updates are counted and the failure is kept in
            // AutoUpdateConfig.Exception.
            Assert.Equal(0, updater.AvailableUpdates);
            Assert.IsType<System.Net.WebException>(updater.AutoUpdateConfig.Exception);
        }

        [Fact]
        public void WithoutAUrlTheFrameAsksForTheUpdateListOverHttps()
        {
            // The update dialog takes its proxy from http_proxy: a listener standing in for the proxy sees the request.
            TcpListener proxy = new TcpListener(IPAddress.Loopback, 0);
            // Port 0 lets the system pick a free port, which is read back from LocalEndpoint to
            // build the proxy URL.
            proxy.Start();
            FrameProgram program = new FrameProgram(FrameProgram.Probe);
            // The empty third argument is the update URL the probe passes to Check4Updates.
            Process frame = program.Start("\"" + program.ReportFile + "\" update \"\"", "http://127.0.0.1:" + ((IPEndPoint)proxy.LocalEndpoint).Port);
            Task<TcpClient> asked = proxy.AcceptTcpClientAsync();
            // Reads only the first request line and waits at most 60 seconds; if no connection
            // arrives, the result is null and the assertion fails.
            string request = asked.Wait(60000) ? new StreamReader(asked.Result.GetStream()).ReadLine() : null;
            frame.Kill();
            proxy.Stop();
            // An HTTPS request through a proxy starts with CONNECT to the host on port 443.
            Assert.Equal("CONNECT www.updates.example:443 HTTP/1.1", request);
        }

        [Fact]
        public void TheWaitScriptWaitsBacksUpCopiesTheUpdateAndRestarts()
        {
            string update = NewFolder();
            string target = NewFolder();
            File.WriteAllText(Path.Combine(target, "lib.txt"), "old");
            File.WriteAllText(Path.Combine(update, "lib.txt"), "new");
            // Compiles a tiny program into the target folder that writes restarted.txt in its
            // working directory when run; that file's appearance shows the restart took place.
            CompilerResults app = new CSharpCodeProvider().CompileAssemblyFromSource(new CompilerParameters(new string[0], Path.Combine(target, "app.exe"), false) { GenerateExecutable = true },
                "class App { static void Main() { System.IO.File.WriteAllText(\"restarted.txt\", \"yes\"); } }");
            Assert.Empty(app.Errors);

            string script = AutoUpdater.PostAutoUpdate("app.exe", update, target);
            Assert.Equal(AutoUpdater.WaitBatName, script);
            // A two-second sleep process is the running program whose exit the script must wait
            // for.
            Process program = Process.Start(new ProcessStartInfo("sleep", "2") { UseShellExecute = false });
            Stopwatch watch = Stopwatch.StartNew();
            // The script is given the process id to wait for and a name. The elapsed time above
            // 1.5 s shows that it waited.
            Process wait = Process.Start(new ProcessStartInfo(script, program.Id + " WaitApplication_app.exe") { UseShellExecute = false });
            Assert.True(wait.WaitForExit(30000));
            Assert.True(program.HasExited);
            Assert.True(watch.Elapsed.TotalSeconds > 1.5);
            Assert.Equal("new", File.ReadAllText(Path.Combine(target, "lib.txt")));
            // The old file is moved to Backup, the new one replaces it, and the update folder is
            // removed.
            Assert.Equal("old", File.ReadAllText(Path.Combine(target, "Backup", "lib.txt")));
            Assert.False(Directory.Exists(update));
            // The restart is polled for, up to 100 × 100 ms = 10 s.
            for (int i = 0; i < 100 && !File.Exists(Path.Combine(target, "restarted.txt")); i++)
            {
                Thread.Sleep(100);
            }
            Assert.True(File.Exists(Path.Combine(target, "restarted.txt")));
            File.Delete(script);
        }
    }
}
