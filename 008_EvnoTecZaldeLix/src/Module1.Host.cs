/*
 * Forwards the API's native calls to the host's Native class through one-line static wrappers. The
 * only exception is the unwind helper, which calls the destructor it is given itself. Control
 * passes from a caller through a wrapper into the host, and the result comes straight back; the
 * wrappers shown keep no state of their own. A few wrappers reshape arguments on the way: they
 * reinterpret selection-set names as long pointers, widen message parameters to IntPtr, or view
 * palette-set and DSD-entry-array pointers as the host's own types. Call order, such as locking
 * before unlocking or creating an iterator before stepping it, is left to callers and the host,
 * because no wrapper checks it.
 */
using System;
using System.Runtime.InteropServices;
using Host = ZaldeLix.Host.Native;

/// <summary>
/// The CAD program's native functions that the API calls, each declared once and handed on to the
/// program that hosts the API.
/// </summary>
internal partial class Module1
{
    // ---- memory ----

    internal static unsafe void* @new(ulong size) => Host.Allocate(size);
    internal static unsafe void delete(void* p) => Host.Free(p);
    internal static unsafe void delete(void* p, void* place) => Host.Free(p);
    internal static unsafe void* Allocate(ulong size) => Host.Allocate(size);
    internal static unsafe void Free(void* p) => Host.Free(p);

    /// <summary>
    /// The count is a uint, so a single call can never ask the host to move more than uint.MaxValue
    /// units. Overlap handling, if any, is up to Host.MemMove.
    /// </summary>
    internal static unsafe void memmove(void* destination, void* source, uint count) => Host.MemMove(destination, source, count);
    /// <summary>
    /// The function pointer is handed to the host as is. It must stay valid until the host calls
    /// it, because nothing here holds on to it.
    /// </summary>
    internal static unsafe void _atexit_m(delegate*<void> function) => Host.AtExit(function);
    /// <summary>
    /// Returns the host's int status unchanged, so callers read success or failure from that value
    /// themselves.
    /// </summary>
    internal static unsafe int VariantClear(tagVARIANT* variant) => Host.VariantClear(variant);
    /// <summary>
    /// The returned pointer comes straight from the host; this wrapper neither copies it nor frees
    /// it.
    /// </summary>
    internal static unsafe char* SysAllocString(char* text) => Host.SysAllocString(text);
    /// <summary>
    /// Turns a failing HRESULT into whatever the host raises. Callers that check a status and then
    /// call this rely on the host to throw.
    /// </summary>
    internal static void ThrowHResult(int hr) => Host.ThrowHResult(hr);
    /// <summary>
    /// Takes the address of the buffer pointer rather than the pointer itself, so the host receives
    /// the caller's own variable.
    /// </summary>
    internal static unsafe void zcutDelBuffer(void** p) => Host.zcutDelBuffer(p);

    /// <summary>Runs the destructor of an object whose construction failed, then goes on unwinding.</summary>
    internal static unsafe void ___CxxCallUnwindDelDtor(delegate*<void*, void> dtor, void* p) => dtor(p);

    // ---- application, windows, documents, reactors, commands, system variables, registry ----

    internal static unsafe HWND__* zdsw_zcadMainWnd() => Host.zdsw_zcadMainWnd();
    /// <summary>
    /// Returns an untyped frame pointer. Callers such as CFrameWnd_ShowControlBar take it back as
    /// void*, with no cast or check in between.
    /// </summary>
    internal static unsafe void* zcedGetZcadFrame() => Host.zcedGetZcadFrame();
    internal static unsafe CView* zcedGetZcadDwgView() => Host.zcedGetZcadDwgView();
    internal static unsafe CWnd* SetFocus(CWnd* wnd) => Host.SetFocus(wnd);
    internal static void zcedUpdateDisplay() => Host.zcedUpdateDisplay();
    /// <summary>
    /// The kind and size flags pass through untouched. Which icon a given kind yields is decided by
    /// the host.
    /// </summary>
    internal static unsafe HICON__* ZcUiGetApplicationIcon(int kind, bool large) => Host.ZcUiGetApplicationIcon(kind, large);
    /// <summary>
    /// The addRef flag is an int rather than a bool, and it reaches the host unchanged.
    /// </summary>
    internal static unsafe IDispatch* ZaldelixGetIDispatch(int addRef) => Host.ZaldelixGetIDispatch(addRef);
    internal static unsafe int IsWindowEnabled(HWND__* h) => Host.IsWindowEnabled(h);
    internal static unsafe HWND__* GetLastActivePopup(HWND__* h) => Host.GetLastActivePopup(h);
    internal static unsafe HWND__* GetActiveWindow() => Host.GetActiveWindow();
    /// <summary>
    /// The value is passed as IntPtr, so it keeps full pointer width on a 64-bit process.
    /// </summary>
    internal static unsafe IntPtr SetWindowLongW(HWND__* h, int index, IntPtr value) => Host.SetWindowLongW(h, index, value);
    /// <summary>
    /// Despite the A suffix, this reaches the same Host.SendMessage as the HICON overload below.
    /// The int lParam is sign-extended into an IntPtr, so -1 arrives as an all-bits-set value, not
    /// as 4294967295.
    /// </summary>
    internal static unsafe IntPtr SendMessageA(HWND__* h, uint msg, uint wParam, int lParam) => Host.SendMessage(h, msg, wParam, (IntPtr)lParam);
    /// <summary>
    /// The icon pointer is cast to IntPtr with no change of bits. Overload resolution against the
    /// ulong/long SendMessageW further down depends on the argument types the caller passes.
    /// </summary>
    internal static unsafe IntPtr SendMessageW(HWND__* h, uint msg, uint wParam, HICON__* lParam) => Host.SendMessage(h, msg, wParam, (IntPtr)lParam);
    internal static void ZcUiShowFloatingWindows(bool show) => Host.ZcUiShowFloatingWindows(show);
    /// <summary>
    /// Registers a function pointer that the host calls later with its tab manager. That function
    /// is where ZcUiTabExtensionManagerAddTab is meant to be used.
    /// </summary>
    internal static unsafe void ZcUiRegisterTabExtension(int dialog, delegate*<CZdUiTabExtensionManager*, void> addTabs) => Host.ZcUiRegisterTabExtension(dialog, addTabs);
    /// <summary>
    /// The three handler pointers are untyped, so their signatures are not checked here.
    /// </summary>
    internal static unsafe void ZcUiTabExtensionManagerAddTab(CZdUiTabExtensionManager* manager, char* name, HWND__* control, void* onOK, void* onCancel, void* onHelp) => Host.ZcUiTabExtensionManagerAddTab(manager, name, control, onOK, onCancel, onHelp);

