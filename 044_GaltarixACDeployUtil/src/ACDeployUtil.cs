using System;
using System.IO;
using Galtarix.RENLETEC.Configuration;
using Microsoft.Win32;

namespace Galtarix.ACDeployUtil
{
  /// <summary>
  /// The ACDeployUtil class serves as the central point of policy for how to process
  /// a command line for configuring Ascent Capture systems.
  /// </summary>
  internal class ACDeployUtil
  {

    /// <summary>
    /// Identifies the possible deployments of Ascent Capture.
    /// </summary>
    private enum Configurations
    {
      /// <summary>
      /// Server is the value DetectConfiguration returns unless the server key is absent.
      /// </summary>
      Server = 0x0,
      Workstation = 0x1,
      Standalone = 0x2
    };

    #region Member variables...
    /// <summary>
    /// The install is treated as a server only when this key exists under HKLM.
    /// </summary>
    private const string cm_strServerKeyPath = @"Software\Galtarix Image Products\Ascent Capture Server";
    private const string cm_strRegistryKey = "ServerPath";

    /// <summary>
    /// The overall configuration object the ACDeployUtil is operating on.
    /// </summary>
    private Configuration m_oConfiguration;

    /// <summary>
    /// Whether the ACDeployUtil should print the exception to the command
    /// line when an exception is encountered.  Defaults to true, however, if
    /// the utility is running in silent mode, this value will be changed to false.
    /// </summary>
    public bool m_bDisplayException = true;
    #endregion

    #region Main...

    /// <summary>
    /// Controls execution based on command line parameters.
    /// </summary>
    /// <param name="args">The string of command line parameters.</param>
    [STAThread]
    static int Main(string[] args)
    {
      ACDeployUtil theApp = null;
      // Zero means success. Failures return an ExceptionsEnum value as the exit code.
      int nExceptionNamespaceCode = 0; //defaults to successful return value

      //*********************** BEGIN TRY-CATCH BLOCK ***************************
      try
      {
        theApp = new ACDeployUtil();

        switch (theApp.DetectConfiguration())
        {
          case Configurations.Server:
            theApp.m_oConfiguration = new ServerConfiguration(args);
            break;
          case Configurations.Standalone:
            theApp.m_oConfiguration = new StandaloneConfiguration(args);
            break;
          case Configurations.Workstation:
            theApp.m_oConfiguration = new WorkstationConfiguration(args);
            break;
        }
        // This is set before validation so that errors raised by the later steps obey silent mode.
        // Errors thrown before this point are always printed.
        theApp.m_bDisplayException = !(theApp.m_oConfiguration.RunSilent);

        // The order matters: switches are validated first, then FinishInitialization fills in the
        // server path, and only then are changes made.
        theApp.m_oConfiguration.ValidateUserInput();
        theApp.m_oConfiguration.FinishInitialization();
        theApp.m_oConfiguration.MakeChanges();
      }//END TRY

      catch (DorvolinACDeployUtilException excep)
      {
        if (theApp.m_bDisplayException)
        {
          System.Console.Error.WriteLine(System.Environment.NewLine + excep.Message);
        }
        // The exception's error number becomes the exit code.
        nExceptionNamespaceCode = excep.Error;
      }

      catch (Exception excep)
      {
        string strTemp;

        if (theApp.m_bDisplayException)
        {
          strTemp = new DorvolinACDeployUtilRes().GetString((int)DorvolinACDeployUtilException.ExceptionsEnum.UnexpectedError);
          strTemp += excep.ToString();
          System.Console.Error.WriteLine(System.Environment.NewLine + strTemp);
        }
        nExceptionNamespaceCode = (int)DorvolinACDeployUtilException.ExceptionsEnum.UnexpectedError;
      }
      //************************* END TRY-CATCH BLOCK **************************

      return nExceptionNamespaceCode;
    }
    #endregion

    #region Utility...

    /// <summary>
    /// Detects which type of setup the utility is being run against.
    /// </summary>
    /// <returns>An enum type of the Configurations class indicating the install type.</returns>
    private Configurations DetectConfiguration()
    {
      Configurations rtnValue = Configurations.Server;

      try
      {
        IAscentInfo pAscInfo = new AscentInfo();

        // An install counts as present only when both paths are non-empty and absdb.dll exists in
        // the executable folder.
        if (pAscInfo.LocalPath.Equals("") ||
            pAscInfo.ServerPath.Equals("") ||
            !File.Exists(Path.Combine(pAscInfo.ExePath, "absdb.dll")))
        {
          throw new DorvolinACDeployUtilException(this, DorvolinACDeployUtilException.ExceptionsEnum.ACNotFound, "");
        }

        // OpenSubKey returns null for a missing key, so GetValue throws NullReferenceException,
        // which is taken to mean a non-server install. A missing value under an existing key
        // returns null without throwing and still counts as Server.
        using (RegistryKey key = Registry.LocalMachine.OpenSubKey(cm_strServerKeyPath))
        {
          try
          {
            key.GetValue(cm_strRegistryKey);
          }
          catch (NullReferenceException)
          {
            if (pAscInfo.IsStandalone())
            {
              rtnValue = Configurations.Standalone;
            }
            else
            {
              rtnValue = Configurations.Workstation;
            }
          }
          finally
          {
            if (key != null)
            {
              key.Close();
            }
          }
        }
      }
      catch (Exception)
      {
        // Any failure during detection, including one from AscentInfo, is reported as ACNotFound.
        throw new DorvolinACDeployUtilException(this, DorvolinACDeployUtilException.ExceptionsEnum.ACNotFound, "");
      }

      return rtnValue;
    }
    #endregion
  }
}
