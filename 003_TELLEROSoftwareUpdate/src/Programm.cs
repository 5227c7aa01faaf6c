/*
 * Runs a console updater that builds paths, a trace log, startup parameters and two controllers,
 * then calls CheckUpdateReqired, stops the desktop application and the data service, downloads
 * files and restarts what the entry point asks for. The static properties hold state shared by the
 * steps. Initialize must fill them before UpdateLogic reads them, and ShutdownUpdateHandler then
 * closes the log and clears most references, so Main's call order is required.
 */
using System;
using CfdDataLoaderSys.AppController;
using CfdDataLoaderSys.BusinessLogic;

namespace TELLERO.SoftwareUpdate
{
    internal static class Programm
    {
        #region Private Fields

        /// <summary>
        /// Set in Initialize and cleared to null in ShutdownUpdateHandler, except _MyStartupParams,
        /// which stays set.
        /// </summary>
        private static ApplicationPfade _MyAppPfade;
        private static ApplicationTraceListener _MyAppLog;
        private static SoftwareUpdateController _MySoftwareUpdate;
        private static ProcessController _MyProcessController;
        private static ApplicationStartupParams _MyStartupParams;

        #endregion Private Fields

        #region Public Properties

        public static ApplicationPfade MyAppPfade
        {
            get { return _MyAppPfade; }
            set { _MyAppPfade = value; }
        }

        public static ApplicationTraceListener MyAppLog
        {
            get { return _MyAppLog; }
            set { _MyAppLog = value; }
        }

        public static SoftwareUpdateController MySoftwareUpdate
        {
            get { return _MySoftwareUpdate; }
            set
            {
                _MySoftwareUpdate = value;
            }
        }

        public static ProcessController MyProcessController
        {
            get { return _MyProcessController; }
            set
            {
                _MyProcessController = value;
            }
        }

        public static ApplicationStartupParams MyStartupParams
        {
            get { return _MyStartupParams; }
            set
            {
                _MyStartupParams = value;
            }
        }

        #endregion Public Properties

        #region SUB MAIN

        [STAThread]
        public static void Main()
        {
            Console.WriteLine(".");
            Console.WriteLine(".");
            Console.WriteLine("Update in progress...");

            Initialize();
            UpdateLogic();
            ShutdownUpdateHandler();
        }

        private static void Initialize()
        {
            MyAppPfade = new ApplicationPfade();
            // The log is built first because WriteUpdateStart and every later step write to it.
            MyAppLog = new ApplicationTraceListener(MyAppPfade.UserAppSessionLogFilename, "UpdaterLog");
            // Registering with Trace.Listeners also routes System.Diagnostics.Trace output into
            // this session log.
            System.Diagnostics.Trace.Listeners.Add(MyAppLog);
            MyAppLog.WriteUpdateStart();
            // Environment.GetCommandLineArgs includes the executable path as its first element.
            MyStartupParams = new ApplicationStartupParams(Environment.GetCommandLineArgs());
            // Both controllers share the same paths and log instance.
            MySoftwareUpdate = new SoftwareUpdateController(MyAppPfade, MyAppLog);
            MyProcessController = new ProcessController(MyAppPfade, MyAppLog);
        }

        private static void UpdateLogic()
        {
            MyAppLog.WriteLine($@"Download and Install new Version into InstallFolder ""{MyAppPfade.InstallationPath}""", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString());
            MyAppLog.WriteLine($"EntryPoint: {MyStartupParams.EntryPoint} {MyStartupParams.StartupMode} {MyStartupParams.StartupFileName}", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString());

            MySoftwareUpdate.CheckUpdateReqired();
            MyAppLog.WriteLine($"Available Version: {MySoftwareUpdate.AvailableVersion}", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString());
            MyAppLog.WriteLine($"Deployed At      : {MySoftwareUpdate.deployedAt}", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString());

            // Both processes are stopped before DownloadFiles runs, and are started again only
            // after it returns.
            MyProcessController.ShutdownDesktopApplication();
            MyProcessController.StopCfdDataService();
            MySoftwareUpdate.DownloadFiles();
            // The comparison is case-sensitive. "DESKTOP" restarts both, passing true to
            // StartCfdDataService, and "SERVICE" restarts only the service with false. Any other
            // value, null included, restarts nothing.
            if (MyStartupParams.EntryPoint == "DESKTOP")
            {
                MyProcessController.StartupDesktopApplication(MyStartupParams);
                MyProcessController.StartCfdDataService(true);
            }
            if (MyStartupParams.EntryPoint == "SERVICE")
            {
                MyProcessController.StartCfdDataService(false);
            }
        }

        private static void ShutdownUpdateHandler()
        {
            MyAppLog.WriteUpdateCompleted();
            // Removing the listener before Dispose keeps later Trace output from reaching a
            // disposed writer.
            System.Diagnostics.Trace.Listeners.Remove(MyAppLog);
            MyAppLog.Dispose();
            MyAppLog = null;
            MyAppPfade = null;
            MySoftwareUpdate = null;
            MyProcessController = null;
        }

        #endregion SUB MAIN
    }
}
