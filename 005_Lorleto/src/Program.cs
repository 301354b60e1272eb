/*
 * A console tool that performs one action, chosen by its first argument, and reports the result
 * through the process exit code: 0 for success and 1 otherwise. Most actions manage iTunes on the
 * local machine: starting it, killing its helper process, stopping the iPod service, or chaining
 * all three in that order. The other actions extract downloaded zip upgrades once a named process
 * has exited and then launch an app, or copy a file. Each action returns a bool, and Main only
 * turns that bool into the exit code.
 */
using System;
using System.ServiceProcess;
using Microsoft.Win32;
using System.Diagnostics;
using ICSharpCode.SharpZipLib.Zip;
using System.IO;

namespace Lorleto
{
    class Program
    {
        static void Main(string[] args)
        {
            // Starting at 1 means that no argument, an unrecognised command and a failed action
            // all end with exit code 1.
            int ret = 1;

            if (args.Length > 0)
            {
                string arg = args[0];
                // Lower-casing makes commands case-insensitive, so "DID" runs the same branch as
                // "did".
                switch (arg.ToLower())
                {
                    case "did":
                        {
                            Console.WriteLine("about to disable itunes iPod detection");
                            bool disabled = Program.DisableiTunesiPodDetection();
                            Console.WriteLine("disabled? " + disabled.ToString());
                            if (disabled)
                            {
                                ret = 0;
                            }
                        }
                        break;

                    case "cih":
                        {
                            bool closed = Program.CloseiTunesHelper();
                            if (closed)
                            {
                                ret = 0;
                            }
                            else
                            {
                                ret = 1;
                            }
                        }
                        break;

                    case "sis":
                        {
                            bool stopped = Program.StopiPodService();
                            if (stopped)
                            {
                                ret = 0;
                            }
                            else
                            {
                                ret = 1;
                            }
                        }
                        break;

                    case "sit":
                        {
                            bool started = Program.StartiTunes();
                            if (started)
                            {
                                ret = 0;
                            }
                            else
                            {
                                ret = 1;
                            }
                        }
                        break;

                    case "upg":
                        {
                            // The upgrade command needs args[1] through args[4]: the folder
                            // holding the zips, the extraction target, the process name to wait
                            // for, and the app to launch afterwards.
                            string UpgradeDirectory = args[1];
                            string DestinationDirectory = args[2];
                            string ProcessNameToWaitToExit = args[3];
                            string AppPathToRunAfterUpgrade = args[4];

                            if (Program.InstallUpgrade(UpgradeDirectory, DestinationDirectory, ProcessNameToWaitToExit, AppPathToRunAfterUpgrade))
                            {
                                ret = 0;
                            }
                        }
                        break;

                    case "cpy":
                        {
                            // The copy command needs args[1] as the source and args[2] as the
                            // destination.
                            string src = args[1];
                            string dest = args[2];

                            bool bSuccess = Program.CopyFile(src, dest);
                            if (bSuccess)
                            {
                                ret = 0;
                            }
                            else
                            {
                                ret = 1;
                            }
                        }
                        break;
                }
            }

            // Main returns void, so the result is passed to the caller through ExitCode.
            System.Environment.ExitCode = ret;
        }

        private static bool DisableiTunesiPodDetection()
        {
            // Each step runs only if the one before it returned true, so the first failing step
            // leaves ret false and the later steps are skipped.
            bool ret = false;
            try
            {
                //iTunes messes up if it isn't running before we stop the ipod service
                Console.WriteLine("starting iTunes...");
                if (Program.StartiTunes())
                {
                    Console.WriteLine("closing iTunes Helper...");
                    if (Program.CloseiTunesHelper())
                    {
                        Console.WriteLine("stopping iPod service");
                        if (Program.StopiPodService())
                        {
                            Console.WriteLine("Success");
                            ret = true;
                        }
                    }
                }
            }
            catch
            {
                Console.WriteLine("Error - failure");
                ret = false;
            }
            Console.WriteLine("ret = " + ret.ToString());
            return ret;
        }

