/*
 * Calls the payment jobs of one print.Print by name through reflection. Each call passes a JSON
 * request string and parses the JSON string the job returns. A reply's code is 200 with a data
 * object on approval, 777 for the requests here that lack Money or carry a two-character
 * TradeCode, and 888 with the terminal's message on refusal. Some tests make several calls in a
 * row and depend on state kept between them. A sale's VouchCode is voided twice, a COM setting
 * must survive a failed call, and a card balance must move between a sale and a refund.
 */
using System;
using System.IO;
using System.Reflection;
using System.Threading.Tasks;
using Newtonsoft.Json.Linq;
using Xunit;

namespace Bridge.Tests
{
    /// <summary>
    /// The payment jobs of print.Print, called as the host calls them (a JSON string in, a JSON reply out),
    /// against the terminal stand-ins (stubs/native/pay_*.c, kernel32_ini.c, stubs/Devices/EFT_Payment.cs).
    /// </summary>
    [Collection("payment")]
    public class PaymentTests
    {
        /// <summary>
        /// xUnit creates the class anew for each test, so every test, and every Theory row, starts
        /// with its own bridge.
        /// </summary>
        private readonly print.Print bridge = new print.Print();

        private JObject Call(string method, string json)
        {
            // Each job is looked up by name so a Theory row can choose it. It must take one
            // argument and return Task<object> with a string result, or the casts throw.
            Task<object> task = (Task<object>)typeof(print.Print).GetMethod(method).Invoke(bridge, new object[] { json });
            // The bound turns a hung job into a failed test. Wait wraps any exception the job
            // throws in an AggregateException.
            Assert.True(task.Wait(TimeSpan.FromSeconds(20)), method + " did not return");
            return JObject.Parse((string)task.Result);
        }

        private static void AssertData(JObject reply, string field, string expected)
        {
            // The whole reply is the failure message, so a non-200 code shows the terminal's own
            // text.
            Assert.True((int)reply["code"] == 200, reply.ToString());
            // Compared as strings, so "12.50" and "12.5" count as different.
            Assert.Equal(expected, (string)reply["data"][field]);
        }

        /// <summary>
        /// Each row gives a job, its request, a field of the reply data and its expected value. For
        /// example, SandPosPay returns only the last six characters of the 14-character TradeCode,
        /// "000123".
        /// </summary>
        [Theory]
        [InlineData("SandPosPay", "{\"Money\":\"12.50\",\"CardType\":\"01\",\"TransType\":\"00\",\"TradeCode\":\"20261218000123\",\"storeCode\":\"1001\",\"operatorCode\":\"7\"}", "TradeCode", "000123")]
        [InlineData("OBDEVANPosPay", "{\"Money\":\"35.00\",\"TransType\":\"00\",\"TerminalId\":\"T0001\",\"MisTraceNo\":\"100001\"}", "TerminalId", "T0001")]
        [InlineData("VELTATIAPrePay", "{\"Money\":\"50.00\",\"MisTraceNo\":\"200001\"}", "TransType", "P1")]
        [InlineData("TalvevoOBDEVANPosPay", "{\"Money\":\"88.80\",\"TransType\":\"00\"}", "TransAmount", "88.80")]
        [InlineData("BankPosPay", "{\"Money\":\"45.60\",\"TransType\":\"00\",\"CardType\":\"01\",\"storeCode\":\"5001\",\"operatorCode\":\"04\"}", "Message", "交易成功")]
        [InlineData("PingAnPay", "{\"Money\":\"25.30\",\"TransType\":\"02\",\"ReferenceCode\":\"101955000005\",\"TradeDate\":\"2026-12-18\",\"storeCode\":\"2001\",\"operatorCode\":\"01\"}", "BankName", "平安银行")]
        [InlineData("ABCPay", "{\"Money\":\"66.60\",\"TransType\":\"00\",\"storeCode\":\"3001\",\"operatorCode\":\"02\"}", "Message", "交易成功")]
        [InlineData("COMMPay", "{\"Money\":\"9.99\",\"TransType\":\"02\",\"ReferenceCode\":\"000009\",\"TradeDate\":\"2026-12-18\",\"storeCode\":\"4001\",\"operatorCode\":\"03\"}", "Message", "退货成功")]
        public void PaymentJobIsApproved(string method, string json, string field, string expected)
        {
            JObject reply = Call(method, json);

            AssertData(reply, field, expected);
        }

