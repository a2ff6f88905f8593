/*
 * Holds the application's settings as process-wide static values that any form can read or assign.
 * Each public property reads or writes its own storage, with no validation, no change notification
 * and no locking, so the last value assigned is what every later reader sees. The static
 * constructor runs once, before the first access to any member. It calls Word.Startup() and then
 * copies Word.MyTestConfigPath into XmlFilePath. Until something assigns them, the values are the
 * C# defaults: false, 0, 0m, and null for strings and arrays.
 */
namespace WindowsFormsApplication1
{
    /// <summary>
    /// Being static, the class cannot be instantiated, so there is exactly one copy of each setting
    /// per process. Restoring defaults means assigning each property again, since nothing here
    /// resets them.
    /// </summary>
    internal static class UserConfig
    {
        /// <summary>
        /// Assigned only in the static constructor. No public property exposes it, so only code
        /// inside this class can read it.
        /// </summary>
        private static string XmlFilePath;
        private static bool _ExportQuestion;
        private static bool _ExportSource;
        private static bool _ExportNumSource;
        private static bool _ExportScore;
        private static bool _ExportAnswer;
        private static string _AnswerSite;
        private static bool _ExportAnalysis;
        private static bool _AnswerFile;
        private static bool _ExportAnswerSheets;
        private static string _AnswerLogo;
        private static string _AnalysisLogo;
        public static string AnswerLogo { get; set; }
        public static string AnalysisLogo { get; set; }
        private static bool _ThAscending;
        private static int _ThNumLogo;
        private static decimal _ThIndentation;
        private static bool _ChangeLinesSpace;
        private static decimal _LinesSpace;
        private static decimal _InsertEmptyLine;
        private static int _ParagraphCount;
        /// <summary>
        /// The format settings are arrays held by reference. Each getter hands back the same array
        /// instance, so writing an element through a caller's variable changes the shared setting
        /// for everyone. Assigning a new array replaces it for all later readers.
        /// </summary>
        private static string[] _QuestionTypesFormat;
        private static string[] _ThLogoFormat;
        private static string[] _QuestionSourceFormat;
        private static string[] _QuestionScoreFormat;
        private static string[] _QuestionContentFormat;
        private static string[] _AnswerLogoFormat;
        private static string[] _AnswerContentFormat;
        private static string[] _AnalysisLogoFormat;
        private static string[] _AnalysisContentFormat;
        private static string _OpenDatabase;
        private static string _ExportDatabase;
        private static string _NewDatabase;
        private static string _BackupDatabase;
        private static string _OpenTestPath;
        private static string _ExportTestPath;
        private static bool _ShowAsk1;
        private static bool _ShowAsk2;
        private static bool _ShowAsk3;
        /// <summary>
        /// The field starts at 0, which its comment maps to the first listed choice, so an unset
        /// value selects that one.
        /// </summary>
        private static int _CompressFormat; //0为Word:  1为Excel 2为Txt
        private static int _CompressMode; //0为删除行  1为查找替换
        private static bool _OnlyBackupDatabase;
        private static int _SortRange;
        private static int _EmptyParagraphs1;
        private static int _EmptyParagraphs2;
        private static bool _SetWordFont;
        private static bool _TricksQue;
        private static bool _ReviseIme;
        private static int _ToolStripLocation;
        private static bool _AutoSet;
        private static string _FontSet;
        private static bool _ShowFilter;
        private static int _ChoiceQueStyle;
        private static decimal _FilterCtrlHeight;
        private static int _DiskIndex; //序列号
        private static int _TestCutNum; //分割试题数量
        /// <summary>
        /// Starts at 0, which by its comment means the single-document case, so that is what an
        /// unset value selects.
        /// </summary>
        private static int _SingleMergeAll; //合并单份或全部文档0：单份文档 1：全部文档
        /// <summary>
        /// The listed values begin at 1 while the field starts at 0, so a comparison against those
        /// values matches none of them until the setting is assigned.
        /// </summary>
        private static int _CheckRange; //查重范围：1-单份文档 2-数据库所有题目 3-指定文件夹下所有试题
        private static int _LeastChrNum; //全文比对时最少字符数
        private static bool _NetVerif;
        private static string _UserName;
        private static string _UserPwd;
        private static bool _RememberPwd;
        private static bool _AutoLanding;
        private static bool _SaveAsPDF; //生成试题时,是否转存为PDF
        private static bool _MultiplePages; //自动拆分文档页面，生成多个文档

