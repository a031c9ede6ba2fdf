using System;

public unsafe partial class ArAcObjReader
{
    ~ArAcObjReader()
    {
        Dispose(false);
    }

    /// <summary>
    /// Releases the renderer arrays and arenas the reader holds. Each pointer is cleared, so a
    /// second call releases nothing.
    /// </summary>
    private void Destroy()
    {
        FreeArray(ref Vertices);
        FreeArray(ref Normals);
        FreeArray(ref TexCoords);
        FreeArray(ref m_pHashTable);
        FreeArray(ref Faces);
        FreeArray(ref Meshes);
        FreeArray(ref Materials);
        FreeArena(ref m_pArena);
        FreeArena(ref m_pHashArena);
        m_nMeshVerts = 0;
        m_pMtlFileName = null;
    }

    private static void FreeArray(ref CArArray* array)
    {
        if (array != null)
        {
            Module1.FreeBlock(array);
            array = null;
        }
    }

    private static void FreeArena(ref CArArena* arena)
    {
        if (arena != null)
        {
            Module1.DestroyArena(arena);
            Module1.FreeBlock(arena);
            arena = null;
        }
    }
}
