// Stand-in for Lanletia.Updater.exe, another program of the product that DorlaTra unpacks from
// Lanletia.Updater.zip and starts. It updates nothing: it records that it was started, in
// Lanletia.Updater.log in the current folder, and ends.
using System;
using System.IO;

namespace Lanletia.Updater
{
    static class Program
    {
        static void Main(string[] args)
        {
            string linha = DateTime.Now.ToString("s") + " Lanletia.Updater stand-in started in " + Environment.CurrentDirectory;
            File.AppendAllText("Lanletia.Updater.log", linha + Environment.NewLine);
            Console.WriteLine(linha);
        }
    }
}
