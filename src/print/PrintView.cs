/*
 * Turns an XML print design template into browser print scripts for a page. The template name and
 * flag come either from the printtemp table through DBOperBase or from the caller. The template is
 * loaded from the application's print folder. Each DataSet's first table is written as an XML data
 * file named from the table index, employee and object ID. JavaScript calls (PrintExcel,
 * FillInCell, FillInData, FreeObject) are then registered on the page or returned. Failures return
 * false with the message in the shared errMsg field, which the helpers overwrite.
 */
using System;
using System.Xml;
using System.Data;
using System.Text;
using System.Web.UI;
using System.Collections.Specialized;
using DBOperBase;
using System.Text.RegularExpressions;

namespace  Print 
{
	/// <summary>
	/// <para>已知问题:如连续单号打印中前面的模板大小不足会导致后面打印时模板大小略微改变,
	/// 因为模板的大小除了 设置的大小外,还要根据模板中固定内容的大小调整.对于取得的XML设计
	/// 模板时一定要根据使用时的设计的表格大小设计否则无法打印.</para>
	/// </summary>
	public class PrintView
	{
		/// <summary>
		/// Selects the printtemp row, names the template folder under print/, and is appended to
		/// the generated data file names.
		/// </summary>
		private int			objID;
		/// <summary>
		/// Last failure message; helpers set it before returning false, and callers rethrow it so
		/// their catch stores the same text again.
		/// </summary>
		private string		errMsg;
		private string		connStr;
		private string		dbType;

		/// <summary>
		/// DepID is prefix-matched against printtemp.depid in GetPrintParam; EmpID is the leading
		/// part of generated data file names.
		/// </summary>
		private string		DepID;
		private string		EmpID;

		public string ErrMsg
		{
			get{ return errMsg; }
		}
		public PrintView(string conn,string dbtype,int objid,string depid,string empid)
		{
			connStr = conn;
			dbType = dbtype;
			objID	= objid;

			DepID	= depid;
			EmpID	= empid;
		}

