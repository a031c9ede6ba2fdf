/*
 * Keeps one native registry key handle per section. The constructor opens or creates that key.
 * Subsection methods open, create, probe or delete child keys and wrap any new handle in a new
 * section. Property methods query, set or delete values of the key. Writes, and creating or
 * deleting subsections, check the read-only flag first; reading, probing and opening do not.
 * ReadProperty decodes by the stored value's type, then converts the result toward the default
 * value's type.
 */
using System;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using EvnoTec.ZaldeLix.ApplicationServices;

/// <summary>
/// A configuration section is a registry key: properties are its values, subsections its subkeys.
/// Text is kept as a string value, whole numbers and flags as a number, any other serializable
/// value (a Rectangle, say) as its serialized bytes.
/// </summary>
internal sealed partial class ConfigurationSectionOnRegistry
{
    public unsafe ConfigurationSectionOnRegistry(int hive, string subKey, bool readOnly)
    {
        HKEY__* key;
        fixed (char* name = subKey)
        {
            // A nonzero answer throws before any field is set, so a constructed section always
            // holds a handle; the readOnly flag goes to the create call itself.
            if (Module1.RegCreateKeyExW((HKEY__*)hive, name, readOnly, &key) != 0)
                throw new InvalidOperationException("Cannot open the configuration section " + subKey);
        }
        this.mhKey = key;
        this.mRdOnly = readOnly;
    }

    public unsafe IConfigurationSection CreateSubsection(string name)
    {
        this.throwErrorIfReadOnly();
        HKEY__* key;
        fixed (char* n = name)
        {
            if (Module1.RegCreateKeyExW(this.mhKey, n, false, &key) != 0)
                throw new InvalidOperationException("Cannot create the subsection " + name);
        }
        // The new section is always writable, whatever access the call asked for.
        return new ConfigurationSectionOnRegistry(key, false);
    }

    /// <summary>Opens a subsection with this section's access; null when there is none.</summary>
    public unsafe IConfigurationSection OpenSubsection(string name)
    {
        HKEY__* key;
        fixed (char* n = name)
        {
            // Any nonzero answer gives null, so a denied open looks the same as a missing
            // subsection.
            if (Module1.RegOpenKeyExW(this.mhKey, n, this.mRdOnly, &key) != 0)
                return null;
        }
        return new ConfigurationSectionOnRegistry(key, this.mRdOnly);
    }

    public unsafe bool ContainsSubsection(string name)
    {
        HKEY__* key;
        fixed (char* n = name)
        {
            // The key is opened read-only just to test that it exists, and is closed at once so no
            // handle stays open.
            if (Module1.RegOpenKeyExW(this.mhKey, n, true, &key) != 0)
                return false;
        }
        Module1.RegCloseKey(key);
        return true;
    }

    public unsafe void DeleteSubsection(string name)
    {
        this.throwErrorIfReadOnly();
        // Deletes the subkey and all of its descendants; the answer is ignored, so a missing name
        // does not throw.
        fixed (char* n = name)
            Module1.RegDeleteTreeW(this.mhKey, n);
    }

    public unsafe bool Contains(string name)
    {
        int type, size = 0;
        // A null buffer with size 0 asks only for the type and size; a zero answer means the value
        // exists.
        fixed (char* n = name)
            return Module1.RegQueryValueExW(this.mhKey, n, &type, null, &size) == 0;
    }

    public unsafe void Delete(string name)
    {
        this.throwErrorIfReadOnly();
        // The answer is ignored, so deleting an absent value is silent.
        fixed (char* n = name)
            Module1.RegDeleteValueW(this.mhKey, n);
    }

    /// <summary>The stored value, in the default value's type when one is given; the default when absent.</summary>
    public unsafe object ReadProperty(string name, object defaultValue)
    {
        int type, size = 0;
        fixed (char* n = name)
        {
            // The first query only sizes the buffer, and the second fills it.
            if (Module1.RegQueryValueExW(this.mhKey, n, &type, null, &size) != 0)
                return defaultValue;
            byte[] data = new byte[size];
            fixed (byte* d = data)
            {
                if (Module1.RegQueryValueExW(this.mhKey, n, &type, d, &size) != 0)
                    return defaultValue;
            }
            object value;
            // Type 1 is read as UTF-16 with trailing nulls trimmed; the stored "ab" plus its
            // terminator (6 bytes) gives "ab".
            if (type == 1)
                value = System.Text.Encoding.Unicode.GetString(data, 0, size).TrimEnd('\0');
            else if (type == 4)
                value = BitConverter.ToInt32(data, 0);
            else
                value = new BinaryFormatter().Deserialize(new MemoryStream(data, 0, size));
            // Writing true stores the number 1. Reading it back with a default of false finds an
            // int, which is not a bool but is IConvertible, so Convert.ChangeType turns 1 into
            // true. An enum default rebuilds the enum from its stored number. A null default
            // returns the raw value.
            if (defaultValue is Enum && value is int)
                value = Enum.ToObject(defaultValue.GetType(), value);
            else if (defaultValue != null && !(defaultValue.GetType().IsInstanceOfType(value)) && value is IConvertible)
                value = Convert.ChangeType(value, defaultValue.GetType(), System.Globalization.CultureInfo.InvariantCulture);
            return value;
        }
    }

    public unsafe void WriteProperty(string name, object value)
    {
        this.throwErrorIfReadOnly();
        int type;
        byte[] data;
        if (value is string)
        {
            type = 1;
            // The terminator is part of the data, so "ab" is written as 6 bytes.
            data = System.Text.Encoding.Unicode.GetBytes((string)value + "\0");
        }
        else if (value is int || value is bool || value is short || value is Enum)
        {
            type = 4;
            // Bools become 0 or 1, shorts are widened, and enums are stored as their integer
            // value.
            data = BitConverter.GetBytes(Convert.ToInt32(value, System.Globalization.CultureInfo.InvariantCulture));
        }
        else
        {
            type = 3;
            MemoryStream stream = new MemoryStream();
            // Anything else must be serializable, or Serialize throws before the registry is
            // touched.
            new BinaryFormatter().Serialize(stream, value);
            data = stream.ToArray();
        }
        fixed (char* n = name)
        fixed (byte* d = data)
            Module1.RegSetValueExW(this.mhKey, n, type, d, data.Length);
    }
}
