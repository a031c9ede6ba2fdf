// Stand-in for the native types the CUIX module's declarations name: Win32 handles, the CAD's UI style interfaces and the C++ library's containers (std).
namespace std
{
    /// <summary>A container base that tracks no iterators.</summary>
    public struct _Container_base0
    {
    }

    /// <summary>A C++ exception: the message it was made with, not owned.</summary>
    public unsafe struct exception
    {
        public sbyte* What;
    }

    /// <summary>vector&lt;wchar_t*&gt;: first, last and end pointers, then its allocator.</summary>
    public struct StringVector
    {
    }

    /// <summary>allocator&lt;wchar_t*&gt;.</summary>
    public struct StringAllocator
    {
    }

    /// <summary>vector of menu item pointers: first, last and end pointers, then its allocator.</summary>
    public struct ItemVector
    {
    }

    /// <summary>allocator of menu item pointers.</summary>
    public struct ItemAllocator
    {
    }
}

public struct HDC__
{
}

public struct HWND__
{
}

public struct IZwUiStyleManager
{
}

public struct IZwUiStyleItem
{
}
