/*
 * Starts the WPF application. It first hooks up a handler for exceptions on non-UI threads, then
 * parses the command line. From there it either hands over to an instance that is already running,
 * shuts down on a close request, or runs the Bootstrapper. Unhandled exceptions are logged as
 * fatal and shown through ExceptionModule, and OnExit lets the bootstrapper save its state.
 */
using System;
using System.Reflection;
using System.Windows;
using System.Windows.Threading;
using ExcepptionBox;
using log4net;
using log4net.Config;
using GARRALIN.DataInsight.Database.Allatia.Configuration;

namespace Browser
{
    public partial class App : Application
    {
        private static readonly log4net.ILog Log = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        private Bootstrapper _bootstrapper;

        protected override void OnStartup(StartupEventArgs e)
        {
            // The handler is hooked before anything else, so failures while parsing the command
            // line or checking for another instance are also logged and shown.
            HookUpNonUIThreadsException();
            
            var parser = new CommandLineParser(new CommandLineRetriever());
            var instanceChecker = new RunAppOnce(parser);

            if (instanceChecker.IfAnotherInstanceRunningShowIt())
                Shutdown();
            else
            {
                // When CloseApplication is set, the instance checker has already asked any other
                // instance to close, and this one exits as well without building the UI.
                if (parser.CurrentParameters.CloseApplication)
                    Shutdown();
                else
                {
                    base.OnStartup(e);

                    _bootstrapper = new Bootstrapper(parser.CurrentParameters.RunApplicationAsInactive);
                    _bootstrapper.Run();
                }
            }
        }

        protected override void OnExit(ExitEventArgs e) 
        { 
            // This field is null when startup ended early through Shutdown, because the
            // bootstrapper is created only on the run path.
            if (_bootstrapper != null) 
                _bootstrapper.Exit(); 

            base.OnExit(e); 
        }

        private void HookUpNonUIThreadsException()
        {
            AppDomain.CurrentDomain.UnhandledException += CurrentDomain_UnhandledException;
        }       

        private void Application_DispatcherUnhandledException(object sender, DispatcherUnhandledExceptionEventArgs e)
        {
            LogException(e.Exception);
            ShowException(e.Exception);

            // Marking the exception handled keeps the application running after the dialog is
            // dismissed.
            e.Handled = true;
        }

        private void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            // ExceptionObject need not be an Exception; in that case the cast gives null, and null
            // is what gets logged and shown.
            var ex = e.ExceptionObject as Exception;
            LogException(ex);
            ShowException(ex);
        }

        private void LogException(Exception ex)
        {
            Log.Fatal("Exception: ", ex);
        }

        private void ShowException(Exception ex)
        {
            var tmp = new ExceptionModule();
            tmp.ShowException(ex);
        }
    }
}
