using System.Xml;
namespace WindowsFormsApplication1
{
	/// <summary>
	/// XmlFiles 的摘要说明。
	/// </summary>
	public class XmlFiles:XmlDocument
	{
		/// <summary>
		/// 创建的Xmlfile 文件的名称。
		/// </summary>
		private string XmlFileName_;
        /// <summary>
        /// The name is only stored; nothing here checks it, and null is accepted.
        /// </summary>
        public string XmlFileName { get { return XmlFileName_; } set { XmlFileName_ = value; } }
        static XmlFiles()
        {
            Word.Startup();
        }
    }
}
