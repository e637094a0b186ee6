using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Error;

namespace Galtarix.ACConfiguration
{
    public interface IACConfig
    {
        void Initialize(string strServerPath, string strLocalPath);
        string Read();
        string PreWrite();
        void Write(string strXml);
    }

    /// <summary>
    /// The suite's shared configuration, Config\ACConfig.xml under the server path, as an XML
    /// string. A null path means the product's own (AscentInfo). A missing file reads as an empty
    /// ACConfig element.
    /// </summary>
    public class ACConfig : IACConfig
    {
        private const string cm_strModuleID = "ACConfig";
        private const string cm_strEmpty = "<ACConfig />";
        private string m_strServerPath;

        public void Initialize(string strServerPath, string strLocalPath)
        {
            m_strServerPath = strServerPath ?? AscentInfo.ServerPath;
        }

        private string FileName
        {
            get { return Path.Combine(Path.Combine(m_strServerPath ?? AscentInfo.ServerPath, "Config"), "ACConfig.xml"); }
        }

        public string Read()
        {
            try
            {
                string strFile = FileName;
                return File.Exists(strFile) ? File.ReadAllText(strFile) : cm_strEmpty;
            }
            catch (Exception oException)
            {
                throw new DorvolinException(cm_strModuleID, oException);
            }
        }

        /// <summary>The configuration to change and give back to Write.</summary>
        public string PreWrite()
        {
            return Read();
        }

        public void Write(string strXml)
        {
            try
            {
                string strFile = FileName;
                Directory.CreateDirectory(Path.GetDirectoryName(strFile));
                File.WriteAllText(strFile, strXml);
            }
            catch (Exception oException)
            {
                throw new DorvolinException(cm_strModuleID, oException);
            }
        }
    }

    public enum AC_CONFIG_UTIL_Enc_Mode
    {
        DECRYPT = 0,
        ENCRYPT = 1
    }

    /// <summary>
    /// Reversible encryption of stored credentials under the key the caller passes (AES, the key
    /// and IV derived from it; the cipher text as Base64).
    /// </summary>
    public class ACConfigUtil
    {
        public string ACUtil(int nMode, string strKey, string strText)
        {
            return ACUtilExtended(nMode, strKey, strText);
        }

        public string ACUtilExtended(int nMode, string strKey, string strText)
        {
            if (string.IsNullOrEmpty(strText)) return strText;
            using (Aes oAes = Aes.Create())
            {
                byte[] abyKey = new SHA256Managed().ComputeHash(Encoding.UTF8.GetBytes(strKey ?? ""));
                oAes.Key = abyKey;
                oAes.IV = new MD5CryptoServiceProvider().ComputeHash(abyKey);
                if (nMode == (int)AC_CONFIG_UTIL_Enc_Mode.ENCRYPT)
                {
                    byte[] aby = Encoding.UTF8.GetBytes(strText);
                    return Convert.ToBase64String(oAes.CreateEncryptor().TransformFinalBlock(aby, 0, aby.Length));
                }
                byte[] abyCipher = Convert.FromBase64String(strText);
                return Encoding.UTF8.GetString(oAes.CreateDecryptor().TransformFinalBlock(abyCipher, 0, abyCipher.Length));
            }
        }
    }
}
