/*
 * Internal handler that takes a ResultBuffer of arguments and returns a double.
 */
using EvnoTec.ZaldeLix.DatabaseServices;

internal delegate double LispHandlerDouble(ResultBuffer args);