        private static bool StartiTunes()
        {
            // The method returns true at once if a process named iTunes already exists. Otherwise
            // it launches the path found by FindiTunes. It returns false if FindiTunes returns an
            // empty string or if any exception is thrown.
            bool ret = false;

            try
            {
                Process[] iTs = System.Diagnostics.Process.GetProcessesByName("iTunes");
                if (iTs.Length == 0)
                {
                    string iTunesPath = Program.FindiTunes();
                    if (iTunesPath.Length > 0)
                    {
                        ProcessStartInfo itunesProcessInfo = new ProcessStartInfo();
                        itunesProcessInfo.FileName = iTunesPath;
                        itunesProcessInfo.WindowStyle = ProcessWindowStyle.Minimized;
                        Process iTProc = Process.Start(itunesProcessInfo);
                        // This waits up to 60 seconds for the new process to become ready for
                        // input.
                        iTProc.WaitForInputIdle(60000);
                        bool iTResponding = false;
                        // The loop polls Responding about every half second, because each
                        // WaitForExit(500) pauses that long. It stops when the process responds,
                        // when it exits, or when this 60-second deadline passes.
                        DateTime giveUp = DateTime.Now.AddMilliseconds(60000);
                        do
                        {
                            iTProc.Refresh();
                            iTResponding = iTProc.Responding;
                        } while (!iTResponding && !iTProc.WaitForExit(500) && DateTime.Now < giveUp);
                        // This blocks for up to 20 more seconds. ret is then set to true whatever
                        // the polling loop observed.
                        iTProc.WaitForExit(20000);
                        ret = true;
                    }
                }
                else
                {
                    ret = true;
                }
            }
            catch (Exception e)
            {
                Console.WriteLine("Error - startitunes: " + e.Message);
                ret = false;
            }
            return ret;
        }

        private static string FindiTunes()
        {
            // The lookup reads the default value of the registry key
            // applications\iTunes.exe\shell\open\command under HKEY_CLASSES_ROOT. If any key on
            // the way is missing, OpenSubKey returns null and the next call throws, so the catch
            // returns an empty string.
            string path = "";

            try
            {
                RegistryKey iTunes = Registry.ClassesRoot;
                iTunes = iTunes.OpenSubKey("applications");
                iTunes = iTunes.OpenSubKey("iTunes.exe");
                iTunes = iTunes.OpenSubKey("shell");
                iTunes = iTunes.OpenSubKey("open");
                iTunes = iTunes.OpenSubKey("command");
                path = Convert.ToString(iTunes.GetValue(null));
                // The command value is expected to start with a quoted path. The search for the
                // closing quote starts at index 2. For "C:\a.exe" "%1" it finds the quote at index
                // 9, and Substring(1, 8) yields C:\a.exe. If there is no closing quote, the whole
                // value is kept.
                int index = path.IndexOf('"', 2);
                if (index > -1)
                {
                    path = path.Substring(1, index - 1);
                }
                // Only a path that exists as a file is returned. Anything else becomes empty,
                // which StartiTunes treats as iTunes not being found.
                if (!File.Exists(path))
                {
                    path = "";
                }
            }
            catch
            {
                path = "";
            }
            return path;
        }

        private static bool CloseiTunesHelper()
        {
            // ret starts true, so finding no helper process counts as success.
            bool ret = true;
            try
            {
                //ref: http://www.softzone.es/foros/archive/index.php/t-317415.html
                bool ok = false;
                // The numbered console lines from 1 to 9 only trace how far the method got.
                Console.WriteLine("1");
                Process[] queryList = Process.GetProcesses();
                Console.WriteLine("2");
                foreach (Process p in queryList)
                    if (p.ProcessName == "iTunesHelper")
                    {
                        Console.WriteLine("3");
                        ok = true;
                        p.Kill();
                        p.WaitForExit(30000);
                        Console.WriteLine("4");
                        // Only the first process named iTunesHelper is killed. Waiting up to 30
                        // seconds gives it time to exit before the second scan.
                        break;
                    }

                if (ok)
                {
                    //check to make sure it's dead
                    Console.WriteLine("5");
                    queryList = Process.GetProcesses();
                    Console.WriteLine("6");
                    // The rescan reports failure if any process with that name is still alive,
                    // including other instances that the first loop did not kill.
                    foreach (Process p in queryList)
                        if (!p.HasExited && p.ProcessName == "iTunesHelper")
                        {
                            Console.WriteLine("7");
                            ret = false;
                        }
                }
            }
            catch (Exception e)
            {
                Console.WriteLine("8: Error: " + e.Message);
                ret = false;
            }
            Console.WriteLine("9");
            return ret;
        }

