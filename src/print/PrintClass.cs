/*
 * Prints point-of-sale receipts. The constructor loads settings from print.ini beside the
 * executable and then reads the layout file that the report type selects. Before calling print,
 * the caller fills tmpFlow and the cashier, clerk, points and payment fields. print totals the
 * payment types from tmpFlow, builds a one-row header table and hands both to a Reporter. If
 * spPrintBool is set, it prints either one job per copy (juanZhiBool) or page by page on paper
 * size ps.
 */
using System;
using System.Data;
using System.Drawing.Printing;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Runtime.CompilerServices;

namespace print
{
	public class PrintClass
	{
		/// <summary>
		/// Source rows for the receipt. print reads only Tables[0], which must hold at least one
		/// row with the 券, 刷卡, 储值卡, 金额, 班次, 储值卡号, 卡号 and 票据号码 columns.
		/// </summary>
		public DataSet tmpFlow;

		[AccessedThroughProperty("mydocument")]
		private PrintDocument _mydocument;

		[AccessedThroughProperty("mydocumentJuanZhi")]
		private PrintDocument _mydocumentJuanZhi;

		[AccessedThroughProperty("mydocumentSpace")]
		private PrintDocument _mydocumentSpace;

		public string paperName;

		/// <summary>
		/// Paper size applied to the report in the page-by-page branch of print; it stays null
		/// unless a caller sets it.
		/// </summary>
		public PaperSize ps;

		private int iPrint;

		private int printCount;

		private bool bPrint;

		public string yyybh;

		public string yyyxm;

		public string userId;

		public string username;

		public bool spPrintBool;

		public bool juanZhiBool;

		public string juanzhibiaoti;

		public string fdName;

		public string printerName;

		private int i;

		private int j;

		private int count;

		private DataRow record;

		public int startY;

		public string ztStr;

		/// <summary>
		/// Member points; a value of 0 leaves the 积分 field empty.
		/// </summary>
		public decimal hydqjf;

		public decimal fkje;

		public decimal zlje;

		/// <summary>
		/// Copies printed per page; this is 1 unless the first line of print.ini says otherwise.
		/// </summary>
		public int copys;

		/// <summary>
		/// The 1-based copy number that gets the serial mark in page-by-page printing; -1 means no
		/// copy gets it.
		/// </summary>
		public int printSn;

		public int bqPpBool;

		/// <summary>
		/// Selects the layout file report\&lt;printType&gt;posrpt.txt; it defaults to 75.
		/// </summary>
		public int printType;

		/// <summary>
		/// Report layout read in the constructor; it stays null when the layout file is missing,
		/// and print then does nothing.
		/// </summary>
		private DataSet showDs;

		private PrintDocument mydocument
		{
			get { return _mydocument; }

            [MethodImpl(MethodImplOptions.Synchronized)]
			set { _mydocument = value; }
		}

		private PrintDocument mydocumentJuanZhi
		{
			get { return _mydocumentJuanZhi; }

            [MethodImpl(MethodImplOptions.Synchronized)]
			set { _mydocumentJuanZhi = value; }
		}

		private PrintDocument mydocumentSpace
		{
			get { return _mydocumentSpace; }

            [MethodImpl(MethodImplOptions.Synchronized)]
			set { _mydocumentSpace = value; }
		}

