/*
 * Internal handler that takes a ResultBuffer of arguments and returns a TypedValue.
 */
using EvnoTec.ZaldeLix.DatabaseServices;

internal delegate TypedValue LispHandlerTypedValue(ResultBuffer args);
