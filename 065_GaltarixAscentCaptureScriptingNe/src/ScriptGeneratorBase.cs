/*
 * Provides the shared steps for generating VB script projects with CodeDom. A derived generator
 * calls CreateScriptProject first. That picks a template folder for the newest Visual Basic found
 * in the registry, copies it to {scriptID}\{project} under the admin scripts folder, renames its
 * top-level files and fills in template macros across the copied tree. The generator then builds a
 * CodeNamespace, adds AddCommonImports, and hands it to SaveScript, which writes the VB source
 * into that same folder. One provider and one set of options are created per generator and reused
 * for every save.
 */
using System;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;

using System.CodeDom.Compiler;
using System.CodeDom;

using Microsoft.Win32;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.AscentCapture.Scripting.NetScript
{
  abstract class ScriptGeneratorBase
  {
    /// <summary>
    /// The provider's FileExtension sets the saved file's extension. Derived generators add raw VB
    /// snippets, so the language here has to stay VB.
    /// </summary>
    CodeDomProvider m_oProvider;
    CodeGeneratorOptions m_oOptions;

    public ScriptGeneratorBase()
    {
      m_oProvider = new Microsoft.VisualBasic.VBCodeProvider();
      m_oOptions = new CodeGeneratorOptions();

      // Emits members in the order they were added, so generated field declarations keep the index
      // field order.
      m_oOptions.VerbatimOrder = true;
      m_oOptions.IndentString = "\t";
      m_oOptions.BlankLinesBetweenMembers = true;
    }

    protected void CreateScriptProject(string strScriptID, string strProjectName, string strStartModule)
    {
      CreateScriptProjectUsingTemplate(strScriptID, strProjectName, strStartModule);
    }

    protected string GetAdminScriptsFolder()
    {
      return AscentInfo.ServerPath + "\\AdminDB\\Scripts";
    }

    /// <summary>
    /// \W matches each character that is not a letter, digit or underscore, so "Invoice Form-2"
    /// becomes "Invoice_Form_2". The result names the namespace, class, folder and files.
    /// </summary>
    internal static string ReplaceNonAlphanumericCharacters(string strSource)
    {
      Regex re = new System.Text.RegularExpressions.Regex("\\W");
      string strResult = re.Replace(strSource, "_");

      return strResult;
    }

    protected void AddCommonImports(ref CodeNamespace oNamespace)
    {
      oNamespace.Imports.Add(new CodeNamespaceImport("System"));

      // adding import for collections and stuff
      oNamespace.Imports.Add(new CodeNamespaceImport("System.Collections.Generic"));
      oNamespace.Imports.Add(new CodeNamespaceImport("System.Text"));

      // adding import for ACScripting
      oNamespace.Imports.Add(new CodeNamespaceImport("Galtarix.AscentCapture.Scripting"));
      oNamespace.Imports.Add(new CodeNamespaceImport("Galtarix.AscentCaptureModule"));
    }

    protected void SaveScript(string strScriptID, string strFilename,
                              CodeNamespace oNamespace)
    {
      // Produces {scripts folder}\{scriptID}\{name}\{name}.vb. CreateScriptProject creates that
      // folder and must run first, or the StreamWriter cannot open the path.
      string strPath = string.Format("{0}\\{1}\\{2}\\{2}.{3}",
                                     GetAdminScriptsFolder(),
                                     strScriptID,
                                     strFilename,
                                     m_oProvider.FileExtension
      );

      TextWriter oWriter = null;

      try
      {
        // Passing false overwrites any existing source file instead of appending to it.
        oWriter = new StreamWriter(strPath, false);

        m_oProvider.GenerateCodeFromNamespace(oNamespace, oWriter, m_oOptions);
      }
      finally
      {
        if (oWriter != null)
          oWriter.Close();
      }
    }


    private enum VBVersion
    {
      Unknown = 0,
      VB2005 = 1,
      VB2008 = 2,
      VB2010 = 3
    }

    private void CreateScriptProjectUsingTemplate(string strScriptID, string strProjectName, string strStartModule)
    {
      string strProjectFolderName = ReplaceNonAlphanumericCharacters(strProjectName);
      string adminScriptsFolder = GetAdminScriptsFolder();

      // Path to Galtarix template project and destination script project
      string strTemplatePath;

      // Get the version of VB supported
      VBVersion vbVersion = GetInstalledVBVersion();
      // Unknown, meaning no supported install was found, ends here with InvalidOperationException
      // before anything is copied.
      switch (vbVersion)
      {
        case VBVersion.VB2010:
          strTemplatePath = Path.Combine(adminScriptsFolder, "VB2010Template");
          break;
        case VBVersion.VB2008:
          strTemplatePath = Path.Combine(adminScriptsFolder, "VB2008Template");
          break;
        case VBVersion.VB2005:
          strTemplatePath = Path.Combine(adminScriptsFolder, "VB2005Template");
          break;
        default:
          throw new InvalidOperationException();
      }

      // This is the same folder SaveScript writes to. The template is copied into it with
      // overwrite on, so files of the same name are replaced.
      string BasePath = string.Format("{0}\\{1}\\{2}", adminScriptsFolder, strScriptID, strProjectFolderName);

      // copy the template project to {scriptID}\{ProjectName}
      Microsoft.VisualBasic.FileIO.FileSystem.CopyDirectory(strTemplatePath, BasePath, true);

      //use FileInfo because file name will be changed!
      DirectoryInfo oDirInfo = new DirectoryInfo(BasePath);

      // Only files directly in BasePath are renamed. Files in subfolders keep their names but
      // still get their macros expanded.
      foreach (FileInfo currentFile in oDirInfo.GetFiles())
      {
        string strTemplateFileName = currentFile.Name.ToLowerInvariant();
        // The name is lowercased before the replacement, so for project "Invoice" the file
        // "Template.vbproj" becomes "Invoice.vbproj". The project name keeps its case, while the
        // rest of the file name stays lowercase.
        string strNewFileName = strTemplateFileName.Replace("template", strProjectName);
        currentFile.MoveTo(Path.Combine(BasePath, strNewFileName));
      }

      string strPathToGaltarixEXE = Path.Combine(AscentInfo.ExePath, strStartModule);
      // "D" gives the hyphenated form, lowercased here, and "B" wraps the GUID in braces,
      // uppercased. Both GUIDs are new for each project.
      string strAssemblyGuid = Guid.NewGuid().ToString("D").ToLower();
      string strProjectGuid = Guid.NewGuid().ToString("B").ToUpper();

      ExpandTemplateMacros(oDirInfo, strAssemblyGuid, strProjectGuid, strProjectName, strPathToGaltarixEXE);
    }

    private void ExpandTemplateMacros(DirectoryInfo oDirInfo, string strAssemblyGuid, string strProjectGuid,
        string strProjectName, string strPathToGaltarixEXE)
    {
      // Recurses into subfolders before handling this folder's own files, so every file in the
      // copied tree is expanded.
      foreach (DirectoryInfo oSubDirInfo in oDirInfo.GetDirectories())
      {
        ExpandTemplateMacros(oSubDirInfo, strAssemblyGuid, strProjectGuid, strProjectName, strPathToGaltarixEXE);
      }

      foreach (FileInfo oFileInfo in oDirInfo.GetFiles())
      {
        StreamReader oReader = oFileInfo.OpenText();
        string strFileContent;
        Encoding fileEncoding;
        try
        {
          // The reader's encoding is reused when the expanded text is written back.
          fileEncoding = oReader.CurrentEncoding;
          strFileContent = oReader.ReadToEnd();
        }
        finally
        {
          oReader.Dispose();
        }

        strFileContent = strFileContent.Replace("%SCRIPT_NAME%", strProjectName);
        strFileContent = strFileContent.Replace("%PROJECT_GUID%", strProjectGuid);
        strFileContent = strFileContent.Replace("%ASSEMBLY_GUID%", strAssemblyGuid);
        // %YEAR% becomes the year at the time the project is generated.
        strFileContent = strFileContent.Replace("%YEAR%", DateTime.Now.Year.ToString());
        strFileContent = strFileContent.Replace("%START_PROGRAM%", strPathToGaltarixEXE);

        // write the new file (with a temporary name)
        FileInfo oNewFileInfo = new FileInfo(oFileInfo.FullName + ".tmp");
        FileStream oNewStream = null;
        try
        {
          oNewStream = oNewFileInfo.OpenWrite();

          // For any encoding other than ASCII, the preamble (byte order mark), if there is one, is
          // written first, because GetBytes does not emit it.
          if (fileEncoding != Encoding.ASCII)
          {
            byte[] bytPreamble = fileEncoding.GetPreamble();
            if (bytPreamble.Length > 0)
              oNewStream.Write(bytPreamble, 0, bytPreamble.Length);
          }

          byte[] bytFileContent = fileEncoding.GetBytes(strFileContent);
          oNewStream.Write(bytFileContent, 0, bytFileContent.Length);
        }
        finally
        {
          if (oNewStream != null)
            oNewStream.Dispose();
        }


        // swap the files
        File.SetAttributes(oFileInfo.FullName, FileAttributes.Normal);

        File.Delete(oFileInfo.FullName);
        File.Move(oNewFileInfo.FullName, oFileInfo.FullName);
      }
    }


    // Mapping VB version to enumeration:
    private VBVersion GetInstalledVBVersion()
    {
      // Checks the newest version first, and the first version found wins.
      if (IsVbInstalled(VBVersion.VB2010))
        return VBVersion.VB2010;

      if (IsVbInstalled(VBVersion.VB2008))
        return VBVersion.VB2008;

      if (IsVbInstalled(VBVersion.VB2005))
        return VBVersion.VB2005;

      return VBVersion.Unknown;
    }

    private bool IsVbInstalled(VBVersion eVersion)
    {
      string strVersion = String.Empty;

      switch (eVersion)
      {
        case VBVersion.VB2010:
          strVersion = "10.0";
          break;
        case VBVersion.VB2008:
          strVersion = "9.0";
          break;
        case VBVersion.VB2005:
          strVersion = "8.0";
          break;
      }

      // A version counts as installed when InstallDir exists under the Visual Studio key for its
      // number, or else under the VBExpress key.
      object objValue = Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Microsoft\\VisualStudio\\" + strVersion, "InstallDir", null);
      if (objValue != null)
      {
        return true;
      }
      else
      {
        objValue = Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Microsoft\\VBExpress\\" + strVersion, "InstallDir", null);
        if (objValue != null)
          return true;
        else
          return false;
      }
    }
  }
}
