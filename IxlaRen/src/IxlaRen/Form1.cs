/*
 * Runs in one of two modes, chosen on the first activation of the form. If an update manifest is
 * waiting in the temp folder, it installs the updates at once. Otherwise it reads four
 * command-line arguments into an UpdateQuery and hands it to the IxvaRex library, whose callback
 * installs whatever gets downloaded. Installing goes through several steps in order: resolve the
 * registry key and install directory, wait for the target process to exit, then for each zip
 * extract it, run its ManifestHeader.mft commands and write the new version to the registry. The
 * instance fields appName, rk, installDir, versionKey and tempZipDir carry state between these
 * steps, so SetupRegistryAndConfig and ProcessUpdate must run before RunCommand.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Microsoft.Win32;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Threading;
using System.Reflection;

using Newtonsoft.Json;
using IxvaRex;

namespace IxlaRen
{
	public partial class Form1 : Form
	{
		/// <summary>
		/// Opened writable by SetupRegistryAndConfig; ProcessUpdate writes the new version into it
		/// under versionKey once every manifest command succeeds.
		/// </summary>
		RegistryKey rk;

		/// <summary>
		/// appName comes from the command line or from the first manifest line, and it selects the
		/// registry key and the process to wait for; installDir and versionKey are filled by
		/// SetupRegistryAndConfig.
		/// </summary>
		string appName = "";
		string versionKey = "";
		string installDir = "";
		/// <summary>
		/// Set only by ProcessUpdate and read by ReplaceResolvedDirShortcuts; it is empty outside a
		/// manifest run, so %TempExtractDir% resolves to nothing there.
		/// </summary>
		string tempZipDir = "";
		List<string> updateFiles;
		/// <summary>
		/// Directory of this assembly's main module, substituted for %SeupdProgramDir% in manifest
		/// commands.
		/// </summary>
		string seUpdPath = Path.GetDirectoryName(Assembly.GetAssembly(typeof(Form1)).GetModules()[0].FullyQualifiedName);

		/// <summary>
		/// Activated fires every time the form regains focus, so this flag keeps the update work to
		/// a single run.
		/// </summary>
		bool firstActivation = true;

		/// <summary>
		/// Appended directly to Path.GetTempPath by GetTempDir, giving the folder for the log, the
		/// manifests, the lock file, the zips and the extraction folders.
		/// </summary>
		public static string tmpDir = "\\IxlaRen";
		/// <summary>
		/// The first line holds the application code and each later line names a zip in the temp
		/// folder; the file is deleted as soon as it is read.
		/// </summary>
		public static string updateListFile = "updates.mft";
		/// <summary>
		/// Deleted only after every listed update has been applied; on failure it stays in place.
		/// </summary>
		public static string updateLockFile = "installingUpdates.try";

		public Form1()
		{
			InitializeComponent();
		}

		/// <summary>
		/// With fileOnly the text skips the textbox; noreturn leaves out the textbox newline, while
		/// the file always gets a full line. The log file is opened and closed on every call and
		/// its errors are swallowed.
		/// </summary>
		void Log(string s, bool fileOnly = false, bool noreturn = false)
		{
			if (!fileOnly)
			{
				if (noreturn)
					mmLog.AppendText(s);
				else
					mmLog.AppendText(s + "\r\n");
			}
			try
			{
				var sw = new StreamWriter(Form1.GetTempDir() + "\\IxlaRen.log", true);
				if (sw != null)
				{
					sw.WriteLine(s);
					sw.Close();
				}
			}
			catch { }
			// Lets the textbox repaint during long synchronous work such as the one-second sleeps
			// in WaitForApplicationShutdown.
			Application.DoEvents();
		}

		private void Form1_Activated(object sender, EventArgs e)
		{
			if (!firstActivation)
				return;
			firstActivation = false;
			label1.Visible = label2.Visible = false;
			webBrowser1.Focus();

			string td = Form1.GetTempDir();
			Log("Percorso file temporanei: " + td, true);

			//Direttiva per aggiornamento gli aggiornamenti
			if (LoadAndDeleteUpdateManifest(ref appName, ref updateFiles))
			{
				// A waiting manifest takes precedence, so no new server check is made in this run.
				UpdatesFoundTryToInstallThem();
				return;
			}

			//Se non ci sono aggiornamenti l'app IxlaRen va in modalità controllo
			//identificazione dell'applicazione da aggiornare e invio query

			var args = Environment.GetCommandLineArgs();
			// args[0] is the executable path, so four user arguments give an upper bound of 4. For
			// example, "IxlaRen.exe EPB PRD IT 1.2" gives appCode EPB, channel PRD, country IT and
			// version 1.2.
			if (args.GetUpperBound(0) < 4)
			{
				Log("Errore di avvio: parametri mancanti");
				return;
			}

			IxvaRex.UpdateQuery q = new IxvaRex.UpdateQuery();

			q.appCode = args[1];
			q.appChannel = args[2];
			q.country = args[3];
			q.appVer = args[4];

			appName = q.appCode;

			if (q.appCode == "IPI" || q.appCode == "EXI")
				IxvaRex.IxvaRex.CheckForSuperuser = false;

			// Only IPI and EXI show an image from SrvAddress; other codes leave the browser blank.
			if ( q.appCode == "IPI" )
				webBrowser1.Navigate(IxvaRex.IxvaRex.SrvAddress + "content/imageIPI.gif");
			else
			if ( q.appCode == "EXI" )
				webBrowser1.Navigate(IxvaRex.IxvaRex.SrvAddress + "content/imageEXI.gif");

			//Se l'app è EPB cerco le liste di prezzi installate e le invio per essere valutate dal server
			try
			{
				// Any failure here is ignored, and the query is then sent with priceLists still
				// null.
				if (appName == "EPB")
					q.priceLists = GatherInstalledPriceListInfo();
			}
			catch {	}

			Log("Verifica della disponibiltà di aggiornamenti in corso..");

			IxvaRex.IxvaRex.CheckForUpdatesAndSendUsageData(q,
				new CheckForUpdatesResult(CheckForUpdatesResult),
				q2 => JsonConvert.SerializeObject(q2),
				r => JsonConvert.DeserializeObject<IxvaRex.IxvaRex.UpdateResponse>(r)
			);
		}

		/// <summary>
		/// Subject to SetupRegistryAndConfig succeeding, scans each country folder under
		/// installDir\database except "common" (compared case-insensitively) and keeps the largest
		/// date found in its Codici_yyyyMMdd.u8c names. The name must be at least 7+8+4 = 19
		/// characters so the Substring cannot throw. Digits that do not parse are skipped. For
		/// example, Codici_20230115.u8c and Codici_20221201.u8c give 20230115.
		/// </summary>
		private List<PriceList> GatherInstalledPriceListInfo()
		{
			var rv = new List<PriceList>();
			if (!SetupRegistryAndConfig())
				return rv;

			//Cerco tutte le cartelle delle Country
			DirectoryInfo di = new DirectoryInfo(installDir + "\\database");
			foreach (var f in di.GetDirectories())
			{
				//Non cerco nella cartella Common
				if (f.Name.ToLower() == "common")
					continue;
				DirectoryInfo ci = new DirectoryInfo(installDir + "\\database\\" + f.Name);
				//Considero il nome più alto dei file Codici_yyyyMMdd.u8c 
				int vd = 0;
				foreach (var cf in ci.GetFiles("Codici_*.u8c", SearchOption.TopDirectoryOnly))
				{
					var pfx = "codici_";
					if (cf.Name.Length < pfx.Length + 8 + 4)
						continue;
					var dts = cf.Name.Substring(pfx.Length, 8);
					int vx = 0;
					if (int.TryParse(dts, out vx) && vd < vx)
						vd = vx;
				}
				//Se ho trovato almeno un listino lo aggiungo all'elenco
				if (vd > 0)
				{
					PriceList p = new PriceList() 
					{
						Country = f.Name, 
						LastValDate = vd
					};
					rv.Add(p);
				}
			}
			return rv;
		}

		/// <summary>
		/// Stops at the first update that fails. The lock file and any zips not yet applied then
		/// stay in the temp folder, and the success labels stay hidden.
		/// </summary>
		private void UpdatesFoundTryToInstallThem()
		{
			if (!SetupRegistryAndConfig())
				return;

			if (!WaitForApplicationShutdown())
				return;

			Log("");
			foreach (var u in updateFiles)
				if (!ApplyOneUpdate(u))
					return;

			try
			{
				File.Delete(Form1.GetTempDir() + "\\" + updateLockFile);
			}
			catch { }
			
			Log("Applicazione aggiornata con successo. Ora puoi chiudere questa finestra e riavviare l'applicazione.", false);
			mmLog.Visible = false;
			label1.Visible = label2.Visible = true;
		}

		/// <summary>
		/// Returns true only for UpToDate and UpdatesAvailable. On UpdatesDownloaded it installs
		/// synchronously inside this callback before returning false.
		/// </summary>
		private bool CheckForUpdatesResult(IxvaRex.CheckResult cr)
		{
			switch (cr)
			{
				case CheckResult.UpToDate:
					Log("Messaggio dal server: non ci sono nuovi aggiornamenti disponibili.");
					return true;
				case CheckResult.UpdatesAvailable:
					Log("Messaggio dal server: ci sono nuovi aggiornamenti. Download in corso.");
					return true;
				case CheckResult.UpdatesDownloaded:
					Log("Scaricamento aggiornamenti completato.");
					//l'installazione viene fatta automaticamente coi file scaricati
					if (LoadAndDeleteUpdateManifest(ref appName, ref updateFiles))
						UpdatesFoundTryToInstallThem();
					return false;
				case CheckResult.InternalError:
					Log("Messaggio dal server: errore interno. Si prega di riprovare più tardi.");
					return false;
				default:
					Log(string.Format("Messaggio dal server: {0}", cr));
					return false;
			}
		}

		/// <summary>
		/// Lines are trimmed, so CRLF files work, and blank lines are kept but later skipped by
		/// ApplyOneUpdate. For example, "EPB\r\nupd1.zip" gives appName EPB and the file list
		/// [upd1.zip]. The file is deleted before validation, so a bad manifest is not read again
		/// on the next run.
		/// </summary>
		bool LoadAndDeleteUpdateManifest(ref string appName, ref List<string> updateFiles)
		{
			updateFiles = new List<string>();
			try
			{
				string fn = Form1.GetTempDir() + "\\" + Form1.updateListFile;
				if (!File.Exists(fn))
					return false;
				StreamReader sr = new StreamReader(fn);
				string[] list = sr.ReadToEnd().Split(new char[] { '\n' });
				for (int i = 0; i <= list.GetUpperBound(0); i++)
				{
					var f=list[i].Trim();
					if (i == 0)
						appName = f;
					else 
					updateFiles.Add(f);
				}
					sr.Close();
				File.Delete(fn);
				if (appName == null || appName == string.Empty)
				{
					Log("La lista degli aggiornamenti è vuota o danneggiata");
					return false;
				}
				if (updateFiles.Count == 0)
				{
					Log("La lista degli aggiornamenti da installare è vuota");
					return false;
				}
				return true;
			}
			catch (Exception ex)
			{
				Log("Errore durante l'accesso alla lista degli aggiornamenti: " + ex.Message);
				return false;
			}
		}

		/// <summary>
		/// Maps each supported appName to an HKLM subkey opened for writing, the value holding the
		/// install path, and the registry value name that will receive the version. It fails on an
		/// unknown name, a missing key, or an empty or non-existent directory.
		/// </summary>
		bool SetupRegistryAndConfig()
		{
			if (appName == "IPI")
			{
				rk = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Zallanex Electric s.p.a.\i-project\6.0",true);
				installDir = rk?.GetValue("installDir") as string;
				versionKey = "Version";
			}
			else if (appName == "EXI")
			{
				rk = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Zallanex Electric s.p.a.\pelnoVia\6.0",true);
				installDir = rk?.GetValue("rdmDBpath") as string;
				versionKey = "PatchLevel";
			}
			else if (appName == "EPD")
			{
				rk = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Zallanex Electric\EcoStruxurePowerDesign_Annapurna\1.0",true);
				installDir = rk?.GetValue("installDir") as string;
				versionKey = "Version";
			}
			else if (appName == "EPB")
			{
				rk = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Zallanex Electric\EcoStruxurePowerBuild_Annapurna\1.0",true);
				installDir = rk?.GetValue("rdmDBpath") as string;
				versionKey = "PatchLevel";
			}
			else
			{
				Log("Update script error. The Application name is not supported");
				return false;
			}
			if (rk == null)
			{
				Log("Errore: impossibile accedere al registry");
				return false;
			}
			if (installDir == null || installDir == string.Empty)
			{
				Log("Errore: path di installazione sconosciuto");
				return false;
			}
			if (!Directory.Exists(installDir))
			{
				Log("Errore: path di installazione non valido: " + installDir);
				return false;
			}
			return true;
		}

		/// <summary>
		/// Polls once per second. timeLimit drops by 1000 before each sleep, so the tenth poll that
		/// still finds the process reaches 0 and ends the wait. For IPI and EXI the user may then
		/// kill the process, which restarts the countdown and rechecks at once without sleeping;
		/// any other application fails here. Only the first process with the matching name is
		/// checked or killed on each poll.
		/// </summary>
		bool WaitForApplicationShutdown()
		{
			string procName = "";
			switch (appName)
			{
				case "IPI":
					procName = "dalviVo";
					break;
				case "EXI":
					procName = "velbeTro";
					break;
				case "EPD":
					procName = "EcoStruxure_Power_Design";
					break;
				case "EPB":
					procName = "EcoStruxure_Power_Build";
					break;
			}
				if (procName == string.Empty)
			{
					Log("Errore: applicazione sconosciuta");
					return false;
				}
			Log("In attesa della chiusura dell'applicazione...");
			int timeLimit = 10000;
			int inc = 1000;
			while (true)
			{
				var proc = Process.GetProcessesByName(procName).FirstOrDefault(); 
				if (proc == null)
					return true;
				Log("...",false , true);
				timeLimit -= inc;
				if (timeLimit <= 0)
				{
					if (appName == "IPI" || appName == "EXI")
					{
						if (MessageBox.Show("Forzare la chiusura dell'applicazione? I dati non salvati saranno persi", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.Yes)
						{
							timeLimit = 10000;
							proc.Kill();
							continue;
						}
					}
					Log("L'applicazione è ancora attiva, impossibile aggiornare.");
						return false;
					}
				Thread.Sleep(inc);
			}
		}

		/// <summary>
		/// A blank name counts as success. Each zip is checked, extracted and processed, and only
		/// after that are the extracted folder and the zip removed, with any cleanup errors
		/// ignored.
		/// </summary>
		bool ApplyOneUpdate(string update)
		{
			if (update == string.Empty || update.Trim() == string.Empty)
				return true;
			string fn = Form1.GetTempDir() + "\\" + update;
			if (!File.Exists(fn))
			{
				Log("File di aggiornamento " + update + " non trovato");
				return false;
			}
			string outputPath = "";
			if (!CheckZipSignature(fn))
				return false;

			if (!ExtractZip(fn, ref outputPath))
				return false;
			if (!ProcessUpdate(outputPath))
				return false;
			try
			{
				Directory.Delete(outputPath, true);
				File.Delete(fn);
			}
			catch { }
			return true;
		}

		bool CheckZipSignature(string fn)
		{
			return true;
		}

		bool ExtractZip(string fn, ref string outputPath)
		{
			try
			{
				string folderName = Path.GetFileNameWithoutExtension(fn);
				outputPath = Form1.GetTempDir() + "\\" + folderName;
				if (Directory.Exists(outputPath))
				{
					Directory.Delete(outputPath, true);
					Thread.Sleep(1000);
				}
				Directory.CreateDirectory(outputPath);
				ZipFile.ExtractToDirectory(fn, outputPath);
				return true;
			}
			catch (Exception ex)
			{
				Log("Errore durante l'estrazione del file di aggiornamento: " + ex.Message);
				return false;
			}
		}

		bool ProcessUpdate(string basePath)
		{
			string fn1 = basePath;
			try
			{
				// fn1 is only the last path segment, used for the log message.
				string[] s = basePath.Split(new char[] { '\\' });
				if (s.GetUpperBound(0) > 0)
					fn1 = s[s.GetUpperBound(0)];
			}
			catch { }
			Log("Installazione aggiornamento " + fn1);
			tempZipDir = "";
			string manifestFn = basePath + "\\" + "ManifestHeader.mft";
			if (!File.Exists(manifestFn))
			{
				Log("Errore: manifest non trovato");
				return false;
			}
			try
			{
				StreamReader sr = new StreamReader(manifestFn);
				string[] list = sr.ReadToEnd().Split(new char[] { '\n' });
				sr.Close();
				string NewVer = "";
				for (int i = 0; i <= list.GetUpperBound(0); i++)
				{
					list[i] = list[i].Trim();
					var pfx = "$NEWAPPVERSION";
					// The line must be longer than the keyword, so a bare $NEWAPPVERSION is
					// ignored. The version is the second space-separated token, so "$NEWAPPVERSION
					// 6.0.3" gives 6.0.3, and a later match replaces an earlier one.
					if (list[i].Length > pfx.Length && list[i].Substring(0, pfx.Length).ToUpper() == pfx)
						NewVer = list[i].Split(new char[] { ' ' })[1];
				}
				if (NewVer == null || NewVer == string.Empty )
				{
					//Se si tratta di aggiornamento listini di PowerDesign non è obbligatorio il comando $NEWAPPVERSION
					if (list.FirstOrDefault(x => x.ToUpper().Contains("$PRICELISTDATE")) == null)
					{
						Log("Errore nel manifest: nuova versione non trovata");
						return false;
					}
				}
				// Must be set before the commands run so that %TempExtractDir% resolves to this
				// extraction folder.
				tempZipDir = basePath;
				for (int j = 0; j <= list.GetUpperBound(0); j++)
					if (!RunCommand(list[j]))
						return false;
				// The registry version changes only after every command line has succeeded;
				// updates that only carry $PRICELISTDATE leave it unchanged.
				if (!string.IsNullOrEmpty(NewVer))
					rk.SetValue(versionKey, NewVer);
				return true;
			}
			catch (Exception ex)
			{

				Log("Errore durante l'installazione dell'aggiornamento: " + ex.Message);
				return false;
			}
		}

		/// <summary>
		/// Spaces inside double quotes become '|' before the split on spaces and are restored
		/// afterwards, and the outer quotes are then stripped. For example, $COPYFILE "a b.dll"
		/// c.dll gives [$COPYFILE, a b.dll, c.dll]. A literal '|' in a command also comes back as a
		/// space.
		/// </summary>
		string[] Parse(string cmd)
		{
			StringBuilder sb = new StringBuilder(cmd);
			bool inString = false;
			for (int i = 0; i < sb.Length; i++)
				{
				if (sb[i] == '"')
					inString = !inString;
				if (sb[i] == ' ' && inString)
					sb[i] = '|';
				}
			string[] l = sb.ToString().Split(new char[] { ' ' });
			for (int i = 0; i <= l.GetUpperBound(0); i++)
				{
				l[i] = l[i].Replace('|', ' ');
				if (l[i].Length > 0 && l[i][0] == '"' && l[i][l[i].Length - 1] == '"')
					l[i] = l[i].Substring(1,l[i].Length-2);
				}
			return l;
		}

		bool RunCommand(string cmd)
		{
			if (cmd == string.Empty || cmd.Trim() == string.Empty)
				return true;
			Log("Esecuzione del comando  " + cmd + " ...",true);
			try
			{
				string[] list = Parse(cmd);
				// Every command needs at least one argument. A command that reads list[2] with
				// only two tokens throws, and the catch below turns that into false.
				if (list.GetUpperBound(0) < 1)
				{
					Log("Errore nel manifest: parametri insufficienti per il comando: " + cmd);
					return false;
				}
				switch (list[0].ToUpper())
				{
					// These keywords are read by ProcessUpdate and do nothing here.
					case "$NEWAPPVERSION":
					case "$PRICELISTDATE":
						return true;
					case "$XDELTA":
						Log("Errore nel manifest: comando non supportato: " + cmd);
						return false;
					case "$COPYFILE":
						var s1 = ReplaceResolvedDirShortcuts(list[1]);
						var d1 = ReplaceResolvedDirShortcuts(list[2]);
						File.Copy(s1, d1, true);
						return true;
					case "$ERASEFILE":
						var f2 = ReplaceResolvedDirShortcuts(list[1]);
						if (File.Exists(f2))
							File.Delete(f2);
						return true;
					// Token 1 is the program and tokens from 2 on are joined with single spaces.
					// Quotes removed by Parse are not put back, so an argument containing spaces
					// reaches the program as separate words. Only exit code 0 counts as success.
					case "$EXECANDWAIT":
						string s = "";
						for (int i = 1; i <= list.GetUpperBound(0); i++)
						{
							list[i] = ReplaceResolvedDirShortcuts(list[i]);
							if (i >= 2)
							{
								if (s != string.Empty)
									s += " ";
								s += list[i];
							}
						}
						var r = Process.Start(list[1], s);
						r.WaitForExit();
						return (r.ExitCode == 0);
					case "$MKDIR":
						var f3 = ReplaceResolvedDirShortcuts(list[1]);
						if (Directory.Exists(f3))
							return true;
						Directory.CreateDirectory(f3);
						return true;
					case "$RMDIR":
						var f4 = ReplaceResolvedDirShortcuts(list[1]);
						if (Directory.Exists(f4))
							Directory.Delete(f4, true);
						return true;
					// Errors from the move are swallowed, so this command always reports success.
					case "$RENAMEFILE":
						var f5a = ReplaceResolvedDirShortcuts(list[1]);
						var f5b = ReplaceResolvedDirShortcuts(list[2]);
						try
						{
							File.Move( f5a, f5b );
						}
						catch {}
						return true;
					default:
						Log("Errore nel manifest: comando non supportato: " + cmd);
						return false;
				}
			}
			catch (Exception ex)
			{
				Log("Errore durante l'esecuzione del comando '" + cmd + "': " + ex.Message);
				return false;
			}
		}

		/// <summary>
		/// Replace is case-sensitive, so only the exact spelling matches. For example, with
		/// installDir C:\App, "%TargetAppRootDir%\bin\x.dll" becomes C:\App\bin\x.dll.
		/// </summary>
		string ReplaceResolvedDirShortcuts(string s)
		{
			s = s.Replace("%SeupdProgramDir%", seUpdPath);
			s = s.Replace("%TargetAppRootDir%", installDir);
			s = s.Replace("%TempExtractDir%", tempZipDir);
			return s;
		}

		public static string GetTempDir()
		{
			return Path.GetTempPath() + Form1.tmpDir;
		}
	}

	static class Program
	{
		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		[STAThread]
		static void Main()
		{
			Application.EnableVisualStyles();
			Application.SetCompatibleTextRenderingDefault(false);
			// Set before the form runs, because the first activation uses it for both the image
			// and the update check.
			IxvaRex.IxvaRex.SrvAddress = Properties.Settings.Default.SrvAddress;
			Application.Run(new Form1());
		}
	}
}
