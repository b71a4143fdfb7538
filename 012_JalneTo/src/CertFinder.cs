/*
 * Verifies an XML digital signature in a document given either as a file path or as an XML string,
 * and returns a MySignInfo holding the outcome, the signer certificate and values parsed from its
 * subject. Both public checks follow the same path: load the document, find the Signature element
 * whose Id matches, optionally detach a second signature and strip attributes, then run
 * SignedXml.CheckSignature. After that they build a certificate chain and compare the parsed tax
 * number with an expected one. Each of these later steps can lower the result to invalid. The
 * private helpers re-parse the same input into a separate XmlDocument just to locate a Signature
 * element by Id.
 */
#region

using System;
using System.Xml;
using System.Linq;
using System.Security.Cryptography.Xml;
using System.Security.Cryptography.X509Certificates;

#endregion

namespace JalneTo
{
    public class CertFinder
    {
        #region Public Fields

        #endregion

        #region Private Fields

        /// <summary>
        /// Set by the constructor; both check methods take their own path or string argument
        /// instead of reading it.
        /// </summary>
        private string _xmlSignFile;

        #endregion

        public CertFinder(string xmlSignFile)
        {
            _xmlSignFile = xmlSignFile;
        }

        /// <summary>
        /// Result object returned by both check methods; the constructor's defaults (not valid,
        /// empty strings, NONE, no certificate) are what a caller sees for any step that is never
        /// reached.
        /// </summary>
        public class MySignInfo
        {
            /// <summary>
            /// NOSIGN means no matching Signature element was found, INVALIDCONTENT means an
            /// exception occurred, and INVALIDSIGN means the certificate chain or the tax number
            /// check failed.
            /// </summary>
            public enum ErrType
            {
                NONE = 0,
                NOSIGN = 1,
                INVALIDCONTENT = 2,
                INVALIDSIGN = 3
            }

            /// <summary>
            /// True only when CheckSignature passed and neither the chain check nor the tax number
            /// comparison overrode it.
            /// </summary>
            public bool isValidSign;
            /// <summary>
            /// Holds the certificate's Issuer and Subject on two lines; stays empty if the
            /// certificate could not be read.
            /// </summary>
            public string data;

            public string signCompanyName;
            public string signTaxNumber;
            public string message;

            /// <summary>
            /// Stays NONE when CheckSignature simply returns false, so a false isValidSign with
            /// NONE means a cryptographic mismatch with no other error.
            /// </summary>
            public ErrType signErr;
            public X509Certificate2 cert;

            public MySignInfo()
            {
                isValidSign = false;
                data = "";

                signCompanyName = "";
                signTaxNumber = "";
                message = "";

                signErr = ErrType.NONE;
                cert = null;

            }
        }

