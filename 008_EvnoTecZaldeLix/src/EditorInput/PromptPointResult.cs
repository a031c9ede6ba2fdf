/*
 * Carries the outcome of a point prompt: the status and string result kept by the base class plus
 * a 3D point. The native-style constructor reads the point only for status 5100; the other
 * constructor and SetValue store a managed point directly.
 */
using System;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;
using Zcad;

namespace EvnoTec.ZaldeLix.EditorInput
{
  public sealed class PromptPointResult : PromptResult
  {
    /// <summary>
    /// pt is read as three consecutive doubles x, y, z only for status 5100; for other codes Value
    /// stays the default point.
    /// </summary>
    internal unsafe PromptPointResult( int retcode, string stringResult, double* pt ) : base( retcode, stringResult )
    {
      if (retcode == 5100)
      {
        Point3d newPoint = new Point3d(*pt, *(pt + 1), *(pt + 2));
        mRetPoint = newPoint;
      }
    }

    internal PromptPointResult( PromptStatus status, string result, Point3d value )
      : base( status, result )
    {
      mRetPoint = value;
    }

    internal override void SetValue( object value )
    {
      mRetPoint = (Point3d)value;
    }

    public string ToString( IFormatProvider provider )
    {
      // Formats as "(base text,point)"; a null provider, as passed by ToString(), uses the current
      // culture.
      return string.Format( provider, "({0},{1})", base.ToString( provider ), mRetPoint );
    }

    public sealed override string ToString()
    {
      return ToString( null );
    }

    public EvnoTec.ZaldeLix.Geometry.Point3d Value
    {
        get
        {
            return mRetPoint;
        }
    }

    private EvnoTec.ZaldeLix.Geometry.Point3d mRetPoint;
  }
}
