/*
 * Holds the data carried by drag events. DraggingEndedEventArgs copies a native status, pick point
 * and offset vector into managed values once, at construction, and exposes them read-only.
 * DraggingEventArgs carries the prompt text.
 */
using System;
using Zcad;

namespace EvnoTec.ZaldeLix.EditorInput
{
  public sealed class DraggingEndedEventArgs : EventArgs
  {
    /// <summary>
    /// Both pointers are dereferenced at once, so they must be non-null and valid for this call.
    /// The event args keep their own copies, not the native memory.
    /// </summary>
    internal unsafe DraggingEndedEventArgs(Zcad.PromptStatus status, ZcGePoint3d* pickPt, ZcGeVector3d* vecOffset)
    {
      mPromptStatus = (PromptStatus)status;
      mPickPt = new Geometry.Point3d(pickPt->x, pickPt->y, pickPt->z);
      mOffset = new Geometry.Vector3d(vecOffset->x, vecOffset->y, vecOffset->z);
    }

    public EvnoTec.ZaldeLix.Geometry.Vector3d Offset
    {
        get
        {
            return mOffset;
        }
    }

    public EvnoTec.ZaldeLix.Geometry.Point3d PickPoint
    {
        get
        {
            return mPickPt;
        }
    }

    public PromptStatus Status
    {
        get
        {
            return mPromptStatus;
        }
    }

    private Geometry.Vector3d mOffset;
    private Geometry.Point3d mPickPt;
    private PromptStatus mPromptStatus;
  }

    public sealed class DraggingEventArgs : EventArgs
    {
        public DraggingEventArgs(string prompt)
        {
            mstrPrompt = prompt;
        }

        public string Prompt
        {
            get
            {
                return mstrPrompt;
            }
        }

        private string mstrPrompt;
    }
}
