using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace SYTAREX.Extensions
{
    /// <summary>
    /// All writers here fill 32-bit pixels in B, G, R, A byte order and accept only
    /// 4-byte-per-pixel formats.
    /// </summary>
    public static class BitmapExtensions
	{
		/// <summary>
		/// Arrays are indexed [x, y] with y = 0 at the top row. Each array must be at least as
		/// large as the bitmap in both dimensions.
		/// </summary>
		public static void SetPixels(this Bitmap bmp, byte[,] alpha, byte[,] red, byte[,] green, byte[,] blue)
		{
			// The lock covers the whole image. The finally block below always releases it,
			// including when the format check throws.
			var bitmapData = bmp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadWrite, bmp.PixelFormat);

			try
			{
				// A 32-bit format gives 32 / 8 = 4. A 24-bit image gives 3 and is rejected before
				// any bytes are touched.
				int bpp = Image.GetPixelFormatSize(bmp.PixelFormat) / 8;

				if (bpp != 4)
				{
					throw new ArgumentException(string.Format("invalid pixel format: {0}", bpp));
				}

				// Get the address of the first line.
				IntPtr ptr = bitmapData.Scan0;

				// Declare an array to hold the bytes of the bitmap.
				Byte[] rgbaValues = new byte[bitmapData.Stride * bmp.Height];

				// Copy the RGB values into the array.
				System.Runtime.InteropServices.Marshal.Copy(ptr, rgbaValues, 0, rgbaValues.Length);

				// Add the Clipped color values to the Raw Data Bytes.
				for (int yThis = 0; yThis < bitmapData.Height; yThis++)
				{
					// Stride is the byte length of one row. It can exceed width * 4, so rows are
					// addressed by stride, never by width.
					int stride = yThis * bitmapData.Stride;

					for (int xThis = 0; xThis < bitmapData.Width; xThis++)
					{
						// For example, with stride 400, the pixel at (3, 2) starts at byte 2 * 400
						// + 3 * 4 = 812.
						int idx = (xThis * bpp) + stride;

                        //------------------------------------------------------------------------
                        // + Byte 0: blue channel
                        // + Byte 1: green channel
                        // + Byte 2: red channel
                        // + Byte 3: alpha channel
                        //------------------------------------------------------------------------
                        rgbaValues[idx] = blue[xThis, yThis];
                        rgbaValues[idx + 1] = green[xThis, yThis];
                        rgbaValues[idx + 2] = red[xThis, yThis];
                        rgbaValues[idx + 3] = alpha[xThis, yThis];
                    }
				}

				// Copy the RGB values back to the bitmap
				System.Runtime.InteropServices.Marshal.Copy(rgbaValues, 0, ptr, rgbaValues.Length);
			}
			finally
			{
				bmp.UnlockBits(bitmapData);
			}
		}

        /// <summary>
        /// The array's y axis points up: colorData[x, 0] is drawn on the bottom row of the image.
        /// </summary>
        public static void SetPixels_YUp(this Bitmap bmp, Color[,] colorData)
        {
            var bitmapData = bmp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadWrite, bmp.PixelFormat);

            try
            {
                int bpp = Image.GetPixelFormatSize(bmp.PixelFormat) / 8;

                if (bpp != 4)
                {
                    throw new ArgumentException(string.Format("invalid pixel format: {0}", bpp));
                }

                // Get the address of the first line.
                IntPtr ptr = bitmapData.Scan0;

                // Declare an array to hold the bytes of the bitmap.
                Byte[] rawBytes = new byte[bitmapData.Stride * bmp.Height];

                // Copy the RGB values into the array.
                System.Runtime.InteropServices.Marshal.Copy(ptr, rawBytes, 0, rawBytes.Length);

                // Add the Clipped color values to the Raw Data Bytes.
                for (int yThis = 0; yThis < bitmapData.Height; yThis++)
                {
                    int stride = yThis * bitmapData.Stride;

                    for (int xThis = 0; xThis < bitmapData.Width; xThis++)
                    {
                        int idx = (xThis * bpp) + stride;
                        // Image row yThis reads source row Height - yThis - 1. For example, with a
                        // height of 10, image row 0 reads source row 9.
                        var c = colorData[xThis, bmp.Height - yThis-1];

                        //------------------------------------------------------------------------
                        // + Byte 0: blue channel
                        // + Byte 1: green channel
                        // + Byte 2: red channel
                        // + Byte 3: alpha channel
                        //------------------------------------------------------------------------
                        rawBytes[idx] = c.B;
                        rawBytes[idx + 1] = c.G;
                        rawBytes[idx + 2] = c.R;
                        rawBytes[idx + 3] = c.A;

                    }
                }

                // Copy the RGB values back to the bitmap
                System.Runtime.InteropServices.Marshal.Copy(rawBytes, 0, ptr, rawBytes.Length);
            }
            finally
            {
                bmp.UnlockBits(bitmapData);
            }
        }
        /// <summary>
        /// Wraps a bitmap whose pixels live in a pinned managed array. Writing to Bits changes the
        /// image directly, with no LockBits call.
        /// </summary>
        public class DirectBitmap : IDisposable
        {
            public Bitmap Bitmap { get; private set; }
            public byte[] Bits { get; private set; }
            public bool Disposed { get; private set; }
            public int Height { get; private set; }
            public int Width { get; private set; }

            /// <summary>
            /// Nullable so that Dispose can skip the free when no handle exists.
            /// </summary>
            protected GCHandle? BitsHandle { get; private set; }

            /// <summary>
            /// Bits holds width * height * 4 bytes with no row padding, so the stride passed to
            /// Bitmap is exactly width * 4.
            /// </summary>
            public DirectBitmap(int width, int height)
            {
                Width = width;
                Height = height;
                Bits = new byte[width * height * 4];
                // Pinning keeps the array at a fixed address. The bitmap holds that raw pointer
                // for its whole lifetime.
                BitsHandle = GCHandle.Alloc(Bits, GCHandleType.Pinned);
                // The format is premultiplied ARGB, so R, G and B should already be scaled by A to
                // display as intended.
                Bitmap = new Bitmap(width, height, width * 4, System.Drawing.Imaging.PixelFormat.Format32bppPArgb, BitsHandle.Value.AddrOfPinnedObject());
            }
            /// <summary>
            /// Only the dimensions of data are used: nX comes from dimension 0 and nY from
            /// dimension 1. Every colour comes from colorFunc.
            /// </summary>
            public static DirectBitmap CreateFromData_YUp<T>(T[,] data, Func<int, int, Color> colorFunc)
            {
                int nX = data.GetLength(0);
                int nY = data.GetLength(1);
                return CreateFromData_YUp(nX, nY, colorFunc);
            }
            public static DirectBitmap CreateFromData_YUp(int nX, int nY, Color[,] colorData)
            {
                var result = new DirectBitmap(nX, nY);
                for (int yThis = 0; yThis < nY; yThis++)
                {
                    // With no padding, a row's offset in pixels is yThis * nX. It becomes a byte
                    // offset after the multiplication by 4 below.
                    int stride = yThis * nX;

                    for (int xThis = 0; xThis < nX; xThis++)
                    {
                        // For example, with nX = 5, the pixel at (2, 3) starts at byte (2 + 15) *
                        // 4 = 68.
                        int idx = (xThis + stride) * 4;
                        // Flips vertically, the same way as SetPixels_YUp: source row 0 lands on
                        // the last bitmap row.
                        var c = colorData[xThis, nY - yThis - 1];

                        //------------------------------------------------------------------------
                        // + Byte 0: blue channel
                        // + Byte 1: green channel
                        // + Byte 2: red channel
                        // + Byte 3: alpha channel
                        //------------------------------------------------------------------------
                        result.Bits[idx] = c.B;
                        result.Bits[idx + 1] = c.G;
                        result.Bits[idx + 2] = c.R;
                        result.Bits[idx + 3] = c.A;
                    }
                }
                return result;
            }
            public static DirectBitmap CreateFromData_YUp(int nX, int nY, Func<int, int, Color> colorFunc)
            {
                var result = new DirectBitmap(nX, nY);
                for (int yThis = 0; yThis < nY; yThis++)
                {
                    int stride = yThis * nX;

                    for (int xThis = 0; xThis < nX; xThis++)
                    {
                        int idx = (xThis + stride) * 4;
                        // colorFunc receives y-up coordinates, so (x, 0) is the bottom row.
                        var c = colorFunc.Invoke(xThis, nY - yThis - 1);

                        //------------------------------------------------------------------------
                        // + Byte 0: blue channel
                        // + Byte 1: green channel
                        // + Byte 2: red channel
                        // + Byte 3: alpha channel
                        //------------------------------------------------------------------------
                        result.Bits[idx] = c.B;
                        result.Bits[idx + 1] = c.G;
                        result.Bits[idx + 2] = c.R;
                        result.Bits[idx + 3] = c.A;
                    }
                }
                return result;
            }
            /// <summary>
            /// Safe to call repeatedly; only the first call does anything.
            /// </summary>
            public void Dispose()
            {
                if (Disposed) return;
                Disposed = true;
                // The bitmap is disposed before the handle is freed, because it points into the
                // pinned array.
                Bitmap.Dispose();
                BitsHandle?.Free();
            }

            public void SetPixel_YUp(int x, int y, Color c)
            {
                // y counts up from the bottom. For example, with Width 4 and Height 3, the point
                // (1, 0) maps to byte (1 + 2 * 4) * 4 = 36. Coordinates are not range-checked.
                int idx = (x + (Height - y - 1) * Width) * 4;
                //------------------------------------------------------------------------
                // + Byte 0: blue channel
                // + Byte 1: green channel
                // + Byte 2: red channel
                // + Byte 3: alpha channel
                //------------------------------------------------------------------------
                Bits[idx] = c.B;
                Bits[idx + 1] = c.G;
                Bits[idx + 2] = c.R;
                Bits[idx + 3] = c.A;
            }
        }
        /// <summary>
        /// getColor is called once per pixel with y-up coordinates, so (x, 0) is the bottom row.
        /// </summary>
        public static void SetPixels_YUp(this Bitmap bmp, Func<int, int, Color> getColor)
        {
            var bitmapData = bmp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadWrite, bmp.PixelFormat);

            try
            {
                int bpp = Image.GetPixelFormatSize(bmp.PixelFormat) / 8;

                if (bpp != 4)
                {
                    throw new ArgumentException(string.Format("invalid pixel format: {0}", bpp));
                }

                // Get the address of the first line.
                IntPtr ptr = bitmapData.Scan0;

                // Declare an array to hold the bytes of the bitmap.
                Byte[] rawBytes = new byte[bitmapData.Stride * bmp.Height];

                // Copy the RGB values into the array.
                System.Runtime.InteropServices.Marshal.Copy(ptr, rawBytes, 0, rawBytes.Length);

                // Add the Clipped color values to the Raw Data Bytes.
                for (int yThis = 0; yThis < bitmapData.Height; yThis++)
                {
                    int stride = yThis * bitmapData.Stride;

                    for (int xThis = 0; xThis < bitmapData.Width; xThis++)
                    {
                        int idx = (xThis * bpp) + stride;
                        // Uses bmp.Height, which equals bitmapData.Height here because the whole
                        // image is locked.
                        var c = getColor.Invoke(xThis, bmp.Height - yThis-1);

                        //------------------------------------------------------------------------
                        // + Byte 0: blue channel
                        // + Byte 1: green channel
                        // + Byte 2: red channel
                        // + Byte 3: alpha channel
                        //------------------------------------------------------------------------
                        rawBytes[idx] = c.B;
                        rawBytes[idx + 1] = c.G;
                        rawBytes[idx + 2] = c.R;
                        rawBytes[idx + 3] = c.A;
                    }
                }

                // Copy the RGB values back to the bitmap
                System.Runtime.InteropServices.Marshal.Copy(rawBytes, 0, ptr, rawBytes.Length);
            }
            finally
            {
                bmp.UnlockBits(bitmapData);
            }
        }

        /// <summary>
        /// Maps each float to a palette entry: index = (int)(value * multBeforeRound), truncated
        /// toward zero. For example, 0.37 * 100 gives index 37.
        /// </summary>
        public static void SetPixels_YUp(this Bitmap bmp, float[,] data, List<Color> colors, double multBeforeRound)
        {
            var bitmapData = bmp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadWrite, bmp.PixelFormat);

            try
            {
                int bpp = Image.GetPixelFormatSize(bmp.PixelFormat) / 8;

                if (bpp != 4)
                {
                    throw new ArgumentException(string.Format("invalid pixel format: {0}", bpp));
                }

                // Get the address of the first line.
                IntPtr ptr = bitmapData.Scan0;

                // Declare an array to hold the bytes of the bitmap.
                Byte[] rawBytes = new byte[bitmapData.Stride * bmp.Height];

                // Copy the RGB values into the array.
                System.Runtime.InteropServices.Marshal.Copy(ptr, rawBytes, 0, rawBytes.Length);

                // Add the Clipped color values to the Raw Data Bytes.
                for (int xThis = 0; xThis < bitmapData.Width; xThis++)
                {
                    // note: we go from top to bottom (from Y max to 0)
                    //==============================================
                    for (int yThis = bitmapData.Height - 1; yThis >= 0; yThis--)
                    {
                        int stride = yThis * bitmapData.Stride;
                        int idx = (xThis * bpp) + stride;

                        // The index must fall within 0..colors.Count - 1, or the list lookup
                        // throws while the bitmap is still locked. The finally block still unlocks
                        // it.
                        int intVal = (int)(  data[xThis, bmp.Height - yThis - 1] * multBeforeRound);
                        Color c = colors[intVal];

                        //------------------------------------------------------------------------
                        // + Byte 0: blue channel
                        // + Byte 1: green channel
                        // + Byte 2: red channel
                        // + Byte 3: alpha channel
                        //------------------------------------------------------------------------
                        rawBytes[idx] = c.B;
                        rawBytes[idx + 1] = c.G;
                        rawBytes[idx + 2] = c.R;
                        rawBytes[idx + 3] = c.A;
                    }
                }

                // Copy the RGB values back to the bitmap
                System.Runtime.InteropServices.Marshal.Copy(rawBytes, 0, ptr, rawBytes.Length);
            }
            finally
            {
                bmp.UnlockBits(bitmapData);
            }
        }
    }
}
