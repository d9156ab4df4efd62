/*
 * A base for test fixtures that starts a web server over a repository folder through tools/site.sh
 * when constructed and stops it on Dispose, using the port its subclass gives. Get fetches a page
 * as text. Call posts form fields to a FormServer.asmx method and unwraps the XML reply. Xml
 * parses such a reply for XPath checks.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Text;
using System.Xml;

namespace jalmenia.net.Tests
{
    /// <summary>Serves one web root with tools/site.sh for the tests of a class, and calls it over HTTP.</summary>
    public abstract class Site : IDisposable
    {
        /// <summary>
        /// Found by walking up from the test's base directory to the folder that holds
        /// jalmenia.net.slnx; all repository paths here are relative to it.
        /// </summary>
        public static readonly string RepositoryRoot = FindRoot();
        public readonly string Url;
        private readonly int _Port;

        protected Site(string webRoot, int port)
        {
            _Port = port;
            Url = "http://127.0.0.1:" + port + "/";
            // A non-zero exit status from the start command makes construction throw.
            Assert(Tool("start " + Path.Combine(RepositoryRoot, webRoot) + " " + port) == 0, "the site did not start");
        }

        static string FindRoot()
        {
            string folder = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(folder, "jalmenia.net.slnx")))
            {
                // TrimEnd drops a trailing slash; otherwise GetDirectoryName would return the same
                // folder and the walk would not move up.
                folder = Path.GetDirectoryName(folder.TrimEnd('/'));
            }
            return folder;
        }

        static void Assert(bool condition, string message)
        {
            if (!condition) throw new InvalidOperationException(message);
        }

        int Tool(string arguments)
        {
            // Runs the script with bash and waits for it to exit before returning its exit code.
            Process process = Process.Start(new ProcessStartInfo("bash", Path.Combine(RepositoryRoot, "tools", "site.sh") + " " + arguments) { UseShellExecute = false });
            process.WaitForExit();
            return process.ExitCode;
        }

        public string Get(string path)
        {
            using (WebClient client = new WebClient())
            {
                return client.DownloadString(Url + path);
            }
        }

        /// <summary>Calls a web method of FormServer.asmx by HTTP POST and returns the string it gave back.</summary>
        public string Call(string method, params string[] namesAndValues)
        {
            StringBuilder form = new StringBuilder();
            // The arguments alternate between name and value, and only the values are
            // percent-escaped. For example, ("projectName","Employees","formName","X") gives
            // projectName=Employees&formName=X.
            for (int i = 0; i < namesAndValues.Length; i += 2)
            {
                form.AppendFormat("{0}{1}={2}", i == 0 ? "" : "&", namesAndValues[i], Uri.EscapeDataString(namesAndValues[i + 1]));
            }
            using (WebClient client = new WebClient())
            {
                client.Headers[HttpRequestHeader.ContentType] = "application/x-www-form-urlencoded";
                XmlDocument answer = new XmlDocument();
                answer.LoadXml(client.UploadString(Url + "FormServer.asmx/" + method, form.ToString()));
                // The reply wraps its result in one XML element. InnerText returns the string
                // inside, which for some methods is itself XML and is later parsed with Xml.
                return answer.DocumentElement.InnerText;
            }
        }

        public static XmlElement Xml(string text)
        {
            XmlDocument document = new XmlDocument();
            document.LoadXml(text);
            return document.DocumentElement;
        }

        public void Dispose()
        {
            // Stops the server started on this port.
            Tool("stop " + _Port);
        }
    }
}
