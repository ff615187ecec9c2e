using CalmeNia.Classes.Logs;

namespace CalmeNia.Tests
{
    /// <summary>
    /// The CHK plug-in of the modules that the tests update: each run is written to the CHK log.
    /// </summary>
    public class CLS_Execute
    {
        public object ExecuteOption(string Key, string Args, string Path)
        {
            FileLog.Save(Args, "CHK");
            return "";
        }
    }
}
