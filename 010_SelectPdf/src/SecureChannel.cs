/*
 * Picks one of four cipher variants, builds the file identifier pair and runs byte data through
 * the chosen cipher. It also retries page layout so a content run split across a page break keeps
 * enough entries on each side, and joins path segments with '/'. Every SecureChannel constructor
 * first turns flags, or a stored version number or filter number, into a code from 2 to 5 through
 * ResolveAlgorithm. That call also sets mode, primaryFlag and secondaryFlag, and may write a key
 * length into the attribute set, before the matching cipher object is built. WriteSlot,
 * OpenWriter, SerializeToBytes and ApplyTransform all work through that one cipher object.
 */
using System;
using System.Collections.Generic;
using System.IO;

public sealed partial class SecureChannel : NodeBase3<AttributeSet>
{
    /// <summary>
    /// Raw flags from the most recent ResolveAlgorithm call, including bits above the low three.
    /// </summary>
    int mode;
    /// <summary>
    /// Only the byte-key constructors set this, from the cipher's ohb(); the element-based
    /// constructors leave it null.
    /// </summary>
    long? seed;
    bool primaryFlag;
    bool secondaryFlag;
    /// <summary>
    /// Only the two byte-key constructors set this.
    /// </summary>
    byte[] initVector;
    /// <summary>
    /// Set by every constructor, because ResolveAlgorithm returns only 2 to 5 and throws otherwise,
    /// so no switch falls through with it unset.
    /// </summary>
    awk cipher;

    //
    // Constructors.
    //

    public SecureChannel(
        byte[]      ownerKey,
        byte[]      userKey,
        int         permissions,
        int         flags,
        byte[]      vector,
        AttributeNames2 version)
    :
        base(new AttributeSet())
    {
        initVector = vector;

        if (version != null)
        {
            // At or above htc the permissions gain bit 0x200 before they reach the cipher; a null
            // version skips this.
            if (version.CompareTo(AttributeNames2.htc) >= 0)
            {
                permissions = MarkRevision(permissions);
            }
        }

        // This must run before the switch, because it sets primaryFlag and secondaryFlag, which
        // are passed into the cipher below.
        int     algorithm = ResolveAlgorithm(flags);

        switch (algorithm)
        {
        case 2:
        {
            KeyedCipher crypt = new KeyedCipher(
                this.lqq(),
                ownerKey,
                userKey,
                permissions,
                primaryFlag,
                secondaryFlag,
                vector);

            // Each branch keeps the cipher's ohb() value so GetSeed can return it later.
            seed = crypt.ohb();
            cipher = crypt;
            break;
        }
        case 3:
        {
            biw crypt = new biw(
                this.lqq(),
                ownerKey,
                userKey,
                permissions,
                primaryFlag,
                secondaryFlag,
                vector);

            seed = crypt.ohb();
            cipher = crypt;
            break;
        }
        case 4:
        {
            dmd crypt = new dmd(
                this.lqq(),
                ownerKey,
                userKey,
                permissions,
                primaryFlag,
                secondaryFlag,
                vector);

            seed = crypt.ohb();
            cipher = crypt;
            break;
        }
        case 5:
        {
            CipherContext crypt = new CipherContext(
                this.lqq(),
                ownerKey,
                userKey,
                permissions,
                primaryFlag,
                secondaryFlag,
                version);

            seed = crypt.ohb();
            cipher = crypt;
            break;
        }
        }
    }

    public SecureChannel(
        ChainElement[]  elements,
        int[]           permissions,
        int             flags,
        AttributeNames2 version)
    :
        base(new AttributeSet())
    {
        if (version != null)
        {
            if (version.CompareTo(AttributeNames2.htc) >= 0)
            {
                // The caller's permissions array is changed in place, so the caller sees the
                // marked values afterwards.
                for (int index = 0; index < permissions.Length; index++)
                {
                    permissions[index] = MarkRevision(permissions[index]);
                }
            }
        }

        // As in the byte-key constructor, the flag fields are set by this call before any branch
        // reads them.
        switch (ResolveAlgorithm(flags))
        {
        case 2:
            cipher = new ParametersBase(this.lqq(), elements, permissions, primaryFlag, secondaryFlag);
            break;
        case 3:
            cipher = new ParametersWriter(this.lqq(), elements, permissions, primaryFlag, secondaryFlag);
            break;
        case 4:
            cipher = new StreamCipher(this.lqq(), elements, permissions, primaryFlag, secondaryFlag);
            break;
        case 5:
            cipher = new FontFileWriter(this.lqq(), elements, permissions, primaryFlag, secondaryFlag);
            break;
        }
    }

