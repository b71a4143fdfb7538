/*
 * Each helper creates a new RsaCipher, runs one operation with the given AnnotationHolder, and
 * calls ClearKey before it returns. The four helpers above LoadDocument convert between strings
 * and bytes using the cipher's Unicode or ASCII methods. The file helpers read or write whole
 * files and rewrap failures in dbj with a decoded message.
 */
using System;
using System.IO;

internal sealed class CipherHelper
{
    public static byte[] Encrypt(AnnotationHolder aaa, string tda2)
    {
        RsaCipher ktra0 = new RsaCipher();
        byte[] retO = ktra0.EncryptUnicode(aaa, tda2);
        ktra0.ClearKey();
        return retO;
    }

    public static string EncryptToText(AnnotationHolder aaa, byte[] tda2)
    {
        RsaCipher ktra0 = new RsaCipher();
        string retVal = ktra0.DecryptUnicode(aaa, tda2);
        ktra0.ClearKey();
        return retVal;
    }

    public static byte[] Decrypt(AnnotationHolder aaa, string tda2)
    {
        RsaCipher ktra0 = new RsaCipher();
        // Goes through EncryptAscii, and DecryptToText goes through DecryptAscii; the helpers
        // above use EncryptUnicode and DecryptUnicode instead.
        byte[] retO = ktra0.EncryptAscii(aaa, tda2);
        ktra0.ClearKey();
        return retO;
    }

    public static string DecryptToText(AnnotationHolder aaa, byte[] tda2)
    {
        RsaCipher ktra0 = new RsaCipher();
        string retVal = ktra0.DecryptAscii(aaa, tda2);
        ktra0.ClearKey();
        return retVal;
    }

    public static AnnotationHolder LoadDocument(string aaa, KeyLabel tda2)
    {
        // Reads the whole file as text into the label of a new holder, after setting the holder's
        // target. The reader is closed in finally even when reading fails, and exceptions reach
        // the caller without being wrapped.
        StreamReader fReader = null;
        AnnotationHolder nAB = null;
        try
        {
            fReader = new StreamReader(aaa);
            nAB = new AnnotationHolder();
            nAB.SetTarget(tda2);
            nAB.SetLabel(fReader.ReadToEnd());
        }
        finally
        {
            if (fReader != null)
            {
                fReader.Close(); //Zatvaranje streama.
            }
        }
        return nAB;
    }

    public static byte[] DecryptFile(AnnotationHolder aaa, string tda2)
    {
        // A missing file is reported with its path before any open is tried; other open failures
        // report the underlying exception message.
        if (!File.Exists(tda2))
        {
            throw new dbj(string.Format(StringResolver.Decode(-75752247), tda2));
        }
        FileStream fReader = null;
        try
        {
            fReader = new FileStream(tda2, FileMode.Open, FileAccess.Read, FileShare.None);
        }
        catch (Exception err)
        {
            throw new dbj(string.Format(StringResolver.Decode(-75752203), err.Message));
        }
        try
        {
            // Reads the whole file into one buffer and hands it to the cipher's Encrypt; the
            // stream is closed in finally.
            byte[] fByte = new byte[fReader.Length];
            fReader.Read(fByte, 0, (int)fReader.Length);
            RsaCipher cRyptogra = new RsaCipher();
            byte[] Res = cRyptogra.Encrypt(aaa, fByte);
            cRyptogra.ClearKey();
            return Res;
        }
        catch (Exception msg)
        {
            throw new dbj(string.Format(StringResolver.Decode(-75752203), msg.Message));
        }
        finally
        {
            fReader.Close();
        }
    }

    public static byte[] DecryptBytes(AnnotationHolder aaa, byte[] tda2)
    {
        byte[] retRes;
        try
        {
            RsaCipher cRyptALG = new RsaCipher();
            retRes = cRyptALG.Decrypt(aaa, tda2);
            cRyptALG.ClearKey();
        }
        catch (Exception op)
        {
            throw new dbj(string.Format(StringResolver.Decode(-75752277), op.Message));
        }
        return retRes;
    }

    public static void EncryptToFile(AnnotationHolder aaa, byte[] tda2, string fPath)
    {
        FileStream fstr = null;
        try
        {
            // FileMode.Create creates or truncates the file before the cipher runs, so if Decrypt
            // fails, an empty file is left behind and the dbj carries the failure message.
            fstr = new FileStream(fPath, FileMode.Create, FileAccess.Write, FileShare.None);
        }
        catch (Exception kSta)
        {
            throw new dbj(string.Format(StringResolver.Decode(-75752268), kSta.Message));
        }
        try
        {
            RsaCipher cRyptALG = new RsaCipher();
            byte[] reByte = cRyptALG.Decrypt(aaa, tda2);
            cRyptALG.ClearKey();
            fstr.Write(reByte, 0, reByte.Length);
        }
        catch (Exception op)
        {
            throw new dbj(string.Format(StringResolver.Decode(-75752268), op.Message));
        }
        finally
        {
            fstr.Close();
        }
    }
}
