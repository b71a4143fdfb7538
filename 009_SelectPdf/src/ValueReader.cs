/// <summary>
/// Reads the next element from a BER parser, wraps it in a filter chain, and exposes a count and
/// one value taken from it; any failure while parsing is rethrown as an IOException. ReadValue
/// returns null when the chain has no extra pair. It turns the pair's second part into a
/// SignedDataReader when the first part equals ErrorMessages.AltName, and otherwise returns the
/// second part unchanged.
/// </summary>
internal sealed class ValueReader {
    private FilterChain3 chain;
    private ValueReader(BerParser parser) {
        try {
            FilterChain3 wrapper = new FilterChain3();
            chain = wrapper.Wrap(parser.ReadNextElement());
        } catch (System.Exception) {
            throw new System.IO.IOException(StringResolver.Decode(-75934443));
        }
    }
    internal int GetCount() {
        return chain.GetInner().apjj().aqsu();
    }
    internal object ReadValue() {
        SequencePair pair = chain.GetExtra();
        if (pair == null) {
            return null;
        }
        if (pair.GetFirst().Equals(ErrorMessages.AltName)) {
            try {
                SignedDataReader reader = new SignedDataReader(ResourceRecord.Convert(EncodedValue.FromBytes(pair.GetSecond().__nd3cae43ebca0c108e501507f())));
                return reader;
            } catch (System.Exception) {
                throw new System.Exception(StringResolver.Decode(-75934404));
            }
        }
        return pair.GetSecond();
    }
}
