/*
 * Finds the class carrying the ProgId PrPFData.ProfileData in the assembly that defines
 * IProfileData, creates it, initialises it and logs in with the first two arguments before running
 * the command named by the third. Read-only commands (login, users, groups, rights, hasright) run
 * for any user who logs in. Commands that change profiles first pass a HasRight check. Logout and
 * Dispose run on every exit once the object exists, including after a failed login.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;
using Galtarix.PrivateProfileDataCom;

namespace PrPFDataHost
{
    /// <summary>
    /// The host's part for the PrPFData COM classes: makes PrPFData.ProfileData by its ProgId (as a
    /// COM client's CreateObject would), logs in, and runs one job. Changes need the Administration right.
    ///   PrPFDataHost user password login | users | groups | rights key table | hasright table id
    ///     | adduser id password name | addgroup name | join userkey groupkey | grant key table id | revoke key table id
    /// </summary>
    public static class Program
    {
        public static int Main(string[] args)
        {
            if (args.Length < 3)
            {
                Console.Error.WriteLine("usage: PrPFDataHost user password command [arguments]");
                return 2;
            }
            // First throws InvalidOperationException if no type carries the ProgId; this happens
            // outside the try, so it is not caught here.
            Type oType = typeof(IProfileData).Assembly.GetTypes().First(t => t.GetCustomAttributes(typeof(ProgIdAttribute), false)
                .Any(a => ((ProgIdAttribute)a).Value == "PrPFData.ProfileData"));
            IProfileData oProfile = (IProfileData)Activator.CreateInstance(oType);
            try
            {
                oProfile.InitProfileData();
                if (!oProfile.ValidateUser(args[0], args[1]))
                {
                    Console.WriteLine("Login failed.");
                    return 1;
                }
                // Holds the command's own arguments: a[0] is the fourth command-line argument.
                string[] a = args.Skip(3).ToArray();
                switch (args[2])
                {
                    case "login":
                        Console.WriteLine("Logged in as {0} ({1}).", oProfile.UserID, oProfile.UserName);
                        return 0;
                    case "users":
                        IUserInfoColl oUsers = oProfile.GetUsersColl();
                        // The user, group and right collections are walked with indexes from 1
                        // through Count.
                        for (int i = 1; i <= oUsers.Count; i++)
                        {
                            IUserInfo u = (IUserInfo)oUsers[i];
                            Console.WriteLine("{0}\t{1}\t{2}{3}", u.ProfilePrimaryKey, u.UserID, u.name, u.IsAdminUser() ? "\tadministrator" : "");
                        }
                        return 0;
                    case "groups":
                        IGroupInfoColl oGroups = oProfile.GetGroupsColl();
                        for (int i = 1; i <= oGroups.Count; i++)
                        {
                            IGroupInfo g = (IGroupInfo)oGroups[i];
                            Console.WriteLine("{0}\t{1}", g.ProfilePrimaryKey, g.name);
                        }
                        return 0;
                    case "rights":
                        IRightItemColl oRights = oProfile.GetAssignedRightItemsColl(int.Parse(a[0]), int.Parse(a[1]));
                        for (short i = 1; i <= oRights.Count; i++)
                        {
                            IRightItem r = (IRightItem)oRights.Item(i);
                            Console.WriteLine("{0}\t{1}", r.RightID, r.name);
                        }
                        return 0;
                    case "hasright":
                        bool bHas = oProfile.HasRight(int.Parse(a[0]), a[1]);
                        Console.WriteLine(bHas ? "Yes." : "No.");
                        return bHas ? 0 : 1;
                }
                // Reached only for commands the first switch did not handle, so even an unknown
                // command name is first refused with this message for a user who fails the check,
                // and only after passing it is reported as unknown with exit code 2.
                if (!oProfile.HasRight(1, "1"))
                {
                    Console.WriteLine("{0} may not change the profiles.", oProfile.UserID);
                    return 1;
                }
                switch (args[2])
                {
                    case "adduser":
                        Console.WriteLine(oProfile.AddUser(a[0], a[1], a[2], "", false, 0, "", false).ProfilePrimaryKey);
                        return 0;
                    case "addgroup":
                        Console.WriteLine(oProfile.AddGroup(a[0], "", false, 0, "").ProfilePrimaryKey);
                        return 0;
                    case "join":
                        oProfile.AddUserGroupRelationship(int.Parse(a[0]), int.Parse(a[1]));
                        return 0;
                    case "grant":
                        oProfile.AddProfileRight(int.Parse(a[0]), int.Parse(a[1]), a[2]);
                        return 0;
                    case "revoke":
                        oProfile.RemoveProfileRight(int.Parse(a[0]), int.Parse(a[1]), a[2]);
                        return 0;
                }
                Console.Error.WriteLine("Unknown command " + args[2] + ".");
                return 2;
            }
            catch (ArgumentException e)
            {
                Console.WriteLine(e.Message);
                return 1;
            }
            finally
            {
                // Runs for every return after creation, so the session is closed whichever path
                // ended the command.
                oProfile.Logout();
                oProfile.Dispose();
            }
        }
    }
}
