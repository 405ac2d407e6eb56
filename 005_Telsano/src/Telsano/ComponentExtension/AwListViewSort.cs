/*
 * Attaches a column sorter to a WinForms ListView and keeps the header's sort arrows in step with
 * it. The constructor installs a private Sorter as the ListView's ListViewItemSorter. Each Sort
 * call works out the new SortOrder from the sort rule and the previously sorted column, stores
 * column, order and data type in that Sorter, calls ListView.Sort, and then rewrites the format
 * bits of every header item through Win32 messages. The Sorter is the shared state: ListView.Sort
 * reads it through Compare, and the ColumnIndex and SortOrder properties report it back to
 * callers.
 */
using System;
using System.Windows.Forms;
using System.Collections;
using Microsoft.Win32;
using System.Runtime.InteropServices;

namespace Telsano.ComponentExtension
{
    /// <summary>
    /// 「AwListViewSort」 ListViewコントロールのソートクラスです。
    /// 
    /// 作成日：2006/06/06
    /// </summary>
    public class AwListViewSort
    {
        #region 外部構造体定義

        /// <summary>
        /// Groups the header-control constants, the HDITEM layout and the SendMessage wrappers that
        /// setupHeaderState uses to read and write each column header's format bits.
        /// </summary>
        private class Win32
        {
            /// <summary>
            /// Mask bit telling the header control that only the fmt member of HDITEM is to be read
            /// or written.
            /// </summary>
            public const int HDI_FORMAT = 0x4;
            public const int HDF_SORTUP = 0x400; //UP矢印HDF_SORTUPを追加
            public const int HDF_SORTDOWN = 0x200; //DOWN矢印HDF_SORTDOWNを追加
            public const int LVM_FIRST = 0x1000;
            public const int HDM_FIRST = 0x1200;
            /// <summary>
            /// Message sent to the ListView to get the window handle of its header control;
            /// ListView_GetHeader sends it.
            /// </summary>
            public const int LVM_GETHEADER = LVM_FIRST + 31;
            public const int HDM_GETITEMA = HDM_FIRST + 11; //Ansi版
            public const int HDM_GETITEMW = HDM_FIRST + 19; //Unicode版
            public const int HDM_SETITEMA = HDM_FIRST + 12; //Ansi版
            public const int HDM_SETITEMW = HDM_FIRST + 20; //Unicode版
            /// <summary>
            /// The get and set messages are bound to the ANSI message numbers, matching the
            /// CharSet.Ansi on the SendMessage imports below.
            /// </summary>
            public const int HDM_GETITEM = HDM_GETITEMA;
            public const int HDM_SETITEM = HDM_SETITEMA;
            
            /// <summary>
            /// Sequential layout keeps the members in the order the header control reads them; this
            /// class sets only mask and fmt, and the other members stay at their defaults.
            /// </summary>
            [StructLayout(LayoutKind.Sequential, CharSet=CharSet.Auto)]
            public struct HDITEM
            {
                public Int32 mask;
                public Int32 cxy;

                [MarshalAs( UnmanagedType.LPTStr)]
                public String pszText;
                public IntPtr hbm;
                public Int32 cchTextMax;
                public Int32 fmt;
                public IntPtr lParam;
            }

            #region 外部のAPI呼び出し定義

            /// <summary>
            /// Two overloads of the same SendMessage entry point: this one passes lParam as a raw
            /// pointer, the next passes an HDITEM by reference so the control can fill or read it.
            /// </summary>
            [DllImport("user32.dll", EntryPoint="SendMessage",CharSet=CharSet.Ansi)]
            private static extern IntPtr apiSendMessage(IntPtr hWnd, int Msg, int wParam, IntPtr lParam);

            [DllImport("user32.dll", EntryPoint="SendMessage",CharSet=CharSet.Ansi)]
            private static extern bool apiSendMessage(IntPtr hWnd, int Msg, int wParam,ref HDITEM lParam);

            #endregion

            #region 各メッセージを送信するメソッドを定義

            public static bool Header_GetItem(IntPtr hwnd, int index, ref HDITEM hdi)
            {
                return apiSendMessage(hwnd, HDM_GETITEM, index, ref hdi);
            }
            
