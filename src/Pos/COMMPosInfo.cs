/*
 * 交通银行POS一笔交易的请求与应答字段，全部在 PosInfo 中。
 */
namespace Pos
{
    public class COMMPosInfo : PosInfo
    {
    }
}