        #region 批量导出
        private static string _BatchExportSaveDir; //同原文件保存
        private static string _BatchExportXlsDir; //xls 保存的目录
        #endregion
        private static bool _UesClipboard; //录入题目Word格式公式时,使用剪切板获取公式
        private static string _TestTemplate;
        private static bool _DisOfficeTab;

        /// <summary>
        /// Runs once per process, before the first read or write of any setting. Word.Startup() is
        /// called before Word.MyTestConfigPath is read, so the path is taken only after that call
        /// has returned. If either call throws, the runtime raises a TypeInitializationException,
        /// and every later access to UserConfig fails the same way.
        /// </summary>
        static UserConfig()
        {
            Word.Startup();
            XmlFilePath = Word.MyTestConfigPath;
        }

        public static bool DisOfficeTab
        {
            get { return _DisOfficeTab; }
            set { _DisOfficeTab = value; }
        }
        public static bool MultiplePages
        {
            get { return _MultiplePages; }
            set { _MultiplePages = value; }
        }

        /// <summary>
        /// Like every string setting here, this is null until assigned, so readers that build paths
        /// from it must handle that case.
        /// </summary>
        public static string BatchExportSaveDir
        {
            get { return _BatchExportSaveDir; }
            set { _BatchExportSaveDir = value; }
        }

        public static string BatchExportXlsDir
        {
            get { return _BatchExportXlsDir; }
            set { _BatchExportXlsDir = value; }
        }
        public static bool ExportQuestion
        {
            get { return _ExportQuestion; }
            set { _ExportQuestion = value; }
        }

        public static bool ExportSource
        {
            get { return _ExportSource; }
            set { _ExportSource = value; }
        }

        public static bool ExportNumSource //从光盘文件导出试题时，试题末尾添加试题序号
        {
            get { return _ExportNumSource; }
            set { _ExportNumSource = value; }
        }

        public static bool ExportScore
        {
            get { return _ExportScore; }
            set { _ExportScore = value; }
        }

        public static bool ExportAnswer
        {
            get { return _ExportAnswer; }
            set { _ExportAnswer = value; }
        }

        /// <summary>
        /// A free-form string with no checked set of values; whatever is assigned is returned
        /// unchanged.
        /// </summary>
        public static string AnswerSite
        {
            get { return _AnswerSite; }
            set { _AnswerSite = value; }
        }

        public static bool ExportAnalysis
        {
            get { return _ExportAnalysis; }
            set { _ExportAnalysis = value; }
        }

        public static bool AnswerFile
        {
            get { return _AnswerFile; }
            set { _AnswerFile = value; }
        }

        public static bool ExportAnswerSheets
        {
            get { return _ExportAnswerSheets; }
            set { _ExportAnswerSheets = value; }
        }

        public static bool ThAscending
        {
            get { return _ThAscending; }
            set { _ThAscending = value; }
        }

        /// <summary>
        /// An int with no range check, so any value, including negatives, is stored as given.
        /// </summary>
        public static int ThNumLogo
        {
            get { return _ThNumLogo; }
            set { _ThNumLogo = value; }
        }

        /// <summary>
        /// The decimal settings are stored exactly as assigned, with no range or sign check: this
        /// one, LinesSpace, InsertEmptyLine and FilterCtrlHeight. A zero or negative value passes
        /// straight through to whatever reads it.
        /// </summary>
        public static decimal ThIndentation
        {
            get { return _ThIndentation; }
            set { _ThIndentation = value; }
        }