		public PrintClass()
		{
			mydocument = new PrintDocument();
			mydocumentJuanZhi = new PrintDocument();
			mydocumentSpace = new PrintDocument();

			bPrint = false;
			yyybh = "";
			yyyxm = "";
			userId = "";
			username = "";
			printerName = "";
			startY = 0;
			ztStr = "";
			hydqjf = 0;
			fkje = 0;
			zlje = 0;
			copys = 1;
			printSn = -1;
			bqPpBool = 0;
			printType = 75;

			// print.ini holds five lines in this order: copies, serial copy, bqPpBool, printType
			// and printer name. A missing file keeps the defaults above, and a numeric line that
			// is not a number makes ToInteger throw.
			if (File.Exists(Application.StartupPath + "\\print.ini") == true)
			{
				StreamReader objReader = new StreamReader(Application.StartupPath + "\\print.ini", Encoding.Default);
				copys = Conversions.ToInteger(objReader.ReadLine());
				printSn = Conversions.ToInteger(objReader.ReadLine());
				bqPpBool = Conversions.ToInteger(objReader.ReadLine());
				printType = Conversions.ToInteger(objReader.ReadLine());
				printerName = objReader.ReadLine();
				objReader.Close();
			}
			ReportReader Obj = new ReportReader();
			// With the default printType of 75 this path is report\75posrpt.txt under the startup
			// folder. The path is built after print.ini is read, so the printType from the ini
			// picks the layout.
			string sFileName = Application.StartupPath + "\\report\\" + Conversions.ToString(printType) + "posrpt.txt";
			if (File.Exists(sFileName) == true)
			{
				showDs = Obj.Reader(sFileName);
			}
		}

