using System;
using System.IO;
using Galtarix.AscentCapture.ScanSource;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.ScanSource.Host
{
    /// <summary>
    /// The Scan module's part for the scan source plug-in: makes it for a source, with the scanner
    /// driver (its stand-in) in the program folder and its profile notifications on, selects the
    /// source's last profile and runs one job. After a profile is saved, the module writes its own
    /// scan settings to ScanProfilePath, as the Scan module does.
    /// </summary>
    internal static class Program
    {
        [STAThread]
        private static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.WriteLine("usage: Galtarix.ScanSource.Host <source> status|add|load|save|delete|share|revert|xml");
                return 1;
            }
            using (AscentCapture.ScanSource.ScanSource oSource = new AscentCapture.ScanSource.ScanSource())
            {
                oSource.SetVRSLocation(AscentInfo.ExePath);
                oSource.ConnectVRSProfileNotify();
                oSource.SourceName = args[0];
                oSource.ProfileName = oSource.GetDefaultProfile();
                bool bDone = true;
                switch (args[1])
                {
                    case "add": bDone = oSource.ShowAddScannerDialog(); break;
                    case "load":
                        bDone = oSource.ShowLoadProfileDialog();
                        if (bDone && oSource.VRSProfileNeedsToBeLoaded())
                            oSource.SetVRSProfile();
                        break;
                    case "save":
                        bDone = oSource.ShowSaveProfileDialog();
                        if (bDone)
                            File.WriteAllText(oSource.ScanProfilePath, "[Scan]\r\nSource=" + args[0] + "\r\n");
                        break;
                    case "delete": bDone = oSource.ShowDeleteProfileDialog(); break;
                    case "share": bDone = oSource.SaveProfilesAsShared(); break;
                    case "revert": bDone = oSource.RevertToSharedProfiles(); break;
                    case "xml": Console.WriteLine(oSource.GetSharedProfileXMLString()); break;
                    case "status": break;
                    default: Console.WriteLine("unknown job " + args[1]); return 1;
                }
                Console.WriteLine("done: " + bDone);
                Console.WriteLine("profile: " + oSource.ProfileName + " (" + oSource.ScanProfilePath + ", " + oSource.VRSProfilePath + ")");
                Console.WriteLine("profile file exists: " + oSource.ValidProfileFileExists());
                Console.WriteLine("shared profiles exist: " + oSource.SharedProfilesExist());
                Console.WriteLine("profiles shared: " + oSource.SourceProfilesAreShared + ", modified: " + oSource.SourceIsModified);
                return bDone ? 0 : 2;
            }
        }
    }
}
