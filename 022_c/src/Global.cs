/*
 * Keeps one process-wide ProfileData shared by all callers, created on first use and torn down
 * when the last reference is released. The shared object and the reference count are only touched
 * while holding one Mutex, and callers pair IsLoggedInIncrementReferenceCount with
 * DecrementReferenceCount.
 */
using Galtarix.PrivateProfileData;
using System.Threading;

namespace c
{
    internal class Global
    {
        static int sm_nReferenceCount = 0;
        static Mutex sm_pMutex = new Mutex();
        static ProfileData profileData = null;


        /// <summary>
        /// Lazy creation here runs under the shared mutex.
        /// </summary>
        public static ProfileData GetSharedProfile()
        {
            sm_pMutex.WaitOne();
            try
            {
                if (null == profileData)
                {
                    profileData = new ProfileData();
                    profileData.InitProfileData();
                }

                return profileData;
            }
            finally
            {
                sm_pMutex.ReleaseMutex();
            }
        }
        public static bool IsLoggedIn()
        {
            return GetSharedProfile().IsCurrentlyLoggedin;
        }
        public static bool IsLoggedInIncrementReferenceCount()
        {
            bool bIsLoggedIn = false;

            sm_pMutex.WaitOne();
            try
            {
                sm_nReferenceCount++;
                // GetSharedProfile waits on the same mutex again, but a Mutex can be reacquired by
                // the thread that already owns it, so this nested call does not block.
                bIsLoggedIn = IsLoggedIn();
            }
            finally
            {
                sm_pMutex.ReleaseMutex();
            }
            return bIsLoggedIn;
        }

        public static void DecrementReferenceCount()
        {
            sm_pMutex.WaitOne();

            try
            {
                sm_nReferenceCount--;
                if (sm_nReferenceCount == 0)
                {
                    // At zero, the profile is logged out, disposed by the empty using block, and
                    // cleared so the next GetSharedProfile builds and initializes a fresh one.
                    profileData.Logout();
                    using (profileData) { }
                    profileData = null;
                }
            }
            finally
            {
                sm_pMutex.ReleaseMutex();
            }
        }
    }
}
