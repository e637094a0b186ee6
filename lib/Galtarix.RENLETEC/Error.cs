/*
 * Looks up numbered resource strings with the product's name put in, and carries a module ID and
 * error number on the suite's exception. The number survives wrapping, because an inner
 * DorvolinException passes its own number on, and it survives serialization through a matching
 * pair of read and write steps. RethrowAsCOMException hands that number and message to unmanaged
 * callers as a COM error.
 */
using System;
using System.Reflection;
using System.Resources;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;

namespace Galtarix.RENLETEC.Error
{
    /// <summary>
    /// Resource manager of a part: the base name resolves in the assembly of the class that uses
    /// it (the derived class, or the caller of a plain instance). Numbered strings are "IDS_n".
    /// </summary>
    public class DorvolinResourceManager : ResourceManager
    {
        public const string ProductName = "Galtarix Capture";
        public const string ProductAbbreviation = "KC";

        /// <summary>
        /// Without inlining, GetCallingAssembly returns the assembly that constructs the manager
        /// rather than one further up the stack.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public DorvolinResourceManager(string baseName)
            : base(baseName, Assembly.GetCallingAssembly())
        {
            // A derived class resolves the base name in its own assembly. This replaces the
            // calling assembly passed to the base constructor.
            if (GetType() != typeof(DorvolinResourceManager))
                MainAssembly = GetType().Assembly;
        }

        public string GetString(int nId)
        {
            // For example, nId 12 looks up "IDS_12".
            return GetString("IDS_" + nId);
        }

        /// <summary>The numbered string with the product's name put in, formatted with the arguments.</summary>
        public string GetFormattedString(int nId, params object[] args)
        {
            // Tokens are replaced before formatting because string.Format would reject
            // "{ProductName}" as a format item.
            return string.Format(ReplaceProductTokens(GetString(nId)), args);
        }

        public static string ReplaceProductTokens(string str)
        {
            // A missing string stays null rather than failing in Replace.
            if (str == null) return null;
            return str.Replace("{ProductName}", ProductName).Replace("{ProductAbbreviation}", ProductAbbreviation);
        }
    }

    /// <summary>The suite's exception: a module ID, an error number and a message.</summary>
    [Serializable]
    public class DorvolinException : Exception
    {
        protected int m_nError;
        private string m_strModule;

        public DorvolinException(string strModule, Exception oInner)
            : base(oInner.Message, oInner)
        {
            m_strModule = strModule;
            // Any other exception gives its HResult as the number. oInner must not be null, since
            // its Message is read in the base call.
            m_nError = oInner is DorvolinException ? ((DorvolinException)oInner).Error : oInner.HResult;
            Source = oInner.Source;
        }

        /// <summary>
        /// Wraps the exception as the inner one, keeping its module, number and message.
        /// </summary>
        public DorvolinException(DorvolinException oException)
            : this(oException.m_strModule, oException)
        {
        }

        public DorvolinException(string strModule, int nError, string strMessage)
            : this(strModule, null, nError, strMessage, null, null)
        {
        }

        public DorvolinException(string strModule, object oSource, int nError, string strMessage)
            : this(strModule, oSource, nError, strMessage, null, null)
        {
        }

        public DorvolinException(string strModule, object oSource, int nError, string strMessage, object[] args)
            : this(strModule, oSource, nError, strMessage, args, null)
        {
        }

        public DorvolinException(string strModule, object oSource, int nError, string strMessage, object[] args, Exception oInner)
            : base(args == null || strMessage == null ? strMessage : string.Format(strMessage, args), oInner)
        {
            m_strModule = strModule;
            m_nError = nError;
            if (oSource != null)
                Source = oSource as string ?? oSource.GetType().FullName;
        }

        protected DorvolinException(SerializationInfo oInfo, StreamingContext oContext)
            : base(oInfo, oContext)
        {
            // These names must match the ones GetObjectData writes, or deserialization fails.
            m_nError = oInfo.GetInt32("m_nError");
            m_strModule = oInfo.GetString("m_strModule");
        }

        public int Error
        {
            get { return m_nError; }
        }

        public override void GetObjectData(SerializationInfo oInfo, StreamingContext oContext)
        {
            base.GetObjectData(oInfo, oContext);
            oInfo.AddValue("m_nError", m_nError);
            oInfo.AddValue("m_strModule", m_strModule);
        }

        /// <summary>Throws the exception as a COM error for an unmanaged caller: message and error number kept.</summary>
        public static void RethrowAsCOMException(Exception oException, string strModule)
        {
            // A foreign exception is wrapped so that its HResult becomes the COM error number.
            DorvolinException oDorvolin = oException as DorvolinException ?? new DorvolinException(strModule, oException);
            throw new COMException(oDorvolin.Message, oDorvolin.Error);
        }
    }
}
