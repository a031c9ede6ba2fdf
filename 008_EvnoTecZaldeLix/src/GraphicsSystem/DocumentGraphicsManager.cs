using System;

namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public sealed unsafe partial class Document
    {
        /// <summary>
        /// The drawing's GS manager, made on first use and then reused, as the Editor is.
        /// </summary>
        public GraphicsSystem.Manager GraphicsManager
        {
            get
            {
                if (mGsManager == null)
                    mGsManager = new GraphicsSystem.Manager(new IntPtr(Module1.zcgsGetGsManager(GetImpObj())));
                return mGsManager;
            }
        }
    }
}