		public void print()
		{
			if (showDs == null)
			{
				return;
			}
			decimal ticket = 0m, creditcard = 0m, credit = 0m, zffs8 = 0m, cash = 0m;
			// For 券, 刷卡 and 储值卡, each keeps the largest single value over all rows rather than a
			// sum, and null cells are skipped. 金额 is summed over every row.
			foreach (DataRow rowDr in tmpFlow.Tables[0].Rows)
			{
				if (rowDr["券"] != DBNull.Value && Operators.ConditionalCompareObjectGreater(rowDr["券"], ticket, false))
				{
					ticket = Conversions.ToDecimal(rowDr["券"]);
				}
				if (rowDr["刷卡"] != DBNull.Value && Operators.ConditionalCompareObjectGreater(rowDr["刷卡"], creditcard, false))
				{
					creditcard = Conversions.ToDecimal(rowDr["刷卡"]);
				}
				if (rowDr["储值卡"] != DBNull.Value && Operators.ConditionalCompareObjectGreater(rowDr["储值卡"], credit, false))
				{
					credit = Conversions.ToDecimal(rowDr["储值卡"]);
				}
				zffs8 = Conversions.ToDecimal(Operators.AddObject(zffs8, rowDr["金额"]));
			}
			// Cash is the part of the total that the other tenders do not cover, floored at zero.
			// For example, rows with 金额 50 and 30 and a 刷卡 of 20 give 80 - 20 = 60 cash, while a
			// 储值卡 of 100 against that total gives 0.
			cash = zffs8 - ticket - creditcard - credit;
			if (cash < 0m)
			{
				cash = 0m;
			}
			// Header table named "0" with one row. Every column is text except 付款 and 找零, so
			// numbers and the current time are stored as strings.
			DataSet ds = new DataSet();
			DataTable dt = new DataTable("0");
			DataColumn dc = new DataColumn("收银员编号", typeof(string));
			dt.Columns.Add(dc);
			dc = new DataColumn("收银员姓名", typeof(string));
			dt.Columns.Add(dc);
			dc = new DataColumn("营业员编号", typeof(string));
			dt.Columns.Add(dc);
			dc = new DataColumn("营业员姓名", typeof(string));
			dt.Columns.Add(dc);
			dc = new DataColumn("日期", typeof(string));
			dt.Columns.Add(dc);
			dc = new DataColumn("班次", typeof(string));
			dt.Columns.Add(dc);
			dc = new DataColumn("券", typeof(string));
			dt.Columns.Add(dc);
			dc = new DataColumn("刷卡", typeof(string));
			dt.Columns.Add(dc);
			dc = new DataColumn("储值卡", typeof(string));
			dt.Columns.Add(dc);
			dc = new DataColumn("现金", typeof(string));
			dt.Columns.Add(dc);
			dc = new DataColumn("储值卡号", typeof(string));
			dt.Columns.Add(dc);
			dc = new DataColumn("卡号", typeof(string));
			dt.Columns.Add(dc);
			dc = new DataColumn("积分", typeof(string));
			dt.Columns.Add(dc);
			dc = new DataColumn("票据号码", typeof(string));
			dt.Columns.Add(dc);
			dc = new DataColumn("单号", typeof(string));
			dt.Columns.Add(dc);
			dc = new DataColumn("付款", typeof(decimal));
			dt.Columns.Add(dc);
			dc = new DataColumn("找零", typeof(decimal));
			dt.Columns.Add(dc);
			dc = new DataColumn("年1", typeof(string));
			dt.Columns.Add(dc);
			dc = new DataColumn("年2", typeof(string));
			dt.Columns.Add(dc);
			dc = new DataColumn("年", typeof(string));
			dt.Columns.Add(dc);
			dc = new DataColumn("月", typeof(string));
			dt.Columns.Add(dc);
			dc = new DataColumn("日", typeof(string));
			dt.Columns.Add(dc);
			dc = new DataColumn("时间", typeof(string));
			dt.Columns.Add(dc);
			dt.AcceptChanges();
			DataRow headRow = dt.NewRow();
			headRow["收银员编号"] = userId;
			headRow["收银员姓名"] = username;
			headRow["营业员编号"] = yyybh;
			headRow["营业员姓名"] = yyyxm;
			headRow["日期"] = DateAndTime.Now;
			// The shift, both card numbers and 票据号码 come from the first flow row only.
			headRow["班次"] = RuntimeHelpers.GetObjectValue(tmpFlow.Tables[0].Rows[0]["班次"]);
			headRow["券"] = ticket;
			headRow["刷卡"] = creditcard;
			headRow["储值卡"] = credit;
			headRow["储值卡号"] = RuntimeHelpers.GetObjectValue(tmpFlow.Tables[0].Rows[0]["储值卡号"]);
			headRow["现金"] = cash;
			headRow["卡号"] = RuntimeHelpers.GetObjectValue(tmpFlow.Tables[0].Rows[0]["卡号"]);
			// Zero points become DBNull so the field prints blank.
			headRow["积分"] = RuntimeHelpers.GetObjectValue(Interaction.IIf(hydqjf == 0m, DBNull.Value, hydqjf));
			headRow["票据号码"] = RuntimeHelpers.GetObjectValue(tmpFlow.Tables[0].Rows[0]["票据号码"]);
			// 单号 is "XP", then the short date string from its third character on, then the 票据号码.
			headRow["单号"] = Operators.ConcatenateObject("XP" + Strings.Mid(DateAndTime.Now.ToShortDateString(), 3), tmpFlow.Tables[0].Rows[0]["票据号码"]);
			headRow["付款"] = fkje;
			headRow["找零"] = zlje;
			// Mid is 1-based, so for a four-digit year 年1 is its last digit and 年2 is its last
			// two.
			headRow["年1"] = Strings.Mid(Conversions.ToString(DateAndTime.Now.Year), 4);
			headRow["年2"] = Strings.Mid(Conversions.ToString(DateAndTime.Now.Year), 3);
			headRow["年"] = DateAndTime.Now.Year;
			headRow["月"] = DateAndTime.Now.Month;
			headRow["日"] = DateAndTime.Now.Day;
			headRow["时间"] = DateAndTime.Now.ToShortTimeString();
			dt.Rows.Add(headRow);
			ds.Tables.Add(dt);
			ds.AcceptChanges();
			// The bottom section gets its own copy of the header data, so the 票据号码 increment
			// further down has to be applied to both tables.
			DataSet endDs = ds.Copy();
			Reporter IsNewObjReport = new Reporter();
			IsNewObjReport.datasource = tmpFlow;
			IsNewObjReport.showDs = showDs;
			IsNewObjReport.bHaveTotal = false;
			IsNewObjReport.bGridLine = false;
			IsNewObjReport.bwXh = false;
			IsNewObjReport.bPrintPageNo = false;
			IsNewObjReport.bTotalFollowGrid = false;
			IsNewObjReport.posStatus = ztStr;
			IsNewObjReport.bPosPrint = true;
			IsNewObjReport.bBottomFollowGrid = false;
			IsNewObjReport.bqPpBool = bqPpBool;
			IsNewObjReport.posStatus = ztStr;
			IsNewObjReport.headDs = ds;
			IsNewObjReport.bottomDs = endDs;
			StandardPrintController oPrintControler = new StandardPrintController();
			// An empty name leaves the report on its default printer.
			if (Operators.CompareString(printerName, "", false) != 0)
			{
				IsNewObjReport.PrintDocument1.DefaultPageSettings.PrinterSettings.PrinterName = printerName;
			}
			// StandardPrintController prints without showing a progress dialog.
			IsNewObjReport.PrintDocument1.PrintController = oPrintControler;
			IsNewObjReport.recno = 0;
			IsNewObjReport.pageNo = 0;
			// Nothing is printed unless spPrintBool is set, although the totals above are still
			// computed.
			if (spPrintBool)
			{
				if (juanZhiBool)
				{
					// Each copy prints the whole report as one job, with the totals and bottom
					// section following the grid and the serial mark on every copy.
					IsNewObjReport.bOnePage = true;
					IsNewObjReport.bBottomFollowGrid = true;
					IsNewObjReport.bTotalFollowGrid = true;
					IsNewObjReport.bPrintSn = true;
					IsNewObjReport.Init();
					int loopTo3 = copys;
					for (int i = 1; i <= loopTo3; i++)
					{
						// From the second copy on, a message box blocks until the operator
						// confirms that the previous copy has finished.
						if (i > 1 & i <= copys)
						{
							MessageBox.Show("等待第 " + Conversions.ToString(i - 1) + " 份打印结束，按回车键继续");
						}
						IsNewObjReport.PrintDocument1.Print();
					}
				}
				else
				{
					// Uses a fixed number of rows per page on paper ps. Init runs after these
					// settings because pageCount is read right after it.
					IsNewObjReport.bGuDingYeMianRowCount = true;
					IsNewObjReport.PrintDocument1.DefaultPageSettings.PaperSize = ps;
					IsNewObjReport.Init();

					int loopTo = IsNewObjReport.pageCount;
					// Each page is printed copys times, with both page1 and page2 set to that page
					// number.
					for (int j = 1; j <= loopTo; j++)
					{
						IsNewObjReport.page1 = j;
						IsNewObjReport.page2 = j;
						int loopTo1 = copys;
						for (int i = 1; i <= loopTo1; i++)
						{
							// Only the copy numbered printSn gets the serial mark. With copys 3
							// and printSn 2, copies 1 and 3 print without it, and a printSn of -1
							// never matches.
							if (!(printSn == -1) & i == printSn)
							{
								IsNewObjReport.bPrintSn = true;
							}
							else
							{
								IsNewObjReport.bPrintSn = false;
							}
							IsNewObjReport.PrintDocument1.Print();
						}
						// After a page's copies, 票据号码 rises by one in both the header and bottom
						// rows, so 1001 on page 1 prints as 1002 on page 2.
						DataRow headFirstRow = IsNewObjReport.headDs.Tables[0].Rows[0];
						headFirstRow["票据号码"] = Operators.AddObject(headFirstRow["票据号码"], 1);
						DataRow bottomFirstRow = IsNewObjReport.bottomDs.Tables[0].Rows[0];
						bottomFirstRow["票据号码"] = Operators.AddObject(bottomFirstRow["票据号码"], 1);
					}
				}
			}
		}
	}
}
