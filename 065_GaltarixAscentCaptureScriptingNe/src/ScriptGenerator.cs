using System.Runtime.InteropServices;

using Galtarix.AscentCaptureAdminMod;

namespace Galtarix.AscentCapture.Scripting.NetScript
{
  /// <summary>
  /// What the Administration module calls to create the .NET script project of a document class,
  /// a folder class or a recognition profile, under the script ID it gives the script.
  /// </summary>
  [Guid("8673DBEA-41C5-4EDF-96E1-81C64B1BF6D6")]
  [InterfaceType(ComInterfaceType.InterfaceIsDual)]
  [ComVisible(true)]
  public interface IScriptGenerator
  {
    void GenerateDocumentValidationScript(DocumentClass oDocumentClass, int nScriptID);
    void GenerateFolderValidationScript(FolderClass oFolderClass, int nScriptID);
    void GenerateRecognitionScript(RecognitionProf oRecognitionProf, int nScriptID);
  }

  [Guid("3D53AE49-52A3-46FD-993C-1ACCFCEC933D")]
  [ProgId("Galtarix.AscentCapture.Scripting.NetScript.ScriptGenerator")]
  [ClassInterface(ClassInterfaceType.None)]
  [ComVisible(true)]
  public sealed class ScriptGenerator : IScriptGenerator
  {
    public void GenerateDocumentValidationScript(DocumentClass oDocumentClass, int nScriptID)
    {
      new ValidationScriptGenerator().Generate(oDocumentClass, nScriptID);
    }

    public void GenerateFolderValidationScript(FolderClass oFolderClass, int nScriptID)
    {
      new ValidationScriptGenerator().Generate(oFolderClass, nScriptID);
    }

    public void GenerateRecognitionScript(RecognitionProf oRecognitionProf, int nScriptID)
    {
      new RecognitionScriptGenerator().Generate(oRecognitionProf, nScriptID);
    }
  }
}
