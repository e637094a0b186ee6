// Stand-in for the suite's robust file system (COM class DorvolinRobustFilesystem of
// Galtarix.DorvolinFileSys), which retries file operations on the server's shares. 009 only makes
// one; no member is called yet.
using System.Runtime.InteropServices;

namespace Galtarix.DorvolinFileSys
{
    [ComImport, Guid("3D6A1F0E-8B7C-4E52-9C1A-6F2B0D4E7A15"), CoClass(typeof(DorvolinRobustFilesystemClass))]
    public interface DorvolinRobustFilesystem
    {
    }

    public class DorvolinRobustFilesystemClass : DorvolinRobustFilesystem
    {
    }
}