    public SecureChannel(
        AttributeSet    attributes,
        byte[]          key,
        byte[]          vector)
    :
        base(attributes)
    {
        // ujp runs before the algorithm is detected from the stored attributes.
        ujp();
        initVector = vector;

        // The code comes from the stored version number rather than from caller flags, so reading
        // an existing dictionary picks the same cipher that writing it would.
        switch (DetectAlgorithm(attributes))
        {
        case 2:
        {
            KeyedCipher crypt = new KeyedCipher(
                this.lqq(),
                key,
                vector,
                primaryFlag);

            seed = crypt.ohb();
            cipher = crypt;
            break;
        }
        case 3:
        {
            biw crypt = new biw(
                this.lqq(),
                key,
                vector,
                primaryFlag);

            seed = crypt.ohb();
            cipher = crypt;
            break;
        }
        case 4:
        {
            dmd crypt = new dmd(
                this.lqq(),
                key,
                vector,
                primaryFlag);

            seed = crypt.ohb();
            cipher = crypt;
            break;
        }
        case 5:
        {
            CipherContext crypt = new CipherContext(
                this.lqq(),
                key);

            seed = crypt.ohb();
            // For this variant primaryFlag is replaced by the cipher's own IsExtended result,
            // overriding what ResolveAlgorithm set.
            primaryFlag = crypt.IsExtended();
            cipher = crypt;
            break;
        }
        }
    }

    public SecureChannel(
        AttributeSet    attributes,
        CipherParameter parameter,
        ChainElement    element)
    :
        base(attributes)
    {
        ujp();

        // Unlike the constructor above, this one reads the filter number and takes the metadata
        // flag from the nested filter entry.
        switch (DetectAlgorithmFromFilter(attributes))
        {
        case 2:
            cipher = new ParametersBase(this.lqq(), parameter, element, primaryFlag);
            break;
        case 3:
            cipher = new ParametersWriter(this.lqq(), parameter, element, primaryFlag);
            break;
        case 4:
            cipher = new StreamCipher(this.lqq(), parameter, element, primaryFlag);
            break;
        case 5:
            cipher = new FontFileWriter(this.lqq(), parameter, element, primaryFlag);
            break;
        }
    }

    //
    // Static methods.
    //

    static long counter = ProcessRunner.GetTickStamp();

    /// <summary>
    /// Hashes the current tick stamp, the managed memory figure and the static counter, joined by a
    /// separator. The counter goes up on every call, so two calls in the same tick still hash
    /// different text. A failure to create the digest is rethrown as CryptoException4.
    /// </summary>
    public static byte[] CreateSessionKey()
    {
        IByteBuffer digest;

        try
        {
            digest = HashUtilities.qdk(StringTable.qdu(-1703239425));
        }
        catch (Exception e)
        {
            throw new CryptoException4(StringTable.qdu(-1702982105), e);
        }

        return Extensions.WriteThenExtract(digest, Extensions.GetBytes(ProcessRunner.GetTickStamp().ToString() + StringTable.qdu(-1702982097) + 
            ProcessRunner.GetManagedMemory().ToString() + StringTable.qdu(-1702982097) + (counter++).ToString(), EncodingFactory.gol));
    }

    public static Value BuildMessage(byte[] id, bool unique)
    {
        // It doesn't need to be a secure random number, it just needs to be 
        // unique with very high probability.

        if (!unique)
        {
            // Without uniqueness both entries of the pair are the same id.
            return BuildEnvelope(id, id);
        }
        else
        {
            return BuildEnvelope(id, CreateSessionKey());
        }
    }

