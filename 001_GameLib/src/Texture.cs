/*
 * Texture and GDITexture add no members of their own. Both only pass the surface pointer and size
 * to GraphicObject's constructor.
 */
using System;
using System.Drawing;

namespace GameLib {
    // Texture クラスは、テクスチャを表現するクラスです。
    public class Texture : GraphicObject {
        internal Texture(IntPtr ddSurface, Size surfaceSize)
            : base(ddSurface, surfaceSize) {
        }
    };

    // GDITexture クラスは、Texture クラスの拡張クラスです。
    // テクスチャに対して直接 GDI 描画を行うことができます。
    public class GDITexture : Texture {
        internal GDITexture(IntPtr ddSurface, Size surfaceSize)
            : base(ddSurface, surfaceSize) {
        }
    };
}
