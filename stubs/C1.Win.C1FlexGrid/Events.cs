// Stand-in for the ComponentOne C1FlexGrid library (C1.Win.C1FlexGrid): event arguments and handlers.
using System;
using System.ComponentModel;

namespace C1.Win.C1FlexGrid
{
    public delegate void RowColEventHandler(object sender, RowColEventArgs e);
    public delegate void RangeEventHandler(object sender, RangeEventArgs e);
    public delegate void SortColEventHandler(object sender, SortColEventArgs e);

    /// <summary>A cell (row and column) an event is about; Cancel stops the action where it can be stopped.</summary>
    public class RowColEventArgs : CancelEventArgs
    {
        public RowColEventArgs(int row, int col) { Row = row; Col = col; }
        public int Row { get; }
        public int Col { get; }
    }

    public class ValidateEditEventArgs : RowColEventArgs
    {
        public ValidateEditEventArgs(int row, int col) : base(row, col) { }
    }

    /// <summary>The selection before and after a change.</summary>
    public class RangeEventArgs : CancelEventArgs
    {
        public RangeEventArgs(CellRange oldRange, CellRange newRange) { OldRange = oldRange; NewRange = newRange; }
        public CellRange OldRange { get; }
        public CellRange NewRange { get; }
    }

    public class SortColEventArgs : CancelEventArgs
    {
        public SortColEventArgs(int col) { Col = col; }
        public int Col { get; }
    }

    /// <summary>A block of cells from (r1, c1) to (r2, c2).</summary>
    public struct CellRange
    {
        public int r1, c1, r2, c2;
        readonly C1FlexGrid grid;
        internal CellRange(C1FlexGrid grid, int r1, int c1, int r2, int c2) { this.grid = grid; this.r1 = r1; this.c1 = c1; this.r2 = r2; this.c2 = c2; }

        /// <summary>True when the range belongs to a grid and all its rows and columns exist there.</summary>
        public bool IsValid => grid != null && grid.IsCellValid(r1, c1) && grid.IsCellValid(r2, c2);
        public int TopRow => Math.Min(r1, r2);
        public int BottomRow => Math.Max(r1, r2);
        public int LeftCol => Math.Min(c1, c2);
        public int RightCol => Math.Max(c1, c2);
        public bool Contains(int row, int col) => row >= TopRow && row <= BottomRow && col >= LeftCol && col <= RightCol;
    }
}
