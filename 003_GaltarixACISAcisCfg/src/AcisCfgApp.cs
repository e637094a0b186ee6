/*
 * Sets up the ACI Service. With no arguments, Main first creates the service's registry key and
 * then runs InstSvc.exe on that key. With an accepted /d switch, it passes the switches straight
 * to InstSvc.exe; any other arguments bring up a usage box. Access, security and Win32 errors
 * raised along the way are shown in an error message box.
 */
using System;
using System.IO;
using System.Reflection;
using System.Diagnostics;
using System.Windows.Forms;
using System.ComponentModel;
using System.Security;
using System.Security.Permissions;
using System.Text.RegularExpressions;
using Galtarix.ACIS.ACIService;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Error;
using Microsoft.Win32;
using Galtarix.ACService.Utility;


namespace Galtarix.ACIS.AcisCfg
{
   class AcisCfgApp
   {
   /// <summary>
   ///    The main entry point for the application.
   /// </summary>
   [STAThread]
   static void Main(string[] args)
   {
      try
      {
         string strArg = string.Join(" ", args);
         // Accepts only a d switch, written with / or - and in any case, optionally with an s
         // switch before and/or after it; for example "-S /d" matches, while "/d /x" or a lone
         // "/s" does not.
         bool bIsValidCommandLine =  Regex.IsMatch(strArg, @"^(([/-]s\s)?([/-]d)(\s[/-]s)?)$", RegexOptions.IgnoreCase);

         // With no arguments, the registry key has to exist before InstSvc.exe is pointed at it.
         if (args.Length == 0)
         {
            CreateACIServiceKeys();
            LaunchInstSvc("");
         }
         else if (bIsValidCommandLine)
         {
            LaunchInstSvc(strArg);
         }
         else
         {
            DisplayUsage();
         }
      }
      catch (UnauthorizedAccessException ex)
      {
         // Only these three exception types are reported; any other exception is not caught here.
         DisplayErrorMessage(ex.Message);
      }
      catch (SecurityException ex)
      {
         DisplayErrorMessage(ex.Message);
      }
      catch (Win32Exception ex)
      {
         DisplayErrorMessage(ex.Message);
      }
   }

   [UIPermission(SecurityAction.PermitOnly, Window=UIPermissionWindow.SafeSubWindows)]
   private static void DisplayErrorMessage(String message)
   {
      // The caption joins the "Enable" resource string with the service's display name.
      String sCaption = String.Format("{0} {1}", 
         new ACSvcUtlRes().GetString("Enable"), 
         new ACIServiceImpl().DisplayName);
      
      System.Windows.Forms.MessageBox.Show(null, message, 
         sCaption, 
         MessageBoxButtons.OK, MessageBoxIcon.Error );
   }

   [UIPermission(SecurityAction.PermitOnly, Window=UIPermissionWindow.SafeSubWindows)]
   [FileIOPermissionAttribute(SecurityAction.PermitOnly,Unrestricted=true)]
   private static void DisplayUsage()
   {
      string sMessage;
      string sTitle;
      FileVersionInfo fileVersionInfo;
      string assemblyPath;

      string sUsage = DorvolinResourceManager.ReplaceProductTokens(AcisCfg.IDS_DISABLE_MESSAGE);
      // Format arguments 0 to 4 supply tabs and newlines that lay out the usage text.
      sMessage = String.Format(sUsage, 
         "\t\t", "\n",
         "\t\t", "\n",
         "\t"
         );

      assemblyPath = Assembly.GetExecutingAssembly().Location;
      fileVersionInfo = FileVersionInfo.GetVersionInfo(assemblyPath);
      sTitle = fileVersionInfo.LegalCopyright + "\n\n";
      sTitle += sMessage;

      // The caption is the file description with "KCN" swapped for a product token, which
      // ReplaceProductTokens then fills in.
      System.Windows.Forms.MessageBox.Show(null, sTitle,
            DorvolinResourceManager.ReplaceProductTokens(fileVersionInfo.FileDescription.Replace("KCN","{ProductAbbreviation}N")),
            MessageBoxButtons.OK,
            MessageBoxIcon.Information);

   }
      
      //  This method creates the ACI Service subkey under ACIS
   [ RegistryPermission(SecurityAction.PermitOnly, 
        Read=@"HKEY_LOCAL_MACHINE\SOFTWARE\Galtarix Image Products\Ascent Capture Service\ACIS\ACI Service", 
        Create=@"HKEY_LOCAL_MACHINE\SOFTWARE\Galtarix Image Products\Ascent Capture Service\ACIS\ACI Service", 
        Write=@"HKEY_LOCAL_MACHINE\SOFTWARE\Galtarix Image Products\Ascent Capture Service\ACIS\ACI Service")]
   private  static void CreateACIServiceKeys()
   {
      RegistryKey serviceKey; 

      // recreate registry key for service if it does not exist 
      serviceKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Galtarix Image Products\Ascent Capture Service\ACIS\ACI Service");
      // An existing key is left as it is, so values already set, such as Enabled, are not
      // overwritten on later runs.
      if (serviceKey != null) 
      { 
         serviceKey.Close();  
         return; 
      } 
    
      // The key is created only when it is absent, and Enabled is written as the integer 0.
      using (serviceKey = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\Galtarix Image Products\Ascent Capture Service\ACIS\ACI Service"))
      {
         serviceKey.SetValue("Assembly Name", "ACISrvc.dll");
         serviceKey.SetValue("Class", @"Galtarix.ACIS.ACIService.ACIServiceImpl");
         serviceKey.SetValue("Enabled", 0);
         serviceKey.SetValue("Protocol", "http");
      }
   }


   private static void LaunchInstSvc(string strOptions)
   {
      
      string strScsName = Path.Combine(AscentInfo.ExePath, "InstSvc.exe");
      // For example, options "/s /d" give /k "ACIS\ACI Service" /s /d; with no options the
      // argument ends in a trailing space.
      string strArgument = "/k \"ACIS\\ACI Service\" " + strOptions;
      Process proc = new Process();
      proc.StartInfo.FileName = strScsName;
      proc.StartInfo.Arguments = strArgument;
      proc.StartInfo.UseShellExecute = false;
      proc.StartInfo.RedirectStandardOutput = false;
      proc.Start();
      // Waiting here means Main returns only after InstSvc.exe has exited.
      proc.WaitForExit();
   }
  }
}
