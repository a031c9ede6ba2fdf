using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;
using PointFilterWrapperLib;

namespace EvnoTec.ZaldeLix.EditorInput
{
    #region "Wrapper"

    #endregion
}
