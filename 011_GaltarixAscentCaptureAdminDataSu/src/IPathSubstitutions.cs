/*
 * Declares the COM-visible, IUnknown-based contract for path substitution, covering database-wide
 * substitution for a batch definition id, single-value and XML substitution, a validation switch
 * and a check for pending substitutions.
 */
using System.Runtime.InteropServices;
using Galtarix.IKdoLib;

namespace Galtarix.AscentCapture.AdminDataSubstitutionCom
{
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [ComVisible(true)]
    [Guid("86D9AD4A-02CD-4421-86F5-3E2F4CCA0A26")]
    public interface IPathSubstitutions
    {
        void DoSubstitutions(IKdoDatabase database, int batchDefId);

        string Substitution(string value, string defaultValue);

        string XmlSubstitution(string value);

        bool ValidatePath { set; }

        bool HasSubstitution();
    }
}