    /// <summary>
    /// Forwards the document pointer unchanged; zcapDocumentPopDbmod takes the same document type
    /// for the matching step.
    /// </summary>
    internal static unsafe void zcapDocumentPushDbmod(ZcApDocument* doc) => Host.zcapDocumentPushDbmod(doc);
    internal static unsafe void zcapDocumentPopDbmod(ZcApDocument* doc) => Host.zcapDocumentPopDbmod(doc);
    internal static unsafe ZcApDocument* zcapCurDocument() => Host.zcapCurDocument();
    /// <summary>
    /// Together with zcapDocumentAt, this lets callers walk documents by index. The index goes to
    /// the host with no range check here.
    /// </summary>
    internal static int zcapDocumentCount() => Host.zcapDocumentCount();
    internal static unsafe ZcApDocument* zcapDocumentAt(int index) => Host.zcapDocumentAt(index);
    internal static unsafe char* zcapDocumentFileName(ZcApDocument* doc) => Host.zcapDocumentFileName(doc);
    internal static unsafe ZcDbDatabase* zcapDocumentDatabase(ZcApDocument* doc) => Host.zcapDocumentDatabase(doc);
    /// <summary>
    /// Reports the current lock mode through the same enum type that zcapDocumentLock accepts, so
    /// one result can be compared with the other.
    /// </summary>
    internal static unsafe ZcAp.DocLockMode zcapDocumentLockMode(ZcApDocument* doc) => Host.zcapDocumentLockMode(doc);
    /// <summary>
    /// The bool result tells the caller whether the lock was taken, and the command text is passed
    /// through as given.
    /// </summary>
    internal static unsafe bool zcapDocumentLock(ZcApDocument* doc, ZcAp.DocLockMode mode, char* command) => Host.zcapDocumentLock(doc, mode, command);
    /// <summary>
    /// Takes only the document, so callers must pass the same document they locked.
    /// </summary>
    internal static unsafe void zcapDocumentUnlock(ZcApDocument* doc) => Host.zcapDocumentUnlock(doc);
    internal static unsafe void zcapDocumentActivate(ZcApDocument* doc) => Host.zcapDocumentActivate(doc);
    /// <summary>
    /// The discard flag and the file name both reach the host together, and the bool result reports
    /// the host's answer.
    /// </summary>
    internal static unsafe bool zcapDocumentClose(ZcApDocument* doc, bool discard, char* fileName) => Host.zcapDocumentClose(doc, discard, fileName);
    /// <summary>
    /// Opening and creating both return a document pointer from the host, with no null check here.
    /// </summary>
    internal static unsafe ZcApDocument* zcapDocumentOpen(char* fileName) => Host.zcapDocumentOpen(fileName);
    internal static unsafe ZcApDocument* zcapDocumentNew(char* templateName) => Host.zcapDocumentNew(templateName);
    /// <summary>
    /// Creates the iterator that the next four wrappers take. A loop tests Done, reads Document,
    /// Steps, and finally passes the pointer to zcapDocumentIteratorDelete.
    /// </summary>
    internal static unsafe ZcApDocumentIterator* zcapDocumentIteratorCreate() => Host.zcapDocumentIteratorCreate();
    internal static unsafe bool zcapDocumentIteratorDone(ZcApDocumentIterator* it) => Host.zcapDocumentIteratorDone(it);
    internal static unsafe void zcapDocumentIteratorStep(ZcApDocumentIterator* it) => Host.zcapDocumentIteratorStep(it);
    internal static unsafe ZcApDocument* zcapDocumentIteratorDocument(ZcApDocumentIterator* it) => Host.zcapDocumentIteratorDocument(it);
    internal static unsafe void zcapDocumentIteratorDelete(ZcApDocumentIterator* it) => Host.zcapDocumentIteratorDelete(it);
    /// <summary>
    /// Runs the host's base construction on storage the caller already owns; this wrapper does not
    /// allocate it.
    /// </summary>
    internal static unsafe void RxObjectConstruct(ZcRxObject* obj) => Host.RxObjectConstruct(obj);

    /// <summary>
    /// Reactors are untyped pointers here, so each add must be matched by a remove with the same
    /// pointer to unhook it.
    /// </summary>
    internal static unsafe void zcedEditorAddReactor(void* reactor) => Host.zcedEditorAddReactor(reactor);
    internal static unsafe void zcedEditorRemoveReactor(void* reactor) => Host.zcedEditorRemoveReactor(reactor);
    internal static unsafe void zcapDocumentAddReactor(ZcApDocument* doc, void* reactor) => Host.zcapDocumentAddReactor(doc, reactor);
    internal static unsafe void zcapDocumentRemoveReactor(ZcApDocument* doc, void* reactor) => Host.zcapDocumentRemoveReactor(doc, reactor);
    internal static unsafe void zcapDocManagerAddReactor(void* reactor) => Host.zcapDocManagerAddReactor(reactor);
    internal static unsafe void zcapDocManagerRemoveReactor(void* reactor) => Host.zcapDocManagerRemoveReactor(reactor);
    /// <summary>
    /// This and DocManagerReactorVeto below both reach Host.zcReactorVeto; only the reactor's
    /// pointer type differs.
    /// </summary>
    internal static unsafe void EditorReactorVeto(ZcEditorReactor* reactor) => Host.zcReactorVeto(reactor);
    internal static unsafe void DocManagerReactorVeto(ZcApDocManagerReactor* reactor) => Host.zcReactorVeto(reactor);

    /// <summary>
    /// The command function is an untyped pointer and the flags an int. Both reach the host as
    /// given, grouped under the group name that zcedRegCmdsRemoveGroup later takes.
    /// </summary>
    internal static unsafe void zcedRegCmdsAddCommand(char* group, char* globalName, char* localName, int flags, void* function) => Host.zcedRegCmdsAddCommand(group, globalName, localName, flags, function);
    internal static unsafe void zcedRegCmdsRemoveGroup(char* group) => Host.zcedRegCmdsRemoveGroup(group);
    /// <summary>
    /// The function number is a short, and zcedRegFunc and zcedUndef use the same number to tie a
    /// name to a function.
    /// </summary>
    internal static unsafe void zcedDefun(char* name, short funcNumber) => Host.zcedDefun(name, funcNumber);
    internal static unsafe void zcedUndef(char* name, short funcNumber) => Host.zcedUndef(name, funcNumber);
    internal static unsafe void zcedRegFunc(void* function, short funcNumber) => Host.zcedRegFunc(function, funcNumber);
    /// <summary>
    /// Returns the argument list the host holds for the current call.
    /// </summary>
    internal static unsafe resbuf* zcedGetArgs() => Host.zcedGetArgs();
    /// <summary>
    /// Hands a result list to the host. zcedRetNil, zcedRetT and zcedRetVoid below are the
    /// fixed-result alternatives.
    /// </summary>
    internal static unsafe void zcedRetVal(resbuf* value) => Host.zcedRetVal(value);
    internal static void zcedRetNil() => Host.zcedRetNil();
    internal static void zcedRetT() => Host.zcedRetT();
    internal static void zcedRetVoid() => Host.zcedRetVoid();
    internal static unsafe void zcutPrintf(char* text) => Host.zcutPrintf(text);
    /// <summary>
    /// Registers a bare function pointer with the host, with no handle returned for later removal.
    /// </summary>
    internal static unsafe void zcedRegisterIdle(delegate*<void> onIdle) => Host.zcedRegisterIdle(onIdle);
    /// <summary>
    /// The resbuf for the result is supplied by the caller. The int return carries the host's
    /// status.
    /// </summary>
    internal static unsafe int zcedGetVar(char* name, resbuf* result) => Host.zcedGetVar(name, result);
    internal static unsafe int zcedSetVar(char* name, resbuf* value) => Host.zcedSetVar(name, value);

