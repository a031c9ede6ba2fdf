/*
 * Internal handler that takes a ResultBuffer of arguments and returns an ObjectId.
 */
using EvnoTec.ZaldeLix.DatabaseServices;

internal delegate ObjectId LispHandlerObjectId(ResultBuffer args);
