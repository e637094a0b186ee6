/*
 * Runs the script generator against a throwaway copy of the AdminDB folder, then builds the script
 * project it writes with dotnet and inspects the resulting types by reflection. The constructor
 * copies AdminDB into a unique temporary server folder, points ServerPath at it and writes the
 * VisualStudio 10.0 InstallDir value. Dispose undoes all three: it removes the VisualStudio
 * registry tree, restores the saved ServerPath and deletes the folder. Build compiles a generated
 * project through Run, which fails the test with the build output when the exit code is not zero.
 * Run then loads the compiled assembly from its bytes.
 */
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
    /// 065's generators, through the entry the Administration module creates, on a server path of
    /// their own with the shipped VB2010 template and Visual Studio 2010 registered; the generated
    /// script project is built against 029's SDK.
    /// </summary>
    public class NetScriptTests : IDisposable
    {
        /// <summary>
        /// The constructor writes InstallDir under this key. The last test deletes the key so that
        /// it can see the generator refuse to work.
        /// </summary>
        private const string cm_strVSKey = @"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\VisualStudio\10.0";
        /// <summary>
        /// xUnit creates a new instance for each test, so every test gets its own GUID-named server
        /// folder and cannot see another test's scripts.
        /// </summary>
        private readonly string m_strServer = Path.Combine(Path.GetTempPath(), "galtarix-netscript-" + Guid.NewGuid().ToString("N"));
        private readonly object m_oServerPath = AscentInfo.GetRegistrySetting("ServerPath", null, false);
        private readonly string m_strScripts;

        public NetScriptTests()
        {
            m_strScripts = Path.Combine(m_strServer, "AdminDB", "Scripts");
            // Copies the whole AdminDB tree, template included, so the generator writes its
            // Scripts folder inside the copy and not beside the test binaries.
            Microsoft.VisualBasic.FileIO.FileSystem.CopyDirectory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AdminDB"), Path.Combine(m_strServer, "AdminDB"));
            AscentInfo.SetRegistrySetting("ServerPath", m_strServer, false);
            Registry.SetValue(cm_strVSKey, "InstallDir", "/opt/vs");
        }

        public void Dispose()
        {
            // throwOnMissingSubKey is false, so this does not fail after
            // WithoutVisualBasicInstalledNoProjectIsMade has already deleted the tree. It removes
            // the whole VisualStudio key, not just 10.0.
            Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\Microsoft\VisualStudio", false);
            AscentInfo.SetRegistrySetting("ServerPath", m_oServerPath, false);
            Directory.Delete(m_strServer, true);
        }

        [Fact]
        public void ValidationScriptProjectIsMadeFromTheTemplateAndBuildsAgainstTheSdk()
        {
            // The names hold spaces and punctuation that a VB identifier cannot contain. The
            // asserts below expect "Invoice No." to become Invoice_No_, while the index field
            // names are kept verbatim in the attributes.
            DocumentClass oClass = new DocumentClass { Name = "Invoice No." };
            oClass.IndexFields.Add(new IndexField { Name = "Amount ($)" });
            oClass.IndexFields.Add(new IndexField { Name = "Customer" });

            // The number picks the folder: 26 is written as eight lowercase hex digits,
            // "0000001a".
            new ScriptGenerator().GenerateDocumentValidationScript(oClass, 26);

            string strProject = Path.Combine(m_strScripts, "0000001a", "Invoice_No_");
            string strVbproj = File.ReadAllText(Path.Combine(strProject, "Invoice_No_.vbproj"));
            Assert.Matches("<ProjectGuid>\\{[0-9A-F-]{36}\\}</ProjectGuid>", strVbproj);
            Assert.Contains("<StartProgram>" + Path.Combine(AscentInfo.ExePath, "Index.exe") + "</StartProgram>", strVbproj);
            string strInfo = File.ReadAllText(Path.Combine(strProject, "My Project", "AssemblyInfo.vb"));
            Assert.Matches("Guid\\(\"[0-9a-f-]{36}\"\\)", strInfo);
            Assert.Contains("Copyright " + DateTime.Now.Year, strInfo);

            // Both the namespace and the class carry the sanitized name, giving
            // Invoice_No_.Invoice_No_.
            Type oScript = Build(strProject, "Invoice_No_").GetType("Invoice_No_.Invoice_No_");
            Assert.Equal(typeof(DocumentValidationScript), oScript.BaseType);
            // Only non-public instance fields marked with IndexFieldVariableAttribute count. The
            // test expects one per index field, in the order they were added, each typed
            // FieldScript.
            FieldInfo[] aoFields = oScript.GetFields(BindingFlags.NonPublic | BindingFlags.Instance)
                .Where(o => o.GetCustomAttribute<IndexFieldVariableAttribute>() != null).ToArray();
            Assert.Equal(new[] { "Amount ($)", "Customer" }, aoFields.Select(o => o.GetCustomAttribute<IndexFieldVariableAttribute>().FieldName));
            Assert.All(aoFields, o => Assert.Equal(typeof(FieldScript), o.FieldType));
        }

        [Fact]
        public void RecognitionScriptProjectStartsFpAndDerivesFromItsBase()
        {
            // Profile number 2 gives folder "00000002". The profile name Forms passes through
            // unchanged as project, namespace and class name.
            new ScriptGenerator().GenerateRecognitionScript(new RecognitionProf { Name = "Forms" }, 2);

            Assert.Equal(typeof(RecognitionScript), Build(Path.Combine(m_strScripts, "00000002", "Forms"), "Forms").GetType("Forms.Forms").BaseType);
            // A recognition project is expected to start Fp.exe, where a validation project starts
            // Index.exe.
            Assert.Contains("Fp.exe", File.ReadAllText(Path.Combine(m_strScripts, "00000002", "Forms", "Forms.vbproj")));
        }

        [Fact]
        public void WithoutVisualBasicInstalledNoProjectIsMade()
        {
            // With no VisualStudio key at all, the generator must throw and must not leave a
            // half-made "00000002" folder behind.
            Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\Microsoft\VisualStudio", false);

            Assert.Throws<InvalidOperationException>(() => new ScriptGenerator().GenerateRecognitionScript(new RecognitionProf { Name = "Forms" }, 2));
            Assert.False(Directory.Exists(Path.Combine(m_strScripts, "00000002")));
        }

        /// <summary>Builds a script project as the README says (dotnet build, no build server left running) and loads the script.</summary>
        private static Assembly Build(string strProject, string strName)
        {
            // Run asserts a zero exit code, so a compile error fails the test and shows the
            // build's output.
            Run("dotnet", string.Format("build \"{0}\" -nodeReuse:false -p:UseSharedCompilation=false", Path.Combine(strProject, strName + ".vbproj")));
            // Loading from a byte array leaves the DLL file unlocked, so Dispose can still delete
            // the server folder. The path assumes a net48 Debug build.
            return Assembly.Load(File.ReadAllBytes(Path.Combine(strProject, "bin", "Debug", "net48", strName + ".dll")));
        }

        private static void Run(string strProgram, string strArgs)
        {
            ProcessStartInfo oInfo = new ProcessStartInfo(strProgram, strArgs);
            oInfo.UseShellExecute = false;
            oInfo.RedirectStandardOutput = true;
            using (Process oProcess = Process.Start(oInfo))
            {
                // Standard output is read to the end before waiting. If the build wrote more than
                // the pipe buffer holds while nothing was reading, WaitForExit could block
                // forever.
                string strOutput = oProcess.StandardOutput.ReadToEnd();
                oProcess.WaitForExit();
                Assert.True(oProcess.ExitCode == 0, strOutput);
            }
        }
    }
}