    /// <summary>
    /// Access is a bool instead of an access mask, and the new key handle comes back through the
    /// HKEY__** out parameter.
    /// </summary>
    internal static unsafe int RegCreateKeyExW(HKEY__* parent, char* subKey, bool readOnly, HKEY__** result) => Host.RegCreateKeyExW(parent, subKey, readOnly, result);
    internal static unsafe int RegOpenKeyExW(HKEY__* parent, char* subKey, bool readOnly, HKEY__** result) => Host.RegOpenKeyExW(parent, subKey, readOnly, result);
    /// <summary>
    /// The type and size are in/out pointers, so the caller sets size to the buffer's capacity
    /// before the call.
    /// </summary>
    internal static unsafe int RegQueryValueExW(HKEY__* key, char* name, int* type, byte* data, int* size) => Host.RegQueryValueExW(key, name, type, data, size);
    internal static unsafe int RegSetValueExW(HKEY__* key, char* name, int type, byte* data, int size) => Host.RegSetValueExW(key, name, type, data, size);
    internal static unsafe int RegDeleteValueW(HKEY__* key, char* name) => Host.RegDeleteValueW(key, name);
    internal static unsafe int RegDeleteTreeW(HKEY__* key, char* subKey) => Host.RegDeleteTreeW(key, subKey);
    /// <summary>
    /// Handles obtained through RegCreateKeyExW or RegOpenKeyExW above are released with this call.
    /// </summary>
    internal static unsafe int RegCloseKey(HKEY__* key) => Host.RegCloseKey(key);

    // ---- editor input: prompts, selection, jigs ----
    internal static unsafe int zcedInitGet(int flags, char* keywords) => Host.zcedInitGet(flags, keywords);
    /// <summary>
    /// Copies into the caller's buffer of the given size.
    /// </summary>
    internal static unsafe int zcedGetInput(char* result, int size) => Host.zcedGetInput(result, size);
    /// <summary>
    /// The result is typed double* rather than ZcGePoint3d*, so the caller passes raw storage whose
    /// size is not checked here. The same holds for the four calls below.
    /// </summary>
    internal static unsafe int zcedGetPoint(ZcGePoint3d* basePoint, char* prompt, double* result) => Host.zcedGetPoint(basePoint, prompt, result);
    internal static unsafe int zcedGetCorner(ZcGePoint3d* basePoint, char* prompt, double* result) => Host.zcedGetCorner(basePoint, prompt, result);
    internal static unsafe int zcedGetDist(ZcGePoint3d* basePoint, char* prompt, double* result) => Host.zcedGetDist(basePoint, prompt, result);
    internal static unsafe int zcedGetAngle(ZcGePoint3d* basePoint, char* prompt, double* result) => Host.zcedGetAngle(basePoint, prompt, result);
    internal static unsafe int zcedGetOrient(ZcGePoint3d* basePoint, char* prompt, double* result) => Host.zcedGetOrient(basePoint, prompt, result);
    internal static unsafe int zcedGetReal(char* prompt, double* result) => Host.zcedGetReal(prompt, result);
    internal static unsafe int zcedGetInt(char* prompt, int* result) => Host.zcedGetInt(prompt, result);
    /// <summary>
    /// The size bounds the caller's result buffer, as in zcedGetString.
    /// </summary>
    internal static unsafe int zcedGetKword(char* prompt, char* result, int size) => Host.zcedGetKword(prompt, result, size);
    /// <summary>
    /// Takes allowSpaces as an int ahead of the prompt.
    /// </summary>
    internal static unsafe int zcedGetString(int allowSpaces, char* prompt, char* result, int size) => Host.zcedGetString(allowSpaces, prompt, result, size);
    internal static unsafe int zcedEntSel(char* prompt, ZcDbObjectId* entity, ZcGePoint3d* pickPoint) => Host.zcedEntSel(prompt, entity, pickPoint);
    /// <summary>
    /// The transform and the containers list are out parameters written by the host.
    /// </summary>
    internal static unsafe int zcedNEntSelP(char* prompt, ZcDbObjectId* entity, double* point, int pickFlag, ZcGeMatrix3d* xform, resbuf** containers) => Host.zcedNEntSelP(prompt, entity, point, pickFlag, xform, containers);
    /// <summary>
    /// This eight-argument form and the six-argument zcedGetFileNavDialog in the dialog section
    /// reach host entries of the same name. The argument types pick which one is used.
    /// </summary>
    internal static unsafe int zcedGetFileNavDialog(char* prompt, char* caption, char* defaultName, char* descriptions, char* extensions, char* dialogName, int flags, resbuf** result) => Host.zcedGetFileNavDialog(prompt, caption, defaultName, descriptions, extensions, dialogName, flags, result);
    internal static unsafe int zcedGetCurrentUCS(ZcGeMatrix3d* ucs) => Host.zcedGetCurrentUCS(ucs);
    internal static unsafe int zcedSetCurrentUCS(ZcGeMatrix3d* ucs) => Host.zcedSetCurrentUCS(ucs);
    /// <summary>
    /// Returns an array of untyped pointers and writes their number into count, so callers walk
    /// exactly that many entries.
    /// </summary>
    internal static unsafe void** zcedTraceBoundary(ZcGePoint3d* seed, bool detectIslands, int* count) => Host.zcedTraceBoundary(seed, detectIslands, count);

