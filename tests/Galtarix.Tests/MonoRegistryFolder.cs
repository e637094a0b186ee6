using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace Galtarix.Tests
{
    /// <summary>
    /// The machine registry of a program that a test runs as a process (its MONO_REGISTRY_PATH),
    /// written and read in the files as Mono keeps them: a key is a folder (its path in lower case)
    /// holding values.xml.
    /// </summary>
    public class MonoRegistryFolder
    {
        public readonly string Folder;

        public MonoRegistryFolder(string strFolder)
        {
            Folder = strFolder;
        }

        private string ValuesFile(string strKey, string strHive = "LocalMachine")
        {
            return Path.Combine(Folder, strHive, strKey.Replace('\\', '/').ToLowerInvariant(), "values.xml");
        }

        /// <summary>Sets a value (a number as a DWORD, anything else as a string) in place of one of that name.</summary>
        public void Set(string strKey, string strName, object oValue)
        {
            string strFile = ValuesFile(strKey);
            Directory.CreateDirectory(Path.GetDirectoryName(strFile));
            XElement oValues = File.Exists(strFile) ? XElement.Load(strFile) : new XElement("values");
            oValues.Elements().Where(v => (string)v.Attribute("name") == strName).Remove();
            oValues.Add(new XElement("value", new XAttribute("name", strName), new XAttribute("type", oValue is int ? "int" : "string"), oValue));
            File.WriteAllText(strFile, oValues.ToString());
        }

        public string Get(string strKey, string strName, string strHive = "LocalMachine")
        {
            return XElement.Load(ValuesFile(strKey, strHive)).Elements().Single(v => (string)v.Attribute("name") == strName).Value;
        }

        /// <summary>The key's values as "name=value", in order of name.</summary>
        public string[] Values(string strKey)
        {
            return XElement.Load(ValuesFile(strKey)).Elements().Select(v => (string)v.Attribute("name") + "=" + v.Value).OrderBy(s => s).ToArray();
        }
    }
}
