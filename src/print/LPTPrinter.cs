/*
 * Writes one line of text to a parallel port. It opens the port with CreateFile and wraps the
 * handle in a stream that encodes text as GB2312; the port name defaults to LPT1.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;

namespace print
{

    public class LPTPrinter
    {
        const int OPEN_EXISTING = 3;

        [DllImport("kernel32.dll", CharSet = CharSet.Auto)]
        private static extern IntPtr CreateFile(string lpFileName, int dwDesiredAccess, 
                                                  int dwShareMode, int lpSecurityAttributes, 
                                                  int dwCreationDisposition, int dwFlagsAndAttributes,
                                                  int hTemplateFile); 

        string prnPort = "LPT1";//默认LPT1口
      
        public LPTPrinter() {}

        public LPTPrinter(string prnPort)
        {
            this.prnPort = prnPort;
        }
     
        //打印
        /// <summary>
        /// 打印一行数据
        /// </summary>
        /// <param name="str">数据字符串</param>
        /// <returns></returns>
		public bool PrintLine(string str)
		{
			// Share mode 0 opens the port exclusively, and OPEN_EXISTING fails if the port is
			// absent. A handle of -1 (INVALID_HANDLE_VALUE) makes the method return false. On
			// success the text is framed by blank lines, and closing the writer flushes it to the
			// port.
			IntPtr lpt = CreateFile(prnPort, 0x50000000, 0, 0, OPEN_EXISTING, 0, 0); 
			
            if (lpt.ToInt32() == -1)
            {
                return false;
            }
			
            FileStream lptStrm = new FileStream(lpt, System.IO.FileAccess.ReadWrite);
			StreamWriter writer = new StreamWriter(lptStrm,Encoding.GetEncoding("GB2312")); 
			
            writer.WriteLine(); 		
			writer.WriteLine(str);
			writer.WriteLine();
			
			writer.Close(); 
			lptStrm.Close(); 		
			
			return true;
		}
    }
}
