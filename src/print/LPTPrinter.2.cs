using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;

namespace print
{
    public class LPTPrinter
    {
        private const int OPEN_EXISTING = 3;

        [DllImport("kernel32.dll", CharSet = CharSet.Auto)]
        private static extern IntPtr CreateFile(string lpFileName,
               int dwDesiredAccess,
               int dwShareMode,
               int lpSecurityAttributes,
               int dwCreationDisposition,
               int dwFlagsAndAttributes,
               int hTemplateFile);


        private string prnPort = "LPT1";//默认LPT1口

        public LPTPrinter()
        { }

        public LPTPrinter(string prnPort)
        {
            this.prnPort = prnPort;

        }
        /// <summary>
        /// 打印一行数据
        /// </summary>
        /// <param name="str">数据字符串</param>
        /// <returns></returns>
        public bool PrintLine(string str)
        {
            IntPtr ptr = CreateFile(this.prnPort, 0x40000000 | 0x10000000, 0, 0, OPEN_EXISTING, 0, 0);
            if (ptr.ToInt32() == -1) return false;

            FileStream fs = new FileStream(ptr, FileAccess.ReadWrite);
            StreamWriter sw = new StreamWriter(fs, Encoding.GetEncoding("GB2312"));
            sw.WriteLine();
            sw.WriteLine(str);
            sw.WriteLine();
            sw.Close();
            fs.Close();
            return true;
        }
    }
}
