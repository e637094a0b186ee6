// Stands in for DBUtil.exe, the database utility of the installation, with the data layer over
// SQLite (lib/Galtarix.IKdoLib) in place of SQL Server. "/Install /SiteName=... /SiteID=...
// /SiteGUID=... [...] /LogFile=<file>" makes the system database (its schema) and gives the site
// its name, number and GUID (those given); the SQL Server options (/Configuration, /ServerName,
// ...) have nothing to set here. "/SB ..." sets up the SQL Server security boost account: there is
// no SQL Server here, so it fails, as does any other switch. The outcome goes to the log file as
// [Error] Status (0 or 1) and Message.
using System;
using System.Collections.Generic;
using System.IO;
using Galtarix.AbsDB;

internal static class DBUtil
{
    private static readonly string[] cm_astrSwitches = { "/Install", "/SiteName", "/SiteID", "/SiteGUID", "/Configuration", "/ServerName", "/ServiceName",
        "/DatabaseName", "/CreateNewDatabase", "/Authentication", "/LoginID", "/Password", "/BatchesInSqlServer", "/RemoteSite", "/LogFile" };

    private static int Main(string[] args)
    {
        Dictionary<string, string> oArgs = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        foreach (string strArg in args)
        {
            int nEquals = strArg.IndexOf('=');
            oArgs[nEquals < 0 ? strArg : strArg.Substring(0, nEquals)] = nEquals < 0 ? "" : strArg.Substring(nEquals + 1);
        }
        int nStatus = 0;
        string strMessage = "";
        try
        {
            if (oArgs.ContainsKey("/SB"))
                throw new NotSupportedException("There is no SQL Server here: no security boost account can be set up.");
            foreach (string strSwitch in oArgs.Keys)
                if (!Array.Exists(cm_astrSwitches, s => s.Equals(strSwitch, StringComparison.OrdinalIgnoreCase)))
                    throw new ArgumentException("Unknown switch " + strSwitch + ".");
            if (oArgs.ContainsKey("/Install"))
            {
                AbsSiteInfo oSite = new CAbsLoginClass().SiteInfo;
                string str;
                if (oArgs.TryGetValue("/SiteName", out str) && str.Length > 0) oSite.SiteName = str;
                if (oArgs.TryGetValue("/SiteID", out str) && str.Length > 0) oSite.SiteID = short.Parse(str);
                if (oArgs.TryGetValue("/SiteGUID", out str) && str.Length > 0) oSite.SiteGUID = str;
                oSite.Update();
            }
        }
        catch (Exception e)
        {
            nStatus = 1;
            strMessage = e.Message;
        }
        string strLog;
        if (oArgs.TryGetValue("/LogFile", out strLog))
            File.WriteAllText(strLog, "[Error]\r\nStatus=" + nStatus + "\r\nMessage=" + strMessage + "\r\n");
        return nStatus;
    }
}
