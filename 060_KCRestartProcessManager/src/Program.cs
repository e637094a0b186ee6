namespace KCRestartProcessManager
{
    /// <summary>
    /// The KCRestart console tool: the ProcessManager's work as its command line asks for it; the
    /// exit code is DoWork's (0 done, 1 a failure or, with /InUse, files in use).
    /// </summary>
    static class Program
    {
        static int Main(string[] args)
        {
            ProcessManager oManager = new ProcessManager();
            oManager.InitializeFromCommandLineArgs(args);
            return oManager.DoWork();
        }
    }
}