        public static bool ChangeLinesSpace
        {
            get { return _ChangeLinesSpace; }
            set { _ChangeLinesSpace = value; }
        }

        public static decimal LinesSpace
        {
            get { return _LinesSpace; }
            set { _LinesSpace = value; }
        }

        public static decimal InsertEmptyLine
        {
            get { return _InsertEmptyLine; }
            set { _InsertEmptyLine = value; }
        }

        public static int ParagraphCount
        {
            get { return _ParagraphCount; }
            set { _ParagraphCount = value; }
        }

        /// <summary>
        /// Null until assigned. A reader that indexes into it before any format has been set gets a
        /// NullReferenceException, and one that indexes past its length gets an
        /// IndexOutOfRangeException.
        /// </summary>
        public static string[] QuestionTypesFormat
        {
            get { return _QuestionTypesFormat; }
            set { _QuestionTypesFormat = value; }
        }

        public static string[] ThLogoFormat
        {
            get { return _ThLogoFormat; }
            set { _ThLogoFormat = value; }
        }

        public static string[] QuestionSourceFormat
        {
            get { return _QuestionSourceFormat; }
            set { _QuestionSourceFormat = value; }
        }

        public static string[] QuestionScoreFormat
        {
            get { return _QuestionScoreFormat; }
            set { _QuestionScoreFormat = value; }
        }

        public static string[] QuestionContentFormat
        {
            get { return _QuestionContentFormat; }
            set { _QuestionContentFormat = value; }
        }

        public static string[] AnswerLogoFormat
        {
            get { return _AnswerLogoFormat; }
            set { _AnswerLogoFormat = value; }
        }

        public static string[] AnswerContentFormat
        {
            get { return _AnswerContentFormat; }
            set { _AnswerContentFormat = value; }
        }

        public static string[] AnalysisLogoFormat
        {
            get { return _AnalysisLogoFormat; }
            set { _AnalysisLogoFormat = value; }
        }

        public static string[] AnalysisContentFormat
        {
            get { return _AnalysisContentFormat; }
            set { _AnalysisContentFormat = value; }
        }

        public static string OpenDatabase
        {
            get { return _OpenDatabase; }
            set { _OpenDatabase = value; }
        }

        public static string ExportDatabase
        {
            get { return _ExportDatabase; }
            set { _ExportDatabase = value; }
        }

        public static string NewDatabase
        {
            get { return _NewDatabase; }
            set { _NewDatabase = value; }
        }

        public static string BackupDatabase
        {
            get { return _BackupDatabase; }
            set { _BackupDatabase = value; }
        }

        public static string OpenTestPath
        {
            get { return _OpenTestPath; }
            set { _OpenTestPath = value; }
        }

        public static string ExportTestPath
        {
            get { return _ExportTestPath; }
            set { _ExportTestPath = value; }
        }

        public static bool ShowAsk1
        {
            get { return _ShowAsk1; }
            set { _ShowAsk1 = value; }
        }

        public static bool ShowAsk2
        {
            get { return _ShowAsk2; }
            set { _ShowAsk2 = value; }
        }

        public static bool ShowAsk3
        {
            get { return _ShowAsk3; }
            set { _ShowAsk3 = value; }
        }

        /// <summary>
        /// Accepts any int. Nothing limits it to the values listed at its field, so reading code
        /// has to decide what to do with others.
        /// </summary>
        public static int CompressFormat
        {
            get { return _CompressFormat; }
            set { _CompressFormat = value; }
        }

        /// <summary>
        /// The property is named CompressedMode while its storage is _CompressMode. Both getter and
        /// setter use that field, so the two names always hold the same value.
        /// </summary>
        public static int CompressedMode //0为删除行  1为查找替换
        {
            get { return _CompressMode; }
            set { _CompressMode = value; }
        }

        public static bool OnlyBackupDatabase
        {
            get { return _OnlyBackupDatabase; }
            set { _OnlyBackupDatabase = value; }
        }

