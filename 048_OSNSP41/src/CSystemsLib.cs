/*
 * Gives the library base class fixed identity values (proprietary, ID 230, name NSP-41) and passes
 * error-log setup on to modOTError.
 */
using EldeLin;
using System.Diagnostics;
using System.Runtime.Remoting.Messaging;
using System.Security.Cryptography;

namespace OSNSP41
{
  public class CSystemsLib : CLibraryBase
  {
    #region Constructor

    [DebuggerNonUserCode]
    public CSystemsLib()
      : base()
    {
    }
    #endregion

    #region Public Methods
    public override void InitError(string sPath, string sLogFile)
    {
      // The path and log file name are forwarded unchanged, with no checks made here.
      modOTError.InitError(sPath, sLogFile);
    }
    #endregion

    #region Public Properties
    public override bool Proprietary
    {
      get { return true; }
    }
    public override int LibraryID
    {
      get { return 230; }
    }
    public override string Name
    {
      get { return "NSP-41"; }
    }
    #endregion
  }
}
