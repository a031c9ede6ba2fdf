/*
 * Copies native UTF-16 data into managed objects. The visibility-state holder turns a native array
 * of state-name pointers into a list of strings. The undo-command holder copies two names and a
 * snapshot number. The reserved-string helper copies the string that a database call returns. Each
 * copy is made at construction or call time, so none of these objects keeps a native pointer
 * afterwards.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using EvnoTec.ZaldeLix.DatabaseServices;

namespace EvnoTec.ZaldeLix.ApplicationServices
{
    /// <summary>
    /// 私有类。
    /// </summary>
    public sealed class VisibilityStateInfo
    {
        /// <summary>
        /// 是否存在可见性参数。
        /// </summary>
        public bool m_bHasVisibilityParameter;


        /// <summary>
        /// 当前状态。
        /// </summary>
        public int m_nCurrentState;


        /// <summary>
        /// 状态列表。
        /// </summary>
        public System.Collections.Generic.List<string> m_listStates;


        /// <summary>
        /// 构造函数。
        /// </summary>
        /// <param name="bHasVisibilityParameter">是否存在可见性参数。</param>
        /// <param name="nCurrentState">当前状态。</param>
        /// <param name="pStatesListBuf">状态列表缓冲区。</param>
        /// <param name="nBufLen">缓冲区长度。</param>
        public unsafe VisibilityStateInfo(bool bHasVisibilityParameter, int nCurrentState, char** pStatesListBuf, int nBufLen)
        {
            // The flag and current state are stored before the buffer is checked, so they are kept
            // even when the list stays empty.
            m_bHasVisibilityParameter = bHasVisibilityParameter;
            m_nCurrentState = nCurrentState;

            m_listStates = new System.Collections.Generic.List<string>();
            m_listStates.Clear();


            // A null array or a length of zero or less returns early and leaves an empty, non-null
            // list.
            if ((null == pStatesListBuf) || (nBufLen <= 0))
            {
                return;
            }

            // Each of the nBufLen slots is read in order. Null pointers and empty strings are
            // skipped, so the list can be shorter than nBufLen and later names move down: slots
            // "A", empty, "B" give "A" at index 0 and "B" at index 1.
            for (int nWepCounter = 0; nWepCounter < nBufLen; nWepCounter++)
            {
                string sStateName = null;
                char* pTmp = pStatesListBuf[nWepCounter];
                if (null != pTmp && 0 != *pTmp)
                {
                    // PtrToStringUni reads UTF-16 characters up to the first null character.
                    sStateName = Marshal.PtrToStringUni((IntPtr)pTmp);
                }
                else
                {
                    sStateName = "";
                }

                if (!string.IsNullOrEmpty(sStateName))
                {
                    m_listStates.Add(sStateName);
                }
            }
        }
    }


    /// <summary>
    /// 私有类。
    /// </summary>
    public sealed class MgdUndoCommandInfo
    {
        /// <summary>
        /// 全局名称。
        /// </summary>		
        public string globalName;


        /// <summary>
        /// 局部名称。
        /// </summary>
        public string localName;


        /// <summary>
        /// SnapshotID 值。
        /// </summary>
        public int snapshotId;


        /// <summary>
        /// 构造函数。
        /// </summary>
        /// <param name="pGlobalName">全局名称。</param>
        /// <param name="pLocalName">局部名称。</param>
        /// <param name="ssId">SnapshotID 值。</param>
        public unsafe MgdUndoCommandInfo(char* pGlobalName, char* pLocalName, int ssId)
        {
            // new string(char*) copies up to the terminating null character, and a null pointer
            // gives an empty string instead of throwing.
            globalName = new string(pGlobalName);
            localName = new string(pLocalName);
            snapshotId = ssId;
        }
    }


    /// <summary>
    /// 应用程序工具类。
    /// </summary>
    public sealed class Utilities
    {
        /// <summary>
        /// 获取保留字符串。
        /// </summary>
        /// <param name="enumtype">类型枚举。</param>
        /// <param name="bGetLocalized">是否为本地化指示。</param>
        public static unsafe string GetReservedString(ReservedStringEnumType enumtype, bool bGetLocalized)
        {
            // A null result from the database call becomes an empty string, so callers never
            // receive null.
            char* pStr = DatabaseServices.Utilities.zcdbGetReservedString(enumtype, bGetLocalized);
            if (null != pStr)
            {
                return new string(pStr);
            }
            else
            {
                return "";
            }
        }


    }
}
