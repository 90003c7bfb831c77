/*
 * Keeps a single copy of the executable running. Another process counts as an instance only if it
 * has the same process name and its main module path equals this assembly's location. Depending on
 * the current command-line parameters, the other instance is closed; or closed and replaced after
 * a warning when IsRestartRequired reports a change; or brought forward, in which case the caller
 * is told to exit.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows;
using GARRALIN.DataInsight.Database.Allatia.Configuration;

namespace Browser
{
	public interface IRunAppOnce
	{
		bool IfAnotherInstanceRunningShowIt();
	}

    public class RunAppOnce : IRunAppOnce
    {
        [DllImport("user32.dll")]
        private static extern bool ShowWindowAsync(IntPtr hWnd, int cmdShow);

        [DllImport("user32.dll")]
        private static extern bool SetForegroundWindow(IntPtr hWnd);

        [DllImport("user32.dll")]
        private static extern bool IsIconic(IntPtr hWnd);

        private const int SW_HIDE = 0;
        private const int SW_SHOWNORMAL = 1;
        private const int SW_SHOW = 5;
        private const int SW_SHOWMINNOACTIVE = 7;
        private const int SW_RESTORE = 9;
        private const int SW_SHOWDEFAULT = 10;
        private const int SW_FORCEMINIMIZE = 11;

		private readonly ICommandLineParser _parametersParser;
        private IList<IntPtr> _mainWindowHandles;
        private int _processInstanceId;

		public RunAppOnce(ICommandLineParser parametersParser)
		{
			_parametersParser = parametersParser;
		}

		private Process RunningInstance()
		{
			var current = Process.GetCurrentProcess();
			var processes = Process.GetProcessesByName(current.ProcessName);

			foreach (Process process in processes)
			{
				if (process.Id != current.Id)
				{
					// The paths are compared as exact strings after forward slashes become
					// backslashes, so only a copy started from the same file counts.
					if (IsProcessRunFromExe(process.MainModule.FileName))
						return process;
				}
			}

			return null;
		}

		private bool IsProcessRunFromExe(string filename)
		{
			var executingDirectory = Assembly.GetExecutingAssembly().Location.Replace("/", @"\");

			return executingDirectory == filename;
		}

        private void ShowRunningInstance(Process instance, bool runAsInactive)
        {
            IntPtr handle = instance.MainWindowHandle;

            // An inactive start shows the other window minimized without activating it. Otherwise
            // the window is shown (restored when minimized) and brought to the foreground.
            if (runAsInactive)
            {
                ShowWindowAsync(handle, SW_SHOWMINNOACTIVE);
            }
            else
            {
                ShowWindowAsync(handle, IsIconic(handle) ? SW_RESTORE : SW_SHOW);
                SetForegroundWindow(handle);
            }
        }

		/// <summary>
		/// Returns true only when an existing instance was shown, and App then shuts this process
		/// down. False means there was no other instance or it was closed, so this launch continues
		/// unless App sees CloseApplication.
		/// </summary>
		public bool IfAnotherInstanceRunningShowIt()
		{
			var process = RunningInstance();

			if (process != null)
			{
                if (_parametersParser.CurrentParameters.CloseApplication)
                {
                    CloseProcess(process);
                    return false;
                }

				// The running process's parameters are read through the parser and compared with
				// this launch's; IsRestartRequired decides whether to replace that process.
				var runningParams = _parametersParser.ReadParameters(process);

				if (runningParams.IsRestartRequired(_parametersParser.CurrentParameters))
				{
					MessageBox.Show("Another user/password detected. Browser application must restart.", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
					CloseProcess(process);
				}
				else
				{
					ShowRunningInstance(process, _parametersParser.CurrentParameters.RunApplicationAsInactive);
					return true;
				}
			}

			return false;
		}

        private void CloseProcess(Process process)
        {
            try
            {
                // A process with a main window is asked to close it. Without a window, or if the
                // request throws, the process is killed instead.
                if (process.MainWindowHandle != IntPtr.Zero)
                    process.CloseMainWindow();
                else
                    KillProcess(process);
            }
            catch (Exception)
            {
                KillProcess(process);
            }
        }

        private void KillProcess(Process process)
        {
            try
            {
                process.Kill();
                // Waits up to 5000 ms for the process to exit; any exception from Kill or from the
                // wait is ignored.
                process.WaitForExit(5000);
            }
            catch (Win32Exception)
            { }
            catch (Exception)
            {
            }
        }
    }
}