    public static Value BuildEnvelope(byte[] first, byte[] second)
    {
        // Any id shorter than 16 bytes is passed through aaed before it is written; longer ids are
        // written unchanged.
        if (first.Length < 16)
        {
            first = aaed(first);
        }

        if (second.Length < 16)
        {
            second = aaed(second);
        }

        ByteSink sink = new ByteSink(90);
        // Fixed delimiter bytes open the pair and the first entry; the bytes at 291 and 298 close
        // each entry and the pair in the same way.
        sink.kdm(91).kdm(60);

        for (int index = 0; index < first.Length; index++)
        {
            sink.kdm(first[index]);
        }

        sink.kdm(62).kdm(60);

        for (int index = 0; index < second.Length; index++)
        {
            sink.kdm(second[index]);
        }

        sink.kdm(62).kdm(93);

        // With two 16-byte ids the sink receives 2 + 16 + 2 + 16 + 2 = 38 bytes.
        return new FilterKey(sink.kdm());
    }

    public long? GetSeed()
    {
        return seed;
    }

    public int GetMode()
    {
        return mode;
    }

    public bool GetPrimaryFlag()
    {
        return primaryFlag;
    }

    public bool GetSecondaryFlag()
    {
        return secondaryFlag;
    }

    public byte[] GetInitVector()
    {
        return initVector;
    }

    public void WriteSlot(int first, int second)
    {
        // All of these calls go to the same cipher object, so they follow the variant picked at
        // construction.
        cipher.fkk(first, second);
    }

    /// <summary>
    /// Create filter output stream over a given stream.
    /// </summary>
    public InnerStreamWrapper OpenWriter(Stream stream)
    {
        return cipher.fkk(stream);
    }

    public byte[] SerializeToBytes(byte[] data)
    {
        MemoryStream output;
        InnerStreamWrapper writer;

        output = new MemoryStream();
        // The writer wraps the MemoryStream, and the result is read from the stream only after
        // Finish returns.
        writer = OpenWriter(output);

        try
        {
            writer.WriteBytes(data);
        }
        catch (IOException e)
        {
            // Write failures reach callers as CryptoException4 rather than IOException.
            throw new CryptoException4(StringTable.qdu(-1702982105), e);
        }

        writer.Finish();

        return output.ToArray();
    }

    /// <summary>
    /// Runs all given data through the cipher and returns the result.
    /// </summary>
    public byte[] ApplyTransform(byte[] data)
    {
        try
        {
            MemoryStream output = new MemoryStream();
            IBlockSource transform = cipher.fkl();
            // The whole input goes in as one block, and the final block is then added; either call
            // may return null, and a null result adds nothing.
            byte[] block = transform.TransformBlock(data, 0, data.Length);

            if (block != null)
            {
                Extensions.WriteAll(output, block);
            }

            block = transform.TransformFinalBlock();

            if (block != null)
            {
                Extensions.WriteAll(output, block);
            }

            return output.ToArray();
        }
        catch (IOException e)
        {
            throw new CryptoException4(StringTable.qdu(-1702982105), e);
        }
    }

    public bool IsFinalStage()
    {
        // Signature writers always count as final; other CipherBase variants decide through ohc();
        // any other cipher type also returns true.
        if (cipher is SignatureWriterBase)
        {
            return true;
        }

        if (cipher is CipherBase)
        {
            return ((CipherBase)cipher).ohc();
        }

        return true;
    }

    public byte[] ExtractPayload(byte[] data)
    {
        byte[] result = null;

        // Only the KeyedCipher variant yields a tag; for every other variant the result stays
        // null.
        if (cipher is KeyedCipher)
        {
            result = ((KeyedCipher)cipher).ComputeTag(data, this.lqq());
        }

        return result;
    }

    public override void fve()
    {
        base.fve();
    }

    protected internal override bool fvf()
    {
        return true;
    }

    void SetKeyLength(int length)
    {
        // A length of 40 is never written, so 40 is expressed by leaving the entry out of the
        // attribute set.
        if (length != 40)
        {
            this.lqq().aagt(
                AttributeKey.aeym,
                new NumberValue(length)
                );
        }
    }

    int ResolveAlgorithm(int flags)
    {
        return ResolveAlgorithm(flags, 0);
    }

