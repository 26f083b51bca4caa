using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Threading.Tasks;
using System.Reflection;
using System.IO;
using System.Diagnostics;
using System.Management;

namespace IxvaRex
{
    public static class XorEncoder
    {
        /// <summary>
        /// Xor encoding between computer disk serial number and updates check caller
        /// Used to authorize the use of the Superuser channel
        /// </summary>
        public static string DecodeCountry(string country)
        {
            ulong e = StrToHex(GetCSerialNum()) ^ StrToHex(country);
            byte[] hex = { (byte)(e >> 8), (byte)(e & 0x00FF) };
            return Encoding.ASCII.GetString(hex);
        }

        public static string EncodeCountry(string country)
        {
            ulong Hex1 = StrToHex(GetCSerialNum());
            // assumes country is a 2 letters string!
            var ascii = Encoding.ASCII.GetBytes(country.ToUpper());
            ulong Hex2 = ascii[0] * 256ul + ascii[1];
            return HexToStr(Hex1 ^ Hex2);
        }

        public static string GetCSerialNum()
        {
            ManagementObject disk = new ManagementObject("win32_logicaldisk.deviceid=\"c:\"");
            disk.Get();
            return disk["VolumeSerialNumber"].ToString();
        }

        public static ulong StrToHex(string str)
        {
            string hex = "0123456789ABCDEF";
            ulong power = 0, out32 = 0, val = 0;
            for (int i = str.Length - 1; i >= 0; i--)
            {
                if (hex.Contains(str.ToUpper()[i]))
                {
                    char c = str.ToUpper()[i];
                    val = (ulong)hex.IndexOf(c);
                    out32 = out32 + (ulong)(val * Math.Pow(16, power++));
                }
            }
            return out32;
        }

        public static string HexToStr(ulong hex)
        {
            return String.Format("{0:x0}", hex).ToUpper();
        }
    }

    public class CounterString
    {
        public CounterString()
        { }

        public string PrjGuid { get; set; }
        public DateTime TimeStamp { get; set; }
        public string Key { get; set; }
        public string Value { get; set; }
    }

    public class CounterInt
    {
        public CounterInt()
        { }
        public string PrjGuid { get; set; }
        public DateTime TimeStamp { get; set; }
        public string Key { get; set; }
        public long Value { get; set; }
    }

    // keep order of fields for json serialization
    public class PriceList
    {
        public PriceList()
        { }

        public string Country { get; set; }
        public int LastValDate { get; set; }
    }

    public class UpdateQuery
    {
        public UpdateQuery()
        {
            strings = new List<CounterString>();
            ints = new List<CounterInt>();
            priceLists = new List<PriceList>();
        }

        public string appCode { get; set; }
        public string appVer { get; set; }
        public string appChannel { get; set; } // used to check for IxvaRex.CheckForSuperuser
        public string guid { get; set; }
        public string uid { get; set; }
        public string country { get; set; } // encoded for Superuser check
        public List<CounterString> strings { get; set; }
        public List<CounterInt> ints { get; set; }
        public List<PriceList> priceLists { get; set; }
    }

    /// <summary>
    /// this structure provides data for database udate only
    /// </summary>
    public class IdmsQuery
    {
        public IdmsQuery()
        {}

        public string FederatedID { get; set; }
        public string Level1 { get; set; }
        public string Level2 { get; set; }
        public string UserProvinceCode { get; set; }
        public string CompanyProvinceCode { get; set; }
    }

    public class IxvaRex
    {
        public class UpdateResponse
        {
            public UpdateResponse()
            { }

            public bool result { get; set; }
            public string resultText { get; set; }
            public List<string> updates { get; set; }
        }

        public delegate string IdmsQueryToJson(IdmsQuery query);
        public delegate string UpdateQueryToJson(UpdateQuery query);
        public delegate UpdateResponse JsonToUpdateResponse(string json);

        private static string srvAddress = "https://updates.example/";
        public static string SrvAddress
        {
            get { return srvAddress; }
            set { srvAddress = value; }
        }
        public static bool CheckForSuperuser { get; set; } = true;
        public static string tmpDir = "\\IxlaRen";
        public static string updateListFile = "updates.mft";
        private static string lockFileName = "installingUpdates.try";

        public static bool CheckAuth(string guid, string res)
        {
            string auth = XorEncoder.HexToStr(XorEncoder.StrToHex(guid) ^ 0xABCDABCDABCDABCD);
            return (res == auth);
        }