        /// <summary>
        /// No row has Money, and all nine jobs, CYRIBEXPay included, must answer with 777 rather
        /// than throw.
        /// </summary>
        [Theory]
        [InlineData("SandPosPay", "{\"CardType\":\"01\",\"TransType\":\"00\",\"TradeCode\":\"000123\"}")]
        [InlineData("OBDEVANPosPay", "{\"TransType\":\"00\"}")]
        [InlineData("VELTATIAPrePay", "{\"TransType\":\"P1\"}")]
        [InlineData("TalvevoOBDEVANPosPay", "{\"TransType\":\"00\"}")]
        [InlineData("BankPosPay", "{\"TransType\":\"00\",\"CardType\":\"01\"}")]
        [InlineData("PingAnPay", "{\"TransType\":\"00\",\"storeCode\":\"1\",\"operatorCode\":\"1\"}")]
        [InlineData("ABCPay", "{\"TransType\":\"00\",\"storeCode\":\"1\",\"operatorCode\":\"1\"}")]
        [InlineData("COMMPay", "{\"TransType\":\"01\",\"storeCode\":\"1\",\"operatorCode\":\"1\"}")]
        [InlineData("CYRIBEXPay", "{\"isBack\":\"0\"}")]
        public void RequestWithoutMoneyGives777(string method, string json)
        {
            Assert.Equal(777, (int)Call(method, json)["code"]);
        }

        /// <summary>
        /// Refusals come from missing original-transaction fields, a refund on a later day, or a
        /// trace number the terminal declines. The message must come back word for word.
        /// </summary>
        [Theory]
        [InlineData("PingAnPay", "{\"Money\":\"25.30\",\"TransType\":\"02\",\"storeCode\":\"2001\",\"operatorCode\":\"01\"}", "原交易信息不全")]
        [InlineData("OBDEVANPosPay", "{\"Money\":\"35.00\"}", "原交易参考号为空")]
        [InlineData("ABCPay", "{\"Money\":\"66.60\",\"TransType\":\"01\",\"storeCode\":\"3001\",\"operatorCode\":\"02\"}", "无原订单号")]
        [InlineData("TalvevoOBDEVANPosPay", "{\"Money\":\"88.80\",\"TransType\":\"02\",\"VouchCode\":\"000001\"}", "当前不能隔天退货！")]
        [InlineData("TalvevoOBDEVANPosPay", "{\"Money\":\"88.80\",\"TransType\":\"01\",\"VouchCode\":\"999999\"}", "交易结果：交易失败...Code= Declined ,Msg=交易被POS拒絕，原因請查看POS")]
        public void TerminalRefusalGives888WithItsMessage(string method, string json, string message)
        {
            JObject reply = Call(method, json);

            Assert.Equal(888, (int)reply["code"]);
            Assert.Equal(message, (string)reply["message"]);
        }

        /// <summary>
        /// TransType 01 is sent with an authCode. The first code is accepted and reported as
        /// BankPosType "02", while the second is refused with one message for both code kinds.
        /// </summary>
        [Theory]
        [InlineData("284567890123456789", 200, "02")]
        [InlineData("994567890123456789", 888, "非微信付款码|非支付宝付款码")]
        public void BankPosRetriesType01As02(string authCode, int code, string expected)
        {
            JObject reply = Call("BankPosPay", "{\"Money\":\"45.60\",\"TransType\":\"01\",\"CardType\":\"02\",\"authCode\":\"" + authCode + "\"}");

            Assert.Equal(code, (int)reply["code"]);
            // The data field is checked on success and the message on refusal, so one Theory
            // covers both outcomes.
            Assert.Equal(expected, code == 200 ? (string)reply["data"]["BankPosType"] : (string)reply["message"]);
        }