		/// <summary>
		/// 打印的方法.单页打印.
		/// </summary>
		/// <param name="page">页面对象.因为需要为页面注册脚本</param>
		/// <param name="headcell">头表单元格二维数组:{"单元格引用名","要显示的值"}.可以为null</param>
		/// <param name="dset">打印数据集.可以为null</param>
		/// 
		/// <returns>如果成功返回true,如果失败返回false,失败信息存在ErrMsg中.</returns>
		public bool Print(Page page,string[,] headcell,DataSet[] dset)
		{
			bool			returnflag	=	false;
			DataSet			ds			=	null;
			string			headScript	=	"";
			string			bodyScript	=	"";
			XmlNode			xNode		=	null;
			XmlDocument		xdoc		=	new XmlDocument();
			string			excelName,prtTempName,sourcePath,destPath;			// 套打模板名,打印excel名字,打印参数来源路径(打印模板所在路径),目标路径(生成数据xml所在路径)
			StringBuilder	script		;
			int				i			;
			bool			taodaflag	=	false;

			try
			{
			
				//读打印参数
				if(!GetPrintParam(objID,DepID,out ds))
				{
					// GetPrintParam has already written errMsg, so throwing it only routes control
					// to the catch below.
					throw new ApplicationException(errMsg);
				}
             
				//是否需要套打
				if(ds.Tables[0].Rows.Count==0)
				{
					throw new ApplicationException("未能取的打印参数信息.");
				}

				// Only the first row is read; the query in GetPrintParam returns at most one row.
				prtTempName  = ds.Tables[0].Rows[0]["tempname"].ToString().Trim();								
				string tf	 = ds.Tables[0].Rows[0]["taodaflag"].ToString().Trim();

				if("".Equals(prtTempName))
				{
					throw new ApplicationException("打印模板名为空.");
				}
				if("".Equals(tf))
				{
					throw new ApplicationException("套打参数为空.");
				}

				// The test is a substring check: "report" becomes "report.xml", while "a.xml.bak"
				// is left unchanged.
				if(prtTempName.IndexOf(".xml")<0)
				{
					prtTempName += ".xml";
				}
				// Only the exact text "1" after trimming sets the flag; any other non-empty value
				// leaves it false.
				if(tf=="1")
				{
					taodaflag = true;
				}
				
			
				//来源路径存储设置好的打印模板xml.因为和数据相关的标记需要手工修改增加,所以直接打这个xml无法正确打印.要作修改
				//==============>从prtTempName参数中读取
				//来源路径存储填充数据的临时xml.
				sourcePath = page.Server.MapPath(page.Request.ApplicationPath+"//print//"+objID+"//"+prtTempName);	
				// With EmpID "E7" and objID 12 this ends in xmldata/E712.xml; printXmlData inserts
				// the table index before the file name, giving 0E712.xml, which matches the
				// 'xmldata/'+i+EmpID+objID+'.xml' paths in the FillInData calls below.
				destPath   = page.Server.MapPath(page.Request.ApplicationPath+"//print//xmldata//"+EmpID+objID+".xml");

				//xml打印设计模板转化为可打印xml
				xdoc.Load(sourcePath);
				// The template must have report/filename; if it is missing, xNode is null,
				// InnerText throws, and the call returns false.
				xNode		= xdoc.SelectSingleNode("report/filename");	
				excelName   = xNode.InnerText.ToString();		
				
				// Data files are written before any script is registered, so a failure here leaves
				// the page without print scripts.
				if(! printXmlData(destPath,xdoc,dset))
				{
					throw new ApplicationException(errMsg);
				}					
			
				//打印的javascript
				script = new StringBuilder();
				script.Append("<script language=javascript>");
				// Both paths are relative to the print folder (objID/file); the flag is lowercased
				// so it forms a JavaScript true or false literal.
				script.Append("PrintExcel('"+objID+"/"+excelName+"','"+objID+"/"+prtTempName+"',");
				script.Append(taodaflag.ToString().ToLower()+");");
				script.Append("</script>");
			
				page.RegisterClientScriptBlock("print",script.ToString());	
				
				// 头单元格数据填充						
				if(!cellFillin(page,headcell,xdoc,out headScript))
				{
					throw new ApplicationException(errMsg);
				}


				// 表格数据填充		
				if(dset!=null)
				{
					for(i=0;i<dset.Length;i++)
					{
						// The builder is reused, so it is cleared each pass and every FillInData
						// call is appended to bodyScript once; index i matches the data file
						// written for dset[i].
						script.Remove(0,script.Length);
						script.Append("FillInData('"+i+"',");
						script.Append("'xmldata/"+i+EmpID+objID+".xml');");
						bodyScript +=script.ToString();
					}
				}

				// Header cell fills run before the table fills, and FreeObject comes last in the
				// same startup block.
				page.RegisterStartupScript("printcontent","<script language=javascript>"+headScript+bodyScript+"FreeObject();</script>");	
				
				returnflag = true;
				return returnflag;
			}
			catch(Exception e)
			{
				errMsg = e.Message;
				return returnflag;
			}
			finally
			{
				xNode = null;
				xdoc = null;
				if ( page != null )
				{
					page.Dispose();
				}
			}
		}