        /// <summary>
        /// if everything is ok update files are downloaded into Temp/IxlaRen and
        /// it is ready to call HandleUpdatesReadyToInstall to install them
        /// </summary>
        public static async void CheckForUpdatesAndSendUsageData(UpdateQuery uq, 
            CheckForUpdatesResult checkResultCallback, 
            UpdateQueryToJson updateQuerySerializer,
            JsonToUpdateResponse updateResponseDeserializer
            )
        {
            HttpClient client = new HttpClient();
            client.BaseAddress = new Uri(srvAddress); 

            // optional superuser update check
            // the channel is forced to default if this check fails...
            // i.e. superuser updates are installed only for demonstrable superusers
            if (CheckForSuperuser == true)
            {
                bool superUserOk = true;
                try
                {
                    if (uq.appChannel != "0")
                    {
                        // we also send the hex-encoded guid and disk serial number as validation key
                        string guid = XorEncoder.HexToStr(XorEncoder.StrToHex(uq.guid + XorEncoder.GetCSerialNum()));
                        HttpResponseMessage response = await client.GetAsync("/update/superuser?app=" + uq.appCode + "&channel=" + uq.appChannel + "&guid=" + guid);
                        if (!response.IsSuccessStatusCode)
                        {
                            superUserOk = false;
                        }
                        else
                        {
                            // the server must answer with the encoded guid as checked by CheckAuth
                            var expectedResult = guid;
                            var responseResult = await response.Content.ReadAsStringAsync();
                            if (!CheckAuth(expectedResult, responseResult))
                            {
                                superUserOk = false;
                            }
                        }
                    }
                }
                catch 
                { 
                    superUserOk = false;   
                }

                if ( !superUserOk && uq.appChannel != "0")
                {
                    checkResultCallback(CheckResult.UnauthorizedSuperUser);
                    uq.appChannel = "0";
                }
            }

            // the update check is always performed on normal and superuser updates
            try
            {
                var content = new StringContent(updateQuerySerializer(uq), System.Text.Encoding.UTF8, "application/json");
                HttpResponseMessage response = await client.PostAsync("/update/checkH2", content);
                if (response.IsSuccessStatusCode)
                {
                    string jsonUpdateList = await response.Content.ReadAsStringAsync();
                    UpdateResponse updateResp = updateResponseDeserializer(jsonUpdateList);

                    if (updateResp.updates.Count > 0)
                    {
                        if (!checkResultCallback(CheckResult.UpdatesAvailable))
                        {
                            // caller does not want us to download updates
                            return;
                        }
                        // make a fresh empty tmp dir
                        bool dirOk = PrepareTempDir();
                        // download updates
                        bool dlOk = dirOk ? await DownloadUpdates(uq.appCode, updateResp.updates) : false;
                        checkResultCallback(dlOk ? CheckResult.UpdatesDownloaded : CheckResult.DownloadError);
                    }
                    else
                    {
                        checkResultCallback(CheckResult.UpToDate);
                    }

                }
            }
            catch
            {
                checkResultCallback(CheckResult.InternalError);
            }
        }

        public static async void UpdateIDMSUserData(string federatedId,
            string lvl1,
            string lvl2,
            string userProvince,
            string companyProvince,
            IdmsQueryToJson idmsQuerySerializer)
        {
            var client = new HttpClient();
            client.BaseAddress = new Uri(srvAddress);

            var query = new IdmsQuery();
            query.FederatedID = federatedId;
            query.Level1 = lvl1;
            query.Level2 = lvl2;
            query.CompanyProvinceCode = companyProvince;
            query.UserProvinceCode = userProvince;

            try
            {
                var content = new StringContent(idmsQuerySerializer(query), System.Text.Encoding.UTF8, "application/json");
                HttpResponseMessage response = await client.PostAsync("/update/idms", content);

                if (response.IsSuccessStatusCode)
                {
                    var feedback = await response.Content.ReadAsStringAsync();
                    // we do not evaluate the response
                }

            }
            catch (Exception)
            {
                // no error reporting - fire and forget only
            }
        }

        public static string GetTempDir()
        {
            return Path.GetTempPath() + tmpDir;
        }

        private static bool PrepareTempDir()
        {
            // wipe out and recreate temp update dir
            try
            {
                string tmpDir = GetTempDir();
                
                if (Directory.Exists(tmpDir))
                {
                    Directory.Delete(tmpDir, true);
                    System.Threading.Thread.Sleep(1000);
                }
                Directory.CreateDirectory(tmpDir);
            }
            catch
            {
                // can't do: directory in use and cannot delete it, or not enough rights, or other error
                return false;
            }
            return true;
        }

        private static bool UpdatesReadyToInstall()
        {
            string tmpDir = GetTempDir();
            string updateList = tmpDir + "\\" + updateListFile;

            return (File.Exists(updateList));
        }

