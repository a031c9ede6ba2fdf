/*
 * Internal handler that takes a ResultBuffer of arguments and returns a Point3d.
 */
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;

internal delegate Point3d LispHandlerPoint3d(ResultBuffer args);