    int ResolveAlgorithm(int flags, int keyLength)
    {
        // The flags decode as follows: primaryFlag is true when bit 8 is clear, and secondaryFlag
        // is true only when bits 8 and 16 are both set. Worked example: flags 9 gives 9 & 8 = 8,
        // so primaryFlag is false. 9 & 24 = 8 is not 24, so secondaryFlag is false. 9 & 7 = 1
        // selects case 1, which writes length 128 and returns 3.
        mode = flags;
        primaryFlag = (flags & 8) != 8;
        secondaryFlag = (flags & 24) == 24;
        flags &= 7;

        switch (flags)
        {
        case 0:
            // Case 0 forces both flags whatever the high bits said.
            primaryFlag = true;
            secondaryFlag = false;
            SetKeyLength(40);
            return 2;
        case 1:
            secondaryFlag = false;
            // Only case 1 takes a caller key length; cases 2 and 3 always write a fixed 128 or
            // 256.
            if (keyLength > 0)    // user override
            {
                SetKeyLength(keyLength);
            }
            else
            {
                SetKeyLength(128);
            }
            return 3;
        case 2:
            SetKeyLength(128);
            return 4;
        case 3:
            SetKeyLength(256);
            return 5;
        default:
            throw new CryptoException4(StringTable.qdu(-1702932783));
        }
    }

    int DetectAlgorithm(AttributeSet attributes)
    {
        NumberValue versionValue = attributes.aagw(AttributeKey.afft);

        if (versionValue == null)
        {
            throw new CryptoException4(StringTable.qdu(-1702932751));
        }

        AttributeSet filter;
        BooleanValue metadata;
        // The stored version is mapped onto the low-three-bit flag values that ResolveAlgorithm
        // understands: 2 becomes 0, 3 becomes 1, 4 becomes 1 or 2 depending on the filter name,
        // and 5 or 6 becomes 3.
        int algorithm = versionValue.idc();
        int keyLength = 0;

        switch (algorithm)
        {
        case 2:
            algorithm = 0;
            break;
        case 3:
            NumberValue lengthValue = attributes.aagw(AttributeKey.aeym);

            if (lengthValue == null)
            {
                throw new CryptoException4(StringTable.qdu(-1702932838));
            }

            keyLength = lengthValue.idc();

            // Lengths are accepted only from 40 to 128 in steps of 8. For example, 96 passes and
            // is written back by SetKeyLength, while 100 throws.
            if (keyLength > 128 || keyLength < 40 || keyLength % 8 != 0)
            {
                throw new CryptoException4(StringTable.qdu(-1702932838));
            }

            algorithm = 1;
            break;
        case 4:
            filter = ((AttributeSet)attributes.tja(AttributeKey.aenp));

            if (filter == null)
            {
                throw new CryptoException4(StringTable.qdu(-1702932826));
            }

            filter = ((AttributeSet)filter.tja(AttributeKey.afjn));

            if (filter == null)
            {
                throw new CryptoException4(StringTable.qdu(-1702932923));
            }

            if (AttributeKey.afnp.Equals(filter.tja(AttributeKey.aenq)))
            {
                algorithm = 1;
            }
            else if (AttributeKey.aejv.Equals(filter.tja(AttributeKey.aenq)))
            {
                algorithm = 2;
            }
            else
            {
                throw new CryptoException4(StringTable.qdu(-1702932871));
            }

            metadata = attributes.aagz(AttributeKey.aesb);

            // A metadata entry that is present and false sets bit 8, so ResolveAlgorithm clears
            // primaryFlag; a missing entry leaves the bit clear.
            if (metadata != null && !metadata.pkt())
            {
                algorithm |= 8;
            }
            break;
        case 5:
        case 6:
            algorithm = 3;
            metadata = attributes.aagz(AttributeKey.aesb);

            if (metadata != null && !metadata.pkt())
            {
                algorithm |= 8;
            }
            break;
        default:
            throw new CryptoException4(StringTable.qdu(-1702932973)).jqt(new object[] { versionValue });
        }

        return ResolveAlgorithm(algorithm, keyLength);
    }

