using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Reflection;
using System.Reflection.Emit;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Microsoft.Win32;
using SYTAREX.Extensions;

namespace SYTAREX.Services
{
    public static class Utility
    {
        private const int SPI_SETDESKWALLPAPER = 20;
        private const int SPIF_UPDATEINIFILE = 0x01;
        private const int SPIF_SENDWININICHANGE = 0x02;

        private static readonly byte[] PasswordSalt = Encoding.ASCII.GetBytes("SALT_PLACEHOLDER");

        public enum WallpaperDisplayStyles
        {
            Tiled,
            Centered,
            Stretched
        }

        [DllImport("user32.dll", CharSet = CharSet.Auto)]
        static extern int SystemParametersInfo(int uAction, int uParam, string lpvParam, int fuWinIni);

        public static string ApplicationPathFileSpec(string FileName)
        {
            return sytarexRegistry.ExecutablePath.Substring(0, sytarexRegistry.ExecutablePath.LastIndexOf("\\") + 1) + FileName;
        }

        public static byte[] BLOBLoad(string fileName)
        {
            return System.IO.File.ReadAllBytes(fileName);
        }
        public static void CascadeFormFromForm(Form Child, Form CenterOn)
        {
            if (Child == null | CenterOn == null)
            {
                return;
            }
            else
            {
                Child.Location = new System.Drawing.Point(CenterOn.Left + 20, CenterOn.Top + 20);
                Child.Opacity = 1;
            }
        }

        public static void CenterFormOnForm(Form Child, Form CenterOn)
        {
            if (Child == null | CenterOn == null)
            {
                return;
            }
            else
            {
                Child.Location = new System.Drawing.Point(CenterOn.Left + (CenterOn.Width / 2 - Child.Width / 2), CenterOn.Top + (CenterOn.Height / 2 - Child.Height / 2));
                Child.Opacity = 1;
            }
        }

        public static int CountWords(string Text, bool StripTags = true)
        {
            int rv = 0;
            if (!StripTags)
            {
                rv = Text.Split(' ').Length;
            }
            else
            {
                Regex ss = new Regex("<[^>]+>");
                Text = ss.Replace(Text, string.Empty);
                rv = Text.Split(' ').Length;
            }
            return rv;
        }

        public static string DesktopFilePath(string FileName)
        {
            return System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory) + "\\" + FileName;
        }

        public static void DoPaintEvents()
        {
            Application.AddMessageFilter(PaintMessageFilter.Instance);
            Application.DoEvents();
            Application.RemoveMessageFilter(PaintMessageFilter.Instance);
        }

        public static void ExecuteRunner(string args)
        {
            ExecuteRunner(new List<string> { args });
        }

        public static void ExecuteRunner(IEnumerable<string> args)
        {
            string argsCombined = string.Empty;
            foreach (var argument in args)
            {
                argsCombined += "\"" + (argument ?? string.Empty).Replace("\"", "\\\"") + "\" ";
            }

            ProcessStartInfo psi = new ProcessStartInfo(ApplicationPathFileSpec("runner.exe"), argsCombined.Trim());
            psi.WindowStyle = ProcessWindowStyle.Hidden;
            Process p = new Process();
            p.StartInfo = psi;

            try
            {
                p.Start();
            }
            catch (Exception ex)
            {
                Console.WriteLine("ERROR: " + ex.Message);
            }
        }

        public static void ExportResoruceBinary(object Resoruce, string FileName)
        {
            var ResBytes = (byte[])Resoruce;
            try
            {
                System.IO.File.WriteAllBytes(FileName, ResBytes);
            }
            catch
            {
            }
        }

        public static string FormatFileSize(long FileSize)
        {
            if (FileSize > 1099511627776L)
            {
                return ((double)FileSize / 1099511627776L).ToString("0.00 TB"); 
            }
            else if (FileSize > 1073741824L)
            {
                return ((double)FileSize / 1073741824L).ToString("0.00 GB");
            }
            else if (FileSize > 1048576L)
            {
                return ((double)FileSize / 1048576L).ToString("0.00 MB");
            }
            else if (FileSize > 1024L)
            {
                return ((double)FileSize / 1024L).ToString("0.00 KB");
            }
            else
            {
                return String.Format("{0} Bytes", FileSize);
            }
        }

        public static string FormatLongDateTime(DateTime date)
        {
            return date.ToLongDateString() + " @ " + date.ToLongTimeString();

        }