        /// <summary>
        /// A bare int with no defined range in this class. It starts at 0 until something assigns
        /// it.
        /// </summary>
        public static int SortRange
        {
            get { return _SortRange; }
            set { _SortRange = value; }
        }

        /// <summary>
        /// EmptyParagraphs1 and EmptyParagraphs2 are independent counts. Setting one never changes
        /// the other, and neither rejects negative values.
        /// </summary>
        public static int EmptyParagraphs1
        {
            get { return _EmptyParagraphs1; }
            set { _EmptyParagraphs1 = value; }
        }

        public static int EmptyParagraphs2
        {
            get { return _EmptyParagraphs2; }
            set { _EmptyParagraphs2 = value; }
        }

        public static bool SetWordFont
        {
            get { return _SetWordFont; }
            set { _SetWordFont = value; }
        }

        public static bool TricksQue
        {
            get { return _TricksQue; }
            set { _TricksQue = value; }
        }

        public static bool ReviseIme
        {
            get { return _ReviseIme; }
            set { _ReviseIme = value; }
        }

        public static int ToolStripLocation
        {
            get { return _ToolStripLocation; }
            set { _ToolStripLocation = value; }
        }

        public static bool AutoSet
        {
            get { return _AutoSet; }
            set { _AutoSet = value; }
        }

        public static string FontSet
        {
            get { return _FontSet; }
            set { _FontSet = value; }
        }

        public static bool ShowFilter
        {
            get { return _ShowFilter; }
            set { _ShowFilter = value; }
        }

        public static int ChoiceQueStyle
        {
            get { return _ChoiceQueStyle; }
            set { _ChoiceQueStyle = value; }
        }

        public static decimal FilterCtrlHeight
        {
            get { return _FilterCtrlHeight; }
            set { _FilterCtrlHeight = value; }
        }

        public static int DiskIndex //序列号
        {
            get { return _DiskIndex; }
            set { _DiskIndex = value; }
        }

        /// <summary>
        /// Starts at 0. Any division or loop that uses this count should expect 0 when the setting
        /// has never been assigned.
        /// </summary>
        public static int TestCutNum //分割试题数量
        {
            get { return _TestCutNum; }
            set { _TestCutNum = value; }
        }

        public static int SingleMergeAll
        {
            get { return _SingleMergeAll; }
            set { _SingleMergeAll = value; }
        }

        /// <summary>
        /// Stores any int, including the default 0, which falls outside the listed values.
        /// </summary>
        public static int CheckRange
        {
            get { return _CheckRange; }
            set { _CheckRange = value; }
        }

        /// <summary>
        /// No lower bound is enforced, so 0 or a negative minimum is stored as is.
        /// </summary>
        public static int LeastChrNum
        {
            get { return _LeastChrNum; }
            set { _LeastChrNum = value; }
        }

        public static bool NetVerif
        {
            get { return _NetVerif; }
            set { _NetVerif = value; }
        }

        public static string UserName
        {
            get { return _UserName; }
            set { _UserName = value; }
        }

        public static string UserPwd
        {
            get { return _UserPwd; }
            set { _UserPwd = value; }
        }

        public static bool RememberPwd
        {
            get { return _RememberPwd; }
            set { _RememberPwd = value; }
        }

        public static bool AutoLanding
        {
            get { return _AutoLanding; }
            set { _AutoLanding = value; }
        }

        public static bool SaveAsPDF
        {
            get { return _SaveAsPDF; }
            set { _SaveAsPDF = value; }
        }

        /// <summary>
        /// The property keeps the spelling of its field, _UesClipboard, and callers must use that
        /// name as written.
        /// </summary>
        public static bool UesClipboard
        {
            get { return _UesClipboard; }
            set { _UesClipboard = value; }
        }

        /// <summary>
        /// Null until assigned, like the other string settings.
        /// </summary>
        public static string TestTemplate
        {
            get { return _TestTemplate; }
            set { _TestTemplate = value; }
        }
    }
}
