using System;
using System.Threading;
using System.Diagnostics;
using System.Globalization;

namespace jalmenia.net.PostUpdate {
	class PostUpdate {
		[STAThread]
		static void Main(string[] args) {
			// There should be two:
			if (args.Length != 2) {
				return;
			}

			int pid = int.Parse(args[0]);
			string magicToken = args[1];
			// The lock name comes from the token, so only processes given the same token share it.
			Mutex m = new Mutex(false, string.Format(CultureInfo.InvariantCulture, "WaitApplication_{0}", magicToken));

			// Blocks until any other holder releases the lock, then owns it once.
			m.WaitOne();

			Process p = null;
			try {
				p = Process.GetProcessById(pid);
			} catch {
				// If we could not find the specified PID, release the lock and quit.
				m.ReleaseMutex();
				return;
			}

			// Now wait on that process to do what it needs to do.
			// so first wait for it to quit. Mono's WaitForExit returns at once for a process that
			// is not its child, so poll HasExited instead.
			while (!p.HasExited) {
				Thread.Sleep(100);
			}

			// Then release the mutex.
			m.ReleaseMutex();
		}
	}
}