		/// <summary>
		/// 打印的方法(单页打印)
		/// </summary>
		/// <param name="page">页面对象,为页面注册脚本的</param>
		/// <param name="headcell">打印模板参数:{"单元格引用名","要显示的值"}.可以为空</param>
		/// <param name="dset">打印数据.可以为空</param>
		/// <param name="tempname">打印模板名</param>
		/// <param name="taodaflag">是否做成多页打印</param>
		/// <returns>如果成功返回true,如果失败返回false,失败信息存在ErrMsg中.</returns>
		public bool Print(	Page page,string[,] headcell,DataSet[] dset,
							string tempname, bool taodaflag)
		{
			bool			returnflag	=	false;
			string			headScript	=	"";
			string			bodyScript	=	"";
			XmlNode			xNode		=	null;
			XmlDocument		xdoc		=	new XmlDocument();
			string			excelName,sourcePath,destPath;			// 打印excel名字,打印参数来源路径(打印模板所在路径),目标路径(生成数据xml所在路径)
			StringBuilder	script;
			int				i;

			try
			{

				// The name is used exactly as given: no ".xml" is appended and no printtemp lookup
				// is made, unlike the overload without a template name.
				if("".Equals(tempname))
				{
					throw new ApplicationException("打印模板名为空.");
				}
            
				//来源路径存储设置好的打印模板xml.因为和数据相关的标记需要手工修改增加,所以直接打这个xml无法正确打印.要作修改
				//==============>从tempname参数中读取
				//来源路径存储填充数据的临时xml.
				sourcePath = page.Server.MapPath(page.Request.ApplicationPath+"//print//"+objID+"//"+tempname);	
				destPath   = page.Server.MapPath(page.Request.ApplicationPath+"//print//xmldata//"+EmpID+objID+".xml");

				//xml打印设计模板转化为可打印xml
				xdoc.Load(sourcePath);
				xNode		= xdoc.SelectSingleNode("report/filename");	
				excelName   = xNode.InnerText.ToString();		
				
				if(! printXmlData(destPath,xdoc,dset))
				{
					throw new ApplicationException(errMsg);
				}					
			
				//打印的javascript
				script = new StringBuilder();
				script.Append("<script language=javascript>");
				script.Append("PrintExcel('"+objID+"/"+excelName+"','"+objID+"/"+tempname+"',");
				// The flag is taken from the caller instead of the printtemp row.
				script.Append(taodaflag.ToString().ToLower()+");");
				script.Append("</script>");
			
				page.RegisterClientScriptBlock("print",script.ToString());	
				
				// 头单元格数据填充						
				if(!cellFillin(page,headcell,xdoc,out headScript))
				{
					throw new ApplicationException(errMsg);
				}

				// 表格数据填充		
				if(dset!=null)
				{
					for(i=0;i<dset.Length;i++)
					{
						script.Remove(0,script.Length);
						script.Append("FillInData('"+i+"',");
						script.Append("'xmldata/"+i+EmpID+objID+".xml');");
						bodyScript +=script.ToString();
					}
				}

				page.RegisterStartupScript("printcontent","<script language=javascript>"+headScript+bodyScript+"FreeObject();</script>");	
				returnflag = true;
				return returnflag;
			}
			catch(Exception e)
			{
				errMsg = e.Message;
				return returnflag;
			}
			finally
			{
				xNode = null;
				xdoc = null;
				if ( page != null )
				{
					page.Dispose();
				}
			}
		}
        
