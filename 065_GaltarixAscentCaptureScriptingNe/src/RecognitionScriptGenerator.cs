/*
 * Builds a VB script project for a recognition profile by copying the template project into a
 * folder named by the script ID and the sanitized profile name, then writing into it a class that
 * derives from RecognitionScript and has no members.
 */
using System.CodeDom.Compiler;
using System.CodeDom;

using Galtarix.AscentCaptureAdminMod;

namespace Galtarix.AscentCapture.Scripting.NetScript
{
  internal sealed class RecognitionScriptGenerator : ScriptGeneratorBase 
  {
    public RecognitionScriptGenerator()
    {
    }

    public void Generate(RecognitionProf oRecognitionProf, int nScriptID)
    {
      // Formats the ID as lowercase hex padded to eight digits, so ID 255 becomes "000000ff". The
      // same string names the project's parent folder.
      string strScriptID = nScriptID.ToString("x8");
      string strScriptProjectName = ReplaceNonAlphanumericCharacters(oRecognitionProf.Name);

      CreateScriptProject(strScriptID, strScriptProjectName, "Fp.exe");

      CodeNamespace oNamespace = new CodeNamespace(strScriptProjectName);

      AddCommonImports(ref oNamespace);

      CodeTypeDeclaration oClass = new CodeTypeDeclaration(strScriptProjectName);
      oClass.BaseTypes.Add("RecognitionScript");

      oNamespace.Types.Add(oClass);

      SaveScript(strScriptID, strScriptProjectName, oNamespace);
    }
   
  }
}
