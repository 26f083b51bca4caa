/*
 * Declares the outcome values an update check reports and the delegate type, taking one outcome
 * and returning a bool, that receives them.
 */
using System.Net.NetworkInformation;

using System.Net.Http;
using System.Management;
using System.Security.Cryptography;
using System.Reflection.Emit;
using System.Windows.Forms;


namespace IxvaRex
{
    #region Classi di comunicazione

    public delegate bool CheckForUpdatesResult(CheckResult cr);

    public enum CheckResult { UpToDate, UpdatesAvailable, InternalError, UpdatesDownloaded, DownloadError, UnauthorizedSuperUser };

    #endregion

}