    /// <summary>
    /// Each ZdsName* is reinterpreted as long* without copying, so ZdsName must be laid out as the
    /// longs the host expects. The selection-set wrappers below rely on the same rule.
    /// </summary>
    internal static unsafe int zcedSSGet(char* mode, void* pt1, void* pt2, resbuf* filter, ZdsName* ss) => Host.zcedSSGet(mode, pt1, pt2, filter, (long*)ss);
    internal static unsafe int zcedSSLength(ZdsName* ss, int* length) => Host.zcedSSLength((long*)ss, length);
    internal static unsafe int zcedSSName(ZdsName* ss, int index, ZcDbObjectId* id) => Host.zcedSSName((long*)ss, index, id);
    /// <summary>
    /// Puts the result list first, unlike zcedSSName, which puts the set first and writes an object
    /// id.
    /// </summary>
    internal static unsafe int zcedSSNameX(resbuf** result, ZdsName* ss, int index) => Host.zcedSSNameX(result, (long*)ss, index);
    /// <summary>
    /// Adds an object to the set ss and hands back the resulting set in result. Both sets are
    /// reinterpreted as long* in the same way.
    /// </summary>
    internal static unsafe int zcedSSAdd(ZcDbObjectId* id, ZdsName* ss, ZdsName* result) => Host.zcedSSAdd(id, (long*)ss, (long*)result);
    internal static unsafe int zcedSSFree(ZdsName* ss) => Host.zcedSSFree((long*)ss);
    internal static unsafe int zcedSSSetFirst(ZdsName* ss) => Host.zcedSSSetFirst((long*)ss);
    /// <summary>
    /// The callback takes the keyword text and returns a resbuf list; zcedSSSetOtherCallbackPtr
    /// uses the same shape.
    /// </summary>
    internal static unsafe int zcedSSSetKwordCallbackPtr(delegate*<char*, resbuf*> callback) => Host.zcedSSSetKwordCallbackPtr(callback);
    internal static unsafe int zcedSSSetOtherCallbackPtr(delegate*<char*, resbuf*> callback) => Host.zcedSSSetOtherCallbackPtr(callback);

    /// <summary>
    /// The sampler is an IntPtr rather than a typed function pointer, so its signature is not
    /// checked here. The set goes through as long* like the other selection calls.
    /// </summary>
    internal static unsafe int zcedDragGen(ZdsName* ss, char* prompt, int cursor, IntPtr sampler, double* result) => Host.zcedDragGen((long*)ss, prompt, cursor, sampler, result);
    /// <summary>
    /// Runs the jig drag loop in the host. The four acquire calls below supply the typed samples
    /// during that loop.
    /// </summary>
    internal static unsafe int zcedJigDrag(ZcEdJig* jig) => Host.zcedJigDrag(jig);
    internal static unsafe int zcedJigAcquirePoint(char* prompt, int controls, char* keywords, ZcGePoint3d* basePoint, double* result) => Host.zcedJigAcquirePoint(prompt, controls, keywords, basePoint, result);
    internal static unsafe int zcedJigAcquireDist(char* prompt, int controls, char* keywords, ZcGePoint3d* basePoint, double* result) => Host.zcedJigAcquireDist(prompt, controls, keywords, basePoint, result);
    internal static unsafe int zcedJigAcquireAngle(char* prompt, int controls, char* keywords, ZcGePoint3d* basePoint, double* result) => Host.zcedJigAcquireAngle(prompt, controls, keywords, basePoint, result);
    /// <summary>
    /// Like zcedGetKword, the result is bounded by the caller's buffer size.
    /// </summary>
    internal static unsafe int zcedJigAcquireString(char* prompt, int controls, char* keywords, char* result, int size) => Host.zcedJigAcquireString(prompt, controls, keywords, result, size);

    /// <summary>
    /// The events mask is a ulong, and the remove call below takes the same mask.
    /// </summary>
    internal static unsafe void zcedAddInputContextReactor(ZcApDocument* doc, void* reactor, ulong events) => Host.zcedAddInputContextReactor(doc, reactor, events);
    /// <summary>
    /// Unlike the add call, this returns a ulong.
    /// </summary>
    internal static unsafe ulong zcedRemoveInputContextReactor(ZcApDocument* doc, void* reactor, ulong events) => Host.zcedRemoveInputContextReactor(doc, reactor, events);
    /// <summary>
    /// Monitors and filters are per document, so removal must name the same document and pointer.
    /// </summary>
    internal static unsafe void zcedAddPointMonitor(ZcApDocument* doc, void* monitor) => Host.zcedAddPointMonitor(doc, monitor);
    internal static unsafe void zcedRemovePointMonitor(ZcApDocument* doc, void* monitor) => Host.zcedRemovePointMonitor(doc, monitor);
    internal static unsafe void zcedAddPointFilter(ZcApDocument* doc, void* filter) => Host.zcedAddPointFilter(doc, filter);
    internal static unsafe void zcedRemovePointFilter(ZcApDocument* doc, void* filter) => Host.zcedRemovePointFilter(doc, filter);
    /// <summary>
    /// Begin and end take the same document and window, and are used to bracket a stretch of user
    /// interaction.
    /// </summary>
    internal static unsafe void zcedBeginUserInteraction(ZcApDocument* doc, HWND__* window) => Host.zcedBeginUserInteraction(doc, window);
    internal static unsafe void zcedEndUserInteraction(ZcApDocument* doc, HWND__* window) => Host.zcedEndUserInteraction(doc, window);


    // ---- plotting, publishing, graphics system ----

    internal static int zcplProcessPlotState() => Host.zcplProcessPlotState();
    internal static unsafe void zcplPlotReactorMgrAddReactor(ZcPlPlotReactor* reactor) => Host.zcplPlotReactorMgrAddReactor(reactor);
    internal static unsafe void zcplPlotReactorMgrRemoveReactor(ZcPlPlotReactor* reactor) => Host.zcplPlotReactorMgrRemoveReactor(reactor);
    /// <summary>
    /// The four page counts and the shaded viewport type are read one at a time from the same page
    /// info.
    /// </summary>
    internal static unsafe int PlotPageInfoEntityCount(ZcPlPlotPageInfo* page) => Host.PlotPageInfoEntityCount(page);
    internal static unsafe int PlotPageInfoRasterCount(ZcPlPlotPageInfo* page) => Host.PlotPageInfoRasterCount(page);
    internal static unsafe int PlotPageInfoOleObjectCount(ZcPlPlotPageInfo* page) => Host.PlotPageInfoOleObjectCount(page);
    internal static unsafe int PlotPageInfoGradientCount(ZcPlPlotPageInfo* page) => Host.PlotPageInfoGradientCount(page);
    internal static unsafe int PlotPageInfoShadedViewportType(ZcPlPlotPageInfo* page) => Host.PlotPageInfoShadedViewportType(page);

