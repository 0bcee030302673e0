/*
 * Stands in for the Epson printer status SDK (com.epson.pos.driver.StatusAPI with OpenType,
 * ErrorCode and ASB) that Epson.cs uses to watch a receipt printer while a job prints. This
 * stand-in watches the CUPS queue of the same name: OpenMonPrinter succeeds when the queue exists,
 * and Status reports ASB.fptr_asb_receipt_printend once the queue holds no unfinished job, and
 * ASB.fptr_asb_off_line while a job waits on a stopped queue (a printer that cannot go on).
 */
using System;
using System.Diagnostics;
using System.Threading;

namespace com.epson.pos.driver
{
    public enum OpenType
    {
        fptr_pt_local_printer = 0
    }

    public enum ErrorCode
    {
        fptr_e_ok = 0,
        fptr_e_illegal = 1,
        fptr_e_not_opened = 2
    }

    [Flags]
    public enum ASB
    {
        fptr_asb_none = 0,
        fptr_asb_printing = 1,
        fptr_asb_receipt_printend = 2,
        fptr_asb_off_line = 4
    }

    public class StatusAPI
    {
        private string printerName;

        public ErrorCode OpenMonPrinter(OpenType type, string name)
        {
            string output = Lpstat("-p", name);
            if (output == null || !output.StartsWith("printer " + name + " "))
            {
                return ErrorCode.fptr_e_illegal;
            }
            printerName = name;
            return ErrorCode.fptr_e_ok;
        }

        public ErrorCode CloseMonPrinter()
        {
            if (printerName == null)
            {
                return ErrorCode.fptr_e_not_opened;
            }
            printerName = null;
            return ErrorCode.fptr_e_ok;
        }

        public ASB Status
        {
            get
            {
                if (printerName == null)
                {
                    return ASB.fptr_asb_none;
                }
                // lpstat -o lists the jobs not yet finished on the queue; polled at most every 100 ms.
                Thread.Sleep(100);
                string jobs = Lpstat("-o", printerName);
                if (string.IsNullOrEmpty(jobs))
                {
                    return ASB.fptr_asb_receipt_printend;
                }
                string printer = Lpstat("-p", printerName);
                return printer != null && printer.Contains(" disabled") ? ASB.fptr_asb_printing | ASB.fptr_asb_off_line : ASB.fptr_asb_printing;
            }
        }

        private static string Lpstat(string option, string name)
        {
            try
            {
                ProcessStartInfo info = new ProcessStartInfo("lpstat", option + " \"" + name + "\"");
                info.UseShellExecute = false;
                info.RedirectStandardOutput = true;
                info.RedirectStandardError = true;
                using (Process p = Process.Start(info))
                {
                    string output = p.StandardOutput.ReadToEnd();
                    p.WaitForExit();
                    return output.Trim();
                }
            }
            catch (Exception)
            {
                return null;
            }
        }
    }
}
