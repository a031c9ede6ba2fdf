/*
 * Internal handler that takes a ResultBuffer of arguments and returns a one-byte-marshalled bool.
 */
using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.DatabaseServices;

[return: MarshalAs(UnmanagedType.U1)]
internal delegate bool LispHandlerBoolean(ResultBuffer args);