    /// <summary>
    /// Constructs a DSD data object in storage the caller provides and returns the host's pointer.
    /// </summary>
    internal static unsafe ZcPlDSDData* ConstructDsdData(ZcPlDSDData* place) => Host.ConstructDsdData(place);
    /// <summary>
    /// Copy construction fills fresh storage at place, while AssignDsdData below overwrites an
    /// object that already exists.
    /// </summary>
    internal static unsafe ZcPlDSDData* CopyConstructDsdData(ZcPlDSDData* place, ZcPlDSDData* source) => Host.CopyConstructDsdData(place, source);
    internal static unsafe ZcPlDSDData* AssignDsdData(ZcPlDSDData* target, ZcPlDSDData* source) => Host.AssignDsdData(target, source);
    internal static unsafe char* DsdDataProjectPath(ZcPlDSDData* data) => Host.DsdDataProjectPath(data);
    internal static unsafe char* DsdDataDestinationName(ZcPlDSDData* data) => Host.DsdDataDestinationName(data);
    /// <summary>
    /// DsdEntryArray* is reinterpreted as the host's entry array type, so the two layouts must
    /// agree. The same cast is used for DsdDataSetEntries.
    /// </summary>
    internal static unsafe void DsdDataGetEntries(ZcPlDSDData* data, DsdEntryArray* entries) => Host.DsdDataGetEntries(data, (ZaldeLix.Host.ZcPlDSDEntryArray*)entries);
    internal static unsafe void DsdDataSetEntries(ZcPlDSDData* data, DsdEntryArray* entries) => Host.DsdDataSetEntries(data, (ZaldeLix.Host.ZcPlDSDEntryArray*)entries);
    /// <summary>
    /// The sheet type uses the entry's enum, and DsdDataSetSheetType accepts the same enum.
    /// </summary>
    internal static unsafe ZcPlDSDEntry.SheetType DsdDataSheetType(ZcPlDSDData* data) => Host.DsdDataSheetType(data);
    internal static unsafe void DsdDataSetSheetType(ZcPlDSDData* data, ZcPlDSDEntry.SheetType value) => Host.DsdDataSetSheetType(data, value);
    internal static unsafe char* DsdDataPassword(ZcPlDSDData* data) => Host.DsdDataPassword(data);
    /// <summary>
    /// The major and minor version numbers are separate uints with their own getters and setters.
    /// </summary>
    internal static unsafe uint DsdDataMajorVersion(ZcPlDSDData* data) => Host.DsdDataMajorVersion(data);
    internal static unsafe void DsdDataSetMajorVersion(ZcPlDSDData* data, uint value) => Host.DsdDataSetMajorVersion(data, value);
    internal static unsafe uint DsdDataMinorVersion(ZcPlDSDData* data) => Host.DsdDataMinorVersion(data);
    internal static unsafe void DsdDataSetMinorVersion(ZcPlDSDData* data, uint value) => Host.DsdDataSetMinorVersion(data, value);
    internal static unsafe char* DsdDataSheetSetName(ZcPlDSDData* data) => Host.DsdDataSheetSetName(data);
    /// <summary>
    /// The copy count is a uint, so it cannot be negative on this side.
    /// </summary>
    internal static unsafe uint DsdDataNoOfCopies(ZcPlDSDData* data) => Host.DsdDataNoOfCopies(data);
    internal static unsafe void DsdDataSetNoOfCopies(ZcPlDSDData* data, uint value) => Host.DsdDataSetNoOfCopies(data, value);
    internal static unsafe void DsdDataSetIsSheetSet(ZcPlDSDData* data, bool value) => Host.DsdDataSetIsSheetSet(data, value);
    internal static unsafe bool DsdDataIsSheetSet(ZcPlDSDData* data) => Host.DsdDataIsSheetSet(data);
    internal static unsafe bool DsdDataIsHomogeneous(ZcPlDSDData* data) => Host.DsdDataIsHomogeneous(data);
    internal static unsafe void DsdDataSetIsHomogeneous(ZcPlDSDData* data, bool value) => Host.DsdDataSetIsHomogeneous(data, value);
    internal static unsafe bool DsdDataPlotStampOn(ZcPlDSDData* data) => Host.DsdDataPlotStampOn(data);
    internal static unsafe void DsdDataSetPlotStampOn(ZcPlDSDData* data, bool value) => Host.DsdDataSetPlotStampOn(data, value);
    internal static unsafe char* DsdDataSelectionSetName(ZcPlDSDData* data) => Host.DsdDataSelectionSetName(data);
    internal static unsafe char* DsdDataCategoryName(ZcPlDSDData* data) => Host.DsdDataCategoryName(data);
    internal static unsafe char* DsdDataLogFilePath(ZcPlDSDData* data) => Host.DsdDataLogFilePath(data);
    internal static unsafe bool DsdDataIncludeLayerInfo(ZcPlDSDData* data) => Host.DsdDataIncludeLayerInfo(data);
    internal static unsafe void DsdDataSetIncludeLayerInfo(ZcPlDSDData* data, bool value) => Host.DsdDataSetIncludeLayerInfo(data, value);
    internal static unsafe bool DsdDataPromptForDwfName(ZcPlDSDData* data) => Host.DsdDataPromptForDwfName(data);
    internal static unsafe void DsdDataSetPromptForDwfName(ZcPlDSDData* data, bool value) => Host.DsdDataSetPromptForDwfName(data, value);
    internal static unsafe bool DsdDataPwdProtectPublishedDwf(ZcPlDSDData* data) => Host.DsdDataPwdProtectPublishedDwf(data);
    internal static unsafe void DsdDataSetPwdProtectPublishedDwf(ZcPlDSDData* data, bool value) => Host.DsdDataSetPwdProtectPublishedDwf(data, value);
    internal static unsafe bool DsdDataPromptForPassword(ZcPlDSDData* data) => Host.DsdDataPromptForPassword(data);
    internal static unsafe void DsdDataSetPromptForPassword(ZcPlDSDData* data, bool value) => Host.DsdDataSetPromptForPassword(data, value);
    /// <summary>
    /// Entries follow the same construct, copy and assign pattern as the data object.
    /// DestroyDsdEntry ends the life of an entry built in caller storage.
    /// </summary>
    internal static unsafe ZcPlDSDEntry* ConstructDsdEntry(ZcPlDSDEntry* place) => Host.ConstructDsdEntry(place);
    internal static unsafe void DestroyDsdEntry(ZcPlDSDEntry* entry) => Host.DestroyDsdEntry(entry);
    internal static unsafe ZcPlDSDEntry* CopyConstructDsdEntry(ZcPlDSDEntry* place, ZcPlDSDEntry* source) => Host.CopyConstructDsdEntry(place, source);
    internal static unsafe ZcPlDSDEntry* AssignDsdEntry(ZcPlDSDEntry* target, ZcPlDSDEntry* source) => Host.AssignDsdEntry(target, source);
    internal static unsafe char* DsdEntryDwgName(ZcPlDSDEntry* entry) => Host.DsdEntryDwgName(entry);
    internal static unsafe char* DsdEntryLayout(ZcPlDSDEntry* entry) => Host.DsdEntryLayout(entry);
    internal static unsafe char* DsdEntryTitle(ZcPlDSDEntry* entry) => Host.DsdEntryTitle(entry);
    internal static unsafe char* DsdEntryNps(ZcPlDSDEntry* entry) => Host.DsdEntryNps(entry);
    internal static unsafe char* DsdEntryNpsSourceDwg(ZcPlDSDEntry* entry) => Host.DsdEntryNpsSourceDwg(entry);

