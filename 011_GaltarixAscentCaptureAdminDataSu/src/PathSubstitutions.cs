/*
 * Exposes the path substitution engine to COM by wrapping an instance of the same-named non-COM
 * class and forwarding every member to it unchanged.
 */
using System.Runtime.InteropServices;
using Galtarix.AscentCapture.AdminDataSubstitution;
using Galtarix.IKdoLib;

namespace Galtarix.AscentCapture.AdminDataSubstitutionCom
{
    [Guid("E964A0C8-4D9A-4a9d-9F0B-37DB2540C9A5")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
#pragma warning disable 618
    public class PathSubstitutions : IPathSubstitutions
#pragma warning restore 618
    {
        private Galtarix.AscentCapture.AdminDataSubstitution.PathSubstitutions pathSubstitutions;
        /// <summary>
        /// COM activation needs this public parameterless constructor, which creates a default
        /// inner instance to forward to.
        /// </summary>
        public PathSubstitutions() : this(new Galtarix.AscentCapture.AdminDataSubstitution.PathSubstitutions())
        {
        }

        /// <summary>
        /// Subclasses can pass a prepared inner instance here, and all members then forward to it.
        /// </summary>
        protected PathSubstitutions(Galtarix.AscentCapture.AdminDataSubstitution.PathSubstitutions pathSubstitutions)
        {
            this.pathSubstitutions = pathSubstitutions;
        }

        public string Substitution(string value, string defaultValue)
        {
            return pathSubstitutions.Substitution(value, defaultValue);
        }

        public string XmlSubstitution(string value)
        {
            return pathSubstitutions.XmlSubstitution(value);
        }

        public void DoSubstitutions(IKdoDatabase database, int batchDefId)
        {
            pathSubstitutions.DoSubstitutions(database, batchDefId);
        }

        /// <summary>
        /// Write-only, as in the interface, and the value goes straight to the inner instance.
        /// </summary>
        public bool ValidatePath
        {
            set
            {
                pathSubstitutions.ValidatePath = value;
            }
        }

        public bool HasSubstitution()
        {
            return pathSubstitutions.HasSubstitution();
        }
    }
}