        public static string FormatTempFileName(string fileName = "", string fileExtn = "", string filePath = "")
        {
            if (string.IsNullOrEmpty(fileName)) fileName = NewUUID();
            if (string.IsNullOrEmpty(filePath)) filePath = System.IO.Path.GetTempPath();
            if (fileExtn.Length == 0) return filePath + fileName;
            if (!fileExtn.StartsWith(".")) fileExtn = "." + fileExtn;
            return filePath + fileName + fileExtn;
        }

        public static Form GetOpenFormOfType(Type type)
        {
            foreach (Form f in Application.OpenForms)
            {
                if (f.GetType() == type)
                {
                    return f;
                }
            }

            return null;
        }

        public static string GetProgramDataFolder(bool VerifyPath = false)
        {
            string PathString = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + @"\" + sytarexRegistry.CompanyName + @"\" + sytarexRegistry.ProductName;
            if (VerifyPath)
            {
                if (!Directory.Exists(PathString))
                {
                    Directory.CreateDirectory(PathString);
                }
            }
            return PathString;
        }

        public static bool IsInstanceAlreadyRunning()
        {
            Process currentProcess = Process.GetCurrentProcess();
            Process[] processesByName = Process.GetProcessesByName(currentProcess.ProcessName);
            foreach (Process process in processesByName)
            {
                if (process.Id != currentProcess.Id)
                {
                    return true;
                }
            }

            return false;
        }

        public static bool IsRunnerAvailable()
        {
            return System.IO.File.Exists(ApplicationPathFileSpec("runner.exe"));
        }

        public static bool IsValidEmail(string email)
        {
            if (String.IsNullOrWhiteSpace(email))
                return false;
            email = email.Trim();
            return (Regex.IsMatch(email, @"\A[a-z0-9]+([-._][a-z0-9]+)*@([a-z0-9]+(-[a-z0-9]+)*\.)+[a-z]{2,4}\z", RegexOptions.IgnoreCase) &&
                Regex.IsMatch(email, @"^(?=.{1,64}@.{4,64}$)(?=.{6,100}$).*", RegexOptions.IgnoreCase));
        }

        public static void MailTo(string emailAddress)
        {
            var Proc = new Process
            {
                StartInfo = new ProcessStartInfo
                {
                    FileName = "mailto:" + emailAddress,
                    UseShellExecute = true,
                    RedirectStandardOutput = false
                }
            };

            Proc.Start();
        }

        public static string NewUUID()
        {
            string DateTimeNow = DateTime.Now.ToString("yyyyMMddHHmmfffff");
            Guid id = Guid.NewGuid();
            return "U" + DateTimeNow + id.ToString().ToUpper().Replace("-", string.Empty);
        }

        public static void OpenURL(string URL)
        {
            var Proc = new Process
            {
                StartInfo = new ProcessStartInfo
                {
                    FileName = URL,
                    UseShellExecute = true,
                    RedirectStandardOutput = false
                }
            };

            Proc.Start();
        }

        public static bool ParseKey(string Source, string Delimeter, out string KeyWord, out string KeyValue)
        {
            if (Source.Contains(Delimeter))
            {
                int idx = Source.IndexOf(Delimeter);
                KeyWord = Source.Substring(0, idx);
                KeyValue = Source.Substring(idx + Delimeter.Length);
                return true;
            }

            KeyWord = Source;
            KeyValue = string.Empty;
            return false;

        }

        public static void SetWallpaper(string FileSpec, WallpaperDisplayStyles style = WallpaperDisplayStyles.Stretched)
        {
            RegistryKey key = Registry.CurrentUser.OpenSubKey(@"Control Panel\Desktop", true);
            if (style == WallpaperDisplayStyles.Stretched)
            {
                key.SetValue(@"WallpaperStyle", 2.ToString());
                key.SetValue(@"TileWallpaper", 0.ToString());
            }
            if (style == WallpaperDisplayStyles.Centered)
            {
                key.SetValue(@"WallpaperStyle", 1.ToString());
                key.SetValue(@"TileWallpaper", 0.ToString());
            }
            if (style == WallpaperDisplayStyles.Tiled)
            {
                key.SetValue(@"WallpaperStyle", 1.ToString());
                key.SetValue(@"TileWallpaper", 1.ToString());
            }

            SystemParametersInfo(SPI_SETDESKWALLPAPER, 0, FileSpec, SPIF_UPDATEINIFILE | SPIF_SENDWININICHANGE);
        }

        public enum UpdateCompareLevel
        {
            Major = 0,
            Minor = 1,
            Patch = 2,
            Build = 3
        }

