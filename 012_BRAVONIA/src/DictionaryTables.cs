using System.Collections.Generic;

internal class DictionaryTables
{
    /// <summary>
    /// 用户操作信息
    /// </summary>
    internal static Dictionary<string,int> m_useractioninfo;
    /// <summary>
    /// 客户管理
    /// </summary>
    internal static Dictionary<string, int> m_customerfile;
    /// <summary>
    /// 客户资料维护
    /// </summary>
    internal static Dictionary<string, int> m_provinces;
    /// <summary>
    /// 产品资料维护
    /// </summary>
    internal static Dictionary<string, int> m_products;
    /// <summary>
    /// 订单
    /// </summary>
    internal static Dictionary<string, int> m_Order;
    /// <summary>
    /// 订单统计
    /// </summary>
    internal static Dictionary<string, int> m_OrderCount;
    /// <summary>
    /// 订单明细
    /// </summary>
    internal static Dictionary<string, int> m_OrderDetails;
    /// <summary>
    /// 待发货
    /// </summary>
    internal static Dictionary<string, int> m_needsend;
    /// <summary>
    /// 已发货
    /// </summary>
    internal static Dictionary<string, int> m_hasend;
    /// <summary>
    /// 项目审批
    /// </summary>
    internal static Dictionary<string, int> m_itemApprove;
    /// <summary>
    /// 客户档案管理
    /// </summary>
    internal static Dictionary<string, int> m_CustomerFileManager;
    /// <summary>
    /// 促销管理
    /// </summary>
    internal static Dictionary<string, int> m_promotionsManager;
    /// <summary>
    /// 访问管理
    /// </summary>
    internal static Dictionary<string, int> m_visitingManager;
}