		/// <summary>
		/// 转化XML打印设计模板为可打印的XML模板
		/// </summary>
		/// <param name="datapath">需要取数据表格的表头的xml,可以通过打开可打印XML文件而获得</param>
		/// <param name="xmldoc">打印设计模板所生成的XmlDocument对象</param>
		/// <param name="dss">要取的数据,与打印设计模板个数必须相等</param>
		/// <returns></returns>
		private bool printXmlData(string datapath,XmlDocument xmldoc,DataSet[] dss)
		{
			int offset = 0;
			string fieldname,xmlfieldname,xmlfilename;
			NameValueCollection nvl = new NameValueCollection();
			XmlNode topNode,subNode;
			XmlNodeList subList;
			DataTable dt = null;
			DataSet ds = new DataSet();			
			bool returnFlag = false;

			try
			{
				// MapPath returns a backslash path. For "C:\app\print\xmldata\E712.xml", offset
				// moves past the last backslash, so xmlfilename is "E712.xml" and datapath keeps
				// its trailing backslash for datapath+i+xmlfilename.
				offset	=	datapath.LastIndexOf("\\");
				xmlfilename	=	datapath.Substring(offset+=1);
				datapath		=	datapath.Substring(0,offset);
					
				topNode = xmldoc.SelectSingleNode("report/list");				
				// With a null array nothing is written and the method still reports success.
				if(dss!=null)
				{
					// Each child of report/list stands for one DataSet, and the counts must be
					// equal; table i is then looked up by its id attribute, so ids must run 0..n-1
					// or SelectSingleNode returns null and the call fails.
					if(topNode.ChildNodes.Count!=dss.Length)
					{
						throw new ApplicationException("数据集或模板表格数目出错.");
					}
					for(int i=0;i<topNode.ChildNodes.Count;i++)
					{
						dt = new DataTable();
						nvl.Clear();
						subNode = xmldoc.SelectSingleNode("report/list/table[@id='"+i+"']");
						subList = subNode.ChildNodes;
						foreach(XmlNode xn in subList)
						{
							// Each template node maps a source column (FieldName attribute) to an
							// XML column named "f" plus its trimmed text, e.g. FieldName="amount"
							// with text " 3 " gives "f3"; source columns that are absent are
							// skipped without error.
							fieldname = xn.Attributes["FieldName"].Value;
							xmlfieldname	=	"f"+xn.InnerText.Trim();
							if(dss[i].Tables[0].Columns.Contains(fieldname))
							{
								// Two nodes with the same text would add a duplicate column name,
								// which DataColumnCollection rejects with an exception, so the
								// call returns false.
								dt.Columns.Add(new DataColumn(xmlfieldname, typeof(string)));
								nvl[xmlfieldname] = fieldname;
							}
						}
						// Only Tables[0] of each DataSet is read, and every mapped value goes into
						// a string column.
						for(int m=0;m<dss[i].Tables[0].Rows.Count;m++)
						{
							DataRow dr = dt.NewRow();
							for(int n=0;n<nvl.Count;n++)
							{
								dr[nvl.Keys[n]] = dss[i].Tables[0].Rows[m][nvl.Get(n)];
							}
							dt.Rows.Add(dr);
						}
						// ds holds one table at a time and is cleared after each write, so each
						// file holds only table i; IgnoreSchema writes the rows without an inline
						// schema.
						ds.Tables.Add(dt);
						ds.WriteXml(datapath+i+xmlfilename,XmlWriteMode.IgnoreSchema);
						ds.Tables.Clear();
					}
				}
				returnFlag = true;
				return returnFlag;
			}
			catch(Exception e)
			{
				errMsg = e.Message;
				return returnFlag;	
			}
			finally
			{
				topNode = null;
				subNode = null;
				subList = null;
				if(dt!=null)
				{
					dt.Dispose();
				}
				if(ds!=null)
				{
					ds.Dispose();
				}
			}

		}

		/// <summary>
		/// 填充javascript脚本
		/// </summary>
		/// <param name="page">页面对象,为页面注册脚本的</param>
		/// <param name="cells">传入的填充正确,或null</param>
		/// <param name="docXml">从setup.xml创建的xmldocument</param>
		/// <param name="script">返回生成的javascript脚本</param>
		private bool cellFillin(Page page,string[,] cells,XmlDocument docXml,out string script)
		{
			bool		returnflag = false;
			XmlNode		xnode		=	null;
			string		refname,value;
			string		scriptinner	=	"";

			try
			{
				if(cells!=null)
				{
					// cells is an n×2 array: column 0 is the reference name, column 1 the value;
					// rows with a null or empty name are skipped.
					for(int i=0;i<cells.GetLength(0);i++)
					{
						if((cells[i,0]!=null) && (!"".Equals(cells[i,0])))
						{
							// Matching ignores case: translate uppercases @id and the name is
							// uppercased too, so "title" finds id "Title". The name sits inside
							// double quotes in the XPath, so a name containing a double quote
							// makes SelectSingleNode throw.
							xnode	=	docXml.SelectSingleNode("report/fixed/cell[translate(@id,'abcdefghijklmnopqrstuvwxyz','ABCDEFGHIJKLMNOPQRSTUVWXYZ')="+"\""+cells[i,0].ToString().ToUpper()+"\"]");
							if(xnode!=null)
							{
								// The range child holds the sheet address the value goes into; a
								// null value in cells[i,1] makes Trim throw and fails the whole
								// call.
								refname = xnode.SelectSingleNode("range").InnerText;
								value	= cells[i,1].Trim();
								// Both parts are escaped because they are placed inside
								// single-quoted JavaScript literals within a script element.
								scriptinner	+=	"FillInCell('"+JsStringEncode(refname)+"','"+JsStringEncode(value)+"');";
							}
						}
					}
				}
				// Names with no matching cell produce no call; with null cells the script is the
				// empty string.
				script = scriptinner;
				returnflag = true;
				return returnflag;
			}
			catch(Exception e)
			{
				script = null;
				errMsg = e.Message;
				return returnflag;
			}
			finally
			{
				xnode = null;
				if ( page != null )
				{
					page.Dispose();
				}
			}
		}

