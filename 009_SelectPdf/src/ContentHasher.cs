/*
 * Produces byte hashes of image content so that identical images can be found and reused. Both
 * methods write the content into a memory stream, rewind it and hash it with one shared algorithm
 * instance created on first use. All use of that instance, including its creation, happens under a
 * lock on the type.
 */
using System;
using System.Drawing;
using System.IO;
using System.Security.Cryptography;

/// <summary>
/// Internal class to hold content hash helper methods
/// </summary>
internal sealed class ContentHasher
{
    private static HashAlgorithm algorithm;
    private static HashAlgorithm GetAlgorithm()
    {
        if (algorithm == null)
        {
            try
            {
                // If creating the MD5 provider throws, SHA-1 is used instead. The hash is then 20
                // bytes rather than 16, so hashes made under the two algorithms never match.
                algorithm = new MD5CryptoServiceProvider();
            }
            catch
            {
                algorithm = new SHA1CryptoServiceProvider();
            }
        }
        return algorithm;
    }

    /// <summary>
    /// Computes the hash of an image source
    /// </summary>
    /// <param name="source">The image source</param>
    /// <returns>hash of the content</returns>
    public static byte[] ComputeHash2(ImageSource source)
    {
        if (source == null) throw new Exception(Help.CanNotBeNull);
        // A HashAlgorithm instance keeps internal state during ComputeHash, so the lock makes
        // callers take turns. It also ensures GetAlgorithm creates only one instance.
        lock (typeof(ContentHasher))
        {
            using MemoryStream ms = new();
            DrawingHelpers.WriteContentToStream(ms, source);
            // Writing leaves the position at the end; without the rewind, ComputeHash would read
            // nothing and every input would get the same hash.
            ms.Position = 0;
            return GetAlgorithm().ComputeHash(ms);
        }
    }
    /// <summary>
    /// Computes the hash of an Image
    /// </summary>
    /// <param name="img">The image</param>
    /// <returns>hash of the image</returns>
    public static byte[] ComputeImageHash(Image img)
    {
        if (img == null) throw new Exception(Help.CanNotBeNull);
        lock (typeof(ContentHasher))
        {
            using MemoryStream ms = new();
            // The image is re-encoded as JPEG before hashing, so the hash depends on the encoder's
            // output, not on the image's original file bytes.
            DrawingHelpers.SaveImageAsJpeg(ms, img);
            ms.Position = 0;
            return GetAlgorithm().ComputeHash(ms);
        }
    }
}
