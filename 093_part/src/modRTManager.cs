/*
 * Shared helper that creates a COM object from its registered ProgID using late binding.
 */
using System;
using System.Runtime;

using OSUtility;
using EldeLin;

static internal class modRTManager
{
    #region "Constants"

    public const int LOCK_TIMEOUT = 5000;

    #endregion
    #region "Functions"

    public static object COMCreateObject(string sProgID)
    {
        // GetTypeFromProgID returns null for an unregistered ProgID, which leads to the exception
        // below instead of a null result.
        System.Type type = System.Type.GetTypeFromProgID(sProgID);
        
        if (type != null)
        {
            return System.Activator.CreateInstance(type);
        }

        throw new ApplicationException("Can't create the COM object for " + sProgID);
    }
    #endregion
}