        public static long VersionNumber(string ProductVersion, UpdateCompareLevel VersionCompare = UpdateCompareLevel.Build)
        {
            string[] ver = ProductVersion.Split('.');
            string VersionString;
            if (VersionCompare == UpdateCompareLevel.Build)
                VersionString = long.Parse(ver[0]).ToString("000")
                    + long.Parse(ver[1]).ToString("000")
                    + long.Parse(ver[2]).ToString("000")
                    + long.Parse(ver[3]).ToString("0000");
            else if (VersionCompare == UpdateCompareLevel.Patch)
                VersionString = long.Parse(ver[0]).ToString("000")
                    + long.Parse(ver[1]).ToString("000")
                    + long.Parse(ver[2]).ToString("000");
            else if (VersionCompare == UpdateCompareLevel.Minor)
                VersionString = long.Parse(ver[0]).ToString("000") + long.Parse(ver[1]).ToString("000");
            else
                VersionString = long.Parse(ver[0]).ToString("000");
            return long.Parse(VersionString);
        }

        public static bool VersionNumberCompareEquals(long versionA, long versionB, UpdateCompareLevel VersionCompare = UpdateCompareLevel.Patch)
        {
            string verSA = SafeDataCaster.ToString(versionA, "");
            string verSB = SafeDataCaster.ToString(versionB, "");

            if (VersionCompare == UpdateCompareLevel.Patch)
            {
                verSA = verSA.Substring(0, verSA.Length - 3);
                verSB = verSB.Substring(0, verSB.Length - 3);
            }

            versionA = verSA.ToLong();
            versionB = verSB.ToLong();
            return versionA == versionB;
        }
        
        public static bool VersionNumberPatchEqual(long versionA, long versionB)
        {
            return Utility.VersionNumberCompareEquals(versionA, versionB, UpdateCompareLevel.Patch);
        }
        
        public static string AppDataFolder
        {
            get
            {
                var path = Application.CommonAppDataPath.Replace(sytarexRegistry.ProductVersion, string.Empty);
                if (!path.EndsWith("\\"))
                {
                    path += "\\";
                }

                if (!Directory.Exists(path))
                {
                    Directory.CreateDirectory(path);
                }

                return path;
            }
        }

        public static string ApplicationPath
        {
            get { return sytarexRegistry.ExecutablePath.Substring(0, sytarexRegistry.ExecutablePath.LastIndexOf("\\") + 1); }
        }

        public static byte[] Encrypt(byte[] clearData, byte[] Key, byte[] IV)
        {
            System.IO.MemoryStream ms = new System.IO.MemoryStream();
            Rijndael alg = Rijndael.Create();
            alg.Key = Key;
            alg.IV = IV;
            CryptoStream cs = new CryptoStream(ms, alg.CreateEncryptor(), CryptoStreamMode.Write);
            cs.Write(clearData, 0, clearData.Length);
            cs.Close();
            byte[] encryptedData = ms.ToArray();
            return encryptedData;
        }

        public static string Encrypt(string clearText, string Password)
        {
            byte[] clearBytes = System.Text.Encoding.Unicode.GetBytes(clearText);
            PasswordDeriveBytes pdb = new PasswordDeriveBytes(Password, PasswordSalt);
            var encryptedData = Encrypt(clearBytes, pdb.GetBytes(32), pdb.GetBytes(16));
            return Convert.ToBase64String(encryptedData);
        }

        public static byte[] Encrypt(byte[] clearData, string Password)
        {
            PasswordDeriveBytes pdb = new PasswordDeriveBytes(Password, PasswordSalt);
            return Encrypt(clearData, pdb.GetBytes(32), pdb.GetBytes(16));
        }

        public static void Encrypt(string fileIn, string fileOut, string Password)
        {
            FileStream fsIn = new FileStream(fileIn, FileMode.Open, FileAccess.Read);
            FileStream fsOut = new FileStream(fileOut, FileMode.Create, FileAccess.Write);
            PasswordDeriveBytes pdb = new PasswordDeriveBytes(Password, PasswordSalt);
            Rijndael alg = Rijndael.Create();
            alg.Key = pdb.GetBytes(32);
            alg.IV = pdb.GetBytes(16);
            CryptoStream cs = new CryptoStream(fsOut, alg.CreateEncryptor(), CryptoStreamMode.Write);
            int bufferLen = 4096;
            byte[] buffer = new byte[bufferLen];
            int bytesRead;
            do
            {
                bytesRead = fsIn.Read(buffer, 0, bufferLen);
                cs.Write(buffer, 0, bytesRead);
            } while (bytesRead != 0);
            cs.Close();
            fsIn.Close();
        }

