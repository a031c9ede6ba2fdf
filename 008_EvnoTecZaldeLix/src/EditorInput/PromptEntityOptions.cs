/*
 * Holds the settings for an entity prompt: a list of allowed runtime classes, a reject message and
 * whether objects on locked layers may be picked. A reject message must be set with
 * SetRejectMessage before any class can be added. Every mutator except the redeclared AllowNone
 * calls throwIfReadOnly first, so those changes fail once the options are read-only. Allowed
 * classes are kept unique by comparing the unmanaged class pointers their wrappers hold.
 */
namespace EvnoTec.ZaldeLix.EditorInput;

using System;
using System.Collections;
using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.Runtime;

public sealed partial class PromptEntityOptions : PromptEditorOptions
{
    /// <summary>
    /// Created on the first AddAllowedClass and null until then, which RemoveAllowedClass treats as
    /// an empty list.
    /// </summary>
    private ArrayList mAllowClasses;
    private bool m_allowObjectOnLockedLayer;
    private string mRejectMessage;

    public PromptEntityOptions(string messageAndKeywords, string globalKeywords)
      : base(messageAndKeywords, globalKeywords)
    {
        this.m_allowObjectOnLockedLayer = false;
    }

    public PromptEntityOptions(string message)
      : base(message)
    {
        this.m_allowObjectOnLockedLayer = false;
    }

    /// <summary>
    /// Builds the options from raw prompt and keyword character pointers, taking the locked-layer
    /// choice from the caller instead of defaulting it to false.
    /// </summary>
    internal unsafe PromptEntityOptions(
      char* promptString,
      int initGetFlags,
      char* pKeywords,
      [MarshalAs(UnmanagedType.U1)] bool allowObjectOnLockedLayer)
      : base(promptString, initGetFlags, pKeywords)
    {
        this.m_allowObjectOnLockedLayer = allowObjectOnLockedLayer;
    }

    public unsafe void AddAllowedClass(Type type, [MarshalAs(UnmanagedType.U1)] bool exactMatch)
    {
        this.throwIfReadOnly();
        if (this.mRejectMessage == null)
            throw new InvalidOperationException("Use SetRejectMessage first.");
        // The Type is mapped to its runtime class, and the raw pointer inside that wrapper is the
        // key used to spot a class already listed.
        EvnoTec.ZaldeLix.Runtime.RXClass classToMatch = RXObject.GetClass(type);
        ZcRxClass* pClassToMatch = (ZcRxClass*)((DisposableWrapper)classToMatch).UnmanagedObject.ToPointer();
        if (this.mAllowClasses == null)
            this.mAllowClasses = new ArrayList();
        int count = this.mAllowClasses.Count;
        for (int index = 0; index < count; ++index)
        {
            AllowedClass allowClass = (AllowedClass)this.mAllowClasses[index];
            // On a match, exactMatch is assigned to the found entry and the method returns, so
            // adding the same type twice leaves a single entry.
            if ((IntPtr)((DisposableWrapper)allowClass.ClassToMatch).UnmanagedObject.ToPointer() == (IntPtr)pClassToMatch)
            {
                allowClass.ExactMatch = exactMatch;
                return;
            }
        }
        AllowedClass allowedClass = new(classToMatch, exactMatch);
        this.mAllowClasses.Add((object)allowedClass);
    }

    public unsafe void RemoveAllowedClass(Type type)
    {
        this.throwIfReadOnly();
        if (this.mAllowClasses == null)
            return;
        ZcRxClass* pClassToMatch = (ZcRxClass*)((DisposableWrapper)RXObject.GetClass(type)).UnmanagedObject.ToPointer();
        int count = this.mAllowClasses.Count;
        for (int index = 0; index < count; ++index)
        {
            // Only the first entry with the same class pointer is removed; a type never added
            // leaves the list unchanged.
            if ((IntPtr)((DisposableWrapper)((AllowedClass)this.mAllowClasses[index]).ClassToMatch).UnmanagedObject.ToPointer() == (IntPtr)pClassToMatch)
            {
                this.mAllowClasses.RemoveAt(index);
                break;
            }
        }
    }

    public void SetRejectMessage(string message)
    {
        this.throwIfReadOnly();
        this.mRejectMessage = message;
    }

    public new bool AllowNone
    {
        [return: MarshalAs(UnmanagedType.U1)]
        get => base.AllowNone;
        [param: MarshalAs(UnmanagedType.U1)]
        set => base.AllowNone = value;
    }

    public bool AllowObjectOnLockedLayer
    {
        [return: MarshalAs(UnmanagedType.U1)]
        get => this.m_allowObjectOnLockedLayer;
        [param: MarshalAs(UnmanagedType.U1)]
        set
        {
            this.throwIfReadOnly();
            this.m_allowObjectOnLockedLayer = value;
        }
    }
}
