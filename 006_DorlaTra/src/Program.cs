using Lanletia.Setup.Comum;
using System;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Windows.Forms;

namespace DorlaTra
{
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
            // Only the first two letters select the language (e.g. "pt-PT" becomes "pt"); any
            // other code falls back to English.
            Ling = Ling.Substring(0, 2);

            var Troia = System.Configuration.ConfigurationManager.AppSettings["Troia"];
            // When Troia is "1", the db.config security setup runs first and any error message it
            // returns aborts before any check.
            if (!string.IsNullOrEmpty(Troia) && Troia == "1")
            {
                var ErroConfig = UtilidadesDbConfig.ConfigurarDbConfigNivelSeguranca(Ling);
                if (!string.IsNullOrEmpty(ErroConfig))
                {
                    MessageBox.Show(ErroConfig);
                    return;
                }
            }

            string Mensagem_Permissoes = "", Erro = "", Inverno = "", Verao = "", Roncos = "", Baraco = "", Silva = "";
            string Visao = "", Lacaio = "", Mendes = "";
            if (Ling == "pt")
            {
                Mensagem_Permissoes = "Sem permissões para esta pasta, tente mudar a pasta de instalação ou contactar com o administrador";
                Erro = "Erro";
                Inverno = "Framework incompativel. Necessária: 4.8. Atual: ";
                Verao = "Memória insuficiente. Necessária: 8GB. Atual: ";
                Roncos = "Espaço insuficiente. Necessário: 20GB. Atual: ";
                Baraco = "O ficheiro db.config não foi encontrado";
                Silva = "O ficheiro Update State.xml não foi encontrado";
                Visao = "O Crystal Reports não está instalado";
                Lacaio = "Mesmo assim deseja continuar?";
                Mendes = "Versão do Crystal Reports incompatível. Necessária: 64 bits. Atual : 32 bits";
            }
            else if (Ling == "es")
            {
                Mensagem_Permissoes = "Sin permisos para esta carpeta, intente cambiar la carpeta de instalación o contactar al administrador";
                Erro = "Error";
                Inverno = "Framework incompatible. Requerido: 4.8. Actual: ";
                Verao = "Memoria insuficiente. Requerido: 8 GB. Actual: ";
                Roncos = "Espacio insuficiente. Requerido: 20 GB. Actual: ";
                Baraco = "No se encontró el archivo db.config";
                Silva = "No se encontró el archivo Update State.xml";
                Visao = "Crystal Reports no está instalado";
                Lacaio = "¿Todavía quieres continuar?";
                Mendes = "Versión de Crystal Reports incompatible. Requerido: 64 bits. Actual : 32 bits";
            }
            else
            {
                Mensagem_Permissoes = "Without permissions for this folder, try changing the installation folder or contacting the administrator";
                Erro = "Error";
                Inverno = "Incompatible framework. Required: 4.8. Current: ";
                Verao = "Insufficient memory. Required: 8GB. Current: ";
                Roncos = "Insufficient space. Required: 20GB. Current: ";
                Baraco = "The db.config file was not found";
                Silva = "The Update State.xml file was not found";
                Visao = "Crystal Reports is not installed";
                Lacaio = "Do you still want to continue?";
                Mendes = "Incompatible Crystal Reports version. Required: 64 bits. Current : 32 bits";
            }

