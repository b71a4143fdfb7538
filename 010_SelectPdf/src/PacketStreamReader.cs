/// <summary>
/// Reads a stream as a sequence of packet objects, choosing the object type from the tag that ljn
/// reports on the ByteSource wrapped around the stream. ReadPacket returns one object per call and
/// returns null when the tag is -1. A run of consecutive Signature or OnePassSignature tags is
/// collected into a single result. ReadAllPackets and ReadPacketsOfType call ReadPacket until it
/// returns null, so they consume the rest of the stream from the shared ByteSource's current
/// position.
/// </summary>
internal sealed class PacketStreamReader
{
    private readonly ByteSource _pdfReader;

    /// <summary>
    /// Constructor.
    /// </summary>
    public PacketStreamReader(System.IO.Stream stream)
    {
        this._pdfReader = ByteSource.ljj(stream);
    }

    public BaseBinding ReadPacket()
    {
        KeyMaterial packetTag = this._pdfReader.ljn();

        // A -1 tag ends the input. This null is what stops the loops in ReadAllPackets and
        // ReadPacketsOfType.
        if ((int)packetTag == -1)
        {
            return null;
        }

        switch (packetTag)
        {
            case KeyMaterial.Signature:
                var sigList = ListFactory.gjr();
                // Re-checks ljn before each read and keeps reading while the tag is still
                // Signature, gathering the whole run into one bcm.
                while (this._pdfReader.ljn() == KeyMaterial.Signature)
                {
                    try
                    {
                        sigList.Add(new DataWriter(this._pdfReader));
                    }
                    catch (PipelineException e)
                    {
                        // A PipelineException is rethrown as an IOException with the exception's
                        // text appended to a StringTable message.
                        throw new System.IO.IOException(StringTable.qdu(-1703236893) + e);
                    }
                }

                // Copies the untyped list into a DataWriter array for the bcm constructor.
                var signatures = new DataWriter[sigList.Count];
                for (int i = 0; i < sigList.Count; i++)
                {
                    signatures[i] = (DataWriter)sigList[i];
                }

                return new bcm(signatures);
            case KeyMaterial.SecretKey:
                try
                {
                    return new dxf(this._pdfReader);
                }
                catch (PipelineException e)
                {
                    throw new System.IO.IOException(StringTable.qdu(-1703237041) + e);
                }

            case KeyMaterial.PublicKey:
                return new azr(this._pdfReader);
            case KeyMaterial.CompressedData:
                return new dvo(this._pdfReader);
            case KeyMaterial.LiteralData:
                return new RecordReader(this._pdfReader);
            case KeyMaterial.PublicKeyEncryptedSession:
            // Both kinds of session-key packet produce the same EncryptedPacketList type.
            case KeyMaterial.SymmetricKeyEncryptedSessionKey:
                return new EncryptedPacketList(this._pdfReader);

            case KeyMaterial.OnePassSignature:
                var v = ListFactory.gjr();
                // Works the same way as the Signature case: every consecutive OnePassSignature
                // entry is read into one RecipientCollection.
                while (this._pdfReader.ljn() == KeyMaterial.OnePassSignature)
                {
                    try
                    {
                        v.Add(new Recipient(this._pdfReader));
                    }
                    catch (PipelineException e)
                    {
                        throw new System.IO.IOException(StringTable.qdu(-1703237024) + e);
                    }
                }

                var recipients = new Recipient[v.Count];

                for (int i = 0; i < v.Count; i++)
                {
                    recipients[i] = (Recipient)v[i];
                }

                return new RecipientCollection(recipients);
            case KeyMaterial.Marker:
                return new TypedBinding(this._pdfReader);
            case KeyMaterial.Experimental1:
            case KeyMaterial.Experimental2:
            case KeyMaterial.Experimental3:
            case KeyMaterial.Experimental4:
                return new cnd(this._pdfReader);
        }

        // A tag not handled above throws with the tag value appended, so the list readers end with
        // an exception rather than null.
        throw new System.IO.IOException(StringTable.qdu(-1703237103) + this._pdfReader.ljn());
    }

    public object ReadNextObject()
    {
        return this.ReadPacket();
    }

    public System.Collections.IList ReadAllPackets()
    {
        var l = ListFactory.gjr();

        for (var read = this.ReadPacket(); read != null; read = this.ReadPacket())
        {
            l.Add(read);
        }

        return l;
    }

    public System.Collections.IList ReadPacketsOfType(System.Type type)
    {
        var l = ListFactory.gjr();

        for (var read = this.ReadPacket(); read != null; read = this.ReadPacket())
        {
            // Matching uses IsAssignableFrom, so subclasses of type are included. Packets that
            // don't match are still read and then dropped.
            if (type.IsAssignableFrom(read.GetType()))
            {
                l.Add(read);
            }
        }

        return l;
    }
}
