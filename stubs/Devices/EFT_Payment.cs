/*
 * Stands in for the bank terminal's .NET payment SDK class EFT_Payment.Payment_API as
 * TalvevoOBDEVANPos.cs calls it: Sale(payment type, ECR reference, amount, tip, ref response) and
 * Void(payment type, ECR reference, original trace, ref response). There is no terminal here, so
 * the stand-in acts as one: it keeps its transaction journal in a text file (EFT_JOURNAL, or
 * eft_journal.txt in the temp folder), numbers each transaction with the next trace number, stamps
 * the date and time of the call, carries the amount, type and references of the request back, and
 * answers a void from the journal (Declined when the trace is unknown or of another payment type,
 * AlreadyVoided when it was voided before). Unknown payment types are NotSupported, amounts that
 * are not positive are Rejected.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using PaymentAPI;

namespace EFT_Payment
{
    public class Payment_API
    {
        private const string TerminalId = "ECR00001";
        private const string MerchantId = "000000000001";
        private static readonly string[] PaymentTypes = { "ICBCPAY", "WECHAT", "ALIPAY", "UPOP", "ICBCEPAY" };
        private static readonly object journalLock = new object();

        private static string JournalPath
        {
            get
            {
                string path = Environment.GetEnvironmentVariable("EFT_JOURNAL");
                return string.IsNullOrEmpty(path) ? Path.Combine(Path.GetTempPath(), "eft_journal.txt") : path;
            }
        }

        /// <summary>销售</summary>
        public void Sale(string payment_type, string ecr_ref, double amount, double tipAmount, ref ECR_RESPONSE response)
        {
            response = new ECR_RESPONSE();
            if (!PaymentTypes.Contains(payment_type)) { response.STATUS = "NotSupported"; return; }
            if (!(amount > 0) || tipAmount < 0) { response.STATUS = "Rejected"; return; }
            string amt = (amount + tipAmount).ToString("0.00", CultureInfo.InvariantCulture);
            lock (journalLock)
            {
                Approve(ref response, payment_type, ecr_ref, amt);
                File.AppendAllText(JournalPath, string.Join("|", response.TRACE, payment_type, amt, "S") + Environment.NewLine);
            }
        }

        /// <summary>撤销</summary>
        public void Void(string payment_type, string ecr_ref, string original_trace, ref ECR_RESPONSE response)
        {
            response = new ECR_RESPONSE();
            if (!PaymentTypes.Contains(payment_type)) { response.STATUS = "NotSupported"; return; }
            lock (journalLock)
            {
                List<string> lines = File.Exists(JournalPath) ? File.ReadAllLines(JournalPath).ToList() : new List<string>();
                int index = lines.FindIndex(l => l.Split('|')[0] == (original_trace ?? "").Trim() && l.Split('|')[1] == payment_type);
                if (index < 0) { response.STATUS = "Declined"; return; }
                string[] sale = lines[index].Split('|');
                if (sale[3] == "V") { response.STATUS = "AlreadyVoided"; return; }
                lines[index] = string.Join("|", sale[0], sale[1], sale[2], "V");
                Approve(ref response, payment_type, ecr_ref, sale[2]);
                lines.Add(string.Join("|", response.TRACE, payment_type, sale[2], "X"));
                File.WriteAllLines(JournalPath, lines);
            }
        }

        /// <summary>批准：下一个流水号、当前日期时间，请求的金额与参考号带回</summary>
        private static void Approve(ref ECR_RESPONSE response, string payment_type, string ecr_ref, string amt)
        {
            int count = File.Exists(JournalPath) ? File.ReadAllLines(JournalPath).Length : 0;
            DateTime now = DateTime.Now;
            response.STATUS = "Approved";
            response.TRACE = (count % 999999 + 1).ToString("000000");
            response.DATE = now.ToString("yyyy-MM-dd");
            response.TIME = now.ToString("HHmmss");
            response.AMT = amt;
            response.ECRREF = ecr_ref;
            response.TERMINALID = TerminalId;
            response.MERCHANTID = MerchantId;
            response.APPCODE = now.ToString("mmss") + response.TRACE.Substring(4);
            response.REFNUM = now.ToString("ddHH") + response.TRACE.Substring(2);
            response.PAN = payment_type == "ICBCPAY" || payment_type == "UPOP" ? "6222" + new string('*', 8) + response.TRACE.Substring(2) : string.Empty;
            response.ORDERNUM = payment_type == "ICBCPAY" || payment_type == "UPOP" ? string.Empty : now.ToString("yyyyMMddHHmmss") + response.TRACE;
        }
    }
}
