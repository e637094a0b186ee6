namespace Galtarix.Installation
{
   /// <summary>
   /// Brings the scan profile files of an earlier version to the schema of this one. The profile
   /// files (the .ini and .cps files under LocalPath\ScannerProfiles and
   /// ServerPath\SharedScannerProfiles) are written by the scan module and the scanner driver,
   /// which are not here; no earlier schema of theirs is known, so every profile file here is of
   /// the current one and is left as it is.
   /// </summary>
   internal class AppScanProfiles
   {
      public void UpgradeScanProfileFiles()
      {
      }
   }
}