        private static bool StopiPodService()
        {
            // ret starts true, so a service that is already stopped counts as success.
            bool ret = true;
            try
            {
                Console.WriteLine("checking for iPodService");
                ServiceController sc = new ServiceController();
                sc.MachineName = ".";
                sc.ServiceName = "iPodService";
                // Reading Status throws InvalidOperationException when no service has this name.
                // That sends control to the retry below, which uses the name "iPod Service".
                if (sc.Status == ServiceControllerStatus.Running)
                {
                    Console.WriteLine("iPodService running - about to stop");
                    sc.Stop();
                    // WaitForStatus without a timeout blocks until the service reports Stopped.
                    sc.WaitForStatus(ServiceControllerStatus.Stopped);
                    Console.WriteLine("iPodService stopped");
                }
            }
            catch (InvalidOperationException)
            {
                //ref: http://www.gotdotnet.com/team/clr/SysAdmin.aspx#checkIfServiceInstalled
                try
                {
                    Console.WriteLine("checking for iPod Service");
                    ServiceController sc = new ServiceController();
                    sc.MachineName = ".";
                    sc.ServiceName = "iPod Service";
                    if (sc.Status == ServiceControllerStatus.Running)
                    {
                        Console.WriteLine("iPod Service Running - about to stop");
                        sc.Stop();
                        sc.WaitForStatus(ServiceControllerStatus.Stopped);
                        Console.WriteLine("iPod Service stopped");
                    }
                }
                catch (InvalidOperationException)
                {
                    Console.WriteLine("Error");
                    // If neither service name exists, there is nothing to stop, so the method
                    // still returns true.
                    ret = true;
                }
                catch
                {
                    Console.WriteLine("Error 2");
                    // Any other failure with the second name, such as Stop throwing, returns
                    // false.
                    ret = false;
                }
            }
            catch
            {
                Console.WriteLine("Error 3");
                // Any error with the first name other than a missing service returns false without
                // trying the second name.
                ret = false;
            }
            Console.WriteLine("ret = " + ret.ToString());
            return ret;
        }

        private static bool StartiPodService()
        {
            // This works like StopiPodService, but it starts the service and waits until it is
            // running. Unlike the stop routine, it returns false when neither service name exists.
            bool ret = false;
            try
            {
                ServiceController sc = new ServiceController();
                sc.MachineName = ".";
                sc.ServiceName = "iPodService";
                if (sc.Status != ServiceControllerStatus.Running)
                {
                    sc.Start();
                    sc.WaitForStatus(ServiceControllerStatus.Running);
                }
                ret = true;
            }
            catch (InvalidOperationException)
            {
                //ref: http://www.gotdotnet.com/team/clr/SysAdmin.aspx#checkIfServiceInstalled
                try
                {
                    ServiceController sc = new ServiceController();
                    sc.MachineName = ".";
                    sc.ServiceName = "iPod Service";
                    if (sc.Status != ServiceControllerStatus.Running)
                    {
                        sc.Start();
                        sc.WaitForStatus(ServiceControllerStatus.Running);
                    }
                    ret = true;
                }
                catch
                {
                    ret = false;
                }
            }
            catch
            {
                ret = false;
            }

            return ret;
        }