            /// <summary>
            /// hdi arrives by value, so the ref below hands the control a local copy and the
            /// caller's struct is not changed.
            /// </summary>
            public static bool Header_SetItem(IntPtr hwnd, int index, HDITEM hdi)
            {
                return apiSendMessage(hwnd, HDM_SETITEM, index, ref hdi);
            }

            public static IntPtr ListView_GetHeader(IntPtr hwnd)
            {
                return apiSendMessage(hwnd, LVM_GETHEADER, 0, IntPtr.Zero);
            }
            
            #endregion
        }

        #endregion

        #region プライベートメンバ変数

        /// <summary>
        /// The single comparer shared with the ListView; it carries the current column, order and
        /// data type from one Sort call to the next.
        /// </summary>
        private Sorter _sorter;
        private ListView _listView = null;
        /// <summary>
        /// Sort rule read by the next Sort call; the one-argument constructor leaves it at Toggle.
        /// </summary>
        private AwListViewSortType _sortType = AwListViewSortType.Toggle;

        #endregion

        #region 標準コンストラクタ

        /// <summary>
        /// 「AwListViewSort」 ListViewコントロールのソートクラスのコンストラクタです。
        /// ソートの規則はトグルソートになります。
        ///
        /// 作成日：2006/06/06
        /// </summary>
        /// <param name="listView">ListViewコントロール</param>
        public AwListViewSort(ListView listView)
        {
            _listView = listView;

            // Once installed as ListViewItemSorter the ListView compares through this Sorter. Its
            // initial column is -1, which matches no real column, so the first Toggle sort of any
            // column comes out ascending.
            _sorter = new Sorter(_sortType);
            _listView.ListViewItemSorter = _sorter;
        }

        /// <summary>
        /// 「AwListViewSort」 ListViewコントロールのソートクラスのコンストラクタです。
        /// </summary>
        /// <param name="listView">ListViewコントロール</param>
        /// <param name="sortType">ソートの規則</param>
        public AwListViewSort(ListView listView, AwListViewSortType sortType)
        {
            _listView = listView;
            _sortType = sortType;
            
            _sorter = new Sorter(_sortType);
            _listView.ListViewItemSorter = _sorter;
        }

        #endregion

        #region プロパティ定義

        /// <summary>
        /// ソートが適用されているListViewコントロールを取得します。
        ///
        /// 作成日：2006/06/06
        /// </summary>
        public ListView ListView
        {
            get
            {
                return _listView;
            }
        }

        /// <summary>
        /// ソートの規則を取得・設定します。
        ///
        /// 作成日：2006/06/06
        /// </summary>
        public AwListViewSortType SortType
        {
            get
            {
                return _sortType;
            }
            set
            {
                // The new rule takes effect on the next Sort call; the current order and header
                // arrows stay as they are until then.
                _sortType = value;
            }
        }

        /// <summary>
        /// ソート基準の列を取得します。
        ///
        /// 作成日：2006/06/06
        /// </summary>
        public int ColumnIndex
        {
            get
            {
                return _sorter.ColumnIndex;
            }
        }

        /// <summary>
        /// ソート順序を取得します。
        ///
        /// 作成日：2006/06/06
        /// </summary>
        public SortOrder SortOrder
        {
            get
            {
                return _sorter.SortOrder;
            }
        }

        #endregion

        #region Sortメソッド定義

        /// <summary>
        /// 指定した列基準で、行をソートします｡
        ///
        /// 作成日：2006/06/06
        /// </summary>
        /// <param name="columnIndex">ソート基準となる列のインデックス</param>
        public void Sort(int columnIndex)
        {
            // Object compares the sub-item text case-insensitively, so numbers and dates sorted
            // without a type are ordered as text.
            Sort(columnIndex,AwListViewColumnType.Object);
        }

