/*
 * Sends one text line to a printer over a serial port. The constructors fix the line settings.
 * PrintLine opens a new port with those settings on each call, writes a fixed three-byte prefix,
 * then writes the text between two empty lines and closes the port.
 */
using System;
using System.IO.Ports;
using System.Text;

namespace print
{
    public class SerialPortPrinter
    {
        // 串口参数
        private String port = "COM3";
        private int baudRate = 9600;
        Parity parity = Parity.None;
        StopBits stopBits = StopBits.One;
        int dataBits = 8;

        public SerialPortPrinter()
        {
            
        }

        /// <summary>
        /// Parity and stop bits arrive as exact, case-sensitive enum names. Any other string keeps
        /// the field default of Parity.None or StopBits.One, so "even" leaves parity at None.
        /// </summary>
        public SerialPortPrinter(String port, int baudRate, string parity, string stopBits, int dataBits)
        {
            this.port = port;
            this.baudRate = baudRate;
            if (parity == "None")
            {
                this.parity = Parity.None;
            }
            else if (parity == "Even")
            {
                this.parity = Parity.Even;
            }
            else if (parity == "Mark")
            {
                this.parity = Parity.Mark;
            }
            else if (parity == "Odd")
            {
                this.parity = Parity.Odd;
            }
            else if (parity == "Space")
            {
                this.parity = Parity.Space;
            }
            if (stopBits == "One")
            {
                this.stopBits = StopBits.One;
            }
            else if (stopBits == "None")
            {
                this.stopBits = StopBits.None;
            }
            else if (stopBits == "OnePointFive")
            {
                this.stopBits = StopBits.OnePointFive;
            }
            else if (stopBits == "Two")
            {
                this.stopBits = StopBits.Two;
            }
            this.dataBits = dataBits;
        }

        //Print
        public bool PrintLine(string str)
        {
            SerialPort aPort = new SerialPort(this.port);
            aPort.BaudRate = this.baudRate;
            aPort.Parity = this.parity;
            aPort.StopBits = this.stopBits;
            aPort.DataBits = this.dataBits;
            aPort.Handshake = Handshake.None;

            // Open sits before the try, so if it throws, the exception goes straight to the
            // caller. Once the port is open, the finally closes it even when a write fails, and
            // true is returned only after every write finished.
            aPort.Open();

            try
            {
                byte[] command = { 0x1B, 0x74, 0x20 };
                aPort.Write(command, 0, command.Length);

                // The encoding is set after the raw byte write, which goes out unchanged. Only the
                // string writes that follow are encoded as GB2312.
                aPort.Encoding = Encoding.GetEncoding("GB2312");
                aPort.WriteLine("");
                aPort.WriteLine(str);
                aPort.WriteLine("");
            }
            finally
            {
                aPort.Close();
            }
            return true;
        }
    }
}
