using System;
using System.Threading;
using System.Windows.Forms;

namespace jalmenia.net.ExceptionManager
{
	/// <summary>Shows an exception to the user with what happened, what follows and what to do.</summary>
	public static class HandledExceptionManager
	{
		public static DialogResult ShowDialog(string what, string consequence, string recovery, Exception exception,
			MessageBoxButtons buttons, MessageBoxIcon icon)
		{
			string text = string.Format("{0}\n\n{1}\n\n{2}\n\n{3}", what, consequence, recovery, exception);
			return MessageBox.Show(text, Application.ProductName, buttons, icon);
		}
	}

	/// <summary>Reports the exceptions nobody handled.</summary>
	public static class UnhandledExceptionManager
	{
		private static bool _ConsoleApp;

		/// <summary>Hooks the unhandled exceptions of the windows and of the application domain.</summary>
		public static void AddHandler(bool consoleApp)
		{
			_ConsoleApp = consoleApp;
			if (!consoleApp)
			{
				Application.ThreadException += OnThreadException;
			}
			AppDomain.CurrentDomain.UnhandledException += OnUnhandledException;
		}

		private static void OnThreadException(object sender, ThreadExceptionEventArgs e)
		{
			Report(e.Exception);
		}

		private static void OnUnhandledException(object sender, UnhandledExceptionEventArgs e)
		{
			Report(e.ExceptionObject as Exception);
		}

		private static void Report(Exception exception)
		{
			if (_ConsoleApp)
			{
				Console.Error.WriteLine(exception);
				return;
			}
			HandledExceptionManager.ShowDialog(exception == null ? "Unknown error" : exception.Message,
				"The action was not completed.", "Try again; if the error still occurs, restart the application.",
				exception, MessageBoxButtons.OK, MessageBoxIcon.Stop);
		}
	}
}
