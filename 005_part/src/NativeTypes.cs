// The plug-in's own native classes that Module1's extern signatures name; their code is native and is
// not rebuilt (no job reaches it), so they stay opaque here.
internal struct CArAcBinaryData { }
internal struct CArAcClipPlaneObject { }
internal struct CArAcCommonDraw { }
internal struct CArAcDecalList { }
internal struct CArAcDoc { }
internal struct CArAcFog { }
internal struct CArAcGiGeometry { }
internal struct CArAcGroundPlane { }
internal struct CArAcLight { }
internal struct CArAcObjectProps { }
internal struct CArAcSubEntityTraits { }
internal struct CArAcToolkit { }
internal struct CArAcTriangulator { }
internal struct CArUiLight { }
internal struct ArAcnXtSceneWriter { }
