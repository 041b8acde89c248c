using CallaRo;

namespace ValidTrendLine
{
  // This is the main [ Library ] class.  The name should remain CSystemsLib.
  //
  // This class inherits the [ CLibraryBase ] class, which should remain unchanged.
  public class CSystemsLib : CLibraryBase
  {
    //    Constructor - This is called only once when the Library is being loaded by VAL.
    //                  You may put general initialization code here.
    public CSystemsLib()
    {
    }

    /// <summary>
    /// Passes the log location through to the shared error module so later error reports from this
    /// library go to that file.
    /// </summary>
    public override void InitError(string sPath, string sLogFile)
    {
      modOTError.InitError(sPath, sLogFile);
    }

    /// <summary>
    /// Identifier reported to the host for this library; this library always returns 0.
    /// </summary>
    public override int LibraryID
    {
      get
      {
        return 0;
      }
    }

    public override string Name
    {
      get
      {
        return "ARM Support Systems and Indicators";
      }
    }

    public override string MenuCategory
    {
      get
      {
        return "ARM";
      }
    }

  }
}
