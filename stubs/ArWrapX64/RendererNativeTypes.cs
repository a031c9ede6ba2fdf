// Stand-in for the renderer core's native types (not rebuilt here) that the render module's extern signatures name; opaque, no members are called.
namespace ArWrapX64
{
    public struct ArVec3 { public float x, y, z; }
    public struct CArDoc { }
    public struct CArInstance { }
    public struct CArIntArray { }
    public struct CArArray { }
    public struct CArArena { }
    public struct nXtBlockDef { }
    public struct nXtDecal { }
    public struct nXtFile { }
    public struct nXtGroup { }
    public struct nXtInstance { }
    public struct nXtIntArray { }
    public struct nXtLayer { }
    public struct nXtLight { }
    public struct nXtLighting { }
    public struct nXtMapping { }
    public struct nXtMaterial { }
    public struct nXtMesh { }
    public struct nXtNode { }
    public struct nXtPlant { }
    public struct nXtPlantDef { }
    public struct nXtSceneTriangulator { }
    public struct nXtSky { }
    public struct nXtSun { }
    public struct nXtTexture { }
    public struct nXtTransform { }
}
