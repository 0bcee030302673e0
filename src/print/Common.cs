/*
 * Helpers shared by the receipt printers. getCorrectStr readies one line of receipt text before it
 * is printed: the host sends spaces inside a line as '!' (the same stand-in the size prefix of a
 * "size^text" line uses), so they are turned back into spaces; a missing line prints as empty.
 */
namespace Print
{
    /// <summary>
    /// 公共方法
    /// </summary>
    public static class Common
    {
        /// <summary>
        /// 还原打印文本，'!'还原为空格
        /// </summary>
        /// <param name="str">打印文本</param>
        /// <returns></returns>
        public static string getCorrectStr(string str)
        {
            if (str == null)
            {
                return "";
            }
            return str.Replace('!', ' ');
        }
    }
}
