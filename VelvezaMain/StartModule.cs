/*
 * Finds and starts the application's loader library, then hands control to it. Main looks for the
 * newest versioned copy in a shared Components folder under the common application data directory
 * and compares it with the copy next to the executable. Holding Shift and Ctrl at startup skips
 * this search. TryLoad reads the chosen file into memory, loads it, and calls the static Main of
 * Velveza.MainModule. If that fails, the user is asked to pick a DLL by hand, and this repeats
 * until a load succeeds or the user cancels.
 */
using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

namespace Velveza
{
    internal static class StartModule
    {
        [STAThread]
        public static void Main()
        {
            string loaderName = "VelvezaLoader.dll";
            string dataFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), My.MyProject.Application.Info.AssemblyName);
            string componentsFolder = Path.Combine(dataFolder, "Components");
            string loaderPath = "";

            // Only when both Shift and Ctrl are held is the search skipped, leaving loaderPath
            // empty. TryLoad then fails and the user is sent straight to the file prompt.
            if (!(My.MyProject.Computer.Keyboard.ShiftKeyDown && My.MyProject.Computer.Keyboard.CtrlKeyDown))
            {
                // An empty Version (0.0) is the starting point, so any parsed candidate version
                // beats it.
                Version bestVersion = new Version();
                if (Directory.Exists(componentsFolder))
                {
                    foreach (string candidate in Directory.GetFiles(componentsFolder, "*." + loaderName))
                    {
                        try
                        {
                            // Both sides are upper-cased so the suffix match ignores case, e.g.
                            // "1.2.3.velvezaloader.dll" leaves "1.2.3". A prefix that is not a
                            // valid version makes the Version constructor throw, and that file is
                            // reported and skipped.
                            string versionText = Path.GetFileName(candidate).ToUpper().Replace(("." + loaderName).ToUpper(), "");
                            Version candidateVersion = new Version(versionText);
                            if (bestVersion < candidateVersion)
                            {
                                bestVersion = candidateVersion;
                                loaderPath = candidate;
                            }
                        }
                        catch (Exception ex)
                        {
                            MessageBox.Show("Ошибка доступа к папке " + componentsFolder + "\r" + ex.Message, "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }
                    }
                }

                string localPath = Path.Combine(My.MyProject.Application.Info.DirectoryPath, loaderName);
                try
                {
                    AssemblyName localName = AssemblyName.GetAssemblyName(localPath);
                    // The copy next to the executable wins ties. It also wins whenever no valid
                    // Components candidate was found.
                    if (bestVersion <= localName.Version)
                    {
                        loaderPath = localPath;
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Ошибка доступа к файлу " + localPath + "\r" + ex.Message, "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }

                // Used when the local file was unreadable and no candidate was found, so the load
                // attempt below reports the failure.
                if (loaderPath == "")
                {
                    loaderPath = localPath;
                }
            }

            // Each failed attempt offers a retry with a user-chosen file. Either Cancel ends Main
            // without loading anything.
            while (!TryLoad(loaderPath))
            {
                if (MessageBox.Show("Не удалось загрузить компонент " + loaderName + "\r\nУкажите его местоположение...", "Внимание!", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1) == DialogResult.Cancel)
                {
                    break;
                }

                using (OpenFileDialog dialog = new OpenFileDialog())
                {
                    dialog.CheckFileExists = true;
                    dialog.CheckPathExists = true;
                    dialog.Filter = "Библиотека DLL|*.dll";
                    dialog.Title = "Выбор файла загрузчика приложения";
                    if (dialog.ShowDialog() == DialogResult.Cancel)
                    {
                        break;
                    }
                    loaderPath = dialog.FileName;
                }
            }
        }

        private static bool TryLoad(string fileName)
        {
            Type mainModule;
            try
            {
                if (!File.Exists(fileName))
                {
                    return false;
                }

                // The file is read into a byte array and closed before Assembly.Load runs. A file
                // longer than int.MaxValue makes the checked cast throw, which the catch reports.
                byte[] rawAssembly = null;
                using (FileStream stream = new FileStream(fileName, FileMode.Open, FileAccess.Read))
                {
                    Array.Resize(ref rawAssembly, checked((int)stream.Length));
                    stream.Read(rawAssembly, 0, rawAssembly.Length);
                }

                Assembly assembly = Assembly.Load(rawAssembly, null, AppDomain.CurrentDomain.Evidence);
                mainModule = assembly.GetType("Velveza.MainModule");
            }
            catch (Exception ex)
            {
                MessageBox.Show("Ошибка доступа к файлу " + fileName + "\r" + ex.Message, "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }

            // Returns false if the assembly loads but has no type named Velveza.MainModule.
            if (mainModule == null)
            {
                return false;
            }

            // The null target and null arguments call a static, parameterless Main. It sits
            // outside the try, so its exceptions are not caught here.
            mainModule.InvokeMember("Main", BindingFlags.InvokeMethod, null, null, null);
            return true;
        }
    }
}
