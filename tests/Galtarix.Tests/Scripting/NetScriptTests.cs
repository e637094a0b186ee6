using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using Galtarix.AscentCapture.Scripting;
using Galtarix.AscentCapture.Scripting.NetScript;
using Galtarix.AscentCaptureAdminMod;
using Galtarix.RENLETEC.Configuration;
using Microsoft.Win32;
using Xunit;

namespace Galtarix.Tests.Scripting
{
    /// <summary>
    /// 065's generators on a server path of their own, with a VB2010 template as the suite installs
    /// it and Visual Studio 2010 registered; the generated script is compiled against 029's SDK.
    /// </summary>
    public class NetScriptTests : IDisposable
    {
        private const string cm_strVSKey = @"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\VisualStudio\10.0";
        private readonly string m_strServer = Path.Combine(Path.GetTempPath(), "galtarix-netscript-" + Guid.NewGuid().ToString("N"));
        private readonly object m_oServerPath = AscentInfo.GetRegistrySetting("ServerPath", null, false);
        private readonly string m_strScripts;

        public NetScriptTests()
        {
            m_strScripts = Path.Combine(m_strServer, "AdminDB", "Scripts");
            string strTemplate = Path.Combine(m_strScripts, "VB2010Template");
            Directory.CreateDirectory(Path.Combine(strTemplate, "My Project"));
            File.WriteAllText(Path.Combine(strTemplate, "Template.vbproj"), "%SCRIPT_NAME%|%PROJECT_GUID%|%START_PROGRAM%|%YEAR%");
            File.WriteAllText(Path.Combine(strTemplate, "My Project", "AssemblyInfo.vb"), "<Assembly: Guid(\"%ASSEMBLY_GUID%\")>");
            AscentInfo.SetRegistrySetting("ServerPath", m_strServer, false);
            Registry.SetValue(cm_strVSKey, "InstallDir", "/opt/vs");
        }

        public void Dispose()
        {
            Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\Microsoft\VisualStudio", false);
            AscentInfo.SetRegistrySetting("ServerPath", m_oServerPath, false);
            Directory.Delete(m_strServer, true);
        }

        [Fact]
        public void ValidationScriptProjectIsMadeFromTheTemplateAndCompilesAgainstTheSdk()
        {
            DocumentClass oClass = new DocumentClass { Name = "Invoice No." };
            oClass.IndexFields.Add(new IndexField { Name = "Amount ($)" });
            oClass.IndexFields.Add(new IndexField { Name = "Customer" });

            new ValidationScriptGenerator().Generate(oClass, 26);

            string strProject = Path.Combine(m_strScripts, "0000001a", "Invoice_No_");
            string[] astrParts = File.ReadAllText(Path.Combine(strProject, "Invoice_No_.vbproj")).Split('|');
            Assert.Equal("Invoice_No_", astrParts[0]);
            Assert.Matches("^\\{[0-9A-F-]{36}\\}$", astrParts[1]);
            Assert.Equal(Path.Combine(AscentInfo.ExePath, "Index.exe"), astrParts[2]);
            Assert.Equal(DateTime.Now.Year.ToString(), astrParts[3]);
            Assert.Matches("Guid\\(\"[0-9a-f-]{36}\"\\)", File.ReadAllText(Path.Combine(strProject, "My Project", "AssemblyInfo.vb")));

            Type oScript = Compile(Path.Combine(strProject, "Invoice_No_.vb")).GetType("Invoice_No_.Invoice_No_");
            Assert.Equal(typeof(DocumentValidationScript), oScript.BaseType);
            FieldInfo[] aoFields = oScript.GetFields(BindingFlags.NonPublic | BindingFlags.Instance)
                .Where(o => o.GetCustomAttribute<IndexFieldVariableAttribute>() != null).ToArray();
            Assert.Equal(new[] { "Amount ($)", "Customer" }, aoFields.Select(o => o.GetCustomAttribute<IndexFieldVariableAttribute>().FieldName));
            Assert.All(aoFields, o => Assert.Equal(typeof(FieldScript), o.FieldType));
        }

        [Fact]
        public void FolderAndRecognitionScriptsDeriveFromTheirBases()
        {
            FolderClass oFolder = new FolderClass { Name = "Box" };
            oFolder.IndexFields.Add(new IndexField { Name = "Box Number" });
            new ValidationScriptGenerator().Generate(oFolder, 1);
            new RecognitionScriptGenerator().Generate(new RecognitionProf { Name = "Forms" }, 2);

            Assert.Equal(typeof(FolderValidationScript), Compile(Path.Combine(m_strScripts, "00000001", "Box", "Box.vb")).GetType("Box.Box").BaseType);
            Assert.Equal(typeof(RecognitionScript), Compile(Path.Combine(m_strScripts, "00000002", "Forms", "Forms.vb")).GetType("Forms.Forms").BaseType);
            Assert.Contains("Fp.exe", File.ReadAllText(Path.Combine(m_strScripts, "00000002", "Forms", "Forms.vbproj")));
        }

        [Fact]
        public void WithoutVisualBasicInstalledNoProjectIsMade()
        {
            Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\Microsoft\VisualStudio", false);

            Assert.Throws<InvalidOperationException>(() => new RecognitionScriptGenerator().Generate(new RecognitionProf { Name = "Forms" }, 2));
            Assert.False(Directory.Exists(Path.Combine(m_strScripts, "00000002")));
        }

        /// <summary>Compiles a script as its project would, with the SDK's compiler (vbc) and Mono's framework.</summary>
        private static Assembly Compile(string strSource)
        {
            string strDotnet = Environment.GetEnvironmentVariable("DOTNET_HOST_PATH");
            if (string.IsNullOrEmpty(strDotnet))
                strDotnet = Run("readlink", "-f \"$(command -v dotnet)\"", true).Trim();
            string strVbc = Directory.GetFiles(Path.Combine(Path.GetDirectoryName(strDotnet), "sdk"), "vbc.dll", SearchOption.AllDirectories).First(o => o.Contains("bincore"));
            string strOut = Path.ChangeExtension(strSource, ".dll");
            string strBin = Path.GetDirectoryName(typeof(DocumentValidationScript).Assembly.Location);
            Run(strDotnet, string.Format("exec \"{0}\" -nologo -target:library -out:\"{1}\" -sdkpath:\"{2}\" -r:\"{3}\" -r:\"{4}\" \"{5}\"", strVbc, strOut,
                Path.GetDirectoryName(typeof(object).Assembly.Location), Path.Combine(strBin, "Galtarix.AscentCapture.Scripting.dll"),
                Path.Combine(strBin, "Galtarix.AscentCaptureModule.dll"), strSource), false);
            return Assembly.Load(File.ReadAllBytes(strOut));
        }

        private static string Run(string strProgram, string strArgs, bool bShell)
        {
            ProcessStartInfo oInfo = bShell ? new ProcessStartInfo("/bin/sh", "-c '" + strProgram + " " + strArgs + "'") : new ProcessStartInfo(strProgram, strArgs);
            oInfo.UseShellExecute = false;
            oInfo.RedirectStandardOutput = true;
            using (Process oProcess = Process.Start(oInfo))
            {
                string strOutput = oProcess.StandardOutput.ReadToEnd();
                oProcess.WaitForExit();
                Assert.True(oProcess.ExitCode == 0, strOutput);
                return strOutput;
            }
        }
    }
}