    /// <summary>
    /// Each add has a matching remove taking the same reactor pointer type. The DMM and publish UI
    /// pairs below follow the same pattern.
    /// </summary>
    internal static unsafe void zcPublishAddReactor(ZcPublishReactor* reactor) => Host.zcPublishAddReactor(reactor);
    internal static unsafe void zcPublishRemoveReactor(ZcPublishReactor* reactor) => Host.zcPublishRemoveReactor(reactor);
    internal static unsafe void zcDMMAddReactor(ZcDMMReactor* reactor) => Host.zcDMMAddReactor(reactor);
    internal static unsafe void zcDMMRemoveReactor(ZcDMMReactor* reactor) => Host.zcDMMRemoveReactor(reactor);
    internal static unsafe void zcPublishUIAddReactor(ZcPublishUIReactor* reactor) => Host.zcPublishUIAddReactor(reactor);
    internal static unsafe void zcPublishUIRemoveReactor(ZcPublishUIReactor* reactor) => Host.zcPublishUIRemoveReactor(reactor);
    /// <summary>
    /// The progress dialog pointer goes through as given, and the int result carries the host's
    /// status.
    /// </summary>
    internal static unsafe int zcplPublishDsd(char* dsdFile, ZcPlPlotProgressDialog* progressDialog) => Host.zcplPublishDsd(dsdFile, progressDialog);
    internal static unsafe int zcplPublishExecute(ZcPlDSDData* data, ZcPlPlotConfig* plotConfig) => Host.zcplPublishExecute(data, plotConfig);
    /// <summary>
    /// Publishes the selected layouts with only the page setup override flag as input.
    /// </summary>
    internal static int zcplPublishSelectedLayouts(bool overridePageSetup) => Host.zcplPublishSelectedLayouts(overridePageSetup);
    /// <summary>
    /// pageSetups and pageSetupPaths are parallel arrays whose length the caller states in
    /// pageSetupCount.
    /// </summary>
    internal static unsafe void zcplShowPublishDialog(ZcPlDSDData* data, ZcPlPlotConfig* plotConfig, char** pageSetups, char** pageSetupPaths, int pageSetupCount, char* optionsTitle, char* optionsButton) => Host.zcplShowPublishDialog(data, plotConfig, pageSetups, pageSetupPaths, pageSetupCount, optionsTitle, optionsButton);
    /// <summary>
    /// The chosen options are written to the separate result object, so data is passed in as input.
    /// </summary>
    internal static unsafe int zcplShowDwfOptionsDialog(ZcPlDSDData* data, ZcPlPlotConfig* plotConfig, char* title, ZcPlDSDData* result) => Host.zcplShowDwfOptionsDialog(data, plotConfig, title, result);

    internal static unsafe ZcGsManager* zcgsGetGsManager(ZcApDocument* doc) => Host.zcgsGetGsManager(doc);
    internal static unsafe void zcgsAddReactor(ZcGsReactor* reactor) => Host.zcgsAddReactor(reactor);
    internal static unsafe void zcgsRemoveReactor(ZcGsReactor* reactor) => Host.zcgsRemoveReactor(reactor);
    /// <summary>
    /// With createIfNone set, the host may create a view for the viewport instead of returning
    /// none.
    /// </summary>
    internal static unsafe ZcGsView* zcgsGetGsView(int viewportNumber, bool createIfNone) => Host.zcgsGetGsView(viewportNumber, createIfNone);
    internal static unsafe bool zcgsGetViewParameters(int viewportNumber, ZcGsView* view) => Host.zcgsGetViewParameters(viewportNumber, view);
    /// <summary>
    /// The three flags tell the host whether to regenerate, rescale and synchronise after applying
    /// the view.
    /// </summary>
    internal static unsafe bool zcgsSetViewParameters(int viewportNumber, ZcGsView* view, bool regenRequired, bool rescaleRequired, bool syncRequired) => Host.zcgsSetViewParameters(viewportNumber, view, regenRequired, rescaleRequired, syncRequired);

    // ---- windows: palettes, status bar, dialogs, window wrappers ----

    internal static unsafe HDC__* GetWindowDC(HWND__* h) => Host.GetWindowDC(h);
    internal static unsafe int GetDeviceCaps(HDC__* dc, int index) => Host.GetDeviceCaps(dc, index);
    internal static unsafe int ReleaseDC(HWND__* h, HDC__* dc) => Host.ReleaseDC(h, dc);
    /// <summary>
    /// Unlike the SendMessageA/W pair above, these take a ulong wParam and a long lParam.
    /// </summary>
    internal static unsafe int PostMessageW(HWND__* h, uint msg, ulong wParam, long lParam) => Host.PostMessageW(h, msg, wParam, lParam);
    /// <summary>
    /// Returns an icon pointer from Host.SendMessageW rather than an IntPtr. The ulong/long
    /// parameter types set it apart from the HICON overload above.
    /// </summary>
    internal static unsafe HICON__* SendMessageW(HWND__* h, uint msg, ulong wParam, long lParam) => Host.SendMessageW(h, msg, wParam, lParam);
    internal static unsafe int IsWindowVisible(HWND__* h) => Host.IsWindowVisible(h);
    internal static unsafe int IsIconic(HWND__* h) => Host.IsIconic(h);
    internal static unsafe int IsZoomed(HWND__* h) => Host.IsZoomed(h);
    /// <summary>
    /// Writes into the caller's rect and returns the host's int result.
    /// </summary>
    internal static unsafe int GetWindowRect(HWND__* h, tagRECT* rect) => Host.GetWindowRect(h, rect);
    internal static unsafe HWND__* GetDesktopWindow() => Host.GetDesktopWindow();
    internal static unsafe HWND__* GetParent(HWND__* h) => Host.GetParent(h);
    internal static unsafe HWND__* SetParent(HWND__* child, HWND__* parent) => Host.SetParent(child, parent);
    /// <summary>
    /// Wraps a raw handle as a CWnd pointer, which the CWnd_ calls below take.
    /// </summary>
    internal static unsafe CWnd* CWnd_FromHandle(HWND__* h) => Host.CWnd_FromHandle(h);
    /// <summary>
    /// The big flag is an int that picks which icon slot is set, and the previous icon is returned.
    /// </summary>
    internal static unsafe HICON__* CWnd_SetIcon(CWnd* wnd, HICON__* icon, int big) => Host.CWnd_SetIcon(wnd, icon, big);
    internal static unsafe int CWnd_SetWindowPos(CWnd* wnd, CWnd* insertAfter, int x, int y, int cx, int cy, uint flags) => Host.CWnd_SetWindowPos(wnd, insertAfter, x, y, cx, cy, flags);
    internal static unsafe int CWnd_ShowWindow(CWnd* wnd, int command) => Host.CWnd_ShowWindow(wnd, command);
    /// <summary>
    /// Takes an untyped object pointer, while AfxDynamicDownCast takes a CObject* and returns the
    /// cast pointer.
    /// </summary>
    internal static unsafe int CObject_IsKindOf(void* obj, CRuntimeClass* runtimeClass) => Host.CObject_IsKindOf(obj, runtimeClass);
    internal static unsafe CObject* AfxDynamicDownCast(CRuntimeClass* runtimeClass, CObject* obj) => Host.AfxDynamicDownCast(runtimeClass, obj);
    internal static unsafe CRuntimeClass* GetFloatingFrameRuntimeClass() => Host.GetFloatingFrameRuntimeClass();
    /// <summary>
    /// The palette set is viewed as a CZdUiPaletteSet* through a plain pointer cast. Every
    /// MgPaletteSetImp wrapper below relies on MgPaletteSetImp matching that layout.
    /// </summary>
    internal static unsafe void CFrameWnd_ShowControlBar(void* frame, MgPaletteSetImp* bar, int show, int delay) => Host.CFrameWnd_ShowControlBar(frame, (CZdUiPaletteSet*)bar, show, delay);

