/*
 * Runs pre-install checks in the working directory, then unpacks and launches an updater. The
 * first two letters of the Linguagem setting choose Portuguese, Spanish or, for any other value,
 * English message texts. A Troia setting of "1" first runs a configuration step that stops startup
 * if it reports an error. A write probe decides whether the checks run at all; if the probe fails,
 * only a permission error is shown. Otherwise memory, framework, free disk space, the report
 * runtime and two required files are checked, failures are joined into one message, and the user
 * can still choose to launch the updater.
 */
using Lanletia.Setup.Comum;
using System;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Windows.Forms;

namespace DorlaTra
{
    /// <summary>
    /// Holds only the startup routine. All state lives in locals of Main, so each check's result
    /// flows forward through variables such as Direitos and MensagemErros.
    /// </summary>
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

            string Ling = System.Configuration.ConfigurationManager.AppSettings["Linguagem"];
            // Keeps only the language prefix, so "pt-PT" becomes "pt". The setting must exist and
            // have at least two characters, or Substring throws before any window appears.
            Ling = Ling.Substring(0, 2);

            var Troia = System.Configuration.ConfigurationManager.AppSettings["Troia"];
            // Only the exact value "1" enables the extra configuration step; a missing or
            // different value skips it.
            if (!string.IsNullOrEmpty(Troia) && Troia == "1")
            {
                // A non-empty returned string is treated as an error text: it is shown and Main
                // returns before any check runs.
                var ErroConfig = UtilidadesDbConfig.ConfigurarDbConfigNivelSeguranca(Ling);
                if (!string.IsNullOrEmpty(ErroConfig))
                {
                    MessageBox.Show(ErroConfig);
                    return;
                }
            }

            // Every text starts empty and each language branch below fills all of them, so later
            // concatenations always have a text to use.
            string Mensagem_Permissoes = "", Erro = "", Mensagem_Framework = "", Mensagem_Memoria = "", Mensagem_Espaco = "", Mensagem_DbConfig = "", Mensagem_UpdateState = "";
            string Mensagem_CrystalNaoInstalado = "", Mensagem_Continuar = "", Mensagem_Crystal32Bits = "";
            if (Ling == "pt")
            {
                Mensagem_Permissoes = "Sem permissões para esta pasta, tente mudar a pasta de instalação ou contactar com o administrador";
                Erro = "Erro";
                Mensagem_Framework = "Framework incompativel. Necessária: 4.8. Atual: ";
                Mensagem_Memoria = "Memória insuficiente. Necessária: 8GB. Atual: ";
                Mensagem_Espaco = "Espaço insuficiente. Necessário: 20GB. Atual: ";
                Mensagem_DbConfig = "O ficheiro db.config não foi encontrado";
                Mensagem_UpdateState = "O ficheiro Update State.xml não foi encontrado";
                Mensagem_CrystalNaoInstalado = "O Crystal Reports não está instalado";
                Mensagem_Continuar = "Mesmo assim deseja continuar?";
                Mensagem_Crystal32Bits = "Versão do Crystal Reports incompatível. Necessária: 64 bits. Atual : 32 bits";
            }
            else if (Ling == "es")
            {
                Mensagem_Permissoes = "Sin permisos para esta carpeta, intente cambiar la carpeta de instalación o contactar al administrador";
                Erro = "Error";
                Mensagem_Framework = "Framework incompatible. Requerido: 4.8. Actual: ";
                Mensagem_Memoria = "Memoria insuficiente. Requerido: 8 GB. Actual: ";
                Mensagem_Espaco = "Espacio insuficiente. Requerido: 20 GB. Actual: ";
                Mensagem_DbConfig = "No se encontró el archivo db.config";
                Mensagem_UpdateState = "No se encontró el archivo Update State.xml";
                Mensagem_CrystalNaoInstalado = "Crystal Reports no está instalado";
                Mensagem_Continuar = "¿Todavía quieres continuar?";
                Mensagem_Crystal32Bits = "Versión de Crystal Reports incompatible. Requerido: 64 bits. Actual : 32 bits";
            }
            else
            {
                Mensagem_Permissoes = "Without permissions for this folder, try changing the installation folder or contacting the administrator";
                Erro = "Error";
                Mensagem_Framework = "Incompatible framework. Required: 4.8. Current: ";
                Mensagem_Memoria = "Insufficient memory. Required: 8GB. Current: ";
                Mensagem_Espaco = "Insufficient space. Required: 20GB. Current: ";
                Mensagem_DbConfig = "The db.config file was not found";
                Mensagem_UpdateState = "The Update State.xml file was not found";
                Mensagem_CrystalNaoInstalado = "Crystal Reports is not installed";
                Mensagem_Continuar = "Do you still want to continue?";
                Mensagem_Crystal32Bits = "Incompatible Crystal Reports version. Required: 64 bits. Current : 32 bits";
            }

