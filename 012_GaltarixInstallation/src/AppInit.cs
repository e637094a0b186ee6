using System;
using System.IO;
using System.Windows.Forms;

namespace Galtarix.Installation
{
   class AppInit
   {
      /// <summary>
      /// Windows Forms dialogs shown from here need a single-threaded apartment.
      /// </summary>
      [STAThread]
      static void Main( string[] args )
      {
         Application.EnableVisualStyles();

         //
         // First check to see if the user has passed in the /CreateSources
         // command line option to create scan sources.
         //
         if ( args.Length == 1 )
         {
            // A switch is recognized only as the sole argument, with either a / or - prefix and in
            // any casing. Each switch returns without running the ini steps.
            if ( String.Compare(args[0], "/CreateSources", StringComparison.OrdinalIgnoreCase) == 0 ||
                 String.Compare( args[0], "-CreateSources", StringComparison.OrdinalIgnoreCase ) == 0 )
            {
               AppInitSetup.CreateScanSources();
               return;
            }
         }

         //
         // Next check to see if the user has passed in the /UpgradeScanProfiles option to take the existing
         // scan profile files and upgrade their schema version.
         //
         if ( args.Length == 1 )
         {
            if ( String.Compare( args[0], "/UpgradeScanProfiles", StringComparison.OrdinalIgnoreCase ) == 0 ||
                 String.Compare( args[0], "-UpgradeScanProfiles", StringComparison.OrdinalIgnoreCase ) == 0 )
            {
               AppScanProfiles oScanProfiles = new AppScanProfiles();
               oScanProfiles.UpgradeScanProfileFiles();
               return;
            }
         }

         //
         // Next check to see if the user has passed in the /AppInitPrompt option to display the dialog
         // that prompts the user to create/remove scan sources.
         //
         if ( args.Length == 1 )
         {
            if ( String.Compare( args[0], "/AppInitPrompt", StringComparison.OrdinalIgnoreCase ) == 0 ||
                 String.Compare( args[0], "-AppInitPrompt", StringComparison.OrdinalIgnoreCase ) == 0 )
            {
               AppInitSetup oSetup = new AppInitSetup();
               oSetup.ShowAppInitPrompt();
               return;
            }
         }


         // Any other argument set, including none, falls through to the steps in
         // Config\AppInit.ini under the server path.
         string strIniFilePath = Path.Combine( Path.Combine(
                                              Galtarix.RENLETEC.Configuration.AscentInfo.ServerPath, "Config"), "AppInit.ini" );;

         // A missing ini file is not treated as an error; the program exits silently without a
         // dialog.
         if (!File.Exists(strIniFilePath))
         {
            //
            // If the ini file doesn't exist, go ahead and exit.
            //
            return;
         }

         AppInitSetup oAppInit = new AppInitSetup();
         oAppInit.Run(strIniFilePath);
      }
   }
}
