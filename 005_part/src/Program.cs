/*
 * Launches Windows Installer to remove one product by its product code, and prints the message of
 * any failure to start it.
 */
using System;
using System.Diagnostics;
namespace 卸载软件 {
    class Program {
        static void Main(string[] args) {
            try {
                // The process is not awaited, so Main returns before the uninstall finishes and
                // its result is never checked.
                Process.Start("msiexec.exe", "/X{A34FAC7D-7362-4E4E-B3F4-1A077FF6D69D}");            
            }
            catch(Exception ex) {
                Console.Write(ex.Message);
            }
        }
    }
}
