/*
 * Internal handler that takes a ResultBuffer of arguments and returns an untyped object.
 */
using EvnoTec.ZaldeLix.DatabaseServices;

internal delegate object LispHandlerObject(ResultBuffer args);