        /// <summary>
        /// Reads the document from a path and verifies the signature whose Id equals signatureID,
        /// compared without regard to case. Any exception during loading or lookup, including a
        /// null signatureID, ends in the outer catch as INVALIDCONTENT.
        /// </summary>
        public MySignInfo CheckSignInfo(string xmlSignFile, string signatureID, bool preserveWhitespace = false, string removeSignatureID = "", string[] removeAttributes = null, string checkTaxCode = "")
        {
            MySignInfo MyInfo = new MySignInfo();
            MyInfo.data = "";

            try
            {
                var xmlDoc = new System.Xml.XmlDocument();
                // With no resolver, external DTDs and entities are not fetched while loading.
                xmlDoc.XmlResolver = null;
                // Whitespace handling must match how the document was signed, because kept or
                // dropped whitespace text nodes change the canonical form and therefore the digest
                // values.
                xmlDoc.PreserveWhitespace = preserveWhitespace;
                xmlDoc.Load(xmlSignFile);

                // The returned element belongs to the helper's own parse of the file, not to
                // xmlDoc, so removing attributes from it below does not touch xmlDoc.
                XmlElement signature = GetSignatureElement(xmlSignFile, signatureID.ToUpper(), preserveWhitespace);

                if (signature == null)
                {
                    //null nen chua ky
                    MyInfo.isValidSign = false;
                    MyInfo.message = "Node <Signature> Not Found";
                    MyInfo.signErr = MySignInfo.ErrType.NOSIGN;

                    return MyInfo;
                }

                //Xoa chu ky khac trong xml goc
                if (String.IsNullOrWhiteSpace(removeSignatureID) == false)
                {
                    // The helper uppercases this Id itself, so matching is case-insensitive here
                    // too.
                    var sign2 = GetSignatureElement(xmlSignFile, removeSignatureID, preserveWhitespace);

                    if (sign2 != null)
                    {
                        // Failures while removing the other signature are swallowed, and
                        // verification goes on with the document as loaded.
                        try
                        {
                            // Get enveloped signature.
                            var nodelist = xmlDoc.GetElementsByTagName("Signature", "http://www.w3.org/2000/09/xmldsig#");
                            // Remove signature from document.
                            for (var i = 0; i < nodelist.Count; i++)
                            {
                                // sign2 comes from a different XmlDocument, so a reference
                                // comparison cannot work and the match is done on serialized text.
                                // The first Signature element whose markup contains sign2's markup
                                // is removed, and that can be an enclosing signature as well as
                                // the element itself.
                                if (nodelist[i] is XmlElement && ((XmlElement)nodelist[i]).OuterXml.Contains(sign2.OuterXml))
                                {
                                    nodelist[i].ParentNode.RemoveChild(nodelist[i]);
                                    break;
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                        }
                    }
                }

                //Attri = "Id"
                if (removeAttributes != null && removeAttributes.Count() > 0)
                {
                    // Each named attribute is removed from the located Signature element before
                    // SignedXml reads it; a name that is not present is simply ignored by
                    // RemoveAttribute.
                    foreach (var attr in removeAttributes)
                    {
                        signature.RemoveAttribute(attr);
                    }
                }

                //Attr Id trong the SIGNATURE
                var signedXml = new System.Security.Cryptography.Xml.SignedXml(xmlDoc);
                // The signature element is parsed on its own, while references inside it are
                // resolved against xmlDoc, so a detached signature affects any enveloped-signature
                // digest.
                signedXml.LoadXml(signature);

                MyInfo.isValidSign = signedXml.CheckSignature();

                try
                {
                    // Uses the first certificate of the first X509Data in KeyInfo; if KeyInfo has
                    // no X509Data, First throws and the inner catch reports INVALIDCONTENT.
                    MyInfo.cert = (X509Certificate2)signedXml.KeyInfo.OfType<KeyInfoX509Data>().First().Certificates[0];
                    MyInfo.data = "Issuer: " + MyInfo.cert.Issuer + "\r\n";
                    MyInfo.data += "Sign info: " + MyInfo.cert.Subject;
                    //to chuc
                    var strSignlInfo = MyInfo.cert.Subject;

                    // The chain is only checked when the signature math passed, using X509Chain's
                    // default policy against the machine's trust stores.
                    if (MyInfo.isValidSign && !new X509Chain().Build(MyInfo.cert))
                    {
                        MyInfo.isValidSign = false;
                        MyInfo.signErr = MySignInfo.ErrType.INVALIDSIGN;
                        MyInfo.message = "Chứng thư số không được tin cậy";
                    }

                    // The subject is split on every comma, so a quoted value containing a comma is
                    // broken apart. Example: "CN=Alpha, OU=MST:12345" gives "CN=Alpha" and "
                    // OU=MST:12345", and a part keeps any leading space.
                    var arrInfo = strSignlInfo.Split(',');

                    foreach (string signInfo in arrInfo)
                    {
                        if (signInfo.Contains("CN=")) MyInfo.signCompanyName = signInfo.Replace("CN=", "");
                        // Takes the text from "MST:" onward and drops the marker; in the example "
                        // OU=MST:12345" becomes "12345". If several parts match, the last one
                        // wins, as it does for CN.
                        if (signInfo.Contains("MST:")) MyInfo.signTaxNumber = signInfo.Substring(signInfo.IndexOf("MST:")).Replace("MST:", "");
                    }

                    // Runs after the chain check, so a mismatch overwrites a chain-trust message;
                    // the comparison is exact, so case or spacing differences count as a mismatch.
                    if (!string.IsNullOrWhiteSpace(checkTaxCode))
                        if (MyInfo.signTaxNumber != checkTaxCode)
                        {
                            MyInfo.isValidSign = false;
                            MyInfo.signErr = MySignInfo.ErrType.INVALIDSIGN;
                            MyInfo.message = "MST trên chữ ký KHÁC MST người bán trên file";
                        }
                }
                catch (Exception ex)
                {
                    // An error while reading the certificate or subject overrides any earlier
                    // result, including a passing CheckSignature.
                    MyInfo.isValidSign = false;
                    MyInfo.message = "Can not get sign info, Err: \r\n" + ex.Message;
                    MyInfo.signErr = MySignInfo.ErrType.INVALIDCONTENT;
                }
            }

            catch (Exception ex)
            {
                // Catches load errors, lookup errors, LoadXml and CheckSignature exceptions, and
                // attribute removal errors.
                MyInfo.isValidSign = false;
                MyInfo.message = "Hóa đơn có thể bị chỉnh sửa, chữ ký số không hợp lệ. \r\n" + ex.Message;
                MyInfo.signErr = MySignInfo.ErrType.INVALIDCONTENT;
            }

            return MyInfo;
        }


        /// <summary>
        /// Parses the file again on its own and returns the first Signature element in the XML-DSig
        /// namespace whose Id attribute equals signatureID after uppercasing both sides; it returns
        /// null when there is no match.
        /// </summary>
        private XmlElement GetSignatureElement(string xmlFile, string signatureID, bool preserveWhitespace)
        {
            signatureID = signatureID.ToUpper();

            var xmlDoc = new System.Xml.XmlDocument();
            xmlDoc.XmlResolver = null;
            xmlDoc.PreserveWhitespace = preserveWhitespace;
            xmlDoc.Load(xmlFile);

            //Lay thẻ signature chua sinID
            var nodelist = xmlDoc.GetElementsByTagName("Signature", "http://www.w3.org/2000/09/xmldsig#");

            if (nodelist == null || nodelist.Count == 0)
                return null;

            var index = -1;

            for (var i = 0; i < nodelist.Count; i++)
            {
                var node = (XmlElement)nodelist[i];

                // Only these four spellings of the attribute name are tried, because the indexer
                // matches names exactly and returns null when an attribute is absent. With the
                // non-short-circuit | operator, all four conditions are evaluated on every node.
                if ((node.Attributes["ID"] != null && node.Attributes["ID"].Value.ToUpper() == signatureID) |
                    (node.Attributes["Id"] != null && node.Attributes["Id"].Value.ToUpper() == signatureID) |
                    (node.Attributes["id"] != null && node.Attributes["id"].Value.ToUpper() == signatureID) |
                    (node.Attributes["iD"] != null && node.Attributes["iD"].Value.ToUpper() == signatureID)
                    )
                {
                    index = i;
                    break;
                }
            }

            // An index of -1 means no Signature element matched.
            if (index == -1)
                return null;
            else
                return (XmlElement)nodelist[index];
        }

        /// <summary>
        /// Same steps as CheckSignInfo, but the document is parsed from xmlString.
        /// </summary>
        public MySignInfo CheckSignInfo_ByXlmStr(string xmlString, string signatureID, bool preserveWhitespace = false, string removeSignatureID = "", string[] removeAttributes = null, string checkTaxCode = "")
        {
            MySignInfo MyInfo = new MySignInfo();
            MyInfo.data = "";

            try
            {
                var xmlDoc = new System.Xml.XmlDocument();
                xmlDoc.XmlResolver = null;
                xmlDoc.PreserveWhitespace = preserveWhitespace;
                xmlDoc.LoadXml(xmlString);

                XmlElement signature = GetSignatureElement_ByXmlString(xmlString, signatureID.ToUpper(), preserveWhitespace);
                
                if (signature != null)
                {
                    //Xoa chu ky khac trong xml goc
                    if (String.IsNullOrWhiteSpace(removeSignatureID) == false)
                    {
                        var sign2 = GetSignatureElement_ByXmlString(xmlString, removeSignatureID, preserveWhitespace);

                        if (sign2 != null)
                        {
                            try
                            {
                                // Get enveloped signature.
                                var nodelist = xmlDoc.GetElementsByTagName("Signature", "http://www.w3.org/2000/09/xmldsig#");
                                // Remove signature from document.
                                for (var i = 0; i < nodelist.Count; i++)
                                {
                                    if (nodelist[i] is XmlElement && ((XmlElement)nodelist[i]).OuterXml.Contains(sign2.OuterXml))
                                    {
                                        nodelist[i].ParentNode.RemoveChild(nodelist[i]);
                                        break;
                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                                // Unlike the file-based version, a removal failure is rethrown
                                // here and reported by the outer catch as INVALIDCONTENT.
                                throw (ex);
                            }
                        }
                    }
                }
                else
                {
                    //null nen chua ky
                    MyInfo.isValidSign = false;
                    MyInfo.message = "Node <Signature> Not Found";
                    MyInfo.signErr = MySignInfo.ErrType.NOSIGN;

                    return MyInfo;
                }

                //Attri = "Id"
                if (removeAttributes != null && removeAttributes.Count() > 0)
                {
                    foreach (var attr in removeAttributes)
                    {
                        signature.RemoveAttribute(attr);
                    }
                }

                //Attr Id trong the SIGNATURE
                var signedXml = new System.Security.Cryptography.Xml.SignedXml(xmlDoc);
                signedXml.LoadXml(signature);

                MyInfo.isValidSign = signedXml.CheckSignature();

                try
                {
                    MyInfo.cert = (X509Certificate2)signedXml.KeyInfo.OfType<KeyInfoX509Data>().First().Certificates[0];
                    MyInfo.data = "Issuer: " + MyInfo.cert.Issuer + "\r\n";
                    MyInfo.data += "Sign info: " + MyInfo.cert.Subject;
                    //to chuc
                    var strSignlInfo = MyInfo.cert.Subject;

                    if (MyInfo.isValidSign && !new X509Chain().Build(MyInfo.cert))
                    {
                        MyInfo.isValidSign = false;
                        MyInfo.signErr = MySignInfo.ErrType.INVALIDSIGN;
                        MyInfo.message = "Chứng thư số không được tin cậy";
                    }

                    var arrInfo = strSignlInfo.Split(',');

                    foreach (string signInfo in arrInfo)
                    {
                        if (signInfo.Contains("CN=")) MyInfo.signCompanyName = signInfo.Replace("CN=", "");
                        if (signInfo.Contains("MST:")) MyInfo.signTaxNumber = signInfo.Substring(signInfo.IndexOf("MST:")).Replace("MST:", "");
                    }

                    if (!string.IsNullOrWhiteSpace(checkTaxCode))
                        if (MyInfo.signTaxNumber != checkTaxCode)
                        {
                            MyInfo.isValidSign = false;
                            MyInfo.signErr = MySignInfo.ErrType.INVALIDSIGN;
                            MyInfo.message = "MST trên chữ ký KHÁC MST người bán trên file";
                        }
                }
                catch (Exception ex)
                {
                    MyInfo.isValidSign = false;
                    MyInfo.message = "Can not get sign info, Err: \r\n" + ex.Message;
                    MyInfo.signErr = MySignInfo.ErrType.INVALIDCONTENT;
                }
            }
            catch (Exception ex2)
            {
                MyInfo.isValidSign = false;
                MyInfo.message = "Hóa đơn có thể bị chỉnh sửa, chữ ký số không hợp lệ. \r\n" + ex2.Message;
                MyInfo.signErr = MySignInfo.ErrType.INVALIDCONTENT;
            }

            return MyInfo;
        }


        /// <summary>
        /// String-input counterpart of GetSignatureElement, with the same case-insensitive match on
        /// the four Id spellings, returning the first match or null.
        /// </summary>
        private XmlElement GetSignatureElement_ByXmlString(string xmlString, string signatureID, bool preserveWhitespace)
        {
            signatureID = signatureID.ToUpper();


            var xmlDoc = new System.Xml.XmlDocument();
            xmlDoc.XmlResolver = null;
            xmlDoc.PreserveWhitespace = preserveWhitespace;
            xmlDoc.LoadXml(xmlString);

            //Lay thẻ signature chua sinID
            var nodelist = xmlDoc.GetElementsByTagName("Signature", "http://www.w3.org/2000/09/xmldsig#");

            if (nodelist == null || nodelist.Count == 0)
                return null;

            var index = -1;

            for (var i = 0; i < nodelist.Count; i++)
            {
                var node = (XmlElement)nodelist[i];

                if ((node.Attributes["ID"] != null && node.Attributes["ID"].Value.ToUpper() == signatureID) |
                    (node.Attributes["Id"] != null && node.Attributes["Id"].Value.ToUpper() == signatureID) |
                    (node.Attributes["id"] != null && node.Attributes["id"].Value.ToUpper() == signatureID) |
                    (node.Attributes["iD"] != null && node.Attributes["iD"].Value.ToUpper() == signatureID)
                    )
                {
                    index = i;
                    break;
                }
            }

            if (index == -1)
                return null;
            else
                return (XmlElement)nodelist[index];

        }
    }


}