		/// <summary>
		/// 转义为javascript单引号字符串内容
		/// </summary>
		private static string JsStringEncode(string s)
		{
			if(s == null)
			{
				return "";
			}
			StringBuilder sb = new StringBuilder(s.Length);
			foreach(char c in s)
			{
				if(c < 0x20 || c == '\'' || c == '"' || c == '\\' || c == '<' || c == '>' || c == '&' || c == '\u2028' || c == '\u2029')
				{
					sb.Append("\\u").Append(((int)c).ToString("x4"));
				}
				else
				{
					sb.Append(c);
				}
			}
			return sb.ToString();
		}

		/// <summary>
		/// 取单元格的字母表示
		/// </summary>
		/// <param name="cellStr"></param>
		/// <returns></returns>
		public string GetCellString(string cellStr)
		{
			// Only letters at the start count: "AB12" gives "AB", while "12AB" gives "".
			Match	match	=	Regex.Match(cellStr, @"^[A-Za-z]+");
			if ( match.Success) 
			{
				return match.ToString();
			}
			return "";
		}
		/// <summary>
		/// 取单元格的数字
		/// </summary>
		/// <param name="cellStr"></param>
		/// <returns></returns>
		public int	GetCellNnumber(string cellStr)
		{
			// Takes the first run of digits anywhere: "AB12" gives 12 and "$C$7" gives 7. No
			// digits gives 0, and a run too large for an int makes Int32.Parse throw.
			Match	match	=	Regex.Match(cellStr, @"[\d]+");
			if ( match.Success) 
			{
				string tmp		=	match.ToString();
				return	Int32.Parse(tmp);
			}
			return 0;
		}