        /// <summary>
        /// 指定した列基準で、行をソートします｡
        ///
        /// 作成日：2006/06/06
        /// </summary>
        /// <param name="columnIndex">ソート基準となる列のインデックス</param>
        /// <param name="columnType">データの型</param>
        public void Sort(int columnIndex, AwListViewColumnType columnType)
        {
            //デフォルト値
            SortOrder sortOrder = _sorter.SortOrder;

            //ソート順序の設定
            switch(_sortType)
            {
                //昇順
                case AwListViewSortType.Ascending:
                    sortOrder = SortOrder.Ascending;
                    break;
                //降順
                case AwListViewSortType.Descending:
                    sortOrder = SortOrder.Descending;
                    break;
                //トグル
                case AwListViewSortType.Toggle:
                    //同じ列を選択した場合はソートを反転
                    if(_sorter.ColumnIndex == columnIndex)
                    {
                        // Example: column 2 is ascending and is sorted again, so it becomes
                        // Descending; a third call turns it back to Ascending. A stored order of
                        // None on the same column also restarts at Ascending.
                        switch(sortOrder)
                        {
                            case SortOrder.Ascending:
                                sortOrder = SortOrder.Descending;
                                break;
                            case SortOrder.Descending:
                                sortOrder = SortOrder.Ascending;
                                break;
                            default:
                                sortOrder = SortOrder.Ascending;
                                break;
                        }
                    }
                    else
                    {
                        // Any other column always starts ascending, e.g. moving from column 2
                        // descending to column 0 gives column 0 ascending.
                        sortOrder = SortOrder.Ascending;
                    }
                    break;
                case AwListViewSortType.None:
                    // None keeps the new column but makes Compare return 0 for every pair, and the
                    // header shows no arrow for it.
                    sortOrder = SortOrder.None;
                    break;
            }

            // Order, column and type must all be stored before ListView.Sort, because Sort calls
            // back into the Sorter's Compare for pairs of items.
            _sorter.SortOrder = sortOrder;
            _sorter.ColumnIndex = columnIndex;
            _sorter.ColumnType = columnType;
            _listView.Sort();

            // The arrows are refreshed after sorting so they match the values just stored in the
            // Sorter.
            setupHeaderState();
        }

        #endregion

        #region プライベートメソッド定義

        /// <summary>
        /// ヘッダ部分をセットアップします。
        ///
        /// 作成日：2006/06/06
        /// </summary>
        private void setupHeaderState()
        {
            // Reading Handle makes sure the ListView window exists; the header handle obtained
            // from it addresses every column by its index.
            IntPtr pHeader = Win32.ListView_GetHeader(_listView.Handle);
            Win32.HDITEM hdi = new Win32.HDITEM();

            for(int i = 0; i < _listView.Columns.Count; i++)
            {
                // mask is set again on every pass so Header_GetItem fetches only the format, which
                // is edited and written back; alignment and other format bits survive because only
                // the two arrow bits are changed.
                hdi.mask = Win32.HDI_FORMAT;
                Win32.Header_GetItem(pHeader, i, ref hdi);
                if(i == _sorter.ColumnIndex)
                {
                    //ソート順序に合わせて矢印を切り替え
                    if(_sorter.SortOrder == SortOrder.Ascending)
                    {
                        // Clears the down-arrow bit and sets the up-arrow bit, so a column that
                        // was descending switches arrows cleanly.
                        hdi.fmt = (hdi.fmt & (~Win32.HDF_SORTDOWN)) | Win32.HDF_SORTUP;
                    }
                    else if(_sorter.SortOrder == SortOrder.Descending)
                    {
                        hdi.fmt = (hdi.fmt & (~Win32.HDF_SORTUP)) | Win32.HDF_SORTDOWN;
                    }
                    else
                    {
                        // A sort column whose order is None shows no arrow.
                        hdi.fmt = (hdi.fmt & (~Win32.HDF_SORTUP)) & (~Win32.HDF_SORTDOWN);
                    }
                }
                else
                {
                    //デフォルトの上下矢印を消し
                    hdi.fmt = (hdi.fmt & (~Win32.HDF_SORTUP)) & (~Win32.HDF_SORTDOWN);
                }

                // Every column is written back, so a column sorted earlier loses its arrow when
                // another column is chosen.
                Win32.Header_SetItem(pHeader, i, hdi);
            }
        }

        #endregion

        #region Sorterクラス定義

        /// <summary>
        /// 並び順を判断してリストビューをソートするクラスです｡
        ///
        /// 作成日：2006/06/06
        /// </summary>
        private class Sorter : System.Collections.IComparer 
        {
            #region プライベートメンバ変数