        [Theory]
        [InlineData("03", "WECHAT")]
        [InlineData("00", "ICBCPAY")]
        public void TalvevoSaleAndVoidGoByPaymentType(string saleType, string paymentType)
        {
            JObject sale = Call("TalvevoOBDEVANPosPay", "{\"Money\":\"18.00\",\"TransType\":\"" + saleType + "\"}");
            // The VouchCode from the sale is the reference both voids use.
            string trace = (string)sale["data"]["VouchCode"];
            // Sale type 03 is voided with 04, and 00 with 01.
            string voidType = saleType == "03" ? "04" : "01";

            JObject first = Call("TalvevoOBDEVANPosPay", "{\"Money\":\"18.00\",\"TransType\":\"" + voidType + "\",\"VouchCode\":\"" + trace + "\"}");
            // The same void is sent again and must be refused as already voided, so the first
            // void's effect has to persist between calls.
            JObject second = Call("TalvevoOBDEVANPosPay", "{\"Money\":\"18.00\",\"TransType\":\"" + voidType + "\",\"VouchCode\":\"" + trace + "\"}");

            // Only the 00 sale is expected to return a BankNo beginning with 6222.
            Assert.Equal(paymentType == "ICBCPAY", ((string)sale["data"]["BankNo"]).StartsWith("6222"));
            AssertData(first, "TransAmount", "18.00");
            Assert.Equal("交易结果：交易失败...Code= AlreadyVoided ,Msg=事務已作廢，請重新操作", (string)second["message"]);
        }

        [Fact]
        public void SandPosWritesComAndStaysFreeAfterAShortTradeCode()
        {
            // CodeBase is a URI, so it is turned into a local path before the folder holding
            // sand.ini is taken from it.
            string ini = Path.Combine(Path.GetDirectoryName(new Uri(typeof(print.Print).Assembly.CodeBase).LocalPath), "sand.ini");

            // A two-character TradeCode fails with 777. The next call, with com "2", must still
            // succeed, so the failed call must not leave the job stuck or the file locked.
            JObject shortCode = Call("SandPosPay", "{\"Money\":\"1\",\"CardType\":\"01\",\"TransType\":\"00\",\"TradeCode\":\"12\",\"com\":\"COM3\"}");
            JObject next = Call("SandPosPay", "{\"Money\":\"1\",\"CardType\":\"01\",\"TransType\":\"00\",\"TradeCode\":\"000127\",\"com\":\"2\"}");

            Assert.Equal(777, (int)shortCode["code"]);
            AssertData(next, "COM", "2");
            // The INI file holds the com value of the successful call under [COMDEF].
            Assert.Contains("[COMDEF]\ncom=2\n", File.ReadAllText(ini));
        }

        [Fact]
        public void CyribexBooksMoneyWithItsCents()
        {
            // Sale and refund share a VoucherCode; isBack "0" books a sale and "1" a refund.
            JObject sale = Call("CYRIBEXPay", "{\"Money\":\"12.50\",\"storeCode\":\"S01\",\"VoucherCode\":\"B0001\",\"isBack\":\"0\"}");
            JObject refund = Call("CYRIBEXPay", "{\"Money\":\"12.50\",\"storeCode\":\"S01\",\"VoucherCode\":\"B0001\",\"isBack\":\"1\"}");

            AssertData(sale, "thisSaleMoney", "12.50");
            // The refund must raise cardBalance by exactly the amount, for example from 87.50
            // after the sale to 100.00 after the refund. Using decimal keeps the cents exact.
            Assert.Equal(12.50m, decimal.Parse((string)refund["data"]["cardBalance"]) - decimal.Parse((string)sale["data"]["cardBalance"]));
        }
    }
}
