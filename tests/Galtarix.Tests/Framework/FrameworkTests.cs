using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using System.Threading;
using Galtarix.ACConfiguration;
using Galtarix.ACIS.ACISInterface;
using Galtarix.ACIS.AciInstallHelper;
using Galtarix.BatchFilter;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Error;
using Galtarix.RENLETEC.Log;
using Galtarix.RENLETEC.Xml;
using Xunit;

namespace Galtarix.Tests.Framework
{
    /// <summary>Numbered strings of the test assembly's Framework.FrameworkRes.resx, as parts subclass it.</summary>
    internal class FrameworkRes : DorvolinResourceManager
    {
        public FrameworkRes() : base("Galtarix.Tests.Framework.FrameworkRes") { }
    }

    public class FrameworkTests
    {
        private static string NewFolder()
        {
            string str = Path.Combine(Path.GetTempPath(), "galtarix-fw-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(str);
            return str;
        }

        [Fact]
        public void AciInstallHelper_CountsTheAciServicesNamedInACConfig()
        {
            string strServer = NewFolder();
            AciInstallHelper oHelper = new AciInstallHelper();
            Assert.Equal(0, oHelper.GetACIServiceCount(strServer));

            IACConfig oConfig = new ACConfig();
            oConfig.Initialize(strServer, null);
            oConfig.Write("<ACConfig><Services><ACIS>" +
                          "<Service Key=\"ACIS\\ACI Service\" Host=\"a\" Port=\"80\"/>" +
                          "<Service Key=\"Other\" Host=\"b\" Port=\"81\"/>" +
                          "<Service Key=\"ACIS\\ACI Service\" Host=\"c\" Port=\"82\"/>" +
                          "</ACIS></Services></ACConfig>");

            Assert.True(File.Exists(Path.Combine(Path.Combine(strServer, "Config"), "ACConfig.xml")));
            Assert.Equal(2, oHelper.GetACIServiceCount(strServer));
        }

        [Fact]
        public void ACIServerException_KeepsTheInnerErrorAcrossSerialization()
        {
            ACIServerException oException = new ACIServerException(
                new DorvolinException("MOD", 1234, "inner"), "Batch {0} failed", new object[] { "B1" });
            Assert.Equal("Batch B1 failed", oException.Message);
            Assert.Equal(1234, oException.Error);

            MemoryStream oStream = new MemoryStream();
            new BinaryFormatter().Serialize(oStream, oException);
            oStream.Position = 0;
            ACIServerException oCopy = (ACIServerException)new BinaryFormatter().Deserialize(oStream);
            Assert.Equal(1234, oCopy.Error);
            Assert.Equal("Batch B1 failed", oCopy.Message);

            ACIServerException oOther = new ACIServerException(new InvalidOperationException(), "x", null);
            Assert.Equal(oOther.HResult, oOther.Error);
        }

        [Fact]
        public void BatchFilterControl_GivesBackTheCriteriaItWasGiven()
        {
            string strXml = "<FilterCriteriaList><FilterCriteria><Name>Batch class</Name><BatchField /><Operator>Equal to</Operator>" +
                            "<ValueList><Value>Invoices</Value></ValueList></FilterCriteria>" +
                            "<FilterCriteria><Name>Batch name</Name><BatchField /><Operator>Contains</Operator>" +
                            "<ValueList><Value>Inv</Value></ValueList></FilterCriteria><FilteringEnabled>true</FilteringEnabled></FilterCriteriaList>";
            using (BatchFilterControl oControl = new BatchFilterControl())
            {
                oControl.SetBatchClassNameItems(new[] { "Invoices", "Orders" });
                oControl.Initialize(strXml, false, true);

                Assert.False(oControl.GetErrorLoadingCriteria());
                Assert.True(oControl.GetFilteringEnabled());
                DataElement oResult = new DataElement();
                oResult.SetXmlString(oControl.GetFilterCriteriaXML());
                List<DataElement> colNames = oResult.FindAllChildElementsByName("FilterCriteria/Name");
                Assert.Equal(new[] { "Batch class", "Batch name" }, colNames.ConvertAll(o => o.ElementText).ToArray());
                Assert.Equal("Invoices", oResult.FindSingleChildElementByName("FilterCriteria/ValueList/Value").ElementText);
            }
        }

        [Fact]
        public void BatchFilterControl_TakesTheProductsLanguageSetting()
        {
            System.Globalization.CultureInfo oBefore = Thread.CurrentThread.CurrentUICulture;
            try
            {
                AscentInfo.SetRegistrySetting("Language", "fr-FR", false);
                Assert.Equal("fr-FR", AscentInfo.GetRegistrySetting("Language", "", false));
                using (new BatchFilterControl())
                    Assert.Equal("fr-FR", Thread.CurrentThread.CurrentUICulture.Name);
            }
            finally
            {
                using (Microsoft.Win32.RegistryKey oKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(AscentInfo.AscentHKLM, true))
                    oKey.DeleteValue("Language", false);
                Thread.CurrentThread.CurrentUICulture = oBefore;
            }
        }

        [Fact]
        public void DorvolinResourceManager_ReadsNumberedStringsOfTheDerivedClassesAssembly()
        {
            FrameworkRes oRes = new FrameworkRes();
            Assert.Equal("Galtarix Capture could not read x.tif", oRes.GetFormattedString(1007, "x.tif"));
            Assert.Equal("KCN Server", DorvolinResourceManager.ReplaceProductTokens(oRes.GetString("Title")));
        }

        [Fact]
        public void DataElement_FindsByNameAndPathAndReadsAttributesWithDefaults()
        {
            DataElement oRoot = new DataElement();
            Assert.True(oRoot.IsNull());
            oRoot.SetXmlString("<R><A Flag=\"1\" Text=\"true\" N=\"42\"><B Key=\"k\">one</B></A><B Key=\"k\">two</B><C/></R>");

            Assert.Equal("one", oRoot.FindChildElementByName("B").ElementText);
            Assert.Null(oRoot.FindChildElementByName("Z"));
            Assert.True(oRoot.FindSingleChildElementByName("Z").IsNull());
            Assert.Equal("two", oRoot.FindSingleChildElementByName("B").ElementText);
            Assert.Equal(2, oRoot.FindAllChildElementsByName("//B").Count);
            System.Collections.IEnumerator e = oRoot.FindChildElementsByAttribute("B", "Key", "k");
            int n = 0;
            while (e.MoveNext()) n++;
            Assert.Equal(2, n);

            DataElement oA = oRoot.FindChildElementByName("A");
            Assert.True(oA.GetBooleanAttribute("Flag"));
            Assert.True(oA.GetBooleanAttribute("Text"));
            Assert.True(oA.GetBooleanAttribute("Missing", true));
            Assert.Equal(42L, oA.GetLongAttribute("N"));
            Assert.Equal(7, oA.GetIntAttribute("Missing", 7));
            Assert.Equal("d", oA.GetStringAttribute("Missing", "d"));

            DataElement oC = oRoot.FindChildElementByName("C");
            oC.SetBooleanAttribute("On", true);
            oC.CreateChildElement("D").ElementText = "x";
            oRoot.FindSingleChildElementByName("B").Delete();
            Assert.Equal("<R><A Flag=\"1\" Text=\"true\" N=\"42\"><B Key=\"k\">one</B></A><C On=\"1\"><D>x</D></C></R>", oRoot.GetXmlString());
        }

        [Fact]
        public void ACConfigUtil_ReadsBackOnlyUnderTheSameKey()
        {
            ACConfigUtil oUtil = new ACConfigUtil();
            string strCipher = oUtil.ACUtilExtended((int)AC_CONFIG_UTIL_Enc_Mode.ENCRYPT, "key", "secret");
            Assert.NotEqual("secret", strCipher);
            Assert.Equal("secret", oUtil.ACUtil((int)AC_CONFIG_UTIL_Enc_Mode.DECRYPT, "key", strCipher));
            string strWrongKey;
            try { strWrongKey = oUtil.ACUtil(0, "other", strCipher); }
            catch (System.Security.Cryptography.CryptographicException) { strWrongKey = null; }
            Assert.NotEqual("secret", strWrongKey);
        }

        [Fact]
        public void CaptureLog_AppendsTheErrorToTheLogUnderTheLocalPath()
        {
            string strMessage = "test " + Guid.NewGuid();
            CaptureLog oLog = new CaptureLog();
            oLog.SetAppInfo("FrameworkTests", "1.0");
            oLog.LogError("Source", 1, 2, 3, 4, 5, strMessage, "details", "stack");

            string strFile = Path.Combine(Path.Combine(AscentInfo.LocalPath, "Logs"), "ERR_" + DateTime.Now.ToString("yyMM") + ".txt");
            string[] astrLines = File.ReadAllLines(strFile);
            Assert.Contains("FrameworkTests\t1.0\tSource\t1\t2\t3\t4\t5\t" + strMessage + "\tdetails\tstack", astrLines[astrLines.Length - 1]);
        }
    }
}