            string Framework = "";
            // Direitos first records whether the write probe succeeded. Inside the check branch it
            // is reused to record whether a report runtime folder was found.
            bool Direitos = true;
            bool Crystal_Report_64_Bits = false;
            try
            {
                DirectoryInfo directory = new DirectoryInfo(System.Environment.CurrentDirectory);
                string folder_path = Path.Combine(directory.FullName, "Logs");

                bool Novo = false;

                // If Logs already exists, writing is first tested in a throwaway GUID-named
                // sibling folder. If Logs is absent, it is created and its readme.txt is kept as
                // the log folder marker.
                if (Directory.Exists(folder_path))
                {
                    folder_path = Path.Combine(directory.FullName, Guid.NewGuid().ToString());
                    Novo = true;
                }

                Directory.CreateDirectory(folder_path);
                // Create a file to write to.
                string createfile = Path.Combine(folder_path, "readme.txt");
                StreamWriter sw = new StreamWriter(createfile, false);
                sw.WriteLine("Pasta com ficheiros de log / Carpeta con archivos de registro");
                sw.Close();

                // For an existing Logs folder, the throwaway folder is removed and a write into
                // Logs itself is tested. A missing readme.txt is written and kept; an existing one
                // is left untouched, and a GUID-named .txt is written and deleted instead.
                if (Novo)
                {
                    Novo = false;
                    Directory.Delete(folder_path, true);
                    createfile = Path.Combine(Path.Combine(directory.FullName, "Logs"), "readme.txt");
                    if (File.Exists(createfile))
                    {
                        createfile = Path.Combine(Path.Combine(directory.FullName, "Logs"), Guid.NewGuid().ToString() + ".txt");
                        Novo = true;
                    }
                    sw = new StreamWriter(createfile, false);
                    sw.WriteLine("Pasta com ficheiros de log / Carpeta con archivos de registro");
                    sw.Close();
                    if (Novo)
                    {
                        File.Delete(createfile);
                    }
                }
            }
            catch (System.Exception)
            {
                Direitos = false;
            }