    int DetectAlgorithmFromFilter(AttributeSet attributes)
    {
        NumberValue filterValue = attributes.aagw(AttributeKey.afno);

        if (filterValue == null)
        {
            throw new CryptoException4(StringTable.qdu(-1702933045));
        }

        int algorithm;
        int keyLength = 0;

        switch (filterValue.idc())
        {
        case 1:
            algorithm = 0;
            // The 40 here has no effect, because case 0 of ResolveAlgorithm ignores the key
            // length.
            keyLength = 40;
            break;
        case 2:
        {
            NumberValue lengthValue = attributes.aagw(AttributeKey.aeym);

            if (lengthValue == null)
            {
                throw new CryptoException4(StringTable.qdu(-1702932838));
            }

            keyLength = lengthValue.idc();

            if (keyLength > 128 || keyLength < 40 || keyLength % 8 != 0)
            {
                throw new CryptoException4(StringTable.qdu(-1702932838));
            }

            algorithm = 1;
            break;
        }
        case 4:
        case 5:
            AttributeSet filter = attributes.aagu(AttributeKey.aenp);

            if (filter == null)
            {
                throw new CryptoException4(StringTable.qdu(-1702932826));
            }

            filter = ((AttributeSet)filter.tja(AttributeKey.aepv));

            if (filter == null)
            {
                throw new CryptoException4(StringTable.qdu(-1702933028));
            }

            if (AttributeKey.afnp.Equals(filter.tja(AttributeKey.aenq)))
            {
                algorithm = 1;
                keyLength = 128;
            }
            else if (AttributeKey.aejv.Equals(filter.tja(AttributeKey.aenq)))
            {
                algorithm = 2;
                // For codes 2 and 3 the key length passed on is also ignored, since
                // ResolveAlgorithm writes a fixed length for them.
                keyLength = 128;
            }
            else if (AttributeKey.aejw.Equals(filter.tja(AttributeKey.aenq)))
            {
                algorithm = 3;
                keyLength = 256;
            }
            else
            {
                throw new CryptoException4(StringTable.qdu(-1702932871));
            }

            BooleanValue metadata = filter.aagz(AttributeKey.aesb);

            if (metadata != null && !metadata.pkt())
            {
                algorithm |= 8;
            }
            break;
        case 3:
        default:
            // Filter value 3 is rejected along with every unknown value.
            throw new CryptoException4(StringTable.qdu(-1702933118), filterValue);
        }

        return ResolveAlgorithm(algorithm, keyLength);
    }

    int MarkRevision(int permissions)
    {
        // Setting the bit more than once changes nothing, since OR is idempotent.
        return permissions | 0x200; // 0010 0000 0000
    }
}