    /// <summary>
    /// Constructs a palette set in caller storage from its name and tool id.
    /// </summary>
    internal static unsafe void CZdUiPaletteSet_Construct(CZdUiPaletteSet* set, char* name, char* toolId) => Host.CZdUiPaletteSet_Construct(set, name, toolId);
    internal static unsafe int CZdUiPaletteSet_AddPalette(MgPaletteSetImp* set, CZdUiPalette* palette) => Host.CZdUiPaletteSet_AddPalette((CZdUiPaletteSet*)set, palette);
    /// <summary>
    /// Two overloads take either pointer type, and both reach the same host call.
    /// </summary>
    internal static unsafe int CZdUiPaletteSet_ItemCount(CZdUiPaletteSet* set) => Host.CZdUiPaletteSet_ItemCount(set);
    internal static unsafe int CZdUiPaletteSet_ItemCount(MgPaletteSetImp* set) => Host.CZdUiPaletteSet_ItemCount((CZdUiPaletteSet*)set);
    internal static unsafe CZdUiPalette* CZdUiPaletteSet_GetPalette(CZdUiPaletteSet* set, int index) => Host.CZdUiPaletteSet_GetPalette(set, index);
    internal static unsafe bool CZdUiPaletteSet_SetActivePalette(MgPaletteSetImp* set, int index) => Host.CZdUiPaletteSet_SetActivePalette((CZdUiPaletteSet*)set, index);
    /// <summary>
    /// Removes a palette by index, with no range check here.
    /// </summary>
    internal static unsafe bool CZdUiPaletteSet_RemoveByIndex(MgPaletteSetImp* set, int index) => Host.CZdUiPaletteSet_RemoveByIndex((CZdUiPaletteSet*)set, index);
    internal static unsafe int CZdUiPaletteSet_AutoRollUp(MgPaletteSetImp* set) => Host.CZdUiPaletteSet_AutoRollUp((CZdUiPaletteSet*)set);
    internal static unsafe bool CZdUiPaletteSet_SetAutoRollUp(MgPaletteSetImp* set, int value) => Host.CZdUiPaletteSet_SetAutoRollUp((CZdUiPaletteSet*)set, value);
    internal static unsafe void CZdUiPaletteSet_EnableDocking(MgPaletteSetImp* set, uint sides) => Host.CZdUiPaletteSet_EnableDocking((CZdUiPaletteSet*)set, sides);
    internal static unsafe int CZdUiPaletteSet_Opacity(MgPaletteSetImp* set) => Host.CZdUiPaletteSet_Opacity((CZdUiPaletteSet*)set);
    /// <summary>
    /// The opacity is given as a percentage and is not clamped here.
    /// </summary>
    internal static unsafe void CZdUiPaletteSet_SetOpacity(MgPaletteSetImp* set, int percent) => Host.CZdUiPaletteSet_SetOpacity((CZdUiPaletteSet*)set, percent);
    internal static unsafe int CZdUiPaletteSet_IsRolledUp(MgPaletteSetImp* set) => Host.CZdUiPaletteSet_IsRolledUp((CZdUiPaletteSet*)set);
    internal static unsafe void CZdUiPaletteSet_RollUp(MgPaletteSetImp* set) => Host.CZdUiPaletteSet_RollUp((CZdUiPaletteSet*)set);
    /// <summary>
    /// The animate flag only applies to rolling down; RollUp takes no options.
    /// </summary>
    internal static unsafe void CZdUiPaletteSet_RollDown(MgPaletteSetImp* set, bool animate) => Host.CZdUiPaletteSet_RollDown((CZdUiPaletteSet*)set, animate);
    internal static unsafe uint CZdUiPaletteSet_Style(MgPaletteSetImp* set) => Host.CZdUiPaletteSet_Style((CZdUiPaletteSet*)set);
    internal static unsafe void CZdUiPaletteSet_SetStyle(MgPaletteSetImp* set, uint style) => Host.CZdUiPaletteSet_SetStyle((CZdUiPaletteSet*)set, style);
    internal static unsafe int CZdUiPaletteSet_TitleBarLocation(MgPaletteSetImp* set) => Host.CZdUiPaletteSet_TitleBarLocation((CZdUiPaletteSet*)set);
    /// <summary>
    /// Takes the palette set's own enum, but the getter above returns a plain int.
    /// </summary>
    internal static unsafe void CZdUiPaletteSet_SetTitleBarLocation(MgPaletteSetImp* set, CZdUiPaletteSet.ZdUiTitleBarLocation location) => Host.CZdUiPaletteSet_SetTitleBarLocation((CZdUiPaletteSet*)set, location);
    internal static unsafe int CZdUiDockControlBar_IsFloating(MgPaletteSetImp* set) => Host.CZdUiDockControlBar_IsFloating((CZdUiPaletteSet*)set);
    /// <summary>
    /// The rect is passed by pointer and can carry the position for docking.
    /// </summary>
    internal static unsafe void CZdUiDockControlBar_DockControlBar(MgPaletteSetImp* set, uint dockBarId, tagRECT* rect) => Host.CZdUiDockControlBar_DockControlBar((CZdUiPaletteSet*)set, dockBarId, rect);
    /// <summary>
    /// Constructs a palette in caller storage. It is then handed to CZdUiPaletteSet_AddPalette.
    /// </summary>
    internal static unsafe void CZdUiPalette_Construct(CZdUiPalette* palette, char* name) => Host.CZdUiPalette_Construct(palette, name);

