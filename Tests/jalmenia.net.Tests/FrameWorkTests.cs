/*
 * Integration tests that copy the frame program and the chosen module assemblies into a new
 * temporary folder, run it under mono and read the report the probe module writes there. They
 * check the frame's title, status bar, kept window position and about box, and that two main
 * modules start neither. Without a frame, they check that the module manager refuses a module
 * whose licence is refused, records a scanned assembly once and keeps a scan failure.
 */
using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Diagnostics;
using System.IO;
using System.Threading;
using jalmenia.net.FrameWork.Core;
using Microsoft.CSharp;
using Xunit;

namespace jalmenia.net.Tests
{
    /// <summary>Runs the real jalmenia.net.exe under the test's display, in a program folder of its own.</summary>
    public class FrameProgram
    {
        /// <summary>
        /// Copied next to the frame so that it runs from the temporary folder. If any of them is
        /// missing from the test output folder, the constructor throws.
        /// </summary>
        static readonly string[] ProgramFiles = { "jalmenia.net.exe", "jalmenia.net.FrameWork.Core.dll", "DevComponents.DotNetBar.dll",
            "Janus.Windows.ButtonBar.dll", "Xheo.Licensing.dll", "jalmenia.net.PostUpdate.exe", "System.Resources.Extensions.dll",
            "System.Memory.dll", "System.Buffers.dll", "System.Numerics.Vectors.dll", "System.Runtime.CompilerServices.Unsafe.dll" };

        /// <summary>
        /// A new folder for each instance; the frame runs in it and the probe writes report.txt
        /// there.
        /// </summary>
        public readonly string Folder = Path.Combine(Path.GetTempPath(), "jalmenia.net.program." + Guid.NewGuid().ToString("N"));
        public readonly string ReportFile;

