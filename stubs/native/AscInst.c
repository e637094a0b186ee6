/*
 * Stands in for AscInst.dll, the product's native installation library (used by 012, AppInit).
 * Only CreateScanSources is called: it makes a scan source for each scanner that the scanner
 * driver knows. No scanner is attached here and the driver's stand-in knows none (stubs/VRS), so
 * there is no source to make.
 */
void CreateScanSources(void)
{
}
