/*
 * Internal handler that takes a ResultBuffer of arguments and returns an int.
 */
using EvnoTec.ZaldeLix.DatabaseServices;

internal delegate int LispHandlerInt32(ResultBuffer args);