            string Framework = "";
            bool Direitos = true;
            bool Crystal_Report_64_Bits = false;
            try
            {
                DirectoryInfo directory = new DirectoryInfo(System.Environment.CurrentDirectory);
                string folder_path = Path.Combine(directory.FullName, "Logs");

                bool Novo = false;

                // An existing Logs folder is left untouched: the write test runs in a throwaway
                // GUID-named folder instead, which is deleted afterwards.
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

                // When Logs already existed, the probe also writes inside Logs itself; a
                // GUID-named file is used if readme.txt is present so the existing one is never
                // overwritten, and that temporary file is then removed.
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

            if (!Direitos)
            {
                MessageBox.Show(Mensagem_Permissoes, Erro, MessageBoxButtons.OK, MessageBoxIcon.Error); 
            }
            else
            {
                //Memória 
                Microsoft.VisualBasic.Devices.ComputerInfo ci = new Microsoft.VisualBasic.Devices.ComputerInfo();
                ulong mem = ci.TotalPhysicalMemory;
                // Bytes to GiB: 8589934592 / 1024^3 = 8.
                double d_mem = mem / Math.Pow(1024, 3);

                //Framework
                string test = AppDomain.CurrentDomain.SetupInformation.TargetFrameworkName ?? ((System.Runtime.Versioning.TargetFrameworkAttribute)Attribute.GetCustomAttribute(System.Reflection.Assembly.GetEntryAssembly(), typeof(System.Runtime.Versioning.TargetFrameworkAttribute))).FrameworkName;
                int index = test.IndexOf("Version=");
                if (index >= 0)
                {
                    int index_2 = test.IndexOf(',', index);
                    if (index_2 == -1)
                        index_2 = test.Length;

                    // TargetFrameworkName looks like ".NETFramework,Version=v4.8"; the +9 skips
                    // "Version=v" (9 characters), so this yields "4.8" and compares directly with
                    // the check below.
                    Framework = test.Substring(index + 9, index_2 - index - 9);
                }

                //Espaço livre
                double d_Free_Space = 0;
                var device = new DriveInfo(AppDomain.CurrentDomain.BaseDirectory);
                if (device.IsReady)
                {
                    long FreeSpace = device.TotalFreeSpace;
                    d_Free_Space = FreeSpace / Math.Pow(1024, 3);
                }

                //Crystal Reports
                var crystal_report_path = @"C:\\Program Files (x86)\\SAP BusinessObjects\\Crystal Reports for .NET Framework 4.0\\Common\\SAP BusinessObjects Enterprise XI 4.0\\win64_x64";
                // Direitos is reused here to mean "Crystal Reports runtime folder found"; the
                // permission result is no longer needed because this branch only runs when it was
                // true.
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
                bool Baraco_DB = System.IO.File.Exists(Path.Combine(System.Environment.CurrentDirectory, "db.config"));
                // The message text names "Update State.xml" but the file checked is
                // UpdateState.xml in the current directory.
                bool Silva_DB = System.IO.File.Exists(Path.Combine(System.Environment.CurrentDirectory, "UpdateState.xml"));

                string MensagemErros = "";
                // Checks only append to one message; none of them stops the install, the user
                // decides at the end.
                if (Framework != "4.8")
                {
                    MensagemErros += "\n" + Inverno + Framework;
                }
                // The threshold is 7 rather than the 8GB in the message, since TotalPhysicalMemory
                // usually reports a little less than the installed amount; e.g. 7.8 GiB passes.
                if (d_mem < 7)
                {
                    MensagemErros += "\n" + Verao + d_mem.ToString();
                }
                if (d_Free_Space < 20)
                {
                    MensagemErros += "\n" + Roncos + d_Free_Space.ToString();
                }
                if (!Baraco_DB)
                {
                    MensagemErros += "\n" + Baraco;
                }
                if (!Silva_DB)
                {
                    MensagemErros += "\n" + Silva;
                }
                // The 32-bit warning is only added when some runtime folder was found, so a
                // missing runtime is reported once as not installed.
                if (!Direitos)
                {
                    MensagemErros += "\n" + Visao;
                }
                else
                {
                    if (!Crystal_Report_64_Bits)
                    {
                        MensagemErros += "\n" + Mendes;
                    }
                }

                var FolderPath = AppDomain.CurrentDomain.BaseDirectory;

                // A previous extraction is removed first because ExtractToDirectory throws if any
                // target file already exists.
                if (Directory.Exists(Path.Combine(FolderPath, "Lanletia.Updater")))
                {
                    // This relative path resolves against the current directory, while the
                    // existence check uses BaseDirectory; both must be the same folder for the
                    // delete to match.
                    Directory.Delete("./Lanletia.Updater", true);
                }

                var ZipPath = Path.Combine(FolderPath, "Lanletia.Updater.zip");

                // The archive is extracted and the process prepared even when warnings exist; only
                // starting it depends on the user's answer.
                System.IO.Compression.ZipFile.ExtractToDirectory(ZipPath, FolderPath);
                Console.WriteLine("Successfully extracted Lanletia.Updater.zip");
                // Relative to the current directory, so the updater is found only when that equals
                // the extraction folder.
                string Caminho = @".\Lanletia.Updater\Lanletia.Updater.exe";

                ProcessStartInfo start = new ProcessStartInfo();
                start.FileName = Caminho;
                start.UseShellExecute = true;
                start.RedirectStandardOutput = false;
                start.CreateNoWindow = false;
                Process process = new Process();
                process.StartInfo = start;

                if (MensagemErros != "")
                {
                    MensagemErros += "\n" + Lacaio;
                    DialogResult resultadosombra = MessageBox.Show(MensagemErros, "Inst", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                    if (resultadosombra == DialogResult.Yes)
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