		/// <summary>
		/// 单张打印.(连续单号打印)
		/// 
		/// 使用:
		///		StringBuilder strbuild;
		///	    for(int i=0;i<10;i++)
		///     {
		///         object[] datas = printControl.getPrintData("test");
		///         Print(this,
		///		          (string[,])datas[(int)PrintParamPlace.HEADCELL],
		///		          (DataSet[])datas[(int)PrintParamPlace.DSET],
		///           i,10,out strbuild);
		///	  	}
		/// </summary>
		/// <param name="page">页面对象,为页面注册脚本的</param>
		/// <param name="headcell">传入的填充正确,或null</param>
		/// <param name="dset">表格数据</param>
		/// <param name="index">取当前的数组位置,从1开始</param>
		/// <param name="max">最大值</param>
		/// <param name="doneStr">返回生成的javascript脚本,此脚本应该在循环完成后加入页面中执行.(此为单元格的填充)</param>
		/// <returns>如果成功返回true,如果失败返回false,失败信息存在ErrMsg中.</returns>
		public bool Print(Page page,string[,] headcell,DataSet[] dset,int index,int max,out StringBuilder doneStr)
		{
			// A fresh builder per call; nothing is registered on the page here, so the caller
			// collects each call's text and adds it after the loop.
			doneStr = new StringBuilder();
			DataSet			ds			=	null;
			string			headScript	=	"";
			string			bodyScript	=	"";
			XmlNode			xNode		=	null;
			XmlNode			yNode		=	null;
			XmlDocument		xdoc		=	new XmlDocument();
			string			excelName,prtTempName,sourcePath,destPath;			// 套打模板名,打印excel名字,打印参数来源路径(打印模板所在路径),目标路径(生成数据xml所在路径)
			string			beginStr,endStr;    //循环打印的开始位置,结束位置
			string			temp;
			int				offset	=	0 ;
			bool			taodaflag	=	false;
			bool			returnflag	=	false;

			try
			{
			
				//读打印参数
				if(!GetPrintParam(objID,DepID,out ds))
				{
					throw new ApplicationException(errMsg);
				}
             
				//是否需要套打
				if(ds.Tables[0].Rows.Count==0)
				{
					throw new ApplicationException("未能取的打印参数信息.");
				}

				prtTempName  = ds.Tables[0].Rows[0]["tempname"].ToString().Trim();								
				string tf	 = ds.Tables[0].Rows[0]["taodaflag"].ToString().Trim();

				if("".Equals(prtTempName))
				{
					throw new ApplicationException("打印模板名为空.");
				}
				if("".Equals(tf))
				{
					throw new ApplicationException("套打参数为空.");
				}

				if(prtTempName.IndexOf(".xml")<0)
				{
					prtTempName += ".xml";
				}
				if(tf=="1")
				{
					taodaflag = true;
				}
				
			
				//来源路径存储设置好的打印模板xml.因为和数据相关的标记需要手工修改增加,所以直接打这个xml无法正确打印.要作修改
				//==============>从prtTempName参数中读取
				//来源路径存储填充数据的临时xml.
				sourcePath = page.Server.MapPath(page.Request.ApplicationPath+"//print//"+objID+"//"+prtTempName);	
				destPath   = page.Server.MapPath(page.Request.ApplicationPath+"//print//xmldata//"+EmpID+objID+".xml");

				//xml打印设计模板转化为可打印xml
				xdoc.Load(sourcePath);						//打开模板
				xNode		= xdoc.SelectSingleNode("report/filename");	//取xml打印设计??
				excelName   = xNode.InnerText.ToString();	
				
				// report/offset is required and must parse as an int, or the call returns false;
				// blocks are spaced offset-1 rows apart.
				yNode		= xdoc.SelectSingleNode("report/offset");	//取xml打印设计??
				temp		= yNode.InnerText.ToString();	

				if(temp.Trim()!=null)
				{
					offset = Int32.Parse(temp);
				}
			
				//打印的javascript				
				if(index == 1)
				{
					doneStr.Append("<script language=javascript>");
					doneStr.Append("PrintExcel('"+objID+"/"+excelName+"','"+objID+"/"+prtTempName+"',");
					doneStr.Append(taodaflag.ToString().ToLower()+");");
					doneStr.Append("</script>");
				}


				// 第一次后的连续打印
				if (index < max)
				{
					yNode		= xdoc.SelectSingleNode("report/begin");	//开始打印位置
					beginStr	= yNode.InnerText.ToString();
					yNode		= xdoc.SelectSingleNode("report/end");	//结束打印位置
					endStr		= yNode.InnerText.ToString();
					temp = " RangeCopy('"+beginStr+"','"+endStr+"');";
					int	pastePos = index * (offset-1) +1;
					// Only the column letters of the begin address are kept; the row comes from
					// pastePos.
					beginStr = GetCellString(beginStr)+pastePos.ToString();
					temp  += "RangePaste('"+beginStr+"');";
					doneStr.Append("<script language=javascript>"+temp.ToString()+"</script>");
				}				
				
				// 头单元格数据填充						
				if(!cellFillin(page,headcell,xdoc,out headScript,index,offset))
				{
					throw new ApplicationException(errMsg);
				}
				
				doneStr.Append("<script language=javascript>"+headScript+"</script>");

				// FreeObject is emitted only when index equals max, so the last call must pass
				// index == max.
				if(index == max)
				{
					doneStr.Append("<script language=javascript> FreeObject(); </script>");
				}

				
				returnflag = true;
				return returnflag;
			}
			catch(Exception e)
			{
				errMsg = e.Message;
				return returnflag;
			}
			finally
			{
				xNode = null;
				xdoc = null;
				if ( page != null )
				{
					page.Dispose();
				}
			}
		}

