// Stands in for the C/C++ runtime that the API's native helpers call (not rebuilt here): heap blocks,
// the bounds-checked copies, and the string object (one owned wide buffer) of ATL and the CAD.
using System;
using System.Runtime.InteropServices;

namespace ZaldeLix.Host
{
    public static unsafe class CRuntime
    {
        private const int EINVAL = 22;
        private const int ERANGE = 34;

        private static readonly char* s_empty = (char*)malloc(sizeof(char));

        /// <summary>
        /// operator new, new[] and malloc: a zeroed block, or null when it cannot be had (more than
        /// 2 GB is never granted, as in the 32-bit process the helpers were written for).
        /// </summary>
        public static void* malloc(uint size)
        {
            if (size > int.MaxValue)
                return null;
            byte* block;
            try
            {
                block = (byte*)Marshal.AllocHGlobal((int)Math.Max(size, 1u));
            }
            catch (OutOfMemoryException)
            {
                return null;
            }
            for (uint i = 0; i < size; i++)
                block[i] = 0;
            return block;
        }

        public static void free(void* block)
        {
            if (block != null)
                Marshal.FreeHGlobal((IntPtr)block);
        }

        public static int memcpy_s(void* dest, uint destSize, void* src, uint count)
        {
            if (count == 0)
                return 0;
            if (dest == null)
                return EINVAL;
            if (src == null || destSize < count)
            {
                for (uint i = 0; i < destSize; i++)
                    ((byte*)dest)[i] = 0;
                return src == null ? EINVAL : ERANGE;
            }
            Buffer.MemoryCopy(src, dest, destSize, count);
            return 0;
        }

        public static int memmove_s(void* dest, uint destSize, void* src, uint count)
        {
            if (count == 0)
                return 0;
            if (dest == null || src == null)
                return EINVAL;
            if (destSize < count)
                return ERANGE;
            Buffer.MemoryCopy(src, dest, destSize, count);
            return 0;
        }

        public static int wcscpy_s(char* dest, uint destSize, char* src)
        {
            if (dest == null || destSize == 0)
                return EINVAL;
            if (src == null)
            {
                *dest = '\0';
                return EINVAL;
            }
            for (uint i = 0; i < destSize; i++)
            {
                if ((dest[i] = src[i]) == '\0')
                    return 0;
            }
            *dest = '\0';
            return ERANGE;
        }

        /// <summary>A string object's slot holds its own zero-terminated buffer, or null while empty.</summary>
        public static void StringInit(char** str)
        {
            *str = null;
        }

        public static void StringFree(char** str)
        {
            free(*str);
            *str = null;
        }

        public static char* StringChars(char** str)
        {
            return *str != null ? *str : s_empty;
        }

        public static void StringAssign(char** str, char* text)
        {
            if (text == *str)
                return;
            char* copy = null;
            if (text != null && *text != '\0')
            {
                uint length = 0;
                while (text[length] != '\0')
                    length++;
                copy = (char*)malloc((length + 1) * sizeof(char));
                if (copy == null)
                    throw new OutOfMemoryException();
                Buffer.MemoryCopy(text, copy, (length + 1) * sizeof(char), length * sizeof(char));
            }
            free(*str);
            *str = copy;
        }
    }
}
