// ArAcTexturedMesh.cs : Main DLL File

using System;
using System.Runtime.InteropServices;

public unsafe partial class ArAcObjReader : IDisposable
{
    /// <summary>
    /// These are raw native pointers, not tracked by the garbage collector; they are only reached
    /// through this object.
    /// </summary>
    public CArArray* Vertices;          // pointer to vertex metaarray
    public CArArray* Normals;          // pointer to normal metaarray
    public CArArray* TexCoords;         // pointer to texture vert metaarray
    public CArArena* m_pArena;      // pointer to the arena to draw from
    public CArArray* m_pHashTable;      // pointer to hash table metaarray
    public CArArena* m_pHashArena;      // pointer to array of arenas
    public CArArray* Faces;          // pointer to face metawrap
    public CArArray* Meshes;          // pointer to material sequence metawrap
    public CArArray* Materials;        // pointer to materials definition metaarray

    public int  m_nMeshVerts;
    public string m_pMtlFileName;

    private void OnDispose() {
        Destroy();
    }

    /// <summary>
    /// Both branches end in Destroy, so native memory is released whether this runs from Dispose or
    /// from finalization.
    /// </summary>
    protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing) {
        if (disposing) {
            OnDispose();
        }
        else {
            Destroy();
        }
    }

    public void Dispose() {
        Dispose(true);
        // Called only after Dispose(true) finishes, so no finalizer runs for this object once its
        // native resources are released.
        System.GC.SuppressFinalize(this);
    }
}
