using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;
using SelectionSetStructWrapperLib;

namespace EvnoTec.ZaldeLix.EditorInput
{
    #region "Wrapper"

    #endregion
}