        public static byte[] Decrypt(byte[] cipherData,
            byte[] Key, byte[] IV)
        {
            System.IO.MemoryStream ms = new System.IO.MemoryStream();
            Rijndael alg = Rijndael.Create();

            alg.Key = Key;
            alg.IV = IV;
            CryptoStream cs = new CryptoStream(ms, alg.CreateDecryptor(), CryptoStreamMode.Write);

            cs.Write(cipherData, 0, cipherData.Length);
            cs.Close();
            byte[] decryptedData = ms.ToArray();
            return decryptedData;
        }

        public static string Decrypt(string cipherText,string Password)
        {
            byte[] cipherBytes = Convert.FromBase64String(cipherText);
            PasswordDeriveBytes pdb = new PasswordDeriveBytes(Password, PasswordSalt);

            byte[] decryptedData = Decrypt(cipherBytes, pdb.GetBytes(32), pdb.GetBytes(16));
            return System.Text.Encoding.Unicode.GetString(decryptedData);
        }

        public static byte[] Decrypt(byte[] cipherData,string Password)
        {
            PasswordDeriveBytes pdb = new PasswordDeriveBytes(Password, PasswordSalt);
            return Decrypt(cipherData, pdb.GetBytes(32), pdb.GetBytes(16));
        }

        public static void Decrypt(string fileIn, string fileOut,string Password)
        {
            FileStream fsIn = new FileStream(fileIn, FileMode.Open, FileAccess.Read);
            FileStream fsOut = new FileStream(fileOut, FileMode.Create, FileAccess.Write);
            PasswordDeriveBytes pdb = new PasswordDeriveBytes(Password, PasswordSalt);

            Rijndael alg = Rijndael.Create();
            alg.Key = pdb.GetBytes(32);
            alg.IV = pdb.GetBytes(16);
            CryptoStream cs = new CryptoStream(fsOut, alg.CreateDecryptor(), CryptoStreamMode.Write);

            int bufferLen = 4096;
            byte[] buffer = new byte[bufferLen];
            int bytesRead;

            do
            {
                bytesRead = fsIn.Read(buffer, 0, bufferLen);
                cs.Write(buffer, 0, bytesRead);
            } while (bytesRead != 0);

            cs.Close();
            fsIn.Close();
        }

        public static List<string> ReferencedAssemblies()
        {
            var assemblies = new List<string>();

            assemblies.AddUnique(Assembly.GetEntryAssembly().FullName);

            foreach (AssemblyName assemblyName in Assembly.GetEntryAssembly().GetReferencedAssemblies())
            {
                if (!assemblyName.FullName.StartsWith("mscorlib") &&
                    !assemblyName.FullName.StartsWith("System") &&
                    !assemblyName.FullName.StartsWith("Microsoft"))
                {
                    assemblies.AddUnique(assemblyName.FullName);
                }
            }

            return assemblies;
        }

        public static List<String> ReflectionGetLoadedDerivedTypes(Type baseType)
        {
            var DerivedTypes = new List<string>();

            foreach (string assemblyName in ReferencedAssemblies())
            {
                Assembly assembly = null;
                try
                {
                    assembly = Assembly.Load(assemblyName);
                }
                catch
                {
                }

                if (assembly != null)
                {
                    try
                    {
                        foreach (var type in assembly.GetTypes())
                        {
                            if (baseType.IsAssignableFrom(type))
                            {
                                DerivedTypes.AddUnique(type.GetProgID());
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        if (ex is ReflectionTypeLoadException)
                        {
                            var typeLoadException = ex as ReflectionTypeLoadException;
                            var loaderExceptions = typeLoadException.LoaderExceptions;
                            string ExString = string.Empty;
                            foreach (Exception exx in loaderExceptions)
                            {
                                ExString += exx.Message + "\r\n"; 
                            }

                            MessageBox.Show(ExString, "ReflectionGetLoadedDerivedTypes", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }
                    }
                }
            }

            return DerivedTypes;
        }

        private class PaintMessageFilter : IMessageFilter
        {
            public bool PreFilterMessage(ref Message m)
            {
                // 15 = WM_PAINT
                return !(m.Msg == 15);
            }

            public static IMessageFilter Instance = new PaintMessageFilter();
        }
    }
}