        private static async Task<bool> DownloadUpdates(string appCode, List<string> updates)
        {
            string tmpDir = GetTempDir();
            try
            {
                string localUpdateList = tmpDir + "\\" + updateListFile;
                StreamWriter sw = new StreamWriter(localUpdateList, false);
                // first row is the app name
                sw.WriteLine(appCode);

                foreach (var u in updates)
                {
                    string uri = srvAddress + u;
                    string fn = System.IO.Path.GetFileName(u);
                    string local = tmpDir + "\\" + fn;

                    if (await DownloadOneUpdate(uri, local))
                    {
                        sw.WriteLine(fn);
                    }
                    else
                    {
                        sw.Close();
                        File.Delete(localUpdateList);
                        return false;
                    }
                }
                sw.Close();

                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        private static async Task<bool> DownloadOneUpdate(string updateUri, string savePath)
        {
            // the update is downloaded to the temp folder in userprofile
            // all updates are downloaded there, so besides hanging for (too) long if the connection
            // is really slow, we should not have interference between updates
            HttpClient client = new HttpClient();
            client.BaseAddress = new Uri(srvAddress);
            client.Timeout = TimeSpan.FromMinutes(20);
            try
            {
                HttpResponseMessage response = await client.GetAsync(updateUri);
                if (response.IsSuccessStatusCode)
                {
                    var reader = await response.Content.ReadAsStreamAsync();
                    BinaryWriter writer = new BinaryWriter(new StreamWriter(savePath).BaseStream);
                    byte[] bytes = new byte[1048576]; // 1M
                    int totalBytesRead = 0;
                    while (reader.CanRead)
                    {
                        int bytesRead = reader.Read(bytes, 0, bytes.GetUpperBound(0));
                        writer.Write(bytes, 0, bytesRead);
                        totalBytesRead += bytesRead;
                        if (totalBytesRead >= reader.Length
                            || bytesRead == 0)
                        {
                            break;
                        }
                    }
                    writer.Close();
                    return (totalBytesRead >= reader.Length);
                }
            }
            catch (Exception)
            {
                return false;
            }
            return false;
        }

        /// <summary>
        /// Use this at startup to check whether updates were downloaded but not installed,
        /// before performing any other operation which may involve file system access.
        /// If the lock file is already in the temp folder, a previous installation attempt
        /// did not complete: the temp folder is wiped so that updates are downloaded again.
        /// Otherwise the lock file is created and IxlaRen.exe is started from the app folder
        /// with app code, channel, country and version as arguments.
        /// </summary>
        /// <param name="uq"></param>
        /// <returns>
        /// OKTerminateNow: the client just fired IxlaRen.exe and should terminate now!
        /// ErrorStartingIxlaRen: there was some error starting IxlaRen.exe, the client might try again later
        /// </returns>
        /// 
        public enum UpdatesReadyResult
        {
            OKTerminateNow,
            ErrorStartingIxlaRen,
            NoUpdatesToInstall,
            LockFileAlreadyInPlace
        }

        public static UpdatesReadyResult HandleUpdatesReadyToInstall(UpdateQuery uq)
        {
            if (!UpdatesReadyToInstall())
            {
                return UpdatesReadyResult.NoUpdatesToInstall;
            }

            if (LockFileExists())
            {
                // retry download at next startup
                PrepareTempDir();
                return UpdatesReadyResult.LockFileAlreadyInPlace;
            }

            CreateLockFile();

            // run IxlaRen
            var tdir = GetTempDir();

            string path = Path.GetDirectoryName(Assembly.GetAssembly(uq.GetType()).GetModules()[0].FullyQualifiedName);
            path = Path.Combine(path, "IxlaRen.exe");
            
            var parms = QuoteArgument(uq.appCode) + " " + QuoteArgument(uq.appChannel) + " " + QuoteArgument(uq.country) + " " + QuoteArgument(uq.appVer);
   
            try
            {
                ProcessStartInfo pi = new ProcessStartInfo(path);
                pi.Arguments = parms;
                pi.UseShellExecute = true;
                Process.Start(pi);

                return UpdatesReadyResult.OKTerminateNow;
            }
            catch
            {
                return UpdatesReadyResult.ErrorStartingIxlaRen;
            }
        }

        private static string QuoteArgument(string value)
        {
            string arg = (value ?? string.Empty).Replace("\"", "\\\"");
            if (arg.EndsWith("\\"))
            {
                arg += "\\";
            }
            return "\"" + arg + "\"";
        }

        private static bool LockFileExists()
        {
            string tmpDir = GetTempDir();
            string lockFile = tmpDir + "\\" + lockFileName;

            return (File.Exists(lockFile));
        }

        private static void CreateLockFile()
        {
            string tmpDir = GetTempDir();
            try
            {
                new StreamWriter(tmpDir + "\\" + lockFileName, false).Close();
            }
            catch { }
        }
    }
}