        public FrameProgram(params string[] moduls)
        {
            Directory.CreateDirectory(Folder);
            ReportFile = Path.Combine(Folder, "report.txt");
            foreach (string file in ProgramFiles)
            {
                File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file), Path.Combine(Folder, file));
            }
            foreach (string modul in moduls)
            {
                // Modules are copied by file name; a second module with the same file name makes
                // File.Copy throw.
                File.Copy(modul, Path.Combine(Folder, Path.GetFileName(modul)));
            }
        }

        public static string Probe
        {
            get { return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "jalmenia.net.Tests.Modul.dll"); }
        }

        public Process Start(string arguments, string httpProxy = null)
        {
            // Runs the frame under mono, with the program folder as its working directory.
            ProcessStartInfo start = new ProcessStartInfo("mono", "jalmenia.net.exe " + arguments);
            start.UseShellExecute = false;
            start.WorkingDirectory = Folder;
            // MONO_IOMAP=all makes mono ignore case and path separator differences in file paths.
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            if (httpProxy != null)
            {
                // Set only when asked; otherwise the inherited environment is kept.
                start.EnvironmentVariables["http_proxy"] = httpProxy;
            }
            return Process.Start(start);
        }

        /// <summary>Runs the frame with the probe's arguments and returns the probe's report.</summary>
        public string Run(string action)
        {
            // The report path is quoted in case it contains spaces, and the frame must exit within
            // 60 seconds.
            Process process = Start("\"" + ReportFile + "\" " + action);
            Assert.True(process.WaitForExit(60000), "the frame did not end");
            return File.ReadAllText(ReportFile);
        }
    }

    public class FrameWorkTests
    {
        [Fact]
        public void TheMainModuleGetsTheArgumentsTitlesTheFrameAndSetsTheStatus()
        {
            string report = new FrameProgram(FrameProgram.Probe).Run("run");
            Assert.Contains("args=", report);
            // The arguments line ends with the report file name and the action, which shows the
            // probe received them.
            Assert.Contains("report.txt run\n", report);
            Assert.Contains("title=jalmenia.net - Probe Titel\n", report);
            Assert.Contains("status=Probe ready\n", report);
            Assert.Contains("atCentre=True\n", report);
            Assert.Contains("atFoot=Probe ready\n", report);
            // After the first close the frame is still visible, and its title has lost the module
            // name.
            Assert.Contains("afterFirstClose=jalmenia.net visible=True\n", report);
        }

        [Fact]
        public void ThePositionSavedOnCloseIsRestoredAtTheNextStart()
        {
            FrameProgram program = new FrameProgram(FrameProgram.Probe);
            // Both runs use the same folder. The first moves the frame and closes it; after the
            // report is deleted, the second reports the same bounds at start.
            Assert.Contains("moved={X=30,Y=20,Width=600,Height=400}", program.Run("move"));
            File.Delete(program.ReportFile);
            Assert.Contains("bounds={X=30,Y=20,Width=600,Height=400}", program.Run("run"));
        }

        [Fact]
        public void TheAboutBoxShowsTheModuleNameVersionAndModuls()
        {
            string report = new FrameProgram(FrameProgram.Probe).Run("about");
            Assert.Contains("about.submodul=Probe\n", report);
            Assert.Contains("about.version=1.2.3.4\n", report);
            Assert.Contains("about.modul=jalmenia.net.Tests.Modul\n", report);
            Assert.Contains("about.modul=jalmenia.net.FrameWork.Core\n", report);
            // Only the application's own assemblies are listed, none from System.
            Assert.DoesNotContain("about.modul=System", report);
        }

        [Fact]
        public void TwoMainModulesStartNone()
        {
            string second = Path.Combine(Path.GetTempPath(), "Second" + Guid.NewGuid().ToString("N") + ".dll");
            CompilerParameters parameters = new CompilerParameters(new[] {
                Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "jalmenia.net.FrameWork.Core.dll") }, second);
            CompilerResults results = new CSharpCodeProvider().CompileAssemblyFromSource(parameters,
                "[jalmenia.net.FrameWork.Core.Modul(\"Second\", \"Second\", MainModul = true)] public class Second { }");
            Assert.Empty(results.Errors);
            FrameProgram program = new FrameProgram(FrameProgram.Probe, second);
            Process frame = program.Start("\"" + program.ReportFile + "\" run");
            // Ten seconds gives the frame time to start. xwininfo then lists the display's
            // windows, and the frame's title must be among them.
            Thread.Sleep(10000);
            Process windows = Process.Start(new ProcessStartInfo("xwininfo", "-root -tree") { UseShellExecute = false, RedirectStandardOutput = true });
            string tree = windows.StandardOutput.ReadToEnd();
            bool running = !frame.HasExited;
            frame.Kill();
            Assert.True(running);
            Assert.Contains("\"jalmenia.net\"", tree);
            // With no report file, the probe was never invoked.
            Assert.False(File.Exists(program.ReportFile));
        }
    }

    public class RefusingLicenseProvider : LicenseProvider
    {
        public override License GetLicense(LicenseContext context, Type type, object instance, bool allowExceptions)
        {
            // Refuses every licence: it throws when exceptions are allowed and returns null
            // otherwise.
            if (allowExceptions)
            {
                throw new LicenseException(type, instance, "No licence for " + type.Name);
            }
            return null;
        }
    }

    [Modul("Refused", "Refused")]
    [LicenseProvider(typeof(RefusingLicenseProvider))]
    public class RefusedModul
    {
    }

    [Modul("Plain", "Plain")]
    public class PlainModul
    {
    }

    public class ModulManagerTests
    {
        [Fact]
        public void AModuleWhoseLicenceIsRefusedIsNotStarted()
        {
            ModulManager manager = new ModulManager(new ServiceContainer());
            manager.ScanForModuls(typeof(RefusedModul).Assembly.Location);
            // InvokeModul lets the licence exception through and CurrentModul stays null. A module
            // with no licence provider then starts and becomes current.
            Assert.Throws<LicenseException>(() => manager.InvokeModul(typeof(RefusedModul), null, false));
            Assert.Null(manager.CurrentModul);
            Assert.True(manager.InvokeModul(typeof(PlainModul), null, false));
            Assert.Equal("Plain", manager.CurrentModul.Name);
        }

        [Fact]
        public void AnAssemblyScannedTwiceIsRecordedOnceAndAFailureIsKept()
        {
            ModulManager manager = new ModulManager(new ServiceContainer());
            manager.ScanForModuls(typeof(RefusedModul).Assembly.Location);
            // This assembly's modules are not marked as main, so MainModuls stays null.
            Assert.Null(manager.MainModuls);
            manager.ScanForModuls(FrameProgram.Probe);
            manager.ScanForModuls(FrameProgram.Probe);
            // Scanning the probe twice records its main module only once.
            Assert.Single(manager.MainModuls);
            Assert.Null(manager.ModulScanException);
            // A file that is not an assembly leaves a BadImageFormatException in
            // ModulScanException instead of throwing.
            manager.ScanForModuls(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "Employees.XML"));
            Assert.IsType<BadImageFormatException>(manager.ModulScanException);
        }
    }
}