            private AwListViewSortType _sortType = AwListViewSortType.Toggle;
            /// <summary>
            /// -1 means no column sorted yet; Sort overwrites it before ListView.Sort runs.
            /// </summary>
            private int _columnIndex = -1;
            private AwListViewColumnType _columnType = AwListViewColumnType.Object;
            private SortOrder _sortOrder = SortOrder.Ascending;
            /// <summary>
            /// Used for the Object type: compares the sub-item strings without regard to case.
            /// </summary>
            private CaseInsensitiveComparer _comparer = new CaseInsensitiveComparer();

            #endregion
            
            #region 標準コンストラクタ

            /// <summary>
            /// 「Sorter」推奨コンストラクタ
            ///
            /// 作成日：2006/06/06
            /// </summary>
            /// <param name="sortType">ソート規則</param>
            public Sorter(AwListViewSortType sortType)
            {
                _sortType = sortType;
            }
            
            #endregion
            
            #region プロパティ定義
            
            /// <summary>
            /// ソートの基準となるデータの型を設定・取得します。 
            ///
            /// 作成日：2006/06/06
            /// </summary>
            public AwListViewColumnType ColumnType
            {
                get
                {
                    return _columnType;
                }
                set
                {
                    _columnType = value;
                }
            }

            /// <summary>
            /// ソートの基準となる列番号を取得・設定します。
            ///
            /// 作成日：2006/06/06
            /// </summary>
            public int ColumnIndex
            {
                get
                {
                    return _columnIndex;
                }
                set
                {
                    _columnIndex = value;
                }
            }
            
            /// <summary>
            /// ソート順序を取得・設定します。
            ///
            /// 作成日：2006/06/06
            /// </summary>
            public SortOrder SortOrder
            {
                get
                {
                    return _sortOrder;
                }
                set
                {
                    _sortOrder = value;
                }
            }

            #endregion

            #region Compareメソッド定義
            
            /// <summary>
            /// 比較を行います。
            ///
            /// 作成日：2006/06/06
            /// </summary>
            /// <param name="x">比較対象</param>
            /// <param name="y">比較対象</param>
            /// <returns>-1、0、または1 （符号付き整数）</returns>
            public int Compare(object x, object y)
            {
                // Comparison before the order is applied; it stays 0 when parsing fails.
                int result = 0;

                //比較
                ListViewItem itemX = (ListViewItem)x;
                ListViewItem itemY = (ListViewItem)y;
                // Every branch indexes SubItems by the stored column, so a row with too few
                // sub-items, like an unparsable number or date, ends in the catch and counts as
                // equal.
                try 
                {
                    switch(_columnType)
                    {
                        case AwListViewColumnType.String:
                            // Culture-aware, case-sensitive comparison of the two texts.
                            result = String.Compare(itemX.SubItems[_columnIndex].Text, itemY.SubItems[_columnIndex].Text);
                            break;
                        case AwListViewColumnType.Numeric:
                            // Both texts are parsed as doubles and the sign of their difference is
                            // used, e.g. "10" and "9" give 1, so 9 sorts before 10, unlike a text
                            // comparison.
                            double disparity = Double.Parse(itemX.SubItems[_columnIndex].Text) - Double.Parse(itemY.SubItems[_columnIndex].Text);
                            if(0 < disparity)
                            {
                                result = 1;
                            }
                            else if(disparity < 0)
                            {
                                result = -1;
                            }
                            else
                            {
                                result = 0;
                            }
                            break;
                        case AwListViewColumnType.DateTime:
                            // Both texts are parsed with DateTime.Parse under the current culture
                            // and the resulting times are compared.
                            result = DateTime.Compare(DateTime.Parse(itemX.SubItems[_columnIndex].Text), DateTime.Parse(itemY.SubItems[_columnIndex].Text));
                            break;
                        case AwListViewColumnType.Object:
                            result = _comparer.Compare(itemX.SubItems[_columnIndex].Text, itemY.SubItems[_columnIndex].Text);
                            break;
                    }
                }
                catch
                {
                    result = 0;
                }

                //ソート順序で返却する結果を決定
                if(_sortOrder == SortOrder.Ascending)
                {
                    // Descending negates the result, so 1 becomes -1 and the larger value comes
                    // first; any other order, including None, reports every pair as equal.
                    return result;
                }
                else if(_sortOrder == SortOrder.Descending)
                {
                    return -result;
                }
                else
                {
                    return 0;
                }
            }
            
            #endregion
        }

        #endregion
    }
}
