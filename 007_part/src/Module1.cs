/*
 * Bridges a native caller to managed CUI objects. One group of helpers stands in for C runtime
 * calls (allocation, copying, wide-string comparison and exceptions) over
 * Marshal.AllocHGlobal-style memory. Other functions read and write menu item fields at fixed
 * pointer slots. Database and manager wrappers reach their managed objects through GCHandle values
 * stored as 32-bit integers inside native structs, so each Root helper set must run Init or Copy
 * first, then Assign, then Value or Target, and Free last. Strings cross as null-terminated
 * UTF-16, and name lists come back as one malloc'd buffer per entry, which the caller then owns.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;
using System.Windows.Interop;
using ZcUd;
using ZcadClassicCUI;

internal partial class Module1
{
    [SuppressUnmanagedCodeSecurity]
    internal static unsafe void ContainerOrphanAll(std._Container_base0* p0)
    {
        // A _Container_base0 tracks no iterators, so none is orphaned.
    }

    [SuppressUnmanagedCodeSecurity]
    internal static unsafe void* @new(uint p0) => AllocZeroed(p0);

    [SuppressUnmanagedCodeSecurity]
    internal static unsafe void delete(void* p0) => Marshal.FreeHGlobal((IntPtr)p0);

    [SuppressUnmanagedCodeSecurity]
    internal static unsafe void NativeRelease(void* p0) => Marshal.FreeHGlobal((IntPtr)p0);

    [SuppressUnmanagedCodeSecurity]
    internal static unsafe void* malloc(uint p0) => AllocZeroed(p0);

    [SuppressUnmanagedCodeSecurity]
    internal static unsafe void free(void* p0) => Marshal.FreeHGlobal((IntPtr)p0);

    [SuppressUnmanagedCodeSecurity]
    internal static unsafe void* NativeAllocate(uint p0) => AllocZeroed(p0);

    /// <summary>
    /// Copies p2 bytes from p1 to p0 and returns p0, as C memmove does. p2 is also passed as the
    /// destination size, so the caller must guarantee that p0 has room for p2 bytes.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    internal static unsafe void* memmove(void* p0, void* p1, uint p2)
    {
        Buffer.MemoryCopy(p1, p0, p2, p2);
        return p0;
    }

    /// <summary>
    /// Builds the message from a null-terminated 8-bit string. Both throw helpers always throw, so
    /// a call to them never returns to the caller.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    internal static unsafe void ThrowLengthError(sbyte* p0) => throw new InvalidOperationException(new string(p0));

    [SuppressUnmanagedCodeSecurity]
    internal static unsafe void ThrowOutOfRange(sbyte* p0) => throw new ArgumentOutOfRangeException(null, new string(p0));

    /// <summary>
    /// Copies the whole struct, so both exceptions then share the same What pointer and no text is
    /// duplicated.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    internal static unsafe std.exception* ExceptionConstruct(std.exception* p0, std.exception* p1)
    {
        *p0 = *p1;
        return p0;
    }

    /// <summary>
    /// Stores the pointer held in *p1 as What, without copying the characters, so the text must
    /// outlive the exception.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    internal static unsafe std.exception* ExceptionConstruct(std.exception* p0, sbyte** p1)
    {
        p0->What = *p1;
        return p0;
    }

    /// <summary>
    /// Clears What without freeing it, because the exception never owned the text it points at.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    internal static unsafe void ExceptionDestruct(std.exception* p0)
    {
        p0->What = null;
    }

    /// <summary>
    /// Both arguments must be non-null and null-terminated. The result is the sign of an ordinal
    /// case-insensitive comparison, with 0 when the strings are equal, as in the C routine of the
    /// same name.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    internal static unsafe int _wcsicmp(char* p0, char* p1) => string.Compare(new string(p0), new string(p1), StringComparison.OrdinalIgnoreCase);

    /// <summary>
    /// Appends at most p2 characters of p1 to the end of p0 and always writes a terminator. For p0
    /// "ab", p1 "cde" and p2 2, the result is "abcd". p0 must have room for its own text, up to p2
    /// more characters and the terminator.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    internal static unsafe char* wcsncat(char* p0, char* p1, uint p2)
    {
        char* end = p0;
        while (*end != 0)
        {
            end++;
        }
        for (uint index = 0u; index < p2 && p1[index] != 0; index++)
        {
            *end++ = p1[index];
        }
        *end = '\0';
        return p0;
    }

    /// <summary>
    /// Compares at most p2 characters of each string, ignoring case. For "ABCx" against "abcy" with
    /// p2 3, the result is 0. A p2 above int.MaxValue turns negative in the cast.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    internal static unsafe int _wcsnicmp(char* p0, char* p1, uint p2) => string.Compare(new string(p0), 0, new string(p1), 0, (int)p2, StringComparison.OrdinalIgnoreCase);

    /// <summary>
    /// Win32 GDI query of a device capability index for the given device context.
    /// </summary>
    [DllImport("gdi32.dll", CallingConvention = CallingConvention.StdCall, EntryPoint = "GetDeviceCaps", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int GetDeviceCaps(HDC__* p0, int p1);

    /// <summary>
    /// The functions imported from the host executable use the cdecl convention, and the Win32 ones
    /// use stdcall. This one releases the style manager that zcusGetUiStyleManager hands out.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [DllImport("zaldelix.exe", CallingConvention = CallingConvention.Cdecl, EntryPoint = "zcusReleaseUiStyleManager", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void zcusReleaseUiStyleManager();

    /// <summary>
    /// Fills p0 with up to p1 characters of the program path. The returned count comes from the
    /// export itself.
    /// </summary>
    [DllImport("zaldelix.exe", CallingConvention = CallingConvention.Cdecl, EntryPoint = "GetProgramPath", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe uint GetProgramPath(char* p0, uint p1);

    [DllImport("user32.dll", CallingConvention = CallingConvention.StdCall, EntryPoint = "GetDC", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe HDC__* GetDC(HWND__* p0);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("zaldelix.exe", CallingConvention = CallingConvention.Cdecl, EntryPoint = "GetCurrentLanguageShortName", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe char* GetCurrentLanguageShortName();

    [MethodImpl(MethodImplOptions.Unmanaged)]
    [DllImport("zaldelix.exe", CallingConvention = CallingConvention.Cdecl, EntryPoint = "zcusGetUiStyleManager", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe IZwUiStyleManager* zcusGetUiStyleManager();

    /// <summary>
    /// Load hook that always reports success, marshalled as a one-byte bool.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool zcrxDelegatedLoadEntry()
    {
		return true;
	}

    internal static void zcrxDelegatedUnloadEntry()
    {
	}

    /// <summary>
    /// Two-pointer delete that frees nothing. The allocator construct helpers call it only when
    /// their copy step fails, and it leaves the destination memory with its owner.
    /// </summary>
    internal unsafe static void delete(void* p, void* r)
    {
	}

    /// <summary>
    /// Copies str into pStrBuf and returns 1, or returns 0 and leaves the buffer untouched.
    /// nBufSize counts chars including the terminator, so "abc" needs nBufSize of at least 4:
    /// length 3 passes the length-versus-size check, and 4 chars are written. Null buffer,
    /// non-positive size, null string and a string that does not fit all return 0.
    /// </summary>
    internal unsafe static int CopyStringToBuffer(char* pStrBuf, int nBufSize, string str)
    {
		if (pStrBuf != null && nBufSize > 0)
		{
			if (str == null)
			{
				return 0;
			}
			if (str.Length >= nBufSize)
			{
				return 0;
			}
			// The string goes through a temporary HGlobal copy, which is released once the copy
			// loop reaches the terminator.
			IntPtr hGlobal = Marshal.StringToHGlobalUni(str);
			if (IntPtr.Zero == hGlobal)
			{
				return 0;
			}
			char* source = (char*)hGlobal.ToPointer();
			if (source == null)
			{
				return 0;
			}
			char* target = pStrBuf;
			short ch;
			// Copies one UTF-16 unit at a time, and the terminator is copied too before the loop
			// stops.
			do
			{
				ch = *(short*)source;
				*(short*)target = ch;
				source++;
				target++;
			}
			while (ch != 0);
			Marshal.FreeHGlobal(hGlobal);
			return 1;
		}
		return 0;
	}

    /// <summary>
    /// A null pointer and an empty string both give "" rather than null, so callers can pass the
    /// result straight on to managed APIs.
    /// </summary>
    internal unsafe static string PtrToString(char* pStr)
    {
		if (pStr != null && *(ushort*)pStr != 0)
		{
			return Marshal.PtrToStringUni((IntPtr)(void*)pStr);
		}
		return "";
	}

    /// <summary>
    /// Runs the item teardown (MenuItemDestruct) before delete, so the item releases what it holds
    /// before its own memory goes.
    /// </summary>
    internal unsafe static void Database_ReleaseMenuItem(ZcadCuixInterOpDatabase* p, IZcadClassicInterOpMenuItem* pInterOpObj)
    {
		if (pInterOpObj != null)
		{
			MenuItemDestruct((ZcadClassicMenuItemInterOp*)pInterOpObj);
			delete((void*)pInterOpObj);
		}
	}

    /// <summary>
    /// The match is exact and case-sensitive: "top" gives Top, but "Top" gives Unknown. Null input
    /// and any unlisted text both give Unknown.
    /// </summary>
    internal unsafe static eClassicUiOrient Database_ParseToolbarOrient(ZcadCuixInterOpDatabase* p, string strToolBarOrient)
    {
        if (strToolBarOrient == null)
        {
            return eClassicUiOrient.Unknown;
        }

        eClassicUiOrient result;
        if (strToolBarOrient.Equals("top"))
        {
            result = eClassicUiOrient.Top;
        }
        else if (strToolBarOrient.Equals("bottom"))
        {
            result = eClassicUiOrient.Bottom;
        }
        else if (strToolBarOrient.Equals("left"))
        {
            result = eClassicUiOrient.Left;
        }
        else if (strToolBarOrient.Equals("right"))
        {
            result = eClassicUiOrient.Right;
        }
        else
        {
            result = strToolBarOrient.Equals("floating") ? eClassicUiOrient.Floating : eClassicUiOrient.Unknown;
        }
        return result;
    }

    /// <summary>
    /// Each control name must match exactly, case included. Null input or any other text gives
    /// None.
    /// </summary>
    internal unsafe static eClassicUiControl Database_ParseControlType(ZcadCuixInterOpDatabase* p, string strControl)
    {
        if (strControl == null)
        {
            return eClassicUiControl.None;
        }

        eClassicUiControl result;
        if (strControl.Equals("LineTypeControl"))
        {
            result = eClassicUiControl.LineTypeControl;
        }
        else if (strControl.Equals("LineWeightControl"))
        {
            result = eClassicUiControl.LineWeightControl;
        }
        else if (strControl.Equals("PlotStyleControl"))
        {
            result = eClassicUiControl.PlotStyleControl;
        }
        else if (strControl.Equals("LayerControl"))
        {
            result = eClassicUiControl.LayerControl;
        }
        else if (strControl.Equals("OPTColorControl"))
        {
            result = eClassicUiControl.OPTColorControl;
        }
        else if (strControl.Equals("TxtStyleControl"))
        {
            result = eClassicUiControl.TxtStyleControl;
        }
        else if (strControl.Equals("DimStyleControl"))
        {
            result = eClassicUiControl.DimStyleControl;
        }
        else if (strControl.Equals("TblStyleControl"))
        {
            result = eClassicUiControl.TblStyleControl;
        }
        else if (strControl.Equals("MldStyleControl"))
        {
            result = eClassicUiControl.MldStyleControl;
        }
        else if (strControl.Equals("ViewControl"))
        {
            result = eClassicUiControl.ViewControl;
        }
        else if (strControl.Equals("NamedViewControl"))
        {
            result = eClassicUiControl.NamedViewControl;
        }
        else if (strControl.Equals("ViewportScaleControl"))
        {
            result = eClassicUiControl.ViewportScaleControl;
        }
        else if (strControl.Equals("RefblknameControl"))
        {
            result = eClassicUiControl.RefblknameControl;
        }
        else if (strControl.Equals("UndoSkinnyButtonControl"))
        {
            result = eClassicUiControl.UndoSkinnyButtonControl;
        }
        else if (strControl.Equals("RedoSkinnyButtonControl"))
        {
            result = eClassicUiControl.RedoSkinnyButtonControl;
        }
        else
        {
            result = strControl.Equals("UCSControl") ? eClassicUiControl.UCSControl : eClassicUiControl.None;
        }
        return result;
    }

    /// <summary>
    /// Only children whose Name is exactly "ImageMenuItem" are passed on to
    /// Database_ReadImageMenuItem. Other children and null slots are skipped.
    /// </summary>
    internal unsafe static void Database_ReadImageMenu(ZcadCuixInterOpDatabase* p, ImageMenu imageMenu, char* pMenuGroupName, ZcadClassicMenuItemInterOp* pChildMenuItem)
    {
		if (imageMenu != null)
		{
			CuiObjectContainer imageMenuItems = imageMenu.ImageMenuItems;
			if (imageMenuItems == null)
			{
				return;
			}
			int childCount = imageMenuItems.ChildCount;
			for (int index = 0; index < childCount; index++)
			{
				// Children are selected by their Name text, and the cast that follows throws if a
				// child with that name is of another type.
				CuiObject cuiObject = imageMenuItems[index];
				if (cuiObject != null)
				{
					string text = cuiObject.Name;
					if (text != null && text.Equals("ImageMenuItem"))
					{
						ImageMenuItem imageMenuItem = (ImageMenuItem)cuiObject;
						if (imageMenuItem != null)
						{
							Database_ReadImageMenuItem(p, imageMenuItem, pMenuGroupName, pChildMenuItem);
						}
					}
				}
			}
		}
	}

    /// <summary>
    /// Every macro in every macro group of the named menu group is checked. Each one whose UID
    /// equals sMenuMacroID is passed to Database_ReadMacro, so a duplicate UID is handled more
    /// than once.
    /// </summary>
    internal unsafe static void Database_ReadMenuMacro(ZcadCuixInterOpDatabase* p, string sMenuMacroID, char* pMenuGroupName, ZcadClassicMenuItemInterOp* pChildMenuItem)
    {
		// The interop database keeps its GCHandle value at byte offset 4, and every Database_
		// function reaches the managed database there. Nothing happens when no database is
		// attached or when the macro ID is null.
		if (DatabaseRootValue((DatabaseRoot*)((nint)p + 4)) != null && sMenuMacroID != null)
		{
			string text;
			// A null or empty group name is looked up as "", whatever GetMenuGroupByName makes of
			// that name.
			if (pMenuGroupName != null && *(ushort*)pMenuGroupName != 0)
			{
				text = Marshal.PtrToStringUni((IntPtr)(void*)pMenuGroupName);
			}
			else
			{
				text = "";
			}
			MenuGroup menuGroupByName = DatabaseRootTarget((DatabaseRoot*)((nint)p + 4)).GetMenuGroupByName(text);
			if (menuGroupByName == null)
			{
				return;
			}
			CuiObjectContainer macroGroups = menuGroupByName.MacroGroups;
			if (macroGroups == null)
			{
				return;
			}
			int groupCount = macroGroups.ChildCount;
			for (int groupIndex = 0; groupIndex < groupCount; groupIndex++)
			{
				// The casts to MacroGroup and MenuMacro throw if a container holds a child of
				// another type.
				MacroGroup macroGroup = (MacroGroup)macroGroups[groupIndex];
				if (macroGroup == null)
				{
					continue;
				}
				CuiObjectContainer menuMacros = macroGroup.MenuMacros;
				if (menuMacros == null)
				{
					continue;
				}
				int macroCount = menuMacros.ChildCount;
				for (int macroIndex = 0; macroIndex < macroCount; macroIndex++)
				{
					MenuMacro menuMacro = (MenuMacro)menuMacros[macroIndex];
					if (menuMacro != null)
					{
						string uID = menuMacro.UID;
						if (uID != null && uID.Equals(sMenuMacroID))
						{
							Macro macro = menuMacro.Macro;
							if (macro != null)
							{
								Database_ReadMacro(p, macro, pChildMenuItem);
							}
						}
					}
				}
			}
		}
	}

    /// <summary>
    /// Splits a menu name into its enable or check part and its display text. Null or empty input
    /// leaves all three ref values as they were. Text that does not start with "$", or has neither
    /// "~" nor "!.", becomes the display name whole, and both dcl parts are set to null.
    /// </summary>
    internal unsafe static void Database_SplitNameReference(ZcadCuixInterOpDatabase* p, string sNameRefValue, ref string sDclForEnable, ref string sDclForCheck, ref string sDisplayName)
    {
		if (!string.IsNullOrEmpty(sNameRefValue))
		{
			if (sNameRefValue.IndexOf("$") == 0)
			{
				if (sNameRefValue.Contains("~"))
				{
					// The enable part runs up to and including the first ")" after "~". For
					// "$(x,~y)Open", tilde=4 and close=1, so it gives "$(x,~y)" and a display name of
					// "Open".
					int tilde = sNameRefValue.IndexOf("~");
					// If no ")" follows the tilde, close is -1, and the enable part ends right
					// after the "~".
					int close = sNameRefValue.Substring(tilde + 1, sNameRefValue.Length - tilde - 1).IndexOf(")");
					sDclForEnable = sNameRefValue.Substring(0, tilde + close + 2);
					sDclForCheck = null;
					sDisplayName = sNameRefValue.Substring(tilde + close + 2, sNameRefValue.Length + (-2 - close - tilde));
				}
				else if (sNameRefValue.Contains("!."))
				{
					// The check part runs up to and including the first ")" after "!.". For
					// "$(!.a)Copy", bang=2 and close=1, so it gives "$(!.a)" and a display name of
					// "Copy".
					int bang = sNameRefValue.IndexOf("!.");
					// The search starts two chars after "!." begins, so the ")" offset is counted
					// from just past the dot.
					int close = sNameRefValue.Substring(bang + 2, sNameRefValue.Length + (-2 - bang)).IndexOf(")");
					sDclForEnable = null;
					sDclForCheck = sNameRefValue.Substring(0, bang + close + 3);
					sDisplayName = sNameRefValue.Substring(bang + close + 3, sNameRefValue.Length + (-3 - close - bang));
				}
				else
				{
					sDclForEnable = null;
					sDclForCheck = null;
					sDisplayName = sNameRefValue;
				}
			}
			else
			{
				sDclForEnable = null;
				sDclForCheck = null;
				sDisplayName = sNameRefValue;
			}
		}
	}

    /// <summary>
    /// Returns the number of names written, clamped to nBufSize. When pNameBuf is null or nBufSize
    /// is 0, it returns the total count, so callers can size a buffer first. Each written slot gets
    /// its own malloc'd copy, which the caller must release with free.
    /// </summary>
    internal unsafe static uint Database_GetWorkspaceNames(ZcadCuixInterOpDatabase* p, char* pWorkspace, char** pNameBuf, uint nBufSize)
    {
		DatabaseRoot* pDatabase = (DatabaseRoot*)((nint)p + 4);
		if (DatabaseRootValue(pDatabase) == null)
		{
			return 0u;
		}
		WorkspaceRoot workspaceRoot = DatabaseRootTarget(pDatabase).WorkspaceRoot;
		if (workspaceRoot == null)
		{
			return 0u;
		}
		CuiObjectContainer cuiObjectContainer = workspaceRoot.Workspaces;
		if (cuiObjectContainer == null)
		{
			return 0u;
		}
		List<string> list = new List<string>();
		// Null children, workspaces with no name and null name text are skipped, so the count
		// covers only usable names.
		uint childCount = (uint)cuiObjectContainer.ChildCount;
		for (uint index = 0u; index < childCount; index++)
		{
			CuiObject cuiObject = cuiObjectContainer[(int)index];
			if (cuiObject == null)
			{
				continue;
			}
			Workspace workspace = (Workspace)cuiObject;
			if (workspace == null)
			{
				continue;
			}
			Name name = workspace.WorkspaceName;
			if (name != null)
			{
				string text = name.AbcText;
				if (text != null)
				{
					list.Add(text);
				}
			}
		}
		uint result = (uint)list.Count;
		if (pNameBuf != null && nBufSize != 0u)
		{
			if (result > nBufSize)
			{
				result = nBufSize;
			}
			// Empty names use up a slot index but leave that slot unwritten, so the caller should
			// pre-clear the array. For 3 names with nBufSize 2, only the first two are copied, and
			// 2 is returned.
			for (uint index = 0u; index < result; index++)
			{
				string text2 = list[(int)index];
				if (text2 != null)
				{
					int length = text2.Length;
					if (length > 0)
					{
						// length*2+2 bytes hold the UTF-16 text plus the terminator, so "Drafting"
						// with 8 chars takes 18 bytes, and CopyStringToBuffer gets length+1 as the
						// capacity in chars.
						char* ptr = (char*)malloc((uint)(length * 2 + 2));
						if (CopyStringToBuffer(ptr, length + 1, text2) != 0)
						{
							pNameBuf[index] = ptr;
						}
						else if (ptr != null)
						{
							free(ptr);
						}
					}
				}
			}
			return result;
		}
		return result;
	}

    /// <summary>
    /// Returns 1 or 0. A null or empty workspace name, or no attached database, gives 0 without a
    /// lookup. Any nonzero bVisibleOnly is passed on as true.
    /// </summary>
    internal unsafe static int Database_HasWorkspace(ZcadCuixInterOpDatabase* p, char* pWorkspace, int bVisibleOnly)
    {
		if (pWorkspace != null && *(ushort*)pWorkspace != 0 && DatabaseRootValue((DatabaseRoot*)((nint)p + 4)) != null)
		{
			bool containVisibilityFlag = bVisibleOnly != 0;
			string workspace = Marshal.PtrToStringUni((IntPtr)(void*)pWorkspace);
			return DatabaseRootTarget((DatabaseRoot*)((nint)p + 4)).hasWorkSpace(workspace, containVisibilityFlag) ? 1 : 0;
		}
		return 0;
	}

    /// <summary>
    /// Returns 1 only when a database is attached, the workspace name is non-empty and the database
    /// reports the menu bar visible. Every other case gives 0.
    /// </summary>
    internal unsafe static int Database_IsMenubarVisible(ZcadCuixInterOpDatabase* p, char* pWorkspace)
    {
		DatabaseRoot* pDatabase = (DatabaseRoot*)((nint)p + 4);
		if (DatabaseRootValue(pDatabase) != null)
		{
			if (pWorkspace != null)
			{
				if (*(ushort*)pWorkspace != 0)
				{
					string workspace = Marshal.PtrToStringUni((IntPtr)(void*)pWorkspace);
					return DatabaseRootTarget(pDatabase).isMenubarVisible(workspace) ? 1 : 0;
				}
			}
		}
		return 0;
	}

    /// <summary>
    /// Same contract as Database_IsMenubarVisible, applied to the navigation bar.
    /// </summary>
    internal unsafe static int Database_IsNavigationBarVisible(ZcadCuixInterOpDatabase* p, char* pWorkspace)
    {
		DatabaseRoot* pDatabase = (DatabaseRoot*)((nint)p + 4);
		if (DatabaseRootValue(pDatabase) != null)
		{
			if (pWorkspace != null)
			{
				if (*(ushort*)pWorkspace != 0)
				{
					string workspace = Marshal.PtrToStringUni((IntPtr)(void*)pWorkspace);
					return DatabaseRootTarget(pDatabase).isNavigationBarVisible(workspace) ? 1 : 0;
				}
			}
		}
		return 0;
	}

    /// <summary>
    /// Returns 1 only for a non-empty workspace name, an attached database and a visible ribbon
    /// menu bar, and 0 in every other case.
    /// </summary>
    internal unsafe static int Database_IsRibbonMenuBarVisible(ZcadCuixInterOpDatabase* p, char* pWorkspace)
    {
		if (pWorkspace != null)
		{
			if (*(ushort*)pWorkspace != 0)
			{
				string workspaceName;
				DatabaseRoot* pDatabase = (DatabaseRoot*)((nint)p + 4);
				if (DatabaseRootValue(pDatabase) != null)
				{
					if (*(ushort*)pWorkspace != 0)
					{
						workspaceName = Marshal.PtrToStringUni((IntPtr)(void*)pWorkspace);
					}
					else
					{
						workspaceName = "";
					}
					if (!DatabaseRootTarget(pDatabase).isRibbonMenuBarVisible(workspaceName))
					{
						return 0;
					}
					return 1;
				}
			}
		}
		return 0;
	}

    /// <summary>
    /// buf must hold at least 1023 chars. It is set to an empty string first, so every failure
    /// leaves it empty. Paths of 1023 chars or more, and a null path, are refused and give 0. On
    /// success the result is the number of chars before the terminator.
    /// </summary>
    internal unsafe static uint Database_GetCuixFilePath(ZcadCuixInterOpDatabase* p, char* buf)
    {
		*(short*)buf = 0;
		DatabaseRoot* pDatabase = (DatabaseRoot*)((nint)p + 4);
		if (DatabaseRootValue(pDatabase) == null)
		{
			return 0u;
		}
		if (CopyStringToBuffer(buf, 1023, DatabaseRootTarget(pDatabase).CuixFilePathName) != 0)
		{
			char* ptr = buf;
			while (*(short*)ptr != 0)
			{
				ptr++;
			}
			return (uint)(ptr - buf);
		}
		return 0u;
	}

    /// <summary>
    /// Like Database_GetCuixFilePath, the 1023-char buffer is emptied first. A null or empty
    /// default name gives 0, and a copied name gives its length in chars.
    /// </summary>
    internal unsafe static uint Database_GetDefaultWorkspaceName(ZcadCuixInterOpDatabase* p, char* buf)
    {
		*(short*)buf = 0;
		DatabaseRoot* pDatabase = (DatabaseRoot*)((nint)p + 4);
		if (DatabaseRootValue(pDatabase) == null)
		{
			return 0u;
		}
		string defaultWorkspaceName = DatabaseRootTarget(pDatabase).DefaultWorkspaceName;
		if (string.IsNullOrEmpty(defaultWorkspaceName))
		{
			return 0u;
		}
		if (CopyStringToBuffer(buf, 1023, defaultWorkspaceName) != 0)
		{
			return (uint)defaultWorkspaceName.Length;
		}
		return 0u;
	}

    /// <summary>
    /// Allocates a new GCHandle to the same database as r, so p and r each own a separate handle,
    /// and each must be released with DatabaseRootFree.
    /// </summary>
    [SpecialName]
    internal unsafe static DatabaseRoot* DatabaseRootCopy(DatabaseRoot* p, DatabaseRoot* r)
    {
		nint num = new IntPtr(*(int*)r);
		IntPtr value = (IntPtr)GCHandle.Alloc(((GCHandle)num).Target);
		*(int*)p = value.ToInt32();
		return p;
	}

    /// <summary>
    /// Frees the handle and zeroes the stored int, so a later Value or Target call on this root
    /// cannot reach the freed handle.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal unsafe static void DatabaseRootFree(DatabaseRoot* p)
    {
		nint num = new IntPtr(*(int*)p);
		((GCHandle)num).Free();
		*(int*)p = 0;
	}

    /// <summary>
    /// The handle is kept as a 32-bit int and widened back to a GCHandle. Value and Target return
    /// the same object, and the result is null while the handle's target is unset.
    /// </summary>
    [SecuritySafeCritical]
    internal unsafe static ZcUd.Database DatabaseRootValue(DatabaseRoot* p)
    {
		nint num = new IntPtr(*(int*)p);
		return (ZcUd.Database)((GCHandle)num).Target;
	}

    [SecuritySafeCritical]
    internal unsafe static ZcUd.Database DatabaseRootTarget(DatabaseRoot* p)
    {
		nint num = new IntPtr(*(int*)p);
		return (ZcUd.Database)((GCHandle)num).Target;
	}

    /// <summary>
    /// Vector layout is first, last and end pointers in slots 0, 4 and 8. Storage is freed only
    /// when first is set, and afterwards all three are zeroed so the vector is empty.
    /// </summary>
    internal unsafe static void StringVectorTidy(std.StringVector* p)
    {
		// Storage is released through delete, the same path StringAllocatorDeallocate uses.
		if (*(nint*)p != 0)
		{
			ContainerOrphanAll((std._Container_base0*)p);
			delete(*(void**)p);
		}
		*(nint*)p = 0;
		*(nint*)((nint)p + 4 * PtrScale) = 0;
		*(nint*)((nint)p + 8 * PtrScale) = 0;
	}

    /// <summary>
    /// Appends one pointer. When _Val points into the vector's own storage, its index is kept,
    /// because growing (StringVectorGrow) can reallocate and leave _Val dangling.
    /// </summary>
    internal unsafe static void StringVectorPushBack(std.StringVector* p, char** _Val)
    {
		char** last = *(char***)((nint)p + 4 * PtrScale);
		// True when _Val lies in [first, last), the elements already stored. For first at F and 3
		// elements, _Val at F+1 gives index 1, which is re-read from the possibly new first after
		// growth.
		bool isInside = !(_Val >= last) && !(*(char***)p > _Val);
		if (isInside)
		{
			int index = (int)(_Val - *(char***)p);
			// Growth happens only when last has reached the end pointer, meaning the vector is
			// full.
			if (last == *(char***)((nint)p + 8 * PtrScale))
			{
				StringVectorGrow(p, 1u);
			}
			StringAllocatorConstructInside((std.StringAllocator*)((nint)p + 12 * PtrScale), *(char***)((nint)p + 4 * PtrScale), *(char***)p + index);
			*(char***)((nint)p + 4 * PtrScale) = *(char***)((nint)p + 4 * PtrScale) + 1;
		}
		else
		{
			if (last == *(char***)((nint)p + 8 * PtrScale))
			{
				StringVectorGrow(p, 1u);
			}
			StringAllocatorConstruct((std.StringAllocator*)((nint)p + 12 * PtrScale), *(char***)((nint)p + 4 * PtrScale), _Val);
			*(char***)((nint)p + 4 * PtrScale) = *(char***)((nint)p + 4 * PtrScale) + 1;
		}
	}

    /// <summary>
    /// count is ignored, because the whole block is freed in one call.
    /// </summary>
    internal unsafe static void StringAllocatorDeallocate(std.StringAllocator* p, char** _Ptr, uint count)
    {
		delete((void*)_Ptr);
	}

    /// <summary>
    /// Copies the pointer value, not the string it points to, so the vector shares the string with
    /// its source. A null destination is skipped, and if the copy throws, flag stays false and the
    /// no-op two-pointer delete runs.
    /// </summary>
    internal unsafe static void StringAllocatorConstructInside(std.StringAllocator* _Alval, char** _Pdest, char** _Src)
    {
		char** ptr = _Pdest;
		bool flag = false;
		try
		{
			if (_Pdest != null)
			{
				*_Pdest = *_Src;
			}
			flag = true;
		}
		finally
		{
			if (!flag)
			{
				delete((void*)ptr, (void*)_Pdest);
			}
		}
	}

    /// <summary>
    /// Same pointer-only copy as StringAllocatorConstructInside, for a source that lies outside the
    /// vector.
    /// </summary>
    internal unsafe static void StringAllocatorConstruct(std.StringAllocator* _Alval, char** _Pdest, char** _Src)
    {
		void* ptr = _Pdest;
		char** ptr2 = _Pdest;
		bool flag = false;
		try
		{
			if (_Pdest != null)
			{
				*_Pdest = *_Src;
			}
			flag = true;
		}
		finally
		{
			if (!flag)
			{
				delete((void*)ptr2, ptr);
			}
		}
	}

    /// <summary>
    /// Moves _Last - _First elements at 4 bytes each to _Ptr and returns the address just past
    /// them. For 3 elements, 12 bytes move, and the result is _Ptr plus 12 bytes.
    /// </summary>
    internal unsafe static char** StringVectorMoveRange(std.StringVector* p, char** _First, char** _Last, char** _Ptr)
    {
		uint num = (uint)(int)((_Last - _First) * 4);
		return (char**)((nint)memmove(_Ptr, _First, num) + (int)num);
	}

    /// <summary>
    /// Always 0, with no field read.
    /// </summary>
    internal unsafe static int MenuItem_GetReserved(ZcadClassicMenuItemInterOp* p)
    {
		return 0;
	}

    /// <summary>
    /// Menu item fields live at fixed slots from the item's start, each scaled by PtrScale. The
    /// program item is an int at slot 16, read back as the enum.
    /// </summary>
    internal unsafe static eProgramItem MenuItem_GetProgramItem(ZcadClassicMenuItemInterOp* p)
    {
		return (eProgramItem)(*(int*)((nint)p + 16 * PtrScale));
	}

    internal unsafe static void MenuItem_SetProgramItem(ZcadClassicMenuItemInterOp* p, eProgramItem programItem)
    {
		*(int*)((nint)p + 16 * PtrScale) = (int)programItem;
	}

    /// <summary>
    /// The string getters return the item's own buffer. The matching setter frees that buffer
    /// before storing a new copy, so a pointer returned earlier becomes invalid after the setter
    /// runs with non-empty text.
    /// </summary>
    internal unsafe static char* MenuItem_GetGroupName(ZcadClassicMenuItemInterOp* p)
    {
		return *(char**)((nint)p + 116 * PtrScale);
	}

    /// <summary>
    /// The string setters copy the caller's text, so the caller keeps ownership of what it passed
    /// in.
    /// </summary>
    internal unsafe static void MenuItem_SetGroupName(ZcadClassicMenuItemInterOp* p, char* pGroupName)
    {
		MenuItem_AssignString(p, (char**)((nint)p + 116 * PtrScale), pGroupName);
	}

    internal unsafe static char* MenuItem_GetFileName(ZcadClassicMenuItemInterOp* p)
    {
		return *(char**)((nint)p + 124 * PtrScale);
	}

    internal unsafe static void MenuItem_SetFileName(ZcadClassicMenuItemInterOp* p, char* pFileName)
    {
		MenuItem_AssignString(p, (char**)((nint)p + 124 * PtrScale), pFileName);
	}

    /// <summary>
    /// Always returns 0 and writes nothing to pBuf.
    /// </summary>
    internal unsafe static uint MenuItem_GetNameList(ZcadClassicMenuItemInterOp* p, char** pBuf, uint bufSize)
    {
		return 0u;
	}

    internal unsafe static void MenuItem_SetTearOffName(ZcadClassicMenuItemInterOp* p, char* pTearOffName)
    {
		MenuItem_AssignString(p, (char**)((nint)p + 128 * PtrScale), pTearOffName);
	}

    internal unsafe static char* MenuItem_GetCommand(ZcadClassicMenuItemInterOp* p)
    {
		return *(char**)((nint)p + 76 * PtrScale);
	}

    internal unsafe static void MenuItem_SetCommand(ZcadClassicMenuItemInterOp* p, char* pCommand)
    {
		MenuItem_AssignString(p, (char**)((nint)p + 76 * PtrScale), pCommand);
	}

    /// <summary>
    /// The child vector's begin and end pointers are in slots 24 and 28. The byte distance over the
    /// pointer size gives the count: 3 pointers' worth of bytes gives 3 children.
    /// </summary>
    internal unsafe static int MenuItem_GetChildCount(ZcadClassicMenuItemInterOp* p)
    {
		return (int)((*(nint*)((nint)p + (24 + 4) * PtrScale) - *(nint*)((nint)p + 24 * PtrScale)) / IntPtr.Size);
	}

    internal unsafe static char* MenuItem_GetDclForCheck(ZcadClassicMenuItemInterOp* p)
    {
		return *(char**)((nint)p + 132 * PtrScale);
	}

    internal unsafe static void MenuItem_SetDclForCheck(ZcadClassicMenuItemInterOp* p, char* pDclForCheck)
    {
		MenuItem_AssignString(p, (char**)((nint)p + 132 * PtrScale), pDclForCheck);
	}

    internal unsafe static char* MenuItem_GetDclForEnable(ZcadClassicMenuItemInterOp* p)
    {
		return *(char**)((nint)p + 136 * PtrScale);
	}

    internal unsafe static void MenuItem_SetDclForEnable(ZcadClassicMenuItemInterOp* p, char* pDclForEnable)
    {
		MenuItem_AssignString(p, (char**)((nint)p + 136 * PtrScale), pDclForEnable);
	}

    internal unsafe static char* MenuItem_GetDisplayName(ZcadClassicMenuItemInterOp* p)
    {
		return *(char**)((nint)p + 68 * PtrScale);
	}

    internal unsafe static void MenuItem_SetDisplayName(ZcadClassicMenuItemInterOp* p, char* pDisplayName)
    {
		MenuItem_AssignString(p, (char**)((nint)p + 68 * PtrScale), pDisplayName);
	}

    internal unsafe static char* MenuItem_GetAliasName(ZcadClassicMenuItemInterOp* p)
    {
		return *(char**)((nint)p + 48 * PtrScale);
	}

    /// <summary>
    /// Unlike the other string setters, this one frees the current alias first, so passing null or
    /// an empty string clears the alias to null instead of keeping it.
    /// </summary>
    internal unsafe static void MenuItem_SetAliasName(ZcadClassicMenuItemInterOp* p, char* pAliasName)
    {
		char** alias = (char**)((nint)p + 48 * PtrScale);
		char* current = *alias;
		if (current != null)
		{
			free(current);
			*alias = null;
		}
		MenuItem_AssignString(p, alias, pAliasName);
	}

    internal unsafe static int MenuItem_GetAliasListCount(ZcadClassicMenuItemInterOp* p)
    {
		// Alias vector begin and end are in slots 52 and 56. Byte distance over the pointer size
		// gives the element count.
		return (int)((*(nint*)((nint)p + (52 + 4) * PtrScale) - *(nint*)((nint)p + 52 * PtrScale)) / IntPtr.Size);
	}

    internal unsafe static char* MenuItem_GetIdSmall(ZcadClassicMenuItemInterOp* p)
    {
		return *(char**)((nint)p + 88 * PtrScale);
	}

    internal unsafe static void MenuItem_SetIdSmall(ZcadClassicMenuItemInterOp* p, char* pIdSmall)
    {
		MenuItem_AssignString(p, (char**)((nint)p + 88 * PtrScale), pIdSmall);
	}

    internal unsafe static char* MenuItem_GetIdLarge(ZcadClassicMenuItemInterOp* p)
    {
		return *(char**)((nint)p + 84 * PtrScale);
	}

    internal unsafe static void MenuItem_SetIdLarge(ZcadClassicMenuItemInterOp* p, char* pIdLarge)
    {
		MenuItem_AssignString(p, (char**)((nint)p + 84 * PtrScale), pIdLarge);
	}

    internal unsafe static char* MenuItem_GetProgramName(ZcadClassicMenuItemInterOp* p)
    {
		return *(char**)((nint)p + 120 * PtrScale);
	}

    internal unsafe static void MenuItem_SetProgramName(ZcadClassicMenuItemInterOp* p, char* pProgramName)
    {
		MenuItem_AssignString(p, (char**)((nint)p + 120 * PtrScale), pProgramName);
	}

    internal unsafe static eClassicUiOrient MenuItem_GetOrient(ZcadClassicMenuItemInterOp* p)
    {
		return (eClassicUiOrient)(*(int*)((nint)p + 160 * PtrScale));
	}

    internal unsafe static void MenuItem_SetOrient(ZcadClassicMenuItemInterOp* p, eClassicUiOrient orient)
    {
		*(int*)((nint)p + 160 * PtrScale) = (int)orient;
	}

    internal unsafe static int MenuItem_GetTop(ZcadClassicMenuItemInterOp* p)
    {
		return *(int*)((nint)p + 96 * PtrScale);
	}

    internal unsafe static void MenuItem_SetTop(ZcadClassicMenuItemInterOp* p, int nTop)
    {
		*(int*)((nint)p + 96 * PtrScale) = nTop;
	}

    internal unsafe static int MenuItem_GetLeft(ZcadClassicMenuItemInterOp* p)
    {
		return *(int*)((nint)p + 100 * PtrScale);
	}

    internal unsafe static void MenuItem_SetLeft(ZcadClassicMenuItemInterOp* p, int nLeft)
    {
		*(int*)((nint)p + 100 * PtrScale) = nLeft;
	}

    internal unsafe static int MenuItem_GetRow(ZcadClassicMenuItemInterOp* p)
    {
		return *(int*)((nint)p + 104 * PtrScale);
	}

    internal unsafe static void MenuItem_SetRow(ZcadClassicMenuItemInterOp* p, int nRow)
    {
		*(int*)((nint)p + 104 * PtrScale) = nRow;
	}

    internal unsafe static int MenuItem_GetItemLeft(ZcadClassicMenuItemInterOp* p)
    {
		return *(int*)((nint)p + 108 * PtrScale);
	}

    internal unsafe static void MenuItem_SetItemLeft(ZcadClassicMenuItemInterOp* p, int nItemLeft)
    {
		*(int*)((nint)p + 108 * PtrScale) = nItemLeft;
	}

    internal unsafe static int MenuItem_GetItemTop(ZcadClassicMenuItemInterOp* p)
    {
		return *(int*)((nint)p + 112 * PtrScale);
	}

    internal unsafe static void MenuItem_SetItemTop(ZcadClassicMenuItemInterOp* p, int nItemTop)
    {
		*(int*)((nint)p + 112 * PtrScale) = nItemTop;
	}

    internal unsafe static eClassicUiControl MenuItem_GetControlType(ZcadClassicMenuItemInterOp* p)
    {
		return (eClassicUiControl)(*(int*)((nint)p + 164 * PtrScale));
	}

    internal unsafe static void MenuItem_SetControlType(ZcadClassicMenuItemInterOp* p, eClassicUiControl controlType)
    {
		*(int*)((nint)p + 164 * PtrScale) = (int)controlType;
	}

    internal unsafe static char* MenuItem_GetIcon(ZcadClassicMenuItemInterOp* p)
    {
		return *(char**)((nint)p + 140 * PtrScale);
	}

    internal unsafe static void MenuItem_SetIcon(ZcadClassicMenuItemInterOp* p, char* pIcon)
    {
		MenuItem_AssignString(p, (char**)((nint)p + 140 * PtrScale), pIcon);
	}

    internal unsafe static char* MenuItem_GetMacro(ZcadClassicMenuItemInterOp* p)
    {
		return *(char**)((nint)p + 144 * PtrScale);
	}

    internal unsafe static void MenuItem_SetMacro(ZcadClassicMenuItemInterOp* p, char* pMacro)
    {
		MenuItem_AssignString(p, (char**)((nint)p + 144 * PtrScale), pMacro);
	}

    /// <summary>
    /// The parent is stored as a raw pointer. Setting it neither copies nor frees the parent item.
    /// </summary>
    internal unsafe static IZcadClassicMenuItem* MenuItem_GetParentItem(ZcadClassicMenuItemInterOp* p)
    {
		return *(IZcadClassicMenuItem**)((nint)p + 20 * PtrScale);
	}

    internal unsafe static void MenuItem_SetParentItem(ZcadClassicMenuItemInterOp* p, IZcadClassicMenuItem* pParentItem)
    {
		*(IZcadClassicMenuItem**)((nint)p + 20 * PtrScale) = pParentItem;
	}

    internal unsafe static eClassicUiType MenuItem_GetType(ZcadClassicMenuItemInterOp* p)
    {
		return (eClassicUiType)(*(int*)((nint)p + 168 * PtrScale));
	}

    internal unsafe static void MenuItem_SetType(ZcadClassicMenuItemInterOp* p, eClassicUiType iType)
    {
		*(int*)((nint)p + 168 * PtrScale) = (int)iType;
	}

    internal unsafe static eClassicUiContext MenuItem_GetMenuContext(ZcadClassicMenuItemInterOp* p)
    {
		return (eClassicUiContext)(*(int*)((nint)p + 172 * PtrScale));
	}

    internal unsafe static void MenuItem_SetMenuContext(ZcadClassicMenuItemInterOp* p, eClassicUiContext iMenuContext)
    {
		*(int*)((nint)p + 172 * PtrScale) = (int)iMenuContext;
	}

    internal unsafe static int MenuItem_GetIsContextMenu(ZcadClassicMenuItemInterOp* p)
    {
		return *(int*)((nint)p + 148 * PtrScale);
	}

    internal unsafe static void MenuItem_SetIsContextMenu(ZcadClassicMenuItemInterOp* p, int bIsContextMenu)
    {
		*(int*)((nint)p + 148 * PtrScale) = bIsContextMenu;
	}

    internal unsafe static int MenuItem_GetIsVisible(ZcadClassicMenuItemInterOp* p)
    {
		return *(int*)((nint)p + 40 * PtrScale);
	}

    internal unsafe static void MenuItem_SetIsVisible(ZcadClassicMenuItemInterOp* p, int bIsVisible)
    {
		*(int*)((nint)p + 40 * PtrScale) = bIsVisible;
	}

    internal unsafe static char* MenuItem_GetHelpText(ZcadClassicMenuItemInterOp* p)
    {
		return *(char**)((nint)p + 80 * PtrScale);
	}

    internal unsafe static void MenuItem_SetHelpText(ZcadClassicMenuItemInterOp* p, char* pHelpText)
    {
		MenuItem_AssignString(p, (char**)((nint)p + 80 * PtrScale), pHelpText);
	}

    internal unsafe static char* MenuItem_GetAccelerator(ZcadClassicMenuItemInterOp* p)
    {
		return *(char**)((nint)p + 156 * PtrScale);
	}

    internal unsafe static void MenuItem_SetAccelerator(ZcadClassicMenuItemInterOp* p, char* pAccelerator)
    {
		MenuItem_AssignString(p, (char**)((nint)p + 156 * PtrScale), pAccelerator);
	}

    internal unsafe static int MenuItem_GetIsAvailableWhenNoDoc(ZcadClassicMenuItemInterOp* p)
    {
		return *(int*)((nint)p + 152 * PtrScale);
	}

    internal unsafe static void MenuItem_SetIsAvailableWhenNoDoc(ZcadClassicMenuItemInterOp* p, int bIsAvailableWhenNoDo)
    {
		*(int*)((nint)p + 152 * PtrScale) = bIsAvailableWhenNoDo;
	}

    internal unsafe static char* MenuItem_GetPuid(ZcadClassicMenuItemInterOp* p)
    {
		return *(char**)((nint)p + 4 * PtrScale);
	}

    internal unsafe static void MenuItem_SetPuid(ZcadClassicMenuItemInterOp* p, char* pPuid)
    {
		MenuItem_AssignString(p, (char**)((nint)p + 4 * PtrScale), pPuid);
	}

    internal unsafe static char* MenuItem_GetUid(ZcadClassicMenuItemInterOp* p)
    {
		return *(char**)((nint)p + 8 * PtrScale);
	}

    internal unsafe static void MenuItem_SetUid(ZcadClassicMenuItemInterOp* p, char* pUid)
    {
		MenuItem_AssignString(p, (char**)((nint)p + 8 * PtrScale), pUid);
	}

    internal unsafe static char* MenuItem_GetMacroId(ZcadClassicMenuItemInterOp* p)
    {
		return *(char**)((nint)p + 12 * PtrScale);
	}

    internal unsafe static void MenuItem_SetMacroId(ZcadClassicMenuItemInterOp* p, char* pMacroId)
    {
		MenuItem_AssignString(p, (char**)((nint)p + 12 * PtrScale), pMacroId);
	}

    internal unsafe static char* MenuItem_GetDescription(ZcadClassicMenuItemInterOp* p)
    {
		return *(char**)((nint)p + 72 * PtrScale);
	}

    internal unsafe static void MenuItem_SetDescription(ZcadClassicMenuItemInterOp* p, char* pDescription)
    {
		MenuItem_AssignString(p, (char**)((nint)p + 72 * PtrScale), pDescription);
	}

    /// <summary>
    /// Null or empty input leaves the existing string untouched, so these setters cannot clear a
    /// field. Otherwise the old buffer is freed, and a new block of length*2+2 bytes takes the
    /// copy, which for "Line" is 10 bytes.
    /// </summary>
    internal unsafe static void MenuItem_AssignString(ZcadClassicMenuItemInterOp* p, char** mpBuf, char* buffer)
    {
		if (buffer != null)
		{
			char* end = buffer;
			while (*(short*)end != 0)
			{
				end++;
			}
			int length = (int)(end - buffer);
			if (length > 0)
			{
				if (*mpBuf != null)
				{
					free(*mpBuf);
					*mpBuf = null;
				}
				char* copy = (char*)malloc((uint)(length * 2 + 2));
				*mpBuf = copy;
				char* source = buffer;
				short ch;
				do
				{
					ch = *(short*)source;
					*(short*)copy = ch;
					source++;
					copy++;
				}
				while (ch != 0);
			}
		}
	}

    /// <summary>
    /// Reports no accelerators: the first out slot is cleared if given, and 0 is returned.
    /// </summary>
    internal unsafe static uint MenuItem_GetAccelerators(ZcadClassicMenuItemInterOp* p, IZcadClassicMenuItem** ppAccItem, uint nSize)
    {
		if (ppAccItem != null)
		{
			*ppAccItem = null;
		}
		return 0u;
	}

    /// <summary>
    /// Reports no image menus in the same way, clearing the first out slot and returning 0.
    /// </summary>
    internal unsafe static uint MenuItem_GetImageMenus(ZcadClassicMenuItemInterOp* p, IZcadClassicMenuItem** ppImageMenus, uint nSize)
    {
		if (ppImageMenus != null)
		{
			*ppImageMenus = null;
		}
		return 0u;
	}

    /// <summary>
    /// An int flag at slot 176, stored and returned as given.
    /// </summary>
    internal unsafe static int MenuItem_GetItemCreateFromExternal(ZcadClassicMenuItemInterOp* p)
    {
		return *(int*)((nint)p + 176 * PtrScale);
	}

    internal unsafe static void MenuItem_SetItemCreateFromExternal(ZcadClassicMenuItemInterOp* p, int bItemCreateFromExternal)
    {
		*(int*)((nint)p + 176 * PtrScale) = bItemCreateFromExternal;
	}

    /// <summary>
    /// Same empty-after-tidy contract as StringVectorTidy, for the vector of menu item pointers.
    /// </summary>
    internal unsafe static void ItemVectorTidy(std.ItemVector* p)
    {
		if (*(nint*)p != 0)
		{
			ContainerOrphanAll((std._Container_base0*)p);
			delete(*(void**)p);
		}
		*(nint*)p = 0;
		*(nint*)((nint)p + 4 * PtrScale) = 0;
		*(nint*)((nint)p + 8 * PtrScale) = 0;
	}

    /// <summary>
    /// Same aliasing rule as StringVectorPushBack. A source inside the vector is re-read by index
    /// after ItemVectorGrow may have reallocated.
    /// </summary>
    internal unsafe static void ItemVectorPushBack(std.ItemVector* p, IZcadClassicMenuItem** _Val)
    {
		IZcadClassicMenuItem** last = *(IZcadClassicMenuItem***)((nint)p + 4 * PtrScale);
		bool isInside = !(_Val >= last) && !(*(IZcadClassicMenuItem***)p > _Val);
		if (isInside)
		{
			int index = (int)(_Val - *(IZcadClassicMenuItem***)p);
			if (last == *(IZcadClassicMenuItem***)((nint)p + 8 * PtrScale))
			{
				ItemVectorGrow(p, 1u);
			}
			ItemAllocatorConstructInside((std.ItemAllocator*)((nint)p + 12 * PtrScale), *(IZcadClassicMenuItem***)((nint)p + 4 * PtrScale), *(IZcadClassicMenuItem***)p + index);
			*(IZcadClassicMenuItem***)((nint)p + 4 * PtrScale) = *(IZcadClassicMenuItem***)((nint)p + 4 * PtrScale) + 1;
		}
		else
		{
			if (last == *(IZcadClassicMenuItem***)((nint)p + 8 * PtrScale))
			{
				ItemVectorGrow(p, 1u);
			}
			ItemAllocatorConstruct((std.ItemAllocator*)((nint)p + 12 * PtrScale), *(IZcadClassicMenuItem***)((nint)p + 4 * PtrScale), _Val);
			*(IZcadClassicMenuItem***)((nint)p + 4 * PtrScale) = *(IZcadClassicMenuItem***)((nint)p + 4 * PtrScale) + 1;
		}
	}

    /// <summary>
    /// Ignores count and frees the whole block through delete.
    /// </summary>
    internal unsafe static void ItemAllocatorDeallocate(std.ItemAllocator* p, IZcadClassicMenuItem** _Ptr, uint count)
    {
		delete((void*)_Ptr);
	}

    /// <summary>
    /// Copies the item pointer only, so the vector does not take ownership of the item. A null
    /// destination is skipped, and a failed copy reaches the no-op two-pointer delete.
    /// </summary>
    internal unsafe static void ItemAllocatorConstructInside(std.ItemAllocator* _Alval, IZcadClassicMenuItem** _Pdest, IZcadClassicMenuItem** _Src)
    {
		IZcadClassicMenuItem** ptr = _Pdest;
		bool flag = false;
		try
		{
			if (_Pdest != null)
			{
				*_Pdest = *_Src;
			}
			flag = true;
		}
		finally
		{
			if (!flag)
			{
				delete((void*)ptr, (void*)_Pdest);
			}
		}
	}

    /// <summary>
    /// Pointer-only copy for a source outside the vector, with the same failure handling as
    /// ItemAllocatorConstructInside.
    /// </summary>
    internal unsafe static void ItemAllocatorConstruct(std.ItemAllocator* _Alval, IZcadClassicMenuItem** _Pdest, IZcadClassicMenuItem** _Src)
    {
		void* ptr = _Pdest;
		IZcadClassicMenuItem** ptr2 = _Pdest;
		bool flag = false;
		try
		{
			if (_Pdest != null)
			{
				*_Pdest = *_Src;
			}
			flag = true;
		}
		finally
		{
			if (!flag)
			{
				delete((void*)ptr2, ptr);
			}
		}
	}

    /// <summary>
    /// Byte-moves _Last - _First item pointers at 4 bytes each and returns the address just past
    /// them in the destination.
    /// </summary>
    internal unsafe static IZcadClassicMenuItem** ItemVectorMoveRange(std.ItemVector* p, IZcadClassicMenuItem** _First, IZcadClassicMenuItem** _Last, IZcadClassicMenuItem** _Ptr)
    {
		uint num = (uint)(int)((_Last - _First) * 4);
		return (IZcadClassicMenuItem**)((nint)memmove(_Ptr, _First, num) + (int)num);
	}

    internal unsafe static ZcadCuiManager* GetCuiManagerInstance()
    {
		if (SharedCuiManager == null)
		{
			// Takes 24 raw bytes. When ManagerConstruct throws, flag stays false and the block is
			// deleted, so no half-built manager is kept.
			ZcadCuiManager* p = (ZcadCuiManager*)@new(24u);
			bool flag = false;
			ZcadCuiManager* result;
			try
			{
				if (p != null)
				{
					result = ManagerConstruct(p);
				}
				else
				{
					result = null;
				}
				flag = true;
			}
			finally
			{
				if (!flag)
				{
					delete((void*)p);
				}
			}
			SharedCuiManager = result;
		}
		return SharedCuiManager;
	}

    /// <summary>
    /// ManagerDestruct runs before delete so the manager releases its contents first.
    /// SharedCuiManager is nulled so the next Get builds a new instance.
    /// </summary>
    internal unsafe static void ReleaseCuiManagerInstance()
    {
		if (SharedCuiManager != null)
		{
			ZcadCuiManager* ptr = SharedCuiManager;
			ManagerDestruct(SharedCuiManager);
			delete((void*)ptr);
			SharedCuiManager = null;
		}
	}

    /// <summary>
    /// Returns 1 when the manager reports IsLoaded and 0 otherwise. The manager keeps its GCHandle
    /// value at byte offset 4, which every Manager_ function reads.
    /// </summary>
    internal unsafe static int Manager_IsLoaded(ZcadCuiManager* p)
    {
		int num;
		if (!ManagerRootTarget((ManagerRoot*)((nint)p + 4)).IsLoaded)
		{
			num = 0;
		}
		else
		{
			num = 1;
		}
		return num;
	}

    /// <summary>
    /// Null or empty file or name gives InvalidInput without calling saveToCuix. Each known result
    /// maps to the value of the same name, and any other result gives UnknownError.
    /// </summary>
    internal unsafe static ZuIp.eCuixSave Manager_SaveToCuix(ZcadCuiManager* p, char* pCuixFile, char* pName, int bOverwriteIfExist)
    {
		if (pCuixFile != null && *(ushort*)pCuixFile != 0 && pName != null && *(ushort*)pName != 0)
		{
			bool overwriteIfExist = bOverwriteIfExist != 0;
			switch (ManagerRootTarget((ManagerRoot*)((nint)p + 4)).saveToCuix(PtrToString(pCuixFile), PtrToString(pName), overwriteIfExist))
			{
			case ZwCui.eCuixSave.Ok:
				return ZuIp.eCuixSave.Ok;
			case ZwCui.eCuixSave.AlreadyExists:
				return ZuIp.eCuixSave.AlreadyExists;
			case ZwCui.eCuixSave.WriteFailed:
				return ZuIp.eCuixSave.WriteFailed;
			case ZwCui.eCuixSave.InvalidInput:
				return ZuIp.eCuixSave.InvalidInput;
			case ZwCui.eCuixSave.NotLoaded:
				return ZuIp.eCuixSave.NotLoaded;
			default:
				return ZuIp.eCuixSave.UnknownError;
			}
		}
		return ZuIp.eCuixSave.InvalidInput;
	}

    /// <summary>
    /// Same buffer contract as Database_GetWorkspaceNames: each entry is a malloc'd copy, and the
    /// count is clamped to nBufSize. A null list gives 0.
    /// </summary>
    internal unsafe static int Manager_GetMenuGroupNames(ZcadCuiManager* p, char** pNameBuf, uint nBufSize)
    {
		List<string> list = ManagerRootTarget((ManagerRoot*)((nint)p + 4)).getMenuGroupNames();
		if (null == list)
		{
			return 0;
		}
		uint count = (uint)list.Count;
		if (pNameBuf != null && nBufSize != 0u)
		{
			if (count > nBufSize)
			{
				count = nBufSize;
			}
			for (uint index = 0u; index < count; index++)
			{
				string text = list[(int)index];
				if (text != null)
				{
					int length = text.Length;
					if (length > 0)
					{
						char* ptr = (char*)malloc((uint)(length * 2 + 2));
						if (CopyStringToBuffer(ptr, length + 1, text) != 0)
						{
							pNameBuf[index] = ptr;
						}
						else if (ptr != null)
						{
							free(ptr);
						}
					}
				}
			}
			return (int)count;
		}
		return (int)count;
	}

    internal unsafe static void Manager_RefreshRibbonUI(ZcadCuiManager* p)
    {
		ManagerRootTarget((ManagerRoot*)((nint)p + 4)).refreshRibbonUI();
	}

    /// <summary>
    /// A null pointer is ignored, and an empty string is sent as "".
    /// </summary>
    internal unsafe static void Manager_SetCaptionHead(ZcadCuiManager* p, char* pCaption)
    {
		if (pCaption != null)
		{
			string text;
			if (*(ushort*)pCaption != 0)
			{
				text = Marshal.PtrToStringUni((IntPtr)(void*)pCaption);
			}
			else
			{
				text = "";
			}
			ManagerRootTarget((ManagerRoot*)((nint)p + 4)).setCaptionHead(text);
		}
	}

    /// <summary>
    /// Works as a size query. For caption "Main", bufLen 4 or a null pBuf returns 5, the space
    /// needed including the terminator. bufLen 5 copies and returns 4. An empty or null caption
    /// returns 0.
    /// </summary>
    internal unsafe static int Manager_GetCaptionHead(ZcadCuiManager* p, char* pBuf, int bufLen)
    {
		string captionHead = ManagerRootTarget((ManagerRoot*)((nint)p + 4)).getCaptionHead();
		if (string.IsNullOrEmpty(captionHead))
		{
			return 0;
		}
		if (pBuf != null && bufLen > captionHead.Length)
		{
			if (CopyStringToBuffer(pBuf, bufLen, captionHead) == 0)
			{
				return 0;
			}
			return captionHead.Length;
		}
		return captionHead.Length + 1;
	}

    /// <summary>
    /// A null pointer is ignored, and an empty string is sent as "".
    /// </summary>
    internal unsafe static void Manager_SetChildTitle(ZcadCuiManager* p, char* pChildTitle)
    {
		if (pChildTitle != null)
		{
			string text;
			if (*(ushort*)pChildTitle != 0)
			{
				text = Marshal.PtrToStringUni((IntPtr)(void*)pChildTitle);
			}
			else
			{
				text = "";
			}
			ManagerRootTarget((ManagerRoot*)((nint)p + 4)).setChildTitle(text);
		}
	}

    /// <summary>
    /// Same length-or-size contract as Manager_GetCaptionHead, applied to the current workspace
    /// name.
    /// </summary>
    internal unsafe static int Manager_GetCurrentWorkspace(ZcadCuiManager* p, char* pBuf, int bufLen)
    {
		string currentWorkSpace = ManagerRootTarget((ManagerRoot*)((nint)p + 4)).CurrentWorkSpace;
		if (string.IsNullOrEmpty(currentWorkSpace))
		{
			return 0;
		}
		if (pBuf != null && bufLen > currentWorkSpace.Length)
		{
			if (CopyStringToBuffer(pBuf, bufLen, currentWorkSpace) == 0)
			{
				return 0;
			}
			return currentWorkSpace.Length;
		}
		return currentWorkSpace.Length + 1;
	}

    /// <summary>
    /// The database stored at offset 8 belongs to the manager and is never deleted here. Any other
    /// database is torn down by DatabaseDestruct and then freed.
    /// </summary>
    internal unsafe static void Manager_ReleaseDatabase(ZcadCuiManager* p, ZuIp.IZcadCuixInterOpDatabase* pDatabase)
    {
		if (pDatabase != null)
		{
			if (*(void**)((nint)p + 8 * PtrScale) != pDatabase)
			{
				DatabaseDestruct((ZcadCuixInterOpDatabase*)pDatabase);
				delete((void*)pDatabase);
			}
		}
	}

    /// <summary>
    /// Same per-entry malloc contract as Manager_GetMenuGroupNames, applied to the accelerator
    /// list.
    /// </summary>
    internal unsafe static int Manager_GetAcceleratorList(ZcadCuiManager* p, char** pAccelList, uint nBufSize)
    {
		List<string> list = ManagerRootTarget((ManagerRoot*)((nint)p + 4)).getAcceleratorList();
		if (null == list)
		{
			return 0;
		}
		int count = list.Count;
		if (pAccelList != null && nBufSize != 0u)
		{
			if ((uint)count > nBufSize)
			{
				count = (int)nBufSize;
			}
			for (int index = 0; index < count; index++)
			{
				string text = list[index];
				if (text != null)
				{
					int length = text.Length;
					if (length > 0)
					{
						char* ptr = (char*)malloc((uint)(length * 2 + 2));
						if (CopyStringToBuffer(ptr, length + 1, text) != 0)
						{
							pAccelList[index] = ptr;
						}
						else if (ptr != null)
						{
							free(ptr);
						}
					}
				}
			}
			return count;
		}
		return count;
	}

    /// <summary>
    /// Maps each ZcUd filer status to the ZuIp value of the same name, and any value not listed
    /// becomes GeneralError.
    /// </summary>
    internal static ZuIp.FilerStatus ConvertFilerStatus(ZcUd.FilerStatus fs)
    {
		switch (fs)
		{
		case ZcUd.FilerStatus.Ok:
			return ZuIp.FilerStatus.Ok;
		case ZcUd.FilerStatus.FileNotFound:
			return ZuIp.FilerStatus.FileNotFound;
		case ZcUd.FilerStatus.OtherFileError:
			return ZuIp.FilerStatus.OtherFileError;
		case ZcUd.FilerStatus.MissingSignature:
			return ZuIp.FilerStatus.MissingSignature;
		case ZcUd.FilerStatus.MissingSection:
			return ZuIp.FilerStatus.MissingSection;
		case ZcUd.FilerStatus.SectionIsEmpty:
			return ZuIp.FilerStatus.SectionIsEmpty;
		case ZcUd.FilerStatus.ElementNotFound:
			return ZuIp.FilerStatus.ElementNotFound;
		case ZcUd.FilerStatus.InvalidReplacement:
			return ZuIp.FilerStatus.InvalidReplacement;
		case ZcUd.FilerStatus.DuplicateID:
			return ZuIp.FilerStatus.DuplicateID;
		case ZcUd.FilerStatus.DuplicateName:
			return ZuIp.FilerStatus.DuplicateName;
		case ZcUd.FilerStatus.InvalidSyntaxTrait:
			return ZuIp.FilerStatus.InvalidSyntaxTrait;
		case ZcUd.FilerStatus.UnsupportedVersion:
			return ZuIp.FilerStatus.UnsupportedVersion;
		case ZcUd.FilerStatus.UndefinedError:
			return ZuIp.FilerStatus.UndefinedError;
		default:
			return ZuIp.FilerStatus.GeneralError;
		}
	}

    /// <summary>
    /// The new size state is passed on with its bits reinterpreted as an int.
    /// </summary>
    internal unsafe static void Manager_MainframeSizeStateChanged(ZcadCuiManager* p, uint newState)
    {
		ManagerRootTarget((ManagerRoot*)((nint)p + 4)).MainframeSizeStateChanged((int)newState);
	}

    /// <summary>
    /// A null pointer is ignored, and an empty string is sent as "".
    /// </summary>
    internal unsafe static void Manager_SetLanguageShortName(ZcadCuiManager* p, char* pLocaleIdStr)
    {
		if (pLocaleIdStr != null)
		{
			string text;
			if (*(ushort*)pLocaleIdStr != 0)
			{
				text = Marshal.PtrToStringUni((IntPtr)(void*)pLocaleIdStr);
			}
			else
			{
				text = "";
			}
			ManagerRootTarget((ManagerRoot*)((nint)p + 4)).setLanguageShortName(text);
		}
	}

    /// <summary>
    /// A null pointer is ignored, and an empty string is sent as "".
    /// </summary>
    internal unsafe static void Manager_SetProgramPath(ZcadCuiManager* p, char* pProgramPath)
    {
		if (pProgramPath != null)
		{
			string text;
			if (*(ushort*)pProgramPath != 0)
			{
				text = Marshal.PtrToStringUni((IntPtr)(void*)pProgramPath);
			}
			else
			{
				text = "";
			}
			ManagerRootTarget((ManagerRoot*)((nint)p + 4)).setZcadProgramPath(text);
		}
	}

    /// <summary>
    /// Returns 1 or 0. A null or empty group name gives 0 without asking the manager.
    /// </summary>
    internal unsafe static int Manager_IsSameMenuGroupNameWithMainDb(ZcadCuiManager* p, char* pGroupName)
    {
		if (pGroupName != null)
		{
			if (*(ushort*)pGroupName != 0)
			{
				string menuGroupName = Marshal.PtrToStringUni((IntPtr)(void*)pGroupName);
				return ManagerRootTarget((ManagerRoot*)((nint)p + 4)).isSameMenuGroupNameWithMainDb(menuGroupName) ? 1 : 0;
			}
		}
		return 0;
	}

    /// <summary>
    /// Clears the int at byte offset 12 of the manager struct. This offset is not scaled by
    /// PtrScale.
    /// </summary>
    internal unsafe static void Manager_Reset(ZcadCuiManager* p)
    {
		*(int*)((nint)p + 12) = 0;
	}

    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool Manager_CheckCanLostFocus(ZcadCuiManager* p)
    {
		return ManagerRootTarget((ManagerRoot*)((nint)p + 4)).CheckCanLostFocus();
	}

    /// <summary>
    /// Same per-entry malloc contract as Manager_GetMenuGroupNames, applied to the LISP file list.
    /// </summary>
    internal unsafe static int Manager_GetLispFilesList(ZcadCuiManager* p, char** pLispFilesList, uint nBufSize)
    {
		List<string> list = ManagerRootTarget((ManagerRoot*)((nint)p + 4)).getLispFilesList();
		if (null == list)
		{
			return 0;
		}
		int count = list.Count;
		if (pLispFilesList != null && nBufSize != 0u)
		{
			if ((uint)count > nBufSize)
			{
				count = (int)nBufSize;
			}
			for (int index = 0; index < count; index++)
			{
				string text = list[index];
				if (text != null)
				{
					int length = text.Length;
					if (length > 0)
					{
						char* ptr = (char*)malloc((uint)(length * 2 + 2));
						if (CopyStringToBuffer(ptr, length + 1, text) != 0)
						{
							pLispFilesList[index] = ptr;
						}
						else if (ptr != null)
						{
							free(ptr);
						}
					}
				}
			}
			return count;
		}
		return count;
	}

    internal unsafe static void Manager_SaveInternalDatabases(ZcadCuiManager* p)
    {
		ManagerRootTarget((ManagerRoot*)((nint)p + 4)).InternalNamedDatabaseSet.saveToCuix();
	}

	/// <summary>
	/// A null or empty display name is looked up as "".
	/// </summary>
	internal unsafe static long Manager_GetTabHandle(ZcadCuiManager* p, char* tabDisplayName)
	{
		string name;
		if (tabDisplayName != null && *(ushort*)tabDisplayName != 0)
		{
			name = Marshal.PtrToStringUni((IntPtr)(void*)tabDisplayName);
		}
		else
		{
			name = "";
		}
		return ManagerRootTarget((ManagerRoot*)((nint)p + 4)).getTabHandle(name);
	}

	/// <summary>
	/// Maps each interop context tab to its ribbon tab. An unlisted value returns 0 without calling
	/// the manager.
	/// </summary>
	internal unsafe static long Manager_GetTabHandle(ZcadCuiManager* p, ZuIp.eRibbonContextTab rct)
	{
		switch (rct)
		{
		case ZuIp.eRibbonContextTab.None:
			return ManagerRootTarget((ManagerRoot*)((nint)p + 4)).getTabHandle(ZwRibbonBase.RibbonContextTab.None);
		case ZuIp.eRibbonContextTab.Solid:
			return ManagerRootTarget((ManagerRoot*)((nint)p + 4)).getTabHandle(ZwRibbonBase.RibbonContextTab.Solid);
		case ZuIp.eRibbonContextTab.Surface:
			return ManagerRootTarget((ManagerRoot*)((nint)p + 4)).getTabHandle(ZwRibbonBase.RibbonContextTab.Surface);
		case ZuIp.eRibbonContextTab.Mesh:
			return ManagerRootTarget((ManagerRoot*)((nint)p + 4)).getTabHandle(ZwRibbonBase.RibbonContextTab.Mesh);
		case ZuIp.eRibbonContextTab.Document:
			return ManagerRootTarget((ManagerRoot*)((nint)p + 4)).getTabHandle(ZwRibbonBase.RibbonContextTab.Document);
		case ZuIp.eRibbonContextTab.Cell:
			return ManagerRootTarget((ManagerRoot*)((nint)p + 4)).getTabHandle(ZwRibbonBase.RibbonContextTab.Cell);
		default:
			return 0L;
		}
	}

    /// <summary>
    /// The long handle is cast to int, which keeps its low 32 bits, so 0x100000005 is checked as 5.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool Manager_HasTabHandle(ZcadCuiManager* p, long tabHandle)
    {
		return ManagerRootTarget((ManagerRoot*)((nint)p + 4)).hasTabHandle((int)tabHandle);
	}

    internal unsafe static long Manager_GetCurrentTab(ZcadCuiManager* p)
    {
		return ManagerRootTarget((ManagerRoot*)((nint)p + 4)).CurrentTab;
	}

    /// <summary>
    /// The tab becomes current only if the manager knows its handle. The result is 1 when it was
    /// set and 0 otherwise, and the handle keeps only its low 32 bits.
    /// </summary>
    internal unsafe static int Manager_SetCurrentTab(ZcadCuiManager* p, long tabHandle)
    {
		int hashTableHandle = (int)tabHandle;
		ManagerRoot* pManager = (ManagerRoot*)((nint)p + 4);
		if (ManagerRootTarget(pManager).hasTabHandle(hashTableHandle))
		{
			ManagerRootTarget(pManager).CurrentTab = hashTableHandle;
			return 1;
		}
		return 0;
	}

    /// <summary>
    /// The ModifyTabStatus overloads pass their arguments through unchanged, apart from narrowing
    /// the handle to int.
    /// </summary>
    internal unsafe static void Manager_ModifyTabStatus(ZcadCuiManager* p, long tabHandle, [MarshalAs(UnmanagedType.U1)] bool bShow)
    {
		ManagerRootTarget((ManagerRoot*)((nint)p + 4)).modifyTabStatus((int)tabHandle, bShow);
	}

    internal unsafe static void Manager_ModifyTabStatus(ZcadCuiManager* p, long tabHandle, [MarshalAs(UnmanagedType.U1)] bool bShow, int numbOfEntsInPickfirst)
    {
		ManagerRootTarget((ManagerRoot*)((nint)p + 4)).modifyTabStatus((int)tabHandle, bShow, numbOfEntsInPickfirst);
	}

    internal unsafe static void Manager_ModifyTabStatus(ZcadCuiManager* p, long tabHandle, [MarshalAs(UnmanagedType.U1)] bool bShow, int numbOfEntsInPickfirst, int numbOfTableCellSelected)
    {
		ManagerRootTarget((ManagerRoot*)((nint)p + 4)).modifyTabStatus((int)tabHandle, bShow, numbOfEntsInPickfirst, numbOfTableCellSelected);
	}

    internal unsafe static void Manager_HideRibbonContextTab(ZcadCuiManager* p)
    {
		ManagerRootTarget((ManagerRoot*)((nint)p + 4)).hideRibbonContextTab();
	}

    /// <summary>
    /// Any nonzero value turns into true before the call.
    /// </summary>
    internal unsafe static void Manager_HideRibbonMenu(ZcadCuiManager* p, int bCloseBtnEable)
    {
		byte b;
		if (bCloseBtnEable == 0)
		{
			b = 0;
		}
		else
		{
			b = 1;
		}
		ManagerRootTarget((ManagerRoot*)((nint)p + 4)).hideRibbonMenu(b != 0);
	}

    internal unsafe static void Manager_MinimizeRibbonMenu(ZcadCuiManager* p)
    {
		ManagerRootTarget((ManagerRoot*)((nint)p + 4)).minimizeRibbonMenu();
	}

    internal unsafe static void Manager_RestoreRibbonMenu(ZcadCuiManager* p)
    {
		ManagerRootTarget((ManagerRoot*)((nint)p + 4)).restoreRibbonMenu();
	}

    /// <summary>
    /// Unlike the other getters, success returns 1 rather than the length. A buffer no longer than
    /// the path returns length+1, so a 10-char path with bufLen 10 gives 11. A null or empty group
    /// name, a null buffer, an unknown group or an empty path gives 0.
    /// </summary>
    internal unsafe static int Manager_GetCuixTempPath(ZcadCuiManager* p, char* pGroupName, char* pResultBuf, int bufLen)
    {
		if (pGroupName != null)
		{
			if (*(ushort*)pGroupName != 0)
			{
				if (pResultBuf != null)
				{
					string s = Marshal.PtrToStringUni((IntPtr)(void*)pGroupName);
					ZcUd.Database databaseByName = ManagerRootTarget((ManagerRoot*)((nint)p + 4)).getDatabaseByName(s);
					if (databaseByName == null)
					{
						return 0;
					}
					string text = databaseByName.CuixTempPath;
					if (string.IsNullOrEmpty(text))
					{
						return 0;
					}
					if (bufLen <= text.Length)
					{
						return text.Length + 1;
					}
					int num;
					if (CopyStringToBuffer(pResultBuf, bufLen, text) == 0)
					{
						num = 0;
					}
					else
					{
						num = 1;
					}
					return num;
				}
			}
		}
		return 0;
	}

	/// <summary>
	/// Reads exactly nBufLen entries from pStatesListBuf and drops null and empty ones, so ["A",
	/// null, "B"] becomes ["A", "B"]. nCurrentStateIndex is passed on unchanged, so it refers to
	/// positions in the filtered list.
	/// </summary>
	internal unsafe static void Manager_UpdateBlockEditorVisibilityPanel(ZcadCuiManager* p, long tabHandle, int bHasVisibilityParameter, int nCurrentStateIndex, char** pStatesListBuf, uint nBufLen)
	{
		List<string> list = new List<string>();
		list.Clear();
		if (pStatesListBuf != null && nBufLen > 0u)
		{
			for (uint index = 0u; index < nBufLen; index++)
			{
				char* ptr = pStatesListBuf[index];
				string text;
				if (ptr != null && *(ushort*)ptr != 0)
				{
					text = Marshal.PtrToStringUni((IntPtr)(void*)ptr);
				}
				else
				{
					text = "";
				}
				if (!string.IsNullOrEmpty(text))
				{
					list.Add(text);
				}
			}
		}
		bool visibilityParameter = bHasVisibilityParameter != 0;
		ManagerRootTarget((ManagerRoot*)((nint)p + 4)).updateBEditorVisibilityPanel((int)tabHandle, visibilityParameter, nCurrentStateIndex, list);
	}

    /// <summary>
    /// Hands out the shared manager as its interop interface. Each call returns the same instance
    /// until zuipReleaseCuiManager runs.
    /// </summary>
    internal unsafe static ZuIp.IZcadCuiManager* zuipGetCuiManager()
    {
		return (ZuIp.IZcadCuiManager*)GetCuiManagerInstance();
	}

    internal static void zuipReleaseCuiManager()
    {
		ReleaseCuiManagerInstance();
	}

    /// <summary>
    /// convertAcadCuix is called only when both paths are non-null and non-empty, and its status is
    /// then mapped through ConvertFilerStatus.
    /// </summary>
    internal unsafe static ZuIp.FilerStatus zuipConvertAcadCuix(char* pAcadCuixFile, char* pZcadCuixFile)
    {
		if (pAcadCuixFile != null)
		{
			if (*(ushort*)pAcadCuixFile != 0)
			{
				if (pZcadCuixFile != null)
				{
					if (*(ushort*)pZcadCuixFile != 0)
					{
						return ConvertFilerStatus(ZwCui.Manager.convertAcadCuix(PtrToString(pAcadCuixFile), PtrToString(pZcadCuixFile)));
					}
				}
			}
		}
		return ZuIp.FilerStatus.DuplicateID;
	}

    /// <summary>
    /// Returns 1 only when both names are non-empty and the manager's isSameWorkspaceName agrees,
    /// and 0 otherwise.
    /// </summary>
    internal unsafe static int zuipIsSameWorkspaceName(char* pName1, char* pName2)
    {
		if (pName1 != null)
		{
			if (*(ushort*)pName1 != 0)
			{
				if (pName2 != null)
				{
					if (*(ushort*)pName2 != 0)
					{
						int num;
						if (!ZwCui.Manager.isSameWorkspaceName(PtrToString(pName1), PtrToString(pName2)))
						{
							num = 0;
						}
						else
						{
							num = 1;
						}
						return num;
					}
				}
			}
		}
		return 0;
	}

    /// <summary>
    /// Allocates a GCHandle with no target and stores it as a 32-bit int. ManagerRootAssign must
    /// run before Target returns a manager, and ManagerRootFree must run last.
    /// </summary>
    [DebuggerStepThrough]
    [SecuritySafeCritical]
    internal unsafe static ManagerRoot* ManagerRootInit(ManagerRoot* p)
    {
		IntPtr value = (IntPtr)GCHandle.Alloc(null);
		*(int*)p = value.ToInt32();
		return p;
	}

    [SecurityCritical]
    [DebuggerStepThrough]
    internal unsafe static void ManagerRootFree(ManagerRoot* p)
    {
		nint num = new IntPtr(*(int*)p);
		((GCHandle)num).Free();
		*(int*)p = 0;
	}

    /// <summary>
    /// Retargets the existing handle instead of allocating a new one, so no second Free is needed.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal unsafe static ManagerRoot* ManagerRootAssign(ManagerRoot* p, ZwCui.Manager cuiManager)
    {
		nint num = new IntPtr(*(int*)p);
		GCHandle gCHandle = (GCHandle)num;
		gCHandle.Target = cuiManager;
		return p;
	}

    [SecuritySafeCritical]
    internal unsafe static ZwCui.Manager ManagerRootValue(ManagerRoot* p)
    {
		nint num = new IntPtr(*(int*)p);
		return (ZwCui.Manager)((GCHandle)num).Target;
	}

    [SecuritySafeCritical]
    internal unsafe static ZwCui.Manager ManagerRootTarget(ManagerRoot* p)
    {
		nint num = new IntPtr(*(int*)p);
		return (ZwCui.Manager)((GCHandle)num).Target;
	}

    /// <summary>
    /// HwndSource root: same Init, Assign, Target and Free order as the manager root.
    /// </summary>
    [SecuritySafeCritical]
    [DebuggerStepThrough]
    internal unsafe static HwndSourceRoot* HwndSourceRootInit(HwndSourceRoot* p)
    {
		IntPtr value = (IntPtr)GCHandle.Alloc(null);
		*(int*)p = value.ToInt32();
		return p;
	}

    [SecurityCritical]
    [DebuggerStepThrough]
    internal unsafe static void HwndSourceRootFree(HwndSourceRoot* p)
    {
		nint num = new IntPtr(*(int*)p);
		((GCHandle)num).Free();
		*(int*)p = 0;
	}

    [SecurityCritical]
    [DebuggerStepThrough]
    internal unsafe static HwndSourceRoot* HwndSourceRootAssign(HwndSourceRoot* p, HwndSource hwndSource)
    {
		nint num = new IntPtr(*(int*)p);
		GCHandle gCHandle = (GCHandle)num;
		gCHandle.Target = hwndSource;
		return p;
	}

    [SecuritySafeCritical]
    internal unsafe static HwndSource HwndSourceRootValue(HwndSourceRoot* p)
    {
		nint num = new IntPtr(*(int*)p);
		return (HwndSource)((GCHandle)num).Target;
	}

    [SecuritySafeCritical]
    internal unsafe static HwndSource HwndSourceRootTarget(HwndSourceRoot* p)
    {
		nint num = new IntPtr(*(int*)p);
		return (HwndSource)((GCHandle)num).Target;
	}

    /// <summary>
    /// Launcher root: same handle lifecycle as the manager root, holding a CuiLauncher.
    /// </summary>
    [DebuggerStepThrough]
    [SecuritySafeCritical]
    internal unsafe static LauncherRoot* LauncherRootInit(LauncherRoot* p)
    {
		IntPtr value = (IntPtr)GCHandle.Alloc(null);
		*(int*)p = value.ToInt32();
		return p;
	}

    [SecurityCritical]
    [DebuggerStepThrough]
    internal unsafe static void LauncherRootFree(LauncherRoot* p)
    {
		nint num = new IntPtr(*(int*)p);
		((GCHandle)num).Free();
		*(int*)p = 0;
	}

    [SecurityCritical]
    [DebuggerStepThrough]
    internal unsafe static LauncherRoot* LauncherRootAssign(LauncherRoot* p, ZwCui.CuiLauncher cuiLauncher)
    {
		nint num = new IntPtr(*(int*)p);
		GCHandle gCHandle = (GCHandle)num;
		gCHandle.Target = cuiLauncher;
		return p;
	}

    [SecuritySafeCritical]
    internal unsafe static ZwCui.CuiLauncher LauncherRootValue(LauncherRoot* p)
    {
		nint num = new IntPtr(*(int*)p);
		return (ZwCui.CuiLauncher)((GCHandle)num).Target;
	}

    [SecuritySafeCritical]
    internal unsafe static ZwCui.CuiLauncher LauncherRootTarget(LauncherRoot* p)
    {
		nint num = new IntPtr(*(int*)p);
		return (ZwCui.CuiLauncher)((GCHandle)num).Target;
	}

    /// <summary>
    /// The iterator's first field is the current style item pointer, which is returned as stored.
    /// </summary>
    internal unsafe static IZwUiStyleItem* StyleItemIteratorGet(StyleItemIterator* p)
    {
		return *(IZwUiStyleItem**)p;
	}

    /// <summary>
    /// Returns true when the iterator's current pointer differs from p, marshalled as a one-byte
    /// bool.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool StyleItemIteratorNotEqual(StyleItemIterator* r, IZwUiStyleItem* p)
    {
		int num2Ptr;
		if (!(*(IZwUiStyleItem**)r != p))
		{
			num2Ptr = 0;
		}
		else
		{
			num2Ptr = 1;
		}
		return (byte)num2Ptr != 0;
	}
}
