/*
 * Generates a VB validation script project for a document class or a folder class; the two
 * Generate overloads differ only in the base class name they pass on. After the template project
 * is created, the generated class gets one WithEvents FieldScript variable per index field, each
 * tagged with the field's unsanitized name.
 */
using System;
using System.Text;

using System.CodeDom.Compiler;
using System.CodeDom;

using Galtarix.AscentCaptureAdminMod;

namespace Galtarix.AscentCapture.Scripting.NetScript
{
  internal sealed class ValidationScriptGenerator : ScriptGeneratorBase
  {
    public ValidationScriptGenerator()
    {
    }

    public void Generate(DocumentClass oDocumentClass, int nScriptID)
    {
      InternalGenerate(
        oDocumentClass.Name,
        "DocumentValidationScript",
        oDocumentClass.IndexFields,
        nScriptID);
    }

    public void Generate(FolderClass oFolderClass, int nScriptID)
    {
      InternalGenerate(
        oFolderClass.Name,
        "FolderValidationScript",
        oFolderClass.IndexFields,
        nScriptID);

    }

    private void InternalGenerate(string strClassName, string strBaseClass,
                                  IndexFields oIndexFields, int nScriptID)
    {

      string strScriptID = nScriptID.ToString("x8");
      string strScriptProjectName = ReplaceNonAlphanumericCharacters(strClassName);

      // Must run before SaveScript, which writes into the folder this call creates.
      CreateScriptProject(strScriptID, strScriptProjectName, "Index.exe");

      CodeNamespace oNamespace = new CodeNamespace(strScriptProjectName);

      AddCommonImports(ref oNamespace);

      CodeTypeDeclaration oClass = new CodeTypeDeclaration(strScriptProjectName);
      oClass.BaseTypes.Add(strBaseClass);

      oNamespace.Types.Add(oClass);

      GenerateFields(oIndexFields, ref oClass);

      SaveScript(strScriptID, strScriptProjectName, oNamespace);

    }

    /// <summary>
    /// For field "Invoice No" this emits &lt;IndexFieldVariableAttribute("Invoice No")&gt; _ and,
    /// on the next line, Dim WithEvents Invoice_No As FieldScript. The trailing " _" is VB line
    /// continuation, which joins the attribute to the declaration.
    /// </summary>
    private void GenerateFields(IndexFields oFields, ref CodeTypeDeclaration oClass)
    {
      foreach (IndexField oField in oFields)
      {
        // We must add the field access variables
        string strField = ReplaceNonAlphanumericCharacters(oField.Name);

        StringBuilder sb = new StringBuilder();
        sb.Append("\t\t");
        sb.Append("<IndexFieldVariableAttribute(\"");
        sb.Append(oField.Name);
        sb.AppendLine("\")> _");
        sb.Append("\t\t");
        sb.AppendFormat("Dim WithEvents {0} As FieldScript", strField);

        // The provider writes snippet members out as raw text, so the string must already be valid
        // VB.
        CodeSnippetTypeMember oMember = new CodeSnippetTypeMember(sb.ToString());

        oClass.Members.Add(oMember);
        
      }
    }


  }
}