internal sealed class SegmentFitter
{
    /// <summary>
    /// First lays the page out on a trial copy of the context, and returns that copy's result when
    /// no adjustment applies. When the page splits and the following part has fewer entries than
    /// logger.GetSeverity(), it logs the case if the page is flagged, or otherwise gives up and
    /// returns a Candidate with code 3. When the remainder fits but holds fewer than limits.tkw()
    /// entries, it tries moving up to limits.tkx() entries across by shrinking the target height.
    /// Changes to the caller's context are made only through ApplyState.
    /// </summary>
    internal static Candidate FitSegments(ajf page, ContextInfo context, SeverityLogger logger, bvs limits)
    {
        SegmentFitter.FitState state = CreateState(page, context, context.aadc().Clone());

        if (context.aadf()
            || (
            page.lxw() || state.Result.pls() != 2 || state.Result.plu() == null))
        {
            return ApplyState(state, context);
        }

        ajf next = (ajf)state.Result.plu();

        // The check is skipped when there is no logger, when the next part is null, or when
        // page.ice() is true.
        bool tooShort = logger != null && (next != null && next.lxv().Count < logger.GetSeverity()) && !page.ice();
        bool flagged = true.Equals(page.ofw(26));

        if (tooShort && flagged)
        {
            logger.LogFailure(next, StringTable.qdu(-1702914240));
        }

        if (tooShort && !flagged)
        {
            state = null;
        }
        else if (limits != null && next != null && state.Result.plv() != null)
        {
            ajf rest = (ajf)state.Result.plv();

            // The probe only tests whether the remainder fits under the changed target; its result
            // is never committed.
            var probe = new ContextInfo(new CodedValue(context.aadc().GetCode(), context.aadc().GetTarget().jht().xxi(3500f)));

            if (rest.lxv(probe).pls() == 1)
            {
                // Worked example: next holds 10 entries, tkw() is 4 and rest holds 1, so missing
                // is 3. With tkx() at 3 and minimum at 2, 10 - 3 = 7 ≥ 2, so the layout is
                // retried.
                int missing = limits.tkw() - rest.lxv().Count;

                if (missing > 0)
                {
                    int minimum = logger != null
                        ? Math.Max(logger.GetSeverity(), 1)
                        : 1;

                    if (missing <= limits.tkx() &&
                        (next.lxv().Count - missing) >= minimum)
                    {
                        dws last = next.lxv()[(next.lxv().Count - 1)];
                        // The new height is the difference in xxh() between the entry that stays
                        // last and the last entry, less 0.0001. With 10 entries and missing at 3,
                        // that is entry 6 against entry 9, so exactly the last three entries no
                        // longer fit.
                        float height = next.lxv()[(next.lxv().Count - missing - 1)].hrw().GetTarget().xxh() - last.hrw().GetTarget().xxh() - 0.0001f;
                        ElementContext target = new ElementContext(context.aadc().GetTarget());

                        target.xxk(height);
                        target.jht(height);

                        CodedValue code = new CodedValue(context.aadc().GetCode(), target);
                        state = CreateState(page, context, code);
                    }
                    else if (flagged || page.ice() || !limits.tky())
                    {
                        // In these cases the original state is kept, and limits.tkw records the
                        // remainder with one of two messages.
                        if (flagged)
                        {
                            limits.tkw(rest, StringTable.qdu(-1702914290));
                        }
                        else
                        {
                            limits.tkw(rest, StringTable.qdu(-1702914281));
                        }
                    }
                    else
                    {
                        state = null;
                    }
                }
            }
        }

        if (state != null)
        {
            return ApplyState(state, context);
        }

        return new Candidate(3, (CodedValue)null, (IIterator)null, page);
    }

    /// <summary>
    /// Clones the playback state and copies the item list, so a trial layout never changes the
    /// caller's context until ApplyState commits it.
    /// </summary>
    static SegmentFitter.FitState CreateState(ajf page, ContextInfo context, CodedValue code)
    {
        SegmentFitter.FitState state = new SegmentFitter.FitState();
        PlaybackState playback = null;

        if (context.aadd() != null)
        {
            playback = PlaybackState.Clone(context.aadd());
        }

        List<ElementContext> items = new List<ElementContext>(context.aade());
        var copy = new ContextInfo(code, playback, items, context.aadf());

        state.Context = copy;
        state.Result = page.lxv(copy);

        return state;
    }

    static Candidate ApplyState(SegmentFitter.FitState state, ContextInfo context)
    {
        // The caller's item list is replaced, not merged, and the playback state is copied back
        // only when the caller has one.
        context.aade().Clear();
        GeneralExtensions.AddRange(context.aade(), state.Context.aade());

        if (context.aadd() != null)
        {
            PlaybackState.CopyFrom(context.aadd(), state.Context.aadd());
        }

        return state.Result;
    }

    sealed class FitState
    {
        /// <summary>
        /// The trial context that ApplyState copies back from, together with the layout result it
        /// produced.
        /// </summary>
        internal ContextInfo Context;
        internal Candidate Result;
    };
}


internal sealed class PathBuilder2
{
    readonly System.Collections.Generic.LinkedList<string> segments =
        new System.Collections.Generic.LinkedList<string>();

    public PathBuilder2()
    {
    }

    public void AddSegment(string segment)
    {
        // Every segment is added through Checks.yjs rather than directly to the list.
        Checks.yjs(segments, segment);
    }

    public string ToPath()
    {
        System.Text.StringBuilder builder = new System.Text.StringBuilder();
        int index = 0;
        int count = segments.Count;

        // Separators go only between segments, so "a" then "b" gives "a/b", and an empty builder
        // gives an empty string.
        foreach (string segment in segments)
        {
            builder.Append(segment);
            index++;
            if (index < count)
            {
                builder.Append('/');
            }
        }

        return builder.ToString();
    }

    public void PopSegment()
    {
        // LinkedList.RemoveLast throws InvalidOperationException when no segment is left.
        segments.RemoveLast();
    }
}