    internal static unsafe ZcApStatusBar* zcedGetApplicationStatusBar() => Host.zcedGetApplicationStatusBar();
    internal static unsafe HWND__* ZcApStatusBar_Window(ZcApStatusBar* bar) => Host.ZcApStatusBar_Window(bar);
    /// <summary>
    /// The tray flag picks which of the bar's two item lists each call works on, so an index or
    /// item only makes sense within that list.
    /// </summary>
    internal static unsafe int ZcApStatusBar_Count(ZcApStatusBar* bar, bool tray) => Host.ZcApStatusBar_Count(bar, tray);
    internal static unsafe ZcStatusBarItem* ZcApStatusBar_Item(ZcApStatusBar* bar, bool tray, int index) => Host.ZcApStatusBar_Item(bar, tray, index);
    internal static unsafe int ZcApStatusBar_IndexOf(ZcApStatusBar* bar, bool tray, ZcStatusBarItem* item) => Host.ZcApStatusBar_IndexOf(bar, tray, item);
    /// <summary>
    /// Inserts at the given index in the list chosen by tray.
    /// </summary>
    internal static unsafe int ZcApStatusBar_Insert(ZcApStatusBar* bar, bool tray, int index, ZcStatusBarItem* item) => Host.ZcApStatusBar_Insert(bar, tray, index, item);
    internal static unsafe bool ZcApStatusBar_RemoveAt(ZcApStatusBar* bar, bool tray, int index) => Host.ZcApStatusBar_RemoveAt(bar, tray, index);
    /// <summary>
    /// Constructs an item in caller storage for either the tray or the main bar. That same choice
    /// of list is then passed to Insert.
    /// </summary>
    internal static unsafe void ZcStatusBarItem_Construct(ZcStatusBarItem* item, bool tray) => Host.ZcStatusBarItem_Construct(item, tray);
    internal static unsafe char* ZcStatusBarItem_Text(ZcStatusBarItem* item) => Host.ZcStatusBarItem_Text(item);
    internal static unsafe void ZcStatusBarItem_SetText(ZcStatusBarItem* item, char* text) => Host.ZcStatusBarItem_SetText(item, text);
    internal static unsafe char* ZcStatusBarItem_ToolTipText(ZcStatusBarItem* item) => Host.ZcStatusBarItem_ToolTipText(item);
    internal static unsafe void ZcStatusBarItem_SetToolTipText(ZcStatusBarItem* item, char* text) => Host.ZcStatusBarItem_SetToolTipText(item, text);
    internal static unsafe HICON__* ZcStatusBarItem_Icon(ZcStatusBarItem* item) => Host.ZcStatusBarItem_Icon(item);
    internal static unsafe void ZcStatusBarItem_SetIcon(ZcStatusBarItem* item, HICON__* icon) => Host.ZcStatusBarItem_SetIcon(item, icon);
    internal static unsafe bool ZcStatusBarItem_IsEnabled(ZcStatusBarItem* item) => Host.ZcStatusBarItem_IsEnabled(item);
    internal static unsafe void ZcStatusBarItem_Enable(ZcStatusBarItem* item, bool enable) => Host.ZcStatusBarItem_Enable(item, enable);
    internal static unsafe bool ZcStatusBarItem_IsVisible(ZcStatusBarItem* item) => Host.ZcStatusBarItem_IsVisible(item);
    internal static unsafe void ZcStatusBarItem_SetVisible(ZcStatusBarItem* item, bool visible) => Host.ZcStatusBarItem_SetVisible(item, visible);

    internal static unsafe HMENU__* CreatePopupMenu() => Host.CreatePopupMenu();
    /// <summary>
    /// The id or submenu handle is a ulong, so it can carry a full pointer.
    /// </summary>
    internal static unsafe int AppendMenuW(HMENU__* menu, uint flags, ulong idOrSubMenu, char* text) => Host.AppendMenuW(menu, flags, idOrSubMenu, text);
    internal static unsafe int DestroyMenu(HMENU__* menu) => Host.DestroyMenu(menu);
    /// <summary>
    /// Tracks a menu made by CreatePopupMenu, which is freed afterwards through DestroyMenu.
    /// </summary>
    internal static unsafe int TrackPopupMenu(HMENU__* menu, uint flags, int x, int y, int reserved, HWND__* owner, tagRECT* rect) => Host.TrackPopupMenu(menu, flags, x, y, reserved, owner, rect);
    /// <summary>
    /// The context and title are registered together, and removal takes only the context.
    /// </summary>
    internal static unsafe bool zcedAddDefaultContextMenu(ContextMenuExtImpl* context, char* title) => Host.zcedAddDefaultContextMenu(context, title);
    internal static unsafe bool zcedRemoveDefaultContextMenu(ContextMenuExtImpl* context) => Host.zcedRemoveDefaultContextMenu(context);

    internal static unsafe int zcedGetFileNavDialog(char* title, char* defaultName, char* extension, char* dialogName, int flags, resbuf** result) => Host.zcedGetFileNavDialog(title, defaultName, extension, dialogName, flags, result);
    /// <summary>
    /// Edits the color in place, and the bool result reports the dialog's outcome.
    /// </summary>
    internal static unsafe bool zcedSetColorDialogTrueColor(ZcCmColor* color, bool allowMetaColor, int tabs) => Host.zcedSetColorDialogTrueColor(color, allowMetaColor, tabs);
    internal static unsafe bool zcedLinetypeDialog(ZcDbObjectId* linetype, bool includeByBlockByLayer) => Host.zcedLinetypeDialog(linetype, includeByBlockByLayer);
    internal static unsafe bool zcedLineWeightDialog(int* lineWeight, bool includeByBlockByLayer) => Host.zcedLineWeightDialog(lineWeight, includeByBlockByLayer);
    /// <summary>
    /// Writes the chosen style into the caller's buffer of the given size.
    /// </summary>
    internal static unsafe bool zcedPlotStyleDialog(char* current, bool includeByBlockByLayer, char* result, int size) => Host.zcedPlotStyleDialog(current, includeByBlockByLayer, result, size);

}
