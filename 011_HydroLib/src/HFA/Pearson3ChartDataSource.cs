/*
 * Bundles a MeasuredPearson3Series and an EspeciallyBigPearson3Series with the title-block text of
 * a drawing (examiner, checker, designer, maker, drawing number, certificate number and name) for
 * a chart to read. Nothing here calculates anything: every property is a plain get and set over
 * its own field.
 */
namespace HydroLib.HFA
{
    /// <summary>
    /// 绘制皮尔逊Ⅲ型曲线所使用到的数据类
    /// </summary>
    public class Pearson3ChartDataSource
    {
        #region 属性
        //实测系列与特大处理系列
        private MeasuredPearson3Series measuredPearson3Series;
        /// <summary>
        /// Both series fields hold their default value until assigned through MP3S or EBP3S.
        /// </summary>
        private EspeciallyBigPearson3Series especiallyBigPearson3Series;

        public MeasuredPearson3Series MP3S
        {
            get { return measuredPearson3Series; }
            set { measuredPearson3Series = value; }
        }

        public EspeciallyBigPearson3Series EBP3S
        {
            get { return especiallyBigPearson3Series; }
            set { especiallyBigPearson3Series = value; }
        }

        /// <summary>
        /// 审查者
        /// </summary>
        private string examiner = string.Empty;
        /// <summary>
        /// 检查者
        /// </summary>
        private string checker = string.Empty;
        /// <summary>
        /// 设计者
        /// </summary>
        private string designer = string.Empty;
        /// <summary>
        /// 绘制者
        /// </summary>
        private string mader = string.Empty;
        /// <summary>
        /// 图纸编号
        /// </summary>
        private string drawingNumber = string.Empty;
        /// <summary>
        /// 证书编号
        /// </summary>
        private string certificateNumber = string.Empty;
        /// <summary>
        /// 名称
        /// </summary>
        private string name = string.Empty;

        ///<summary>
        ///审查者
        ///</summary>
        public string Examiner
        {
            // The text fields start as empty strings, so readers get an empty string rather than
            // null unless null is assigned. No setter trims or checks its value.
            set { examiner = value; }
            get { return examiner; }
        }

        ///<summary>
        ///检查者
        ///</summary>
        public string Checker
        {
            set { checker = value; }
            get { return checker; }
        }

        ///<summary>
        ///设计者
        ///</summary>
        public string Designer
        {
            set { designer = value; }
            get { return designer; }
        }

        ///<summary>
        ///绘制者
        ///</summary>
        public string Mader
        {
            set { mader = value; }
            get { return mader; }
        }

        ///<summary>
        ///图纸编号
        ///</summary>
        public string DrawingNumber
        {
            set { drawingNumber = value; }
            get { return drawingNumber; }
        }

        ///<summary>
        ///证书编号
        ///</summary>
        public string CertificateNumber
        {
            set { certificateNumber = value; }
            get { return certificateNumber; }
        }

        ///<summary>
        ///名称
        ///</summary>
        public string Name
        {
            set { name = value; }
            get { return name; }
        }
        #endregion
    }
}
