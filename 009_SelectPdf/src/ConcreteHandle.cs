/*
 * Loads certificates through CryptoAPI, either from a named Windows system store (MY by default)
 * or from a PFX file and its password. Both loaders enumerate the opened store and duplicate each
 * certificate context so it outlives the store. Each copy is added to the collection through
 * AddUnique, and the store is closed afterwards. The Find methods reject null arguments and search
 * that collection by key, name or tag. Dispose disposes every held item once and drops the
 * collection, after which the Find methods have nothing to search.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Runtime.InteropServices;

internal sealed class ConcreteHandle : ColorBrush, System.IDisposable
{
    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private ItemCollection10 certificates;

    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool disposed = false;

    public ConcreteHandle()
    {
        this.LoadSystemStore(ColorSource.MY);
    }

    public ConcreteHandle(ColorSource store)
    {
        this.LoadSystemStore(store);
    }

    public ConcreteHandle(string fileName, string password)
    {
        this.LoadPfxFile(fileName, password);
    }

    [global::System.Runtime.CompilerServices.SpecialName]
    public ItemCollection10 GetCertificates()
    {
        return this.certificates;
    }

    /// <summary>
    /// Disposes each held item and drops the collection; the disposed flag makes repeat calls do
    /// nothing.
    /// </summary>
    public void Dispose()
    {
        bool flag = !this.disposed;
        if (flag)
        {
            bool flag2 = this.certificates != null;
            if (flag2)
            {
                int i = 0;
                int count = this.GetCertificates().Count;
                while (i < count)
                {
                    this.GetCertificates()[i].Dispose();
                    i++;
                }
                this.certificates = null;
            }
            this.disposed = true;
            GC.SuppressFinalize(this);
        }
    }

    public DocumentModel FindByKey(byte[] key)
    {
        bool flag = key == null;
        if (flag)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        return this.certificates.FindByKey(key);
    }

    public DocumentModel FindByName(string name)
    {
        bool flag = name == null;
        if (flag)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        return this.certificates.FindByName(name);
    }

    public DocumentModel FindByTag(string tag)
    {
        bool flag = tag == null;
        if (flag)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        return this.certificates.FindByTag(tag);
    }

    [System.Security.SecuritySafeCritical]
    private void LoadSystemStore(ColorSource store)
    {
        this.certificates = new ItemCollection10();
        // The enum member name becomes the store name, so ColorSource.MY opens the store called
        // MY.
        IntPtr intPtr = CryptApi.CertOpenSystemStore(IntPtr.Zero, store.ToString());
        IntPtr intPtr2 = CryptApi.CertEnumCertificatesInStore(intPtr, IntPtr.Zero);
        while (intPtr2 != IntPtr.Zero)
        {
            // Duplicated because the next CertEnumCertificatesInStore call frees the context
            // passed to it, and the store is closed after the loop.
            CertificateContext item = new CertificateContext(CryptApi.CertDuplicateCertificateContext(intPtr2));
            this.certificates.AddUnique(item);
            intPtr2 = CryptApi.CertEnumCertificatesInStore(intPtr, intPtr2);
        }
        bool flag = intPtr != IntPtr.Zero;
        if (flag)
        {
            CryptApi.CertCloseStore(intPtr, 0);
        }
    }

    [System.Security.SecuritySafeCritical]
    private void LoadPfxFile(string fileName, string password)
    {
        IntPtr intPtr = IntPtr.Zero;
        bool flag = !File.Exists(fileName);
        if (flag)
        {
            throw new FileNotFoundException(StringResolver.Decode(-75938244), fileName);
        }
        // The whole file is copied into unmanaged memory because the CryptoAPI calls take a blob
        // made of a native pointer and a byte count.
        byte[] array = ConcreteHandle.ReadAllBytes(fileName);
        BlobData pfxBlob = default(BlobData);
        pfxBlob.cbData = array.Length;
        pfxBlob.pbData = Marshal.AllocHGlobal(array.Length);
        Marshal.Copy(array, 0, pfxBlob.pbData, array.Length);
        // Files that CryptoAPI does not recognize as PFX data are rejected before any import is
        // tried.
        bool flag2 = !CryptApi.PFXIsPFXBlob(ref pfxBlob);
        if (flag2)
        {
            Marshal.FreeHGlobal(pfxBlob.pbData);
            throw new Exception(StringResolver.Decode(-75937852));
        }
        intPtr = CryptApi.PFXImportCertStore(ref pfxBlob, password, 4096u);
        bool flag3 = intPtr == IntPtr.Zero;
        if (flag3)
        {
            // A zero handle means the import failed, for instance with a wrong password; the Win32
            // error text becomes the exception message.
            int lastError = Marshal.GetLastWin32Error();
            Marshal.FreeHGlobal(pfxBlob.pbData);
            throw new Exception(new Win32Exception(lastError).Message);
        }
        // The unmanaged copy is freed here, once the import has returned a store.
        Marshal.FreeHGlobal(pfxBlob.pbData);
        this.certificates = new ItemCollection10();
        IntPtr intPtr2 = CryptApi.CertEnumCertificatesInStore(intPtr, IntPtr.Zero);
        while (intPtr2 != IntPtr.Zero)
        {
            CertificateContext item = new CertificateContext(CryptApi.CertDuplicateCertificateContext(intPtr2));
            this.certificates.AddUnique(item);
            intPtr2 = CryptApi.CertEnumCertificatesInStore(intPtr, intPtr2);
        }
        bool flag4 = intPtr != IntPtr.Zero;
        if (flag4)
        {
            CryptApi.CertCloseStore(intPtr, 0);
        }
    }

    /// <summary>
    /// Returns null for a missing file. Otherwise it reads the whole file with one Read call into a
    /// buffer sized from the stream length.
    /// </summary>
    private static byte[] ReadAllBytes(string fileName)
    {
        bool flag = !File.Exists(fileName);
        byte[] result;
        if (flag)
        {
            result = null;
        }
        else
        {
            using (FileStream fileStream = File.OpenRead(fileName))
            {
                int num = (int)fileStream.Length;
                byte[] array = new byte[num];
                fileStream.Seek(0L, SeekOrigin.Begin);
                fileStream.Read(array, 0, num);
                result = array;
            }
        }
        return result;
    }
}
