/*
 * Internal handler that takes a ResultBuffer of arguments and returns nothing.
 */
using EvnoTec.ZaldeLix.DatabaseServices;

internal delegate void LispHandlerVoid(ResultBuffer args);
