/*
 * Handles the command line for a workstation installation, the type Main builds when the server
 * registry key is missing and AscentInfo does not report a standalone setup. Server path, station
 * ID, batch notification server and the flag switches are accepted here; site name and site ID are
 * refused. Missing values are filled in afterwards: the server path from AscentInfo, and, under
 * the default flag, the batch notification server from the product configuration or the registry.
 * MakeChanges claims the station ID by keeping a file named after it in a folder under the server
 * path. It then writes the registry and reports the result.
 */
using System;
using System.IO;
using System.Resources;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.ACDeployUtil
{
  public class WorkstationConfiguration : Configuration
  {
    #region Constructors...

    /// <summary>
    /// Create a new instance.
    /// </summary>
    /// <param name="args">The command line arguments.</param>
    public WorkstationConfiguration(string[] args)
      : base(args)
    {
    }
    #endregion

    #region Configuration...

    /// <summary>
    /// Finish initializing this configuration.
    /// </summary>
    public override void FinishInitialization()
    {
      // If the user requested the help text we don't have to continue
      if (m_bDisplayHelp)
      {
        // With help requested, no server path is needed, so AscentInfo is never read.
        return;
      }

      // A path given with the path switch is kept; only an empty one is replaced by the installed
      // server path.
      if (string.IsNullOrEmpty(m_strServerPath))
      {
        IAscentInfo info = new AscentInfo();
        m_strServerPath = info.ServerPath;
      }
    }

    /// <summary>
    /// Validate an individual command line argument for a workstation installation.
    /// </summary>
    /// <param name="strInputName">The command line switch name.</param>
    /// <param name="strInputValue">The command line switch value.</param>
    public override void ValidateCommandLine(string strInputName, string strInputValue)
    {
      switch (strInputName.ToLowerInvariant())
      {
        case "h":
        case "?":
        case "s":
        case cm_strDefaultFlag:
          CheckFlag(strInputName, strInputValue);
          break;
        // Unlike the standalone case, the server path switch is valid here and is checked.
        case cm_strPathParam:
          CheckServerPath(strInputName, strInputValue);
          break;
        case cm_strSiteParam:
          // Site name and site ID are refused for a workstation with
          // InvalidParameterForConfiguration, and the switch name is formatted into the message.
          throw new DorvolinACDeployUtilException(this, DorvolinACDeployUtilException.ExceptionsEnum.InvalidParameterForConfiguration,
                                             "", strInputName);
        case cm_strSiteIDParam:
          throw new DorvolinACDeployUtilException(this, DorvolinACDeployUtilException.ExceptionsEnum.InvalidParameterForConfiguration,
                                             "", strInputName);
        case cm_strStationParam:
          CheckStationID(strInputName, strInputValue);
          break;
        case cm_strBatchNotificationServerParam:
          CheckBatchNotificationServerName(strInputName, strInputValue);
          break;
        default:
          throw new DorvolinACDeployUtilException(this, DorvolinACDeployUtilException.ExceptionsEnum.UnknownParameter,
                                             "", strInputName);
      }
    }

    protected override void SetDefaultValues()
    {
      base.SetDefaultValues();

      // The batch notification server is defaulted only when the default flag is set and no name
      // was given.
      if (m_bDefaultFlag && string.IsNullOrEmpty(m_strBatchNotificationServerName))
      {
        m_strBatchNotificationServerName = GetACConfigBatchNotificationHost();

        // If the product configuration has no host, the "ServerName" registry setting is used
        // instead.
        if (string.IsNullOrEmpty(m_strBatchNotificationServerName))
        {
          string strValueName = "ServerName";
          m_strBatchNotificationServerName = (string)(AscentInfo.GetRegistrySetting(strValueName, "", false));
        }
      }
    }

    public override void MakeChanges()
    {
      if (!m_bRunSilent)
      {
        DisplayTitleBlock();
        if (m_bDisplayHelp)
        {
          DisplayHelp();
          return;
        }
        else if (m_bDisplayCurrent)
        {
          // Current values are shown as held in the fields, without the database refresh that the
          // standalone case does.
          DisplayResults();
          return;
        }
      }

      if (!m_bDisplayHelp)
      {
        // Updates are skipped only for a silent run with an argument count of exactly one.
        if (m_nArgCount != 1 || !m_bRunSilent)
        {
          // Create the station ID file if it doesn't exist
          string strTemp = Path.Combine(m_strServerPath, cm_strStatID);
          // For a server path "S" and station ID "B", the marker file is S, then the cm_strStatID
          // folder, then "B".
          strTemp = Path.Combine(strTemp, m_strStationID);
          if (!File.Exists(strTemp))
          {
            try
            {
              // Because FileNotFoundException and DirectoryNotFoundException derive from
              // IOException, any IOException or UnauthorizedAccessException is swallowed here and
              // every other exception is rethrown.
              File.Create(strTemp);
            }
            catch (Exception excep)
            {
              //truly ignorable, at least for now
              if (!((excep is FileNotFoundException) ||
                    (excep is DirectoryNotFoundException) ||
                    (excep is UnauthorizedAccessException) ||
                    (excep is IOException)))
              {
                throw;
              }
            }

            // When the station ID changed, for example from "A" to "B", the old marker file "A" is
            // deleted, so only the new ID stays claimed.
            if (!m_strStationID.Equals(m_strOldStationID))
            {
              try
              {
                // The path is built with a literal backslash, which gives the same path as the two
                // Path.Combine calls above on Windows.
                File.Delete(Path.Combine(m_strServerPath, cm_strStatID + "\\" + m_strOldStationID));
              }
              catch (Exception excep)
              {
                //truly ignorable, at least for now
                if (!((excep is FileNotFoundException) || (excep is UnauthorizedAccessException)))
                {
                  throw;
                }
              }
            }
          }
          else if (!m_strStationID.Equals(m_strOldStationID))
          {
            // The marker file already exists for a new station ID, so another station holds it and
            // the run fails with ExistingStationID. An unchanged ID with an existing file passes.
            throw new DorvolinACDeployUtilException(this,
                DorvolinACDeployUtilException.ExceptionsEnum.ExistingStationID, "", m_strStationID);
          }

          // These registry updates and the local path cleanup run only after the station ID check
          // has passed.
          UpdateKSALRegistryEntries();
          UpdateWorkstationRegistry();
          CleanLocalPath();
        }
      }
      if (!m_bRunSilent)
      {
        DisplayResults();
      }
    }

    private void UpdateWorkstationRegistry()
    {
      UpdateRegistry();

      string serverName = null;
      // A name given on the command line or set by the default flag wins; otherwise the product
      // configuration host is used.
      if (!string.IsNullOrEmpty(m_strBatchNotificationServerName))
      {
        serverName = m_strBatchNotificationServerName;
      }
      else
      {
        serverName = GetACConfigBatchNotificationHost();
      }
      
      // If both sources are empty, the existing "ServerName" registry value is left as it is.
      if (!string.IsNullOrEmpty(serverName))
      {
        string strValueName = "ServerName";
        AscentInfo.SetRegistrySetting(strValueName, serverName, false);
      }
    }

    private void DisplayHelp()
    {
      DorvolinACDeployUtilRes res = new DorvolinACDeployUtilRes();

      Console.Out.WriteLine(res.GetString(res.cm_strUsage));
      Console.Out.WriteLine(res.GetString(res.cm_strWorkDefault));
      Console.Out.WriteLine("");

      // The resource text is used as a format string, with cm_strNewLine as its first argument.
      Console.Out.WriteLine(res.GetString(res.cm_strHelpWorkCfg), cm_strNewLine);
      Console.Out.WriteLine("");
      Console.Out.WriteLine(res.GetString(res.cm_strNoArgs));
      Console.Out.WriteLine(res.GetString(res.cm_strHelpFlag));
      Console.Out.WriteLine(res.GetString(res.cm_strSilentFlag));
      Console.Out.WriteLine(res.GetString(res.cm_strDefaultFlag));
      Console.Out.WriteLine(res.GetString(res.cm_strUsageServPath));
      Console.Out.WriteLine(res.GetString(res.cm_strUsageStationID));
      Console.Out.WriteLine(res.GetString(res.cm_strUsageBatchNotificationServerName));
      
      Console.Out.WriteLine(""); // Have an empty line
      Console.Out.WriteLine(res.GetString(res.cm_strDefaultValues));
      Console.Out.WriteLine(res.GetString(res.cm_strDefaultServPath2));
      Console.Out.WriteLine(res.GetString(res.cm_strDefaultStationID));
      Console.Out.WriteLine(res.GetString(res.cm_strDefaultBatchNotificationServerName));

    }

    /// <summary>
    /// Updates the display with the results of the operations performed.
    /// </summary>
    private void DisplayResults()
    {
      DorvolinACDeployUtilRes res = new DorvolinACDeployUtilRes();

      if (m_bDisplayCurrent)
      {
        Console.Out.WriteLine(res.GetString(res.cm_strDetectedWork) + cm_strNewLine);
        Console.Out.WriteLine(res.GetString(res.cm_strCurVal));
      }
      else
      {
        Console.Out.WriteLine(res.GetString(res.cm_strNewWorkComplete) + cm_strNewLine);
        Console.Out.WriteLine(res.GetString(res.cm_strNewVal));
      }
      // Each result line is a format string filled with the matching field, under a header that
      // says whether these are current or new values.
      Console.Out.WriteLine(res.GetString(res.cm_strNewServPath), m_strServerPath);
      Console.Out.WriteLine(res.GetString(res.cm_strNewStationID), m_strStationID);
      Console.Out.WriteLine(res.GetString(res.cm_strNewBatchNotificationServerName), m_strBatchNotificationServerName);
    }
    #endregion
  }
}
