/*
 * Three xUnit tests each drive a framework piece directly. The first has an install helper count
 * services in an ACConfig file written under a fresh temporary server folder. The second
 * round-trips a batch filter control's criteria XML. The third checks that the same control takes
 * its UI culture from the product's Language registry setting. The tests share no state, and the
 * language test puts back the registry value and the thread's UI culture in a finally block so
 * later code on the thread is unaffected.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using Galtarix.ACConfiguration;
using Galtarix.ACIS.AciInstallHelper;
using Galtarix.BatchFilter;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Xml;
using Xunit;

namespace Galtarix.Tests.Framework
{
    public class FrameworkTests
    {
        private static string NewFolder()
        {
            // The GUID in N format adds 32 hex digits without dashes, so every call gets a folder
            // no other test uses; nothing here deletes it.
            string str = Path.Combine(Path.GetTempPath(), "galtarix-fw-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(str);
            return str;
        }

        [Fact]
        public void AciInstallHelper_CountsTheAciServicesNamedInACConfig()
        {
            string strServer = NewFolder();
            AciInstallHelper oHelper = new AciInstallHelper();
            // An empty folder with no Config file yet counts as zero services.
            Assert.Equal(0, oHelper.GetACIServiceCount(strServer));

            IACConfig oConfig = new ACConfig();
            // Initialize with the server folder must come before Write, which places the XML at
            // Config/ACConfig.xml under that folder, as the file check below shows.
            oConfig.Initialize(strServer, null);
            // Two of the three services carry the key ACIS\ACI Service and one has another key, so
            // a count by that key gives 2, not 3.
            oConfig.Write("<ACConfig><Services><ACIS>" +
                          "<Service Key=\"ACIS\\ACI Service\" Host=\"a\" Port=\"80\"/>" +
                          "<Service Key=\"Other\" Host=\"b\" Port=\"81\"/>" +
                          "<Service Key=\"ACIS\\ACI Service\" Host=\"c\" Port=\"82\"/>" +
                          "</ACIS></Services></ACConfig>");

            Assert.True(File.Exists(Path.Combine(Path.Combine(strServer, "Config"), "ACConfig.xml")));
            Assert.Equal(2, oHelper.GetACIServiceCount(strServer));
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
                // The batch class names are given before Initialize, so the criterion whose value
                // is Invoices finds that name among the items.
                oControl.SetBatchClassNameItems(new[] { "Invoices", "Orders" });
                oControl.Initialize(strXml, false, true);

                Assert.False(oControl.GetErrorLoadingCriteria());
                Assert.True(oControl.GetFilteringEnabled());
                DataElement oResult = new DataElement();
                oResult.SetXmlString(oControl.GetFilterCriteriaXML());
                List<DataElement> colNames = oResult.FindAllChildElementsByName("FilterCriteria/Name");
                // The criteria come back in the order they were given, compared by their Name
                // elements.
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
                // Reading the setting back first makes a failed registry write show up here rather
                // than as a wrong culture below.
                Assert.Equal("fr-FR", AscentInfo.GetRegistrySetting("Language", "", false));
                // Constructing the control is enough to switch the calling thread's UI culture.
                using (new BatchFilterControl())
                    Assert.Equal("fr-FR", Thread.CurrentThread.CurrentUICulture.Name);
            }
            finally
            {
                // DeleteValue with false does not throw if the value is already gone.
                using (Microsoft.Win32.RegistryKey oKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(AscentInfo.AscentHKLM, true))
                    oKey.DeleteValue("Language", false);
                Thread.CurrentThread.CurrentUICulture = oBefore;
            }
        }
    }
}
