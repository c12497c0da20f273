// Stand-in for the DirectX and COM interface types (DirectDraw 7, Direct3D 7, DirectMusic 8, _GUID, IUnknown).
// DirectX and COM can't be had here: these are plain unmanaged structs, so GameLib's pointer fields and
// NativeMethods' declarations compile. No DirectX object is ever made, so those pointers stay null.
struct IDirectDraw7 { }
struct IDirectDrawSurface7 { }
struct IDirect3D7 { }
struct IDirect3DDevice7 { }
struct IDirectMusic8 { }
struct IDirectMusicPerformance8 { }
struct IDirectMusicLoader8 { }
struct IDirectMusicPort { }
struct IDirectMusicSegment8 { }
struct IDirectMusicAudioPath { }
struct _GUID { }
struct IUnknown { }
