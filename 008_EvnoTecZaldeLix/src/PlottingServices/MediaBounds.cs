/*
 * A value type holding three 2D points: the page size and the lower-left and upper-right corners
 * of the printable area. Equality is tolerance-based. Both == and != use Tolerance.Global, so two
 * bounds count as equal when each pair of points matches within that tolerance.
 */
using System;
using EvnoTec.ZaldeLix.Geometry;
#pragma warning disable 1591

namespace EvnoTec.ZaldeLix.PlottingServices {
  public struct MediaBounds {

    private Point2d m_PpageSize;
    private Point2d m_PlowerLeftPrintableArea;
    private Point2d m_PupperRightPrintableArea;

    public MediaBounds( Point2d pageSize, Point2d lowerLeftPrintableArea, Point2d upperRightPrintableArea ) {
      m_PpageSize = pageSize;
      m_PlowerLeftPrintableArea = lowerLeftPrintableArea;
      m_PupperRightPrintableArea = upperRightPrintableArea;
    }
    public Point2d PageSize { get { return m_PpageSize; } set { m_PpageSize = value; } }
    public Point2d LowerLeftPrintableArea { get { return m_PlowerLeftPrintableArea; } set { m_PlowerLeftPrintableArea = value; } }
    public Point2d UpperRightPrintableArea { get { return m_PupperRightPrintableArea; } set { m_PupperRightPrintableArea = value; } }
    /// <summary>
    /// A null provider makes string.Format use the current culture. The output takes the form
    /// (page,lowerLeft,upperRight), with each point formatted by its own string conversion.
    /// </summary>
    public string ToString( IFormatProvider provider ) { return string.Format( provider, "({0},{1},{2})", new object[]{ this.m_PpageSize, this.m_PlowerLeftPrintableArea, this.m_PupperRightPrintableArea } ); }
    public override string ToString() { return ToString( null ); }
    /// <summary>
    /// Stops at the first pair of points that differs beyond the tolerance.
    /// </summary>
    public bool IsEqualTo( MediaBounds a, Tolerance tolerance ) {
      return m_PpageSize.IsEqualTo( a.m_PpageSize, tolerance ) &&
        m_PlowerLeftPrintableArea.IsEqualTo( a.m_PlowerLeftPrintableArea, tolerance ) &&
        m_PupperRightPrintableArea.IsEqualTo( a.m_PupperRightPrintableArea, tolerance );
    }
    public bool IsEqualTo( MediaBounds a ) { return IsEqualTo( a, Tolerance.Global ); }
    public static bool operator != ( MediaBounds a, MediaBounds b ) { return ( ( a.IsEqualTo( b, Tolerance.Global ) ) ? 0 : 1 ) != 0; }
    public static bool operator == ( MediaBounds a, MediaBounds b ) { return a.IsEqualTo( b, Tolerance.Global ); }
    public override int GetHashCode() { return base.GetHashCode(); }
  }
}
