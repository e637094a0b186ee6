// Stand-in for the suite's limited-resource library (COM Galtarix.LimitedResources): a module
// calls LimitedResourceDisposer.Dispose as it ends, to give back the scarce native resources that
// the capture runtime's COM libraries hold for the process. Those libraries are not here, so the
// process holds none and Dispose has nothing to give back.
using System.Runtime.InteropServices;

namespace Galtarix.LimitedResources
{
    public interface ILimitedResourceDisposer
    {
        void Dispose();
    }

    [ComImport, Guid("8E2C4A71-5D3B-4F9A-B6E0-1C7D9A3F2B64"), CoClass(typeof(LimitedResourceDisposerClass))]
    public interface LimitedResourceDisposer : ILimitedResourceDisposer
    {
    }

    public class LimitedResourceDisposerClass : LimitedResourceDisposer
    {
        public void Dispose()
        {
        }
    }
}
