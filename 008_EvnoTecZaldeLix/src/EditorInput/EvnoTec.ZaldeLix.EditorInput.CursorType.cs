/*
 * Cursor shapes for input prompts. Crosshair is 0 and the others count up to PickfirstOrGrips at
 * 11. NoSpecialCursor is -1, outside that run, so it never collides with a real shape.
 */
using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.EditorInput
{
    public enum CursorType
    {
        Crosshair,
        RectangularCursor,
        RubberBand,
        NotRotated,
        TargetBox,
        RotatedCrosshair,
        CrosshairNoRotate,
        Invisible,
        EntitySelect,
        Parallelogram,
        EntitySelectNoPerspective,
        PickfirstOrGrips,
        NoSpecialCursor = -1
    }
}
