/*
 * Gives the ShowAddScannerError message and its title. Each get looks the text up by name in the
 * assembly's ScanSourceResources, through one ResourceManager created with the class.
 */
using System.Resources;

namespace Galtarix.AscentCapture.ScanSource
{
    /// <summary>The texts of ScanSourceResources.resx.</summary>
    internal static class ScanSourceResources
    {
        private static readonly ResourceManager sm_oResources =
            new ResourceManager("Galtarix.AscentCapture.ScanSource.ScanSourceResources", typeof(ScanSourceResources).Assembly);

        internal static string ShowAddScannerError
        {
            get { return sm_oResources.GetString("ShowAddScannerError"); }
        }

        internal static string ShowAddScannerErrorTitle
        {
            get { return sm_oResources.GetString("ShowAddScannerErrorTitle"); }
        }
    }
}
