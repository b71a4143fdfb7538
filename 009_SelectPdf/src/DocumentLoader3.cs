/*
 * Builds a session from an annotation adapter. For a source named "stamper" with exactly one row,
 * it keeps that row as signature information. It then parses the adapter's serialized id into a
 * content descriptor and reads call arguments from the signature's key information.
 */
using System;
using System.Collections;
using System.IO;

internal sealed class DocumentLoader3
{
    private AnnotationAdapter adapter;
    private SignatureInfo signatureInfo;
    private CallArguments callArguments;
    private SessionInfo session;

    internal DocumentLoader3(AnnotationAdapter a)
    {
        this.adapter = a;
        if (a.GetPageSource().GetName().Equals("stamper"))
        {
            ICollection items = a.BuildRows().GetItems();
            // With zero or several rows, signatureInfo is left unassigned.
            if (items.Count == 1)
            {
                IEnumerator i = items.GetEnumerator();
                i.MoveNext();
                this.signatureInfo = (SignatureInfo)i.Current;
            }
        }
        try
        {
            ByteStreamWriter p = this.adapter.GetId();
            MemoryStream x = new MemoryStream();
            p.WriteTo(x);

            ContentDescriptor cms = new ContentDescriptor(EncodedValue.FromBytes(x.ToArray()) as EncodableSequence);
            this.session = new SessionInfo(cms);
            // Key22 takes precedence, and Key23 is read only when Key22 yields null; when both are
            // null, callArguments stays null.
            ResourcePair2 pair = this.signatureInfo.GetKeyInfo()[KeyRegistry.Key22];
            if (pair != null)
            {
                // Only the first element of the pair's second part, and the first value it
                // produces, are used.
                ArgumentExpression o = ArgumentExpression.Create(pair.GetSecond()[0]);
                this.callArguments = CallArguments.From(o.ToValues()[0]);
            }
            else
            {
                pair = this.signatureInfo.GetKeyInfo()[KeyRegistry.Key23];
                if (pair != null)
                {
                    ArgumentExpression o = ArgumentExpression.Create(pair.GetSecond()[0]);
                    this.callArguments = CallArguments.From(o.ToValues()[0]);
                }
            }
        }
        catch (Exception ex)
        {
            // Rethrows as a plain Exception carrying the caught message and the caught exception's
            // inner exception, so the caught exception itself is not attached.
            throw new Exception(ex.Message, ex.InnerException);
        }
    }

    internal SessionInfo GetDocument()
    {
        return this.session;
    }
}
