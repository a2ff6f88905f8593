/*
 * Read-only static permission flags: TestCut and BatchExport expose private booleans. The static
 * constructor runs Word.Startup and then old_acctor_mc before either flag is read.
 */
namespace WindowsFormsApplication1
{
    /// <summary>
    /// 用户权限
    /// </summary>
    static partial class UserRights
    {
        /// <summary>
        /// Xml文件路径
        /// </summary>
        static private string XmlFilePath;

        /// <summary>
        /// 根据权限，返回材料改题能力
        /// </summary>
        static public bool TestCut
        {
            get
            {
                return _TestCut;
            }
        }

        /// <summary>
        /// 根据权限，返回是否批量导出试卷
        /// </summary>
        static public bool BatchExport
        {
            get
            {
                return _BatchExport;
            }
        }

        /// <summary>
        /// Stays false until code inside UserRights assigns it, since a static bool defaults to
        /// false.
        /// </summary>
        static private bool _TestCut;

        static private bool _BatchExport;

        static UserRights()
        {
            Word.Startup();
            old_acctor_mc();
        }
    }
}