            // Without write permission only this error is shown and Main ends, skipping the other
            // checks and the updater.
            if (!Direitos)
            {
                MessageBox.Show(Mensagem_Permissoes, Erro, MessageBoxButtons.OK, MessageBoxIcon.Error); 
            }
            else
            {
                //Memória 
                Microsoft.VisualBasic.Devices.ComputerInfo ci = new Microsoft.VisualBasic.Devices.ComputerInfo();
                // Converts bytes to GiB, so 8589934592 bytes gives 8.0.
                double d_mem = ci.TotalPhysicalMemory / Math.Pow(1024, 3);

                //Framework
                string targetFramework = AppDomain.CurrentDomain.SetupInformation.TargetFrameworkName ?? ((System.Runtime.Versioning.TargetFrameworkAttribute)Attribute.GetCustomAttribute(System.Reflection.Assembly.GetEntryAssembly(), typeof(System.Runtime.Versioning.TargetFrameworkAttribute))).FrameworkName;
                int index = targetFramework.IndexOf("Version=");
                if (index >= 0)
                {
                    int index_fim = targetFramework.IndexOf(',', index);
                    if (index_fim == -1)
                        index_fim = targetFramework.Length;

                    // Skips the 9 characters of "Version=v". For ".NETFramework,Version=v4.8",
                    // "Version=" starts at 14 and no comma follows, so the end is the length 26
                    // and Substring(23, 3) gives "4.8". Without "Version=", Framework stays empty
                    // and the framework check fails with an empty current value.
                    Framework = targetFramework.Substring(index + 9, index_fim - index - 9);
                }

                //Espaço livre
                double d_Free_Space = 0;
                var device = new DriveInfo(AppDomain.CurrentDomain.BaseDirectory);
                // A drive that is not ready leaves free space at 0, which then fails the space
                // check.
                if (device.IsReady)
                {
                    d_Free_Space = device.TotalFreeSpace / Math.Pow(1024, 3);
                }

                //Crystal Reports
                var crystal_report_path = @"C:\\Program Files (x86)\\SAP BusinessObjects\\Crystal Reports for .NET Framework 4.0\\Common\\SAP BusinessObjects Enterprise XI 4.0\\win64_x64";
                // The 64-bit runtime folder is checked first. The 32-bit folder is checked only if
                // it is absent, and finding neither sets Direitos to false.
                if (Directory.Exists(crystal_report_path))
                {
                    Crystal_Report_64_Bits = true;
                    Direitos = true;
                }
                else
                {
                    crystal_report_path = @"C:\\Program Files (x86)\\SAP BusinessObjects\\Crystal Reports for .NET Framework 4.0\\Common\\SAP BusinessObjects Enterprise XI 4.0\\win32_x86";
                    if (Directory.Exists(crystal_report_path))
                    {
                        Crystal_Report_64_Bits = false;
                        Direitos = true;
                    }
                    else
                    {
                        Direitos = false;
                    }
                }

                // ficheiros
                bool Existe_DbConfig = System.IO.File.Exists(Path.Combine(System.Environment.CurrentDirectory, "db.config"));
                bool Existe_UpdateState = System.IO.File.Exists(Path.Combine(System.Environment.CurrentDirectory, "UpdateState.xml"));

                // Each failed check appends a newline and its text, so an empty string after all
                // checks means every check passed.
                string MensagemErros = "";
                if (Framework != "4.8")
                {
                    MensagemErros += "\n" + Mensagem_Framework + Framework;
                }
                if (d_mem < 7)
                {
                    MensagemErros += "\n" + Mensagem_Memoria + d_mem.ToString();
                }
                if (d_Free_Space < 20)
                {
                    MensagemErros += "\n" + Mensagem_Espaco + d_Free_Space.ToString();
                }
                if (!Existe_DbConfig)
                {
                    MensagemErros += "\n" + Mensagem_DbConfig;
                }
                if (!Existe_UpdateState)
                {
                    MensagemErros += "\n" + Mensagem_UpdateState;
                }
                if (!Direitos)
                {
                    MensagemErros += "\n" + Mensagem_CrystalNaoInstalado;
                }
                else
                {
                    // The 32-bit warning is added only when a runtime was found, so at most one
                    // report runtime message appears.
                    if (!Crystal_Report_64_Bits)
                    {
                        MensagemErros += "\n" + Mensagem_Crystal32Bits;
                    }
                }

                var FolderPath = AppDomain.CurrentDomain.BaseDirectory;

                // Removes an earlier extracted copy before the zip is unpacked into the base
                // directory.
                if (Directory.Exists(Path.Combine(FolderPath, "Lanletia.Updater")))
                {
                    Directory.Delete("./Lanletia.Updater", true);
                }

                var ZipPath = Path.Combine(FolderPath, "Lanletia.Updater.zip");

                // Extraction happens before the user is asked anything, so it takes place even if
                // the user later declines to continue.
                System.IO.Compression.ZipFile.ExtractToDirectory(ZipPath, FolderPath);
                Console.WriteLine("Successfully extracted Lanletia.Updater.zip");
                // A relative path, resolved against the working directory when the process is
                // started through the shell.
                string Caminho = @".\Lanletia.Updater\Lanletia.Updater.exe";

                ProcessStartInfo start = new ProcessStartInfo();
                start.FileName = Caminho;
                start.UseShellExecute = true;
                start.RedirectStandardOutput = false;
                start.CreateNoWindow = false;
                Process process = new Process();
                process.StartInfo = start;

                // With problems, the list ends with the continue question and the updater starts
                // only on Yes; with none, it starts at once. Either way Main returns right after,
                // without waiting for the updater.
                if (MensagemErros != "")
                {
                    MensagemErros += "\n" + Mensagem_Continuar;
                    if (MessageBox.Show(MensagemErros, "Inst", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                    {
                        process.Start();
                    }
                }
                else
                {
                    process.Start();
                }
            }
        }
    }
}
