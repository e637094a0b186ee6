// Stand-in for the suite's security boost library, the COM class CBst of Galtarix.ACSBST, which
// lets a program reach the SQL Server database under the boost account that the installation
// names (a Windows logon). There are no Windows accounts here and the database is a file: Boost
// and Cleanup change nothing.
using System.Runtime.InteropServices;

namespace Galtarix.ACSBST
{
    [ComImport, Guid("3C0F6A2E-8B41-4E5D-9F27-6D1A2B7C4E90"), CoClass(typeof(CBstClass))]
    public interface IBst
    {
        void Init(ref string strPassword);
        void Boost();
        void Cleanup();
    }

    public class CBstClass : IBst
    {
        public void Init(ref string strPassword) { }
        public void Boost() { }
        public void Cleanup() { }
    }
}
