/*
 * Static state for assembling an exam document with Aspose.Words. It holds a main Document with
 * its DocumentBuilder, documents to insert, the current question's type, source, score and path,
 * and counters such as inserted paragraphs and QQ count. Every member is static, so all callers
 * share one set of values. The private arrays stay null until the matching pipe-delimited setter
 * has run. Nested IReplacingCallback classes plug into Aspose find-and-replace, and each object
 * keeps its own counter.
 */
using System;
using System.Text;
using System.Management;
using System.Windows.Forms;
using Aspose.Words.Drawing;
using Aspose.Words;
using Aspose.Words.Reporting;
using Aspose.Words.Tables;
using Aspose.Words.Math;
using Aspose.Words.Rendering;
using Aspose.Words.Lists;

namespace WindowsFormsApplication1
{
    /// <summary>
    /// 试卷合成类
    /// </summary>
    partial class MergeWord
    {
        /// <summary>
        /// 试卷合成 文档构建器
        /// </summary>
        public static DocumentBuilder mainDocBuilder;

        /// <summary>
        /// 试卷合成插入文档
        /// </summary>
        public static Document InsertDoc;

        /// <summary>
        /// 试卷合成 主文档
        /// </summary>
        public static Document MainDoc;

        /// <summary>
        /// 试卷合成 临时文档
        /// </summary>
        public static Document TestDoc;

        /// <summary>
        /// 当前题型
        /// </summary>
        public static string QuestionTypesStr;

        /// <summary>
        /// 卷头Logo图
        /// </summary>
        public static string ThLogoStr;

        /// <summary>
        /// 问题来源
        /// </summary>
        public static string QuestionSourceStr;

        /// <summary>
        /// 问题分数
        /// </summary>
        public static string QuestionScoreStr;

        /// <summary>
        /// 问题途径
        /// </summary>
        public static string QuestionPathStr;

        /// <summary>
        /// 插入段落个数
        /// </summary>
        public static int InsertParagraphCount;

        /// <summary>
        /// 问题起始位置
        /// </summary>
        public static string AskStartSite;

        /// <summary>
        /// 卷头缩进
        /// </summary>
        public static double ThIndentation;

        /// <summary>
        /// 是不是至少有一个qq
        /// </summary>
        public static bool IsHaveQQ;

        /// <summary>
        /// 试题QQ个数
        /// </summary>
        private static int QueQQCount;

        /// <summary>
        /// 是否替换试题卷头
        /// </summary>
        private static bool IsReplaceQueTH;

        /// <summary>
        /// 当前行号
        /// </summary>
        public static int CurrentQueTh;

        /// <summary>
        /// 前一个行号
        /// </summary>
        public static int PreviousQueTh;

        /// <summary>
        /// 问题文件名
        /// </summary>
        public static StringBuilder QueFileNameSB
        {
            // Write-only: with no getter, the split array is reached only through _QueFileName.
            set
            {
                // Splits on '|' and keeps empty entries, so "a.doc|b.doc" gives two names and
                // "a.doc|b.doc|" gives three, the last one empty. A null value throws on ToString.
                _QueFileName = value.ToString().Split(new char[] { '|' });
            }
        }

        /// <summary>
        /// 是不是文件
        /// </summary>
        public static StringBuilder IsFileSB
        {
            set
            {
                // Parsed exactly like QueFileNameSB, one entry per '|'-separated field, empty
                // fields included.
                _IsFile = value.ToString().Split(new char[] { '|' });
            }
        }

        /// <summary>
        /// 是不是集合
        /// </summary>
        public static StringBuilder IsCollectionSB
        {
            set
            {
                // Each assignment replaces the whole _IsCollection array rather than appending to
                // it.
                _IsCollection = value.ToString().Split(new char[] { '|' });
            }
        }

        /// <summary>
        /// 沃德Content
        /// </summary>
        public static string WordContentText { set; get; }

        /// <summary>
        /// 问题内存文本
        /// </summary>
        static private string QueContentText{set;get;}

        /// <summary>
        /// 问题问题
        /// </summary>
        static private string QueAskText{ set; get; }

        /// <summary>
        /// 问题文件名
        /// </summary>
        private static string[] _QueFileName;

        /// <summary>
        /// 是不是文件
        /// </summary>
        private static string[] _IsFile;

        /// <summary>
        /// 是不是集合
        /// </summary>
        private static string[] _IsCollection;

        /// <summary>
        /// 替换带下划线的序号的索引位置
        /// </summary>
        private static StringBuilder SbUnderLineNum;

        /// <summary>
        /// 是否删除回车
        /// </summary>
        public static bool DelEnter;

        /// <summary>
        /// Runs once, before any static member of MergeWord is first touched, calling Word.Startup
        /// and then old_acctor_mc.
        /// </summary>
        static MergeWord()
        {
            Word.Startup();
            old_acctor_mc();
        }

        partial class BRNreplace : IReplacingCallback
        {
            /// <summary>
            /// Per-instance counter starting at zero; reusing one callback object across replace
            /// calls carries the count over.
            /// </summary>
            int count = 0;

            /// <summary>
            /// Nested types are initialised separately, so this runs Word.Startup apart from
            /// MergeWord's own static constructor.
            /// </summary>
            static BRNreplace()
            {
                Word.Startup();
            }
        }

        partial class BJXreplace : IReplacingCallback
        {
            /// <summary>
            /// Counter kept per BJXreplace object, starting at zero like the one in BRNreplace.
            /// </summary>
            int count = 0;

            static BJXreplace()
            {
                Word.Startup();
            }
        }

        partial class ReplaceWithHtmlContentEvaluator : IReplacingCallback
        {
            /// <summary>
            /// This class has no instance fields, so it carries no state from one replacement to
            /// the next.
            /// </summary>
            static ReplaceWithHtmlContentEvaluator()
            {
                Word.Startup();
            }
        }

        partial class BTIReplace1 : IReplacingCallback
        {
            /// <summary>
            /// Zero-based counter local to each BTIReplace1 object.
            /// </summary>
            int count = 0;

            static BTIReplace1()
            {
                Word.Startup();
            }
        }

        partial class BTIReplace : IReplacingCallback
        {
            int count = 0;

            /// <summary>
            /// Defaults to zero until assigned, and is kept apart from count within each BTIReplace
            /// object.
            /// </summary>
            int insertindex;

            static BTIReplace()
            {
                Word.Startup();
            }
        }

    }
}
