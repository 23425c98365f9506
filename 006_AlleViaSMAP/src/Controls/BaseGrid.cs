/*
 * Extends the FlexGrid with a screen-scaled minimum row height, a column-resize hook, and
 * mouse-leave and mouse-move handling that swallows errors. It also counts visible columns and
 * rows, and caches cell styles that differ from a base style only in colour. Size and visibility
 * changes call ResizeCols, which calls the overridable ResizeColsCore only while the grid is
 * visible. SuspendUI and ResumeUI keep a nesting counter around switching Redraw off and on, and
 * raise events at the outermost level. SetExpandAll uses that pair so that expanding or collapsing
 * every tree node redraws only once.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using System.Drawing;
using System.ComponentModel;
using System.Linq;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Controls
{
    /// <summary>
    /// C1FlexGrid 확장
    /// </summary>
    public class BaseGrid : C1.Win.C1FlexGrid.C1FlexGrid
    {

        public BaseGrid()
        {
            // In the designer the constructor stops here, so the screen-ratio scaling is applied
            // only at run time.
            if (LicenseManager.UsageMode == LicenseUsageMode.Designtime)
                return;

            // The minimum row height is 15 scaled by the vertical screen ratio and then truncated;
            // a ratio of 1.5 gives 22.5, which becomes 22.
            Rows.MinSize = (int)(15 * AlleVia.SMAP.Base.Utils.GetScreenRatioY2());
        }

        /// <summary>
        /// 그리드의 컬럼사이즈를 재계산한다.
        /// </summary>
        public void ResizeCols()
        {
            // A hidden grid skips the calculation; OnVisibleChanged calls this method again, so
            // the calculation can run once the grid is shown.
            if (!Visible) return;

            ResizeColsCore();
        }

        /// <summary>
        /// 그리드 컬럼사이즈 재계산 ResizeCols 에서 호출된다.
        /// </summary>
        protected virtual void ResizeColsCore() { }

        protected override void OnMouseLeave(EventArgs e)
        {
            // Any exception from the base mouse-leave handling is caught and discarded, so it
            // never reaches the caller.
            try
            {
                base.OnMouseLeave(e);
            }
            catch (Exception) { }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            // Any exception from the base mouse-move handling is caught and discarded in the same
            // way.
            try
            {
                base.OnMouseMove(e);
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Adds WidthDisplay over every entry in Cols, fixed columns included, with no check on
        /// Visible.
        /// </summary>
        public int ColsDisplayWidth
        {
            get
            {
                int iRet = 0;
                foreach (C1.Win.C1FlexGrid.Column col in Cols)
                {
                    iRet += col.WidthDisplay;
                }

                return iRet;
            }
        }

        public int LastDisplayCol
        {
            get
            {
                int iRet = 0;

                // Scans backward from the last column and stops at the first visible one; if no
                // column is visible, or there are none, the result is -1.
                iRet = Cols.Count - 1;
                for (; iRet >= 0; iRet--)
                {
                    if (Cols[iRet].Visible) break;
                }

                return iRet;
            }
        }

        public int VisibleColCount
        {
            get
            {
                int iCnt = 0;

                // Fixed columns are counted too whenever they are visible.
                foreach (Column col in Cols)
                {
                    if (col.Visible) iCnt++;
                }

                return iCnt;
            }
        }

        /// <summary>
        /// 사이즈변경 이벤트
        /// </summary>
        bool static_OnSizeChanged_isSizing;
        protected override void OnSizeChanged(EventArgs e)
        {
            // While ResizeCols is running, a nested size change returns here at once, and the base
            // handler is not called for it either.
            if (static_OnSizeChanged_isSizing) return;

            static_OnSizeChanged_isSizing = true;

            ResizeCols();

            static_OnSizeChanged_isSizing = false;

            // The base handler runs after the flag is cleared, so SizeChanged subscribers see the
            // widths already recalculated.
            base.OnSizeChanged(e);
        }

        protected override void OnVisibleChanged(EventArgs e)
        {
            ResizeCols();

            base.OnVisibleChanged(e);
        }

        //콤보를 사용시 입력버튼의 사이즈도 함께 고려해줘야하 값에 여유를 준다.

        protected string[] mSortComboCols;

        /// <summary>
        /// The setter sorts the given array in place, because AutoSizeCol looks names up with a
        /// binary search, which needs sorted order; null turns the extra width off.
        /// </summary>
        [DefaultValue(typeof(string[]), null)]
        public string[] ComboColumns
        {
            get
            {
                return mSortComboCols;
            }
            set
            {
                mSortComboCols = value;
                if (value == null) return;

                Array.Sort(mSortComboCols);
            }
        }

        public override void AutoSizeCol(int col)
        {
            base.AutoSizeCol(col);

            // Columns whose Name is in the sorted list get 12 extra pixels scaled by the
            // horizontal ratio; a ratio of 1.25 adds 15.
            if (mSortComboCols != null && Array.BinarySearch(mSortComboCols, Cols[col].Name) >= 0)
                Cols[col].WidthDisplay += Convert.ToInt32(12 * AlleVia.SMAP.Base.Utils.GetScreenRatioX());
        }

        #region 확장 및 축소 전체

        /// <summary>
        /// 트리에서 모든 노드 펼침
        /// </summary>
        public void ExpandAllNodes()
        {
            SetExpandAll(true);
        }

        /// <summary>
        /// 트리에서 모든 노드 접기
        /// </summary>
        public void CollapseAllNodes()
        {
            SetExpandAll(false);
        }

        protected void SetExpandAll(bool expanded)
        {
            // The wait cursor and the suspension are both undone in the finally block, so they are
            // reset even if expanding a node throws.
            this.Cursor = Cursors.WaitCursor;

            SuspendUI();
            try
            {
                // Only rows below the fixed header that are tree nodes are touched; ordinary data
                // rows are skipped.
                for (int idx = Rows.Fixed; idx < Rows.Count; idx++)
                {
                    Row r = Rows[idx];
                    if (!r.IsNode) continue;
                    r.Node.Expanded = expanded;
                }
            }
            finally
            {
                // Passing false removes only one level of suspension, so a suspension the caller
                // already holds stays in effect.
                ResumeUI(false);
                this.Cursor = Cursors.Default;
            }
        }

        #endregion

        #region GetVisibleRows

        public IEnumerable<int> GetVisibleRows()
        {
            // Returns the indexes of visible non-fixed rows in ascending order; derived grids can
            // change the selection by overriding GetVisibleRowsCore.
            return GetVisibleRowsCore();
        }

        protected virtual List<int> GetVisibleRowsCore()
        {
            List<int> lRet = new List<int>();

            for (int i = Rows.Fixed; i <= Rows.Count - 1; i++)
            {
                if (!Rows[i].Visible) continue;

                lRet.Add(i);
            }

            return lRet;
        }
        #endregion

        #region SuspendUI_ResumeUI
        /// <summary>
        /// Nesting depth of SuspendUI calls; zero means drawing is not suspended.
        /// </summary>
        int suspendCnt;
        /// <summary>
        /// SuspendUI() 이벤트
        /// </summary>
        public event EventHandler BeforeUISuspended;
        /// <summary>
        /// SuspendUI() 이벤트
        /// </summary>
        public event EventHandler AfterUISuspended;
        /// <summary>
        /// ResumeUI() 이벤트
        /// </summary>
        public event EventHandler BeforeUIResumed;
        /// <summary>
        /// ResumeUI() 이벤트
        /// </summary>
        public event EventHandler AfterUIResumed;

        /// <summary>
        /// UI 관련 변경을 보류한다.
        /// 별도의 갱신루틴을 돌 수 있도록 이벤트를 발생시킨다.
        /// </summary>
        public void SuspendUI()
        {
            // A nested call only deepens the count; the events and SuspendUICore run only on the
            // step from 0 to 1.
            if (suspendCnt != 0)
            {
                suspendCnt++;
                return;
            }

            // The before event fires while the count is still 0, so IsSuspendedUI is false inside
            // its handlers.
            OnBeforeUISuspended(new EventArgs());

            suspendCnt += 1;
            SuspendUICore();

            OnAfterUISuspended(new EventArgs());
        }

        /// <summary>
        /// UI 관련 변경허용.
        /// </summary>
        public void ResumeUI(bool clearPendings)
        {
            // Extra resume calls are ignored, so the count never goes below zero.
            if (suspendCnt <= 0) return;

            // With clearPendings, depth 3 drops straight to 1 and this call resumes; without it,
            // depth 3 becomes 2 and the method returns.
            if (clearPendings)
            {
                suspendCnt = 1;
            }

            if (suspendCnt > 1)
            {
                suspendCnt -= 1;
                return;
            }

            // BeforeUIResumed handlers still see the grid suspended, and AfterUIResumed runs after
            // Redraw is restored.
            OnBeforeUIResumed(new EventArgs());

            suspendCnt -= 1;
            ResumeUICore();

            OnAfterUIResumed(new EventArgs());
        }

        public bool IsSuspendedUI
        {
            get
            {
                return (suspendCnt > 0);
            }
        }

        /// <summary>
        /// Holds the Redraw value found at the outermost suspend, so resuming restores it rather
        /// than forcing it to true.
        /// </summary>
        bool resumeRedraw;
        protected virtual void SuspendUICore()
        {
            resumeRedraw = Redraw;
            Redraw = false;
        }

        protected virtual void ResumeUICore()
        {
            Redraw = resumeRedraw;
        }

        protected virtual void OnBeforeUISuspended(EventArgs e)
        {
            BeforeUISuspended?.Invoke(this, e);
        }

        protected virtual void OnAfterUISuspended(EventArgs e)
        {
            AfterUISuspended?.Invoke(this, e);
        }

        protected virtual void OnBeforeUIResumed(EventArgs e)
        {
            BeforeUIResumed?.Invoke(this, e);
        }

        protected virtual void OnAfterUIResumed(EventArgs e)
        {
            AfterUIResumed?.Invoke(this, e);
        }
        #endregion

        #region CelStyle Custom
        /// <summary>
        /// 셀의 스타일을 마킹
        /// </summary>
        /// <param name="baseStyle">기본 설정 값</param>
        /// <param name="backColor">배경색</param>
        /// <returns>배경색이 변경된 스타일</returns>
        protected CellStyle GetMixedStyle(CellStyle baseStyle, Color backColor)
        {
            return GetMixedStyle(baseStyle, backColor, Color.Empty);
        }

        /// <summary>
        /// 셀의 스타일을 마킹
        /// </summary>
        /// <param name="baseStyle">기본 설정 값</param>
        /// <param name="backColor">배경색</param>
        /// <param name="foreColor">폰트색</param>
        /// <returns>배경색이 변경된 스타일</returns>
        protected CellStyle GetMixedStyle(CellStyle baseStyle, Color backColor, Color foreColor)
        {
            // The cache is created on first use; a null base style returns null before any name is
            // built.
            if(static_GetMixedStyle_dcStyles == null) static_GetMixedStyle_dcStyles = new Dictionary<string, CellStyle>();

            if (baseStyle == null) return null;
            // The key is the base name plus "_back" and an optional "_fore"; a foreground-only
            // colour uses a double underscore, so "Normal__Red" (foreground) differs from
            // "Normal_Red" (background).
            string sName = baseStyle.Name;
            if (!backColor.IsEmpty)
            {
                sName += "_" + backColor.Name;

                if (!foreColor.IsEmpty)
                    sName += "_" + foreColor.Name;
            }
            else if (!foreColor.IsEmpty)
                sName += "__" + foreColor.Name;
            // A cache hit returns the same CellStyle instance each time.
            if (static_GetMixedStyle_dcStyles.ContainsKey(sName))
                return static_GetMixedStyle_dcStyles[sName];

            CellStyle cs = null;
            // A style already in Styles under this name is reused as it is, without its colours
            // being applied again.
            if (Styles.Contains(sName))
                cs = Styles[sName];
            else
            {
                // A new named style is built from baseStyle, and then only the non-empty colours
                // are overridden.
                cs = Styles.Add(sName, baseStyle);
                if (!backColor.IsEmpty)
                    cs.BackColor = backColor;
                if (!foreColor.IsEmpty)
                    cs.ForeColor = foreColor;
            }
            static_GetMixedStyle_dcStyles.Add(sName, cs);

            return cs;
        }
        /// <summary>
        /// Filled by GetMixedStyle with one entry per distinct name and colour combination; nothing
        /// in this class removes entries.
        /// </summary>
        Dictionary<string, CellStyle> static_GetMixedStyle_dcStyles;
        #endregion

    }
}
