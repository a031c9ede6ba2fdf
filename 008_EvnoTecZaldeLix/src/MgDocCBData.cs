/*
 * Pairs an application-context callback with the data object to pass to it, so both travel as one
 * value.
 */
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.Runtime;

internal class MgDocCBData {
    public EvnoTec.ZaldeLix.ApplicationServices.ExecuteInApplicationContextCallback mCB;
    public object mData;

    public MgDocCBData(ExecuteInApplicationContextCallback pCB, object pData) {
        mCB = pCB;
        mData = pData;
    }
}
