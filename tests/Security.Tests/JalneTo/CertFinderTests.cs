using System;
using System.Diagnostics;
using System.IO;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography.Xml;
using System.Xml;
using JalneTo;
using Xunit;
using ErrType = JalneTo.CertFinder.MySignInfo.ErrType;

namespace Security.Tests.JalneTo
{
    public class CertFinderTests : IClassFixture<CertFinderTests.TrustedCert>
    {
        /// <summary>Puts Cert in the user's trusted roots for these tests, and takes it out after them.</summary>
        public class TrustedCert : IDisposable
        {
            public TrustedCert() { Change(s => s.Add(Cert)); }
            public void Dispose() { Change(s => s.Remove(Cert)); }
            static void Change(Action<X509Store> change)
            {
                using (var store = new X509Store(StoreName.Root, StoreLocation.CurrentUser))
                {
                    store.Open(OpenFlags.ReadWrite);
                    change(store);
                }
            }
        }

        const string Invoice = "<HDon><DLHDon><MST>0101234567</MST><TgTTTBSo>1000000</TgTTTBSo></DLHDon></HDon>";

        const string Seller = "/C=VN/UID=MST:0101234567/CN=Cong ty A";

        static readonly X509Certificate2 Cert = MakeCert(Seller);

        /// <summary>A self-signed certificate with its key, made by openssl.</summary>
        static X509Certificate2 MakeCert(string subject)
        {
            var dir = TestEnv.NewTempDir();
            void OpenSsl(string args)
            {
                using (var p = Process.Start(new ProcessStartInfo("openssl", args) { WorkingDirectory = dir, UseShellExecute = false, RedirectStandardError = true }))
                {
                    p.StandardError.ReadToEnd();
                    p.WaitForExit();
                }
            }
            OpenSsl($"req -x509 -newkey rsa:2048 -nodes -days 2 -subj \"{subject}\" -keyout k.pem -out c.pem");
            OpenSsl("pkcs12 -export -in c.pem -inkey k.pem -out c.pfx -passout pass:x -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1");
            return new X509Certificate2(Path.Combine(dir, "c.pfx"), "x", X509KeyStorageFlags.Exportable);
        }

        /// <summary>Appends an enveloped signature with that Id; the certificate is the third KeyInfo clause, or the only one.</summary>
        static XmlDocument Sign(XmlDocument doc, string id, X509Certificate2 cert = null, bool certOnly = false)
        {
            cert = cert ?? Cert;
            var signedXml = new SignedXml(doc) { SigningKey = cert.PrivateKey };
            var reference = new Reference("");
            reference.AddTransform(new XmlDsigEnvelopedSignatureTransform());
            signedXml.AddReference(reference);
            if (!certOnly)
            {
                signedXml.KeyInfo.AddClause(new RSAKeyValue((RSA)cert.PublicKey.Key));
                signedXml.KeyInfo.AddClause(new KeyInfoName(id));
            }
            signedXml.KeyInfo.AddClause(new KeyInfoX509Data(cert));
            signedXml.Signature.Id = id;
            signedXml.ComputeSignature();
            doc.DocumentElement.AppendChild(doc.ImportNode(signedXml.GetXml(), true));
            return doc;
        }

        static XmlDocument Signed(string id = "seller", X509Certificate2 cert = null, bool certOnly = false)
        {
            var doc = new XmlDocument();
            doc.LoadXml(Invoice);
            return Sign(doc, id, cert, certOnly);
        }

        [Fact]
        public void SignedInvoiceFileIsValidAndNamesItsSigner()
        {
            var file = Path.Combine(TestEnv.NewTempDir(), "invoice.xml");
            Signed().Save(file);

            var info = new CertFinder(file).CheckSignInfo(file, "seller");

            Assert.True(info.isValidSign, info.message);
            Assert.Equal("Cong ty A", info.signCompanyName);
            Assert.Equal("0101234567", info.signTaxNumber);
            Assert.Equal(Cert.Thumbprint, info.cert.Thumbprint);
        }

        [Fact]
        public void SignedInvoiceStringIsValidForTheSellersTaxCode()
        {
            var info = new CertFinder("").CheckSignInfo_ByXlmStr(Signed().OuterXml, "SELLER", checkTaxCode: "0101234567");

            Assert.True(info.isValidSign, info.message);
            Assert.Equal(ErrType.NONE, info.signErr);
        }

        [Fact]
        public void SignerIsReadFromAnyKeyInfoClauseAndMustBeTrusted()
        {
            var finder = new CertFinder("");
            var info = finder.CheckSignInfo_ByXlmStr(Signed(certOnly: true).OuterXml, "seller");
            Assert.True(info.isValidSign, info.message);
            Assert.Equal("0101234567", info.signTaxNumber);

            var forged = finder.CheckSignInfo_ByXlmStr(Signed(cert: MakeCert(Seller)).OuterXml, "seller", checkTaxCode: "0101234567");
            Assert.False(forged.isValidSign);
            Assert.Equal(ErrType.INVALIDSIGN, forged.signErr);
        }

        [Fact]
        public void ChangedAmountBreaksTheSignature()
        {
            var xml = Signed().OuterXml.Replace("1000000", "9000000");

            Assert.False(new CertFinder("").CheckSignInfo_ByXlmStr(xml, "seller").isValidSign);
        }

        [Fact]
        public void ErrorKinds()
        {
            var finder = new CertFinder("");
            Assert.Equal(ErrType.NOSIGN, finder.CheckSignInfo_ByXlmStr(Invoice, "seller").signErr);
            Assert.Equal(ErrType.NOSIGN, finder.CheckSignInfo_ByXlmStr(Signed().OuterXml, "buyer").signErr);
            Assert.Equal(ErrType.INVALIDSIGN, finder.CheckSignInfo_ByXlmStr(Signed().OuterXml, "seller", checkTaxCode: "0309999999").signErr);
            Assert.Equal(ErrType.INVALIDCONTENT, finder.CheckSignInfo_ByXlmStr("not xml", "seller").signErr);
        }

        [Fact]
        public void LaterSignatureIsRemovedBeforeTheEarlierOneIsChecked()
        {
            var file = Path.Combine(TestEnv.NewTempDir(), "invoice.xml");
            Sign(Signed(), "buyer").Save(file);
            var finder = new CertFinder(file);

            Assert.False(finder.CheckSignInfo(file, "seller").isValidSign);
            Assert.True(finder.CheckSignInfo(file, "seller", removeSignatureID: "buyer").isValidSign);
            Assert.True(finder.CheckSignInfo(file, "buyer").isValidSign);
        }
    }
}
