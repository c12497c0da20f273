/*
 * xUnit tests for GraphicDevice. They draw onto small render targets and read single pixels back
 * through reflection on the private bitmap field of GraphicObject. They check scaling, mirroring,
 * colour-key transparency, modulator blending, the colour-only Render, Blt copying and refusal
 * after Dispose. xUnit creates the class anew for each test, so each test gets a fresh device.
 */
using System;
using System.Drawing;
using System.Reflection;
using GameLib;
using Xunit;

public class GraphicDeviceTests {
    readonly GraphicDevice device = new GraphicDevice();

    // A texture of two pixels: white, the colour key, then red.
    Texture KeyedTexture() {
        // The bitmap can be disposed as soon as CreateTexture returns, because the texture keeps
        // its own copy.
        using (Bitmap bitmap = new Bitmap(2, 1)) {
            bitmap.SetPixel(0, 0, Color.White);
            bitmap.SetPixel(1, 0, Color.Red);
            return device.CreateTexture(bitmap, Color.White);
        }
    }

    static Color Pixel(GraphicObject surface, int x, int y) {
        // The pixels are reached through reflection because the field is not public; both Texture
        // and RenderTarget arrive here as GraphicObject.
        Bitmap bitmap = (Bitmap)typeof(GraphicObject).GetField("bitmap", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(surface);
        return bitmap.GetPixel(x, y);
    }

    static void AssertColor(int a, int r, int g, int b, Color actual) {
        // A tolerance of 2 per channel allows for rounding in Blend's integer divisions.
        Assert.True(Math.Abs(actual.A - a) <= 2 && Math.Abs(actual.R - r) <= 2 && Math.Abs(actual.G - g) <= 2 && Math.Abs(actual.B - b) <= 2,
            string.Format("expected ({0},{1},{2},{3}), got {4}", a, r, g, b, actual));
    }

    /// <summary>
    /// SetDestination has to come before BeginScene, which locks that target, and the caller must
    /// already have prepared the source.
    /// </summary>
    void RenderScene(RenderTarget target, Rectangle dest, Rectangle src) {
        device.SetDestination(target);
        device.BeginScene();
        device.Render(dest, src);
        device.EndScene();
    }

    [Fact]
    public void Render_ScalesTheSourceOntoABlackTargetAndLeavesTheColourKeyTransparent() {
        RenderTarget target = device.CreateRenderTarget(4, 2);
        device.PrepareSource(KeyedTexture());
        // The 2x1 source is stretched to 4x2. Columns 0-1 take the transparent texel 0 and stay
        // black, while columns 2-3 take the red texel.
        RenderScene(target, new Rectangle(0, 0, 4, 2), new Rectangle(0, 0, 2, 1));
        AssertColor(255, 0, 0, 0, Pixel(target, 0, 0));
        AssertColor(255, 0, 0, 0, Pixel(target, 1, 1));
        AssertColor(255, 255, 0, 0, Pixel(target, 2, 0));
        AssertColor(255, 255, 0, 0, Pixel(target, 3, 1));
    }

    [Fact]
    public void Render_MirrorsASourceOfNegativeWidth() {
        RenderTarget target = device.CreateRenderTarget(2, 1);
        device.PrepareSource(KeyedTexture());
        // X=1 with width -2 covers columns 0-1 in reverse, so destination 0 reads red and
        // destination 1 reads the transparent texel.
        RenderScene(target, new Rectangle(0, 0, 2, 1), new Rectangle(1, 0, -2, 1));
        AssertColor(255, 255, 0, 0, Pixel(target, 0, 0));
        AssertColor(255, 0, 0, 0, Pixel(target, 1, 0));
    }

    [Fact]
    public void Render_MultipliesEachChannelAndAlphaByTheModulator() {
        RenderTarget target = device.CreateRenderTarget(2, 1);
        device.Fill(target, Color.Blue);
        device.PrepareSource(KeyedTexture());
        device.SetModulator(Color.FromArgb(255, 128, 255, 255));
        // With an opaque texel, a=255 and under=0, so the blue underneath disappears and red
        // becomes 255*128/255 = 128.
        RenderScene(target, new Rectangle(0, 0, 1, 1), new Rectangle(1, 0, 1, 1));
        AssertColor(255, 128, 0, 0, Pixel(target, 0, 0));
        device.SetModulator(Color.FromArgb(128, 255, 255, 255));
        // A modulator alpha of 128 gives a=128 and under=127, so red becomes 128 and blue 127
        // shows through from underneath.
        RenderScene(target, new Rectangle(1, 0, 1, 1), new Rectangle(1, 0, 1, 1));
        AssertColor(255, 128, 0, 127, Pixel(target, 1, 0));
    }

    [Fact]
    public void RenderWithoutSource_BlendsTheModulatorOverTheRectangleOrTheWholeTarget() {
        RenderTarget target = device.CreateRenderTarget(2, 1);
        // Removing the source before BeginScene means only the target gets locked.
        device.UnprepareSource();
        device.SetModulator(Color.FromArgb(255, 0, 255, 0));
        device.SetDestination(target);
        device.BeginScene();
        // Only pixel 1 is covered, where opaque green over black gives green; pixel 0 stays black.
        device.Render(new Rectangle(1, 0, 1, 1));
        device.EndScene();
        AssertColor(255, 0, 0, 0, Pixel(target, 0, 0));
        AssertColor(255, 0, 255, 0, Pixel(target, 1, 0));
        device.SetModulator(Color.FromArgb(128, 255, 255, 255));
        device.BeginScene();
        // Empty covers both pixels. Black becomes (128,128,128), and green becomes (128,255,128)
        // because g = (255*128 + 255*127)/255 = 255.
        device.Render(Rectangle.Empty);
        device.EndScene();
        AssertColor(255, 128, 128, 128, Pixel(target, 0, 0));
        AssertColor(255, 128, 255, 128, Pixel(target, 1, 0));
    }

    [Fact]
    public void Blt_CopiesPixelsUnblended_AndAnEmptyRectangleCopiesTheWholeSource() {
        RenderTarget src = device.CreateRenderTarget(2, 1);
        RenderTarget dest = device.CreateRenderTarget(3, 1);
        // GetGraphics and ReleaseGraphics bracket direct GDI+ drawing on the source, which paints
        // pixel 0 lime.
        Graphics g = src.GetGraphics();
        g.FillRectangle(Brushes.Lime, 0, 0, 1, 1);
        src.ReleaseGraphics(g);
        // Only src pixel 0 is copied, to dest pixel 2, so dest pixel 1 keeps its black.
        device.Blt(dest, new Point(2, 0), src, new Rectangle(0, 0, 1, 1));
        AssertColor(255, 0, 0, 0, Pixel(dest, 1, 0));
        AssertColor(255, 0, 255, 0, Pixel(dest, 2, 0));
        device.Fill(src, Color.Transparent);
        // The three-argument Blt copies the whole transparent source onto pixels 1-2 and
        // overwrites them with transparency, not blending.
        device.Blt(dest, new Point(1, 0), src);
        AssertColor(0, 0, 0, 0, Pixel(dest, 1, 0));
        AssertColor(0, 0, 0, 0, Pixel(dest, 2, 0));
        // Pixel 0 lies outside the copied area and stays black.
        AssertColor(255, 0, 0, 0, Pixel(dest, 0, 0));
    }

    [Fact]
    public void ADisposedDeviceOrSurfaceRefusesWork() {
        RenderTarget target = device.CreateRenderTarget(1, 1);
        target.Dispose();
        Assert.Throws<ObjectDisposedException>(() => target.GetGraphics());
        // Disposing the device here affects only this test's own instance.
        device.Dispose();
        Assert.Throws<ObjectDisposedException>(() => device.CreateRenderTarget(1, 1));
    }
}