        //Takes a zip file downloaded by the app and unzips
        //Uses SharpZipLib
        private static bool InstallUpgrade(string UpgradeDirectory, string DestinationDirectory, string ProcessNameToWaitToExit, string AppPathToRunAfterUpgrade)
        {
            //This allows us to wait for the main app to close and avoid error messages on file overwrite
            bool ok = true;
            // The method waits up to 30 seconds for each process with the given name. If any is
            // still running, ok becomes false, and both the extraction and the launch are skipped.
            // If no process matches, ok stays true.
            Process[] queryList = Process.GetProcessesByName(ProcessNameToWaitToExit);

            if (queryList.Length > 0)
            {
                foreach (Process p in queryList)
                {
                    p.WaitForExit(30000);
                    if (!p.HasExited)
                        ok = false;
                }
            }
            //End wait for the main app to close

            if (ok)
            {
                // If the folder is missing, extraction is skipped but the app is still launched.
                if (Directory.Exists(UpgradeDirectory))
                {
                    // Only .zip files directly inside the folder are processed, in the order
                    // GetFiles returns them.
                    string[] files = Directory.GetFiles(UpgradeDirectory, "*.zip");
                    //the running files are moved aside once, before the first extraction
                    bool movedAside = false;
                    foreach (string file in files)
                    {
                        // The running executable and the SharpZipLib dll beside it are renamed
                        // with a .old suffix, so the archive can write new copies under their
                        // original names. Any earlier .old copies are deleted first, because
                        // File.Move fails when the target already exists.
                        string EXEFile = System.Reflection.Assembly.GetExecutingAssembly().Location;
                        string EXEfileDirectory = Path.GetDirectoryName(EXEFile);
                        string SharpZipLib = EXEfileDirectory + "\\ICSharpCode.SharpZipLib.dll";
                        try
                        {
                            FastZip fz = new FastZip();
                            // movedAside makes the rename happen only once, before the first
                            // extraction. A later zip then writes over the files that were already
                            // replaced.
                            if (!movedAside)
                            {
                                if (File.Exists(EXEFile + ".old"))
                                    File.Delete(EXEFile + ".old");
                                if (File.Exists(SharpZipLib + ".old"))
                                    File.Delete(SharpZipLib + ".old");
                                File.Move(EXEFile, EXEFile + ".old");
                                File.Move(SharpZipLib, SharpZipLib + ".old");
                                movedAside = true;
                            }
                            // An empty filter extracts every entry into DestinationDirectory. The
                            // zip is deleted only after its extraction succeeds, so a failed zip
                            // stays in the folder.
                            fz.ExtractZip(file, DestinationDirectory, "");
                            File.Delete(file);
                        }
                        catch (Exception)
                        {
                            //put back what was moved aside and not replaced, and report the failure
                            if (!File.Exists(SharpZipLib) && File.Exists(SharpZipLib + ".old"))
                                File.Move(SharpZipLib + ".old", SharpZipLib);
                            // A .old file is moved back only if nothing was written under the
                            // original name. Resetting movedAside makes the next zip rename the
                            // files again. The loop goes on with the remaining zips, but ok stays
                            // false.
                            if (!File.Exists(EXEFile) && File.Exists(EXEFile + ".old"))
                            {
                                File.Move(EXEFile + ".old", EXEFile);
                                movedAside = false;
                            }
                            ok = false;
                        }
                    }
                }
                // The app is launched whenever the waited-for processes have exited, even if an
                // extraction failed.
                Process.Start(AppPathToRunAfterUpgrade);
            }
            return ok;
        }

        private static bool CopyFile(string SourceFilePath, string DestinationFilePath)
        {
            // A missing source returns false without trying the copy. An existing destination file
            // is overwritten, and any exception during the copy also returns false.
            bool ret = false;

            try
            {
                if (File.Exists(SourceFilePath))
                {
                    File.Copy(SourceFilePath, DestinationFilePath, true);
                    ret = true;
                }
            }
            catch
            {
                ret = false;
            }

            return ret;
        }
    }
}
