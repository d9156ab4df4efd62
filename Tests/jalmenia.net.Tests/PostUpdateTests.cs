/*
 * Runs the PostUpdate executable under mono against a short-lived sleep process and checks how
 * long it runs. Given a pid and a program name, it must wait until that process has ended. With
 * one argument only, or with a pid that names no running process, it must return well before the
 * sleeper ends.
 */
using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace jalmenia.net.Tests
{
    public class PostUpdateTests
    {
        static Process Run(string file, string args)
        {
            return Process.Start(new ProcessStartInfo(file, args) { UseShellExecute = false });
        }

        static Stopwatch RunPostUpdate(string args)
        {
            string exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "jalmenia.net.PostUpdate.exe");
            Stopwatch watch = Stopwatch.StartNew();
            Process postUpdate = Run("mono", "\"" + exe + "\" " + args);
            // WaitForExit returns false after 20 seconds, so a PostUpdate that never ends fails
            // the assertion instead of stalling the test run.
            Assert.True(postUpdate.WaitForExit(20000));
            watch.Stop();
            return watch;
        }

        [Fact]
        public void WaitsUntilTheProcessHasEnded()
        {
            Process sleeper = Run("sleep", "2");
            RunPostUpdate(sleeper.Id + " jalmenia.net.exe");
            Assert.True(sleeper.HasExited);
        }

        [Fact]
        public void EndsAtOnceOnWrongArgumentsOrUnknownPid()
        {
            Process sleeper = Run("sleep", "5");
            // The sleeper lives 5 seconds, so finishing under 4 shows that PostUpdate did not wait
            // for it.
            Assert.True(RunPostUpdate(sleeper.Id.ToString()).Elapsed.TotalSeconds < 4);
            Assert.True(RunPostUpdate("999999 token").Elapsed.TotalSeconds < 4);
            // The sleeper must still be running, which shows the early returns did not come from
            // it ending; it is then killed so it does not outlive the test.
            Assert.False(sleeper.HasExited);
            sleeper.Kill();
        }
    }
}
