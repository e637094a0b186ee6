/*
 * Handles the command line for a standalone installation, the type Main builds when
 * DetectConfiguration finds no server registry key and AscentInfo reports a standalone setup. Main
 * calls ValidateUserInput, FinishInitialization and MakeChanges in that order, so the server path
 * is filled in after the input checks and before any change is made. Site name, site ID, station
 * ID and the flag switches are accepted here; the server path and batch notification server
 * switches are refused. MakeChanges either prints help or the current values, or writes the
 * settings and reports the new values.
 */
using System;
using System.Resources;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.ACDeployUtil
{
  /// <summary>
  /// A StandaloneConfiguration contains the logic and handling necessary to
  /// process the command line for Ascent Capture Standalone (WGS) installations.
  /// </summary>
  public class StandaloneConfiguration : Configuration
  {
    #region Constructors

    /// <summary>
    /// Create a new instance.
    /// </summary>
    /// <param name="args">The command line arguments.</param>
    public StandaloneConfiguration(string[] args) : base(args)
    {
    }
    #endregion

    #region Configuration

    /// <summary>
    /// Finish initializing this configuration.
    /// </summary>
    public override void FinishInitialization()
    {
      IAscentInfo info = new AscentInfo();

      // The server path always comes from the installed product and overwrites any earlier value,
      // because the path switch is refused for this configuration.
      m_strServerPath = info.ServerPath;
    }

    /// <summary>
    /// Validate an individual command line argument for a standalone installation.
    /// </summary>
    /// <param name="strInputName">The command line switch name.</param>
    /// <param name="strInputValue">The command line switch value.</param>
    public override void ValidateCommandLine(string strInputName, string strInputValue)
    {
      // Switch names are lowercased before matching, so "H" and "h" reach the same branch; each
      // cm_ constant must be lowercase to ever match.
      switch (strInputName.ToLowerInvariant())
      {
        case "h":
        case "?":
        case "s":
        case cm_strDefaultFlag:
          CheckFlag(strInputName, strInputValue);
          break;
        case cm_strPathParam:
          // The path switch is refused for a standalone setup with
          // InvalidParameterForConfiguration, and the switch name becomes the parameter formatted
          // into the resource message.
          throw new DorvolinACDeployUtilException(this, DorvolinACDeployUtilException.ExceptionsEnum.InvalidParameterForConfiguration,
                                             "", strInputName);
        case cm_strSiteParam:
          CheckSiteName(strInputName, strInputValue);
          break;
        case cm_strSiteIDParam:
          CheckSiteID(strInputName, strInputValue);
          break;
        case cm_strStationParam:
          CheckStationID(strInputName, strInputValue);
          break;
        case cm_strBatchNotificationServerParam:
          // The batch notification server switch is refused in the same way.
          throw new DorvolinACDeployUtilException(this, DorvolinACDeployUtilException.ExceptionsEnum.InvalidParameterForConfiguration,
                                             "", strInputName);
        default:
          // Any other switch name fails as UnknownParameter.
          throw new DorvolinACDeployUtilException(this, DorvolinACDeployUtilException.ExceptionsEnum.UnknownParameter,
                                             "", strInputName);
      }
    }

    public override void MakeChanges()
    {
      if (!m_bRunSilent)
      {
        DisplayTitleBlock();
        // Help ends the run right after the title block, so nothing is written.
        if (m_bDisplayHelp)
        {
          DisplayHelp();
          return;
        }
        else if (m_bDisplayCurrent)
        {
          // Site values are loaded from the database first, so the display shows what is stored.
          UpdateSiteDefaultsFromDB();
          DisplayResults();
          return;
        }
      }

      if (!m_bDisplayHelp)
      {
        // Updates are skipped only for a silent run with an argument count of exactly one; for
        // example, a silent run with three arguments, or any non-silent run that gets this far,
        // updates everything.
        if (m_nArgCount != 1 || !m_bRunSilent)
        {
          // The registry, the product configuration and the database are written in this order,
          // and the local path is cleaned afterwards.
          UpdateRegistry();
          UpdateACConfig();
          UpdateDB();
          CleanLocalPath();
        }
      }
      if (!m_bRunSilent)
      {
        DisplayResults();
      }

    }

    /// <summary>
    /// Updates the display with the current help information.
    /// </summary>
    private void DisplayHelp()
    {
      DorvolinACDeployUtilRes res = new DorvolinACDeployUtilRes();

      Console.Out.WriteLine(res.GetString(res.cm_strUsage));
      // The resource text is used as a format string, with cm_strNewLine as its first argument.
      Console.Out.WriteLine(res.GetString(res.cm_strStandDefault), cm_strNewLine);
      Console.Out.WriteLine("");

      Console.Out.WriteLine(res.GetString(res.cm_strHelpStandCfg), cm_strNewLine);
      Console.Out.WriteLine("");
      Console.Out.WriteLine(res.GetString(res.cm_strNoArgs));
      Console.Out.WriteLine(res.GetString(res.cm_strHelpFlag));
      Console.Out.WriteLine(res.GetString(res.cm_strSilentFlag));
      Console.Out.WriteLine(res.GetString(res.cm_strDefaultFlag));
      Console.Out.WriteLine(res.GetString(res.cm_strUsageSiteName));
      Console.Out.WriteLine(res.GetString(res.cm_strUsageSiteID));
      Console.Out.WriteLine(res.GetString(res.cm_strUsageStationID));
      Console.Out.WriteLine(""); // Have an empty line
      Console.Out.WriteLine(res.GetString(res.cm_strDefaultValues));
      Console.Out.WriteLine(res.GetString(res.cm_strDefaultSiteName));
      Console.Out.WriteLine(res.GetString(res.cm_strDefaultSiteID));
      Console.Out.WriteLine(res.GetString(res.cm_strDefaultStationID));
    }

    /// <summary>
    /// Updates the display with the results of the operations performed.
    /// </summary>
    private void DisplayResults()
    {
      DorvolinACDeployUtilRes res = new DorvolinACDeployUtilRes();
      if (m_bDisplayCurrent)
      {
        Console.Out.WriteLine(res.GetString(res.cm_strDetectedStand) + cm_strNewLine);
        Console.Out.WriteLine(res.GetString(res.cm_strCurVal));
      }
      else
      {
        Console.Out.WriteLine(res.GetString(res.cm_strNewStandComplete) + cm_strNewLine);
        Console.Out.WriteLine(res.GetString(res.cm_strNewVal));
      }
      // Each result line is a format string filled with the matching field; the site ID is
      // converted to text first.
      Console.Out.WriteLine(res.GetString(res.cm_strNewSiteName), m_strSiteName);
      Console.Out.WriteLine(res.GetString(res.cm_strNewSiteID), m_nSiteID.ToString());
      Console.Out.WriteLine(res.GetString(res.cm_strNewStationID), m_strStationID);
    }

    #endregion

  }

}
