using System;
using System.IO;
using System.Reflection;
using System.Collections.Generic;
using Ionic.Zip;
using System.Threading;

namespace OcrBinaryDeployment
{
    public static class AdaptiveDeployment
    {
        private static string __temp_path = "";

        /// <summary>
        /// Deploys the Bin folder and all dependant libraries into the current bin folder
        /// </summary>
        public static string DeployBin()
        {
            // BaseDirectory ends in a separator, so "C:\app\" becomes "C:\app".
            var path = Path.GetDirectoryName(AppDomain.CurrentDomain.BaseDirectory);
            DeployFromZipToPath(path);
            return path;
        }

        public static string DeployBinPlus()
        {
            var version = Assembly.GetCallingAssembly().GetName().Version.ToString();
            var path = Path.Combine(Path.GetDirectoryName(AppDomain.CurrentDomain.BaseDirectory), "ocr", "data", version, "B48469F1-B4F9-41C3-9E57-C6BA2FCE50E7", System.Security.Principal.WindowsIdentity.GetCurrent().Name);
            DeployFromZipToPath(path);
            return path;
        }

        /// <summary>
        /// Deploys the Bin folder and all dependant libraries into a Temp folder
        /// Deploying into a temp folder avoids corrupting the current running 
        /// project folder.
        /// </summary>
        public static string DeployDefault(string SpecificPath)
        {
            string path = SpecificPath;
            if (string.IsNullOrWhiteSpace(SpecificPath))
            {
                var version = Assembly.GetCallingAssembly().GetName().Version.ToString();
                path = TempPath(version);
            }
            else
            {
                // Remembers the caller's folder so that TempPath returns it from now on.
                __temp_path = path;
            }

            // A deployment error is passed on to the caller rather than an incomplete folder.
            DeployFromZipToPath(path);

            return path;
        }


        /// <summary>
        /// Deploys the Bin folder and all dependant libraries into the given folder
        /// </summary>
        public static void DeployFromZipToPath(string mypath, string zipname = "zipdata.zip", bool overwrite = false)
        {
			lock (deployLock)
        	{
				// Each folder is unpacked once per process. The folder is recorded only after
				// every entry has been extracted, so a throw leaves it to be tried again on the
				// next call.
				if (deployed.Contains(mypath)) return;

				foreach (string resource in GetAllResources())
				{
					if (resource.EndsWith(zipname))
					{
							string platformfix = "";
							// IntPtr.Size is 4 in a 32-bit process, so a 64-bit process skips
							// entries under /x86/ and a 32-bit process skips those under /x64/.
							if (IntPtr.Size != 4)
							{
								platformfix = "/x86/";
							} else {
								platformfix = "/x64/";
							}
							
							using (ZipFile zip = ZipFile.Read(Assembly.GetExecutingAssembly().GetManifestResourceStream(resource)))
							{
								foreach (ZipEntry e in zip)
								{
									// The zip name up to its first dot is removed wherever it
									// appears. For example, "zipdata/x64/a.dll" becomes
									// "x64\a.dll".
									string target = e.FileName
										.Replace(zipname.Split('.')[0]+"/", "")
										.Replace("/", "\\");
									
									string fullpath = Path.Combine(mypath, target);
 									// Only the length is compared, so a file of equal size with
 									// different content is kept as it is.
 									if (File.Exists(fullpath) && e.UncompressedSize == new FileInfo(fullpath).Length) continue;
									
									if (e.FileName.Contains(platformfix))
									{
										continue;
									}
									// If extraction fails, wait, delete any partial file and try
									// once more. A second failure propagates to the caller.
									try {
										e.Extract(mypath, ExtractExistingFileAction.OverwriteSilently);
									} catch {
										// handle when more than one thread/process is starting and it does not finish deploying the library in the first startup
										Thread.Sleep(11);
										try { File.Delete(fullpath); } catch {}
										Thread.Sleep(11);
										e.Extract(mypath, ExtractExistingFileAction.OverwriteSilently);
									}
								}
							}
							
							continue;
						}
					}
				deployed.Add(mypath);
				}
        }

        /// <summary>
        /// Unpacks matching resources of the given assembly into mybasepath\tessdata, skipping
        /// files of equal size.
        /// </summary>
        public static void DeployLang(string mybasepath, string zipname, Assembly assembly)
        {
            string path = Path.Combine(mybasepath, "tessdata");


            foreach (string resource in assembly.GetManifestResourceNames())
            {
                if (resource.EndsWith(zipname))
                {
                    using (ZipFile zip = ZipFile.Read(assembly.GetManifestResourceStream(resource)))
                    {
                        foreach (ZipEntry e in zip)
                        {     
								string target = e.FileName
									.Replace(zipname.Split('.')[0]+"/", "")
									.Replace("/", "\\");
									
								string fullpath = Path.Combine(path, target);
									if (File.Exists(fullpath) && e.UncompressedSize == new FileInfo(fullpath).Length) continue;
									try {
										e.Extract(path, ExtractExistingFileAction.OverwriteSilently);
									} catch {
										// handle when more than one thread/process is starting and it does not finish deploying the library in the first startup
										Thread.Sleep(11);
										try { File.Delete(fullpath); } catch {}
										Thread.Sleep(11);
										e.Extract(path, ExtractExistingFileAction.OverwriteSilently);
									}
                        }
                    }

                    continue;
                }

            }
            lock (deployLock) { deployed.Add(path); }
        }

        private static string[] GetAllResources()
        {
            return Assembly.GetExecutingAssembly().GetManifestResourceNames();
        }

        /// <summary>
        /// Creates the parent folder if needed and replaces any existing file.
        /// </summary>
        private static void WriteResourceToFile(string resourceName, string filePath)
        {
            using (Stream resource = Assembly.GetExecutingAssembly().GetManifestResourceStream(resourceName))
            {
                string pathToCreate = Path.GetDirectoryName(filePath);
                if (!Directory.Exists(pathToCreate))
                {
                    Directory.CreateDirectory(pathToCreate);
                }

                using (FileStream file = new FileStream(filePath, FileMode.Create, FileAccess.Write))
                {
                    resource.CopyTo(file);
                }
            }
        }

        static HashSet<string> deployed = new HashSet<string>();
        // Guards deployed and the unpacking; __temp_path is reassigned, so it cannot be the lock.
        private static readonly object deployLock = new object();

        public static string TempPath(string version)
        {
            // The first folder set or computed is kept, and later version arguments are ignored.
            if (__temp_path != "") return __temp_path;
            __temp_path =
                Path.Combine(
                    Path.GetTempPath(),
                    @"OCR-E4DC89C5-0542-471F-90F9-791C81FBB569",
                    @"system",
                    @"data",
                    @"temp",
                    @"dotnet",
                    @"com",
                    @"ironsoftware",
                    @"ocr",
                    version);
            if (!Directory.Exists(__temp_path))
            {
                Directory.CreateDirectory(__temp_path);
            }
            return __temp_path;
        }

    }
}
