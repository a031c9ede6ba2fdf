/*
 * Contract for a named, hierarchical settings section that must be disposed. Each section holds
 * named properties and named subsections, which are created, opened, tested, and deleted by name.
 * Properties are read with a caller-supplied fallback value and written as untyped objects.
 * IsReadOnly reports whether the section accepts changes.
 */
using System;
using EvnoTec.ZaldeLix.Runtime;
using System.Runtime.InteropServices;

namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public interface IConfigurationSection : IDisposable
    {
        IConfigurationSection CreateSubsection(string name);

        /// <summary>
        /// U1 marshals this bool as a single byte when the call crosses into native code.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        bool Contains(string name);

        void Delete(string name);

        /// <summary>
        /// Close sits beside the inherited Dispose, so callers can end a section either way.
        /// </summary>
        void Close();

        [return: MarshalAs(UnmanagedType.U1)]
        bool ContainsSubsection(string name);

        void DeleteSubsection(string name);

        IConfigurationSection OpenSubsection(string name);

        /// <summary>
        /// Callers pass a fallback value along with the property name; both the value and the
        /// result are untyped objects.
        /// </summary>
        object ReadProperty(string name, object defaultValue);

        void WriteProperty(string name, object value);

        /// <summary>
        /// The getter's bool is also marshalled as one byte.
        /// </summary>
        bool IsReadOnly
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get;
        }
    }

}