		/// <summary>
		/// 填充javascript脚本 (循环单行打印修改,输出填充)
		/// </summary>
		/// <param name="page">页面对象,为页面注册脚本的</param>
		/// <param name="cells">传入的填充正确,或null</param>
		/// <param name="docXml">从setup.xml创建的xmldocument</param>
		/// <param name="script">返回生成的javascript脚本</param>
		private bool cellFillin(Page page,string[,] cells,XmlDocument docXml,out string script,
			int index, int offset)
		{

			bool		returnflag = false;
			XmlNode		xnode		=	null;
			string		refname,value;
			string		scriptinner	=	"";

			try
			{
				if(cells!=null)
				{
					for(int i=0;i<cells.GetLength(0);i++)
					{
						if((cells[i,0]!=null) && (!"".Equals(cells[i,0])))
						{
							// Unlike the other overload, the id is matched with exact case here.
							xnode	=	docXml.SelectSingleNode("report/fixed/cell[@id=\""+cells[i,0].ToString()+"\"]");
							if(xnode!=null)
							{
								
								refname = xnode.SelectSingleNode("range").InnerText;
								int	pastePos = GetCellNnumber(refname);

								// Index 1 keeps the template row. For later records the row moves
								// by (index-1)*(offset-1): range "C3" with offset 21 and index 2
								// becomes C23, which is row 3 of the block pasted at row 21.
								if(index > 1 )
								{
									pastePos = (index-1) * (offset-1) +pastePos;
								}
								refname = GetCellString(refname)+pastePos.ToString();
								
								value	= cells[i,1].Trim();
									
								scriptinner	+=	"FillInCell('"+JsStringEncode(refname)+"','"+JsStringEncode(value)+"');";
							}
						}
					}
				}
				script = scriptinner;
				returnflag = true;
				return returnflag;
			}
			catch(Exception e)
			{
				script = null;
				errMsg = e.Message;
				return returnflag;
			}
			finally
			{
				xnode = null;
				if ( page != null )
				{
					page.Dispose();
				}
			}
		}

		/// <summary>
		/// 获取打印参数
		/// </summary>
		/// <param name="objID">对象ID,一般对应各自的*CON</param>
		/// <param name="depID">当前操作员所在机构ID</param>
		/// <param name="ds">传入传出参数: 返回的参数有:tempname,taodaflag</param>
		/// <returns></returns>
		public bool GetPrintParam(int objID,string depID,out DataSet ds)
		{
			bool returnflag = false;
			string strSQL;
			ds = null;
			instance iDB	=	DBOperBase.instance.Instance(connStr,dbType);
			try
			{
				if(iDB == null)
				{
					throw new ApplicationException("未能获取数据库对象.");
				}

				// Single quotes are doubled so the department ID can sit inside a SQL string
				// literal; null becomes empty.
				string safeDepID = (depID == null) ? "" : depID.Replace("'","''");

				if(dbType.ToUpper().Trim() == "SQL")
				{					
					// Rows qualify when printtemp.depid is a prefix of the caller's department ID.
					// Among prefixes of one string the longest sorts highest, so ordering by depid
					// desc with top 1 picks the closest match: for "0102", depid "0102" wins over
					// "01".
					strSQL = "select top 1 * from printtemp where "
							+"objid='"+objID+"' and "
							+"depid=left('"+safeDepID+"',len(depid)) "
							+"and mostuseflag=1 "
							+"order by depid desc";
				}
				else if(dbType.ToUpper().Trim() == "ORACLE")
				{
					// Same selection for Oracle: the ordered subquery is filtered with rownum,
					// which applies after the inner ORDER BY.
					strSQL = "select * from " 
							+" (select * from printtemp where "
							+"objid='"+objID+"' and "
							+"depid=substr('"+safeDepID+"',0,length(depid)) "
							+"and mostuseflag=1 "
							+"order by depid desc) printtemp"
							+" where rownum<=1";
				}
				else
				{
					// The database type is compared after trimming and uppercasing; anything other
					// than SQL or ORACLE fails before a connection is opened.
					throw new Exception("数据库类型参数:"+dbType+"不正确");
				}

				iDB.Open();
				// When the query call reports failure, the database object's Errmsg becomes the
				// message.
				if(!iDB.ExeSqlDataSet(strSQL,null,null,ref ds))
				{
					throw new ApplicationException(iDB.Errmsg);
				}
				returnflag = true;
				return returnflag;
			}
			catch(Exception e)
			{
				// On any failure ds is null, and errMsg gets a fixed prefix ahead of the cause.
				ds = null;
				errMsg = "获取打印设置参数出错,"+e.Message;
				return returnflag;
			}
			finally
			{
				// The connection is closed whether the query succeeded or not.
				if(iDB !=null )
				{
					iDB.Close();
				}
			}
		}

	}
}
