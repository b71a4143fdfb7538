/*
 * Reads a sequence of encoded objects from a stream, one per ReadObject call. Each object is
 * parsed by ItemReader and wrapped in an xv. ReadAllObjects calls ReadObject until it returns null
 * at end of input.
 */
using System;
using System.IO;
using System.Collections;

internal sealed class ObjectStreamReader {
    private Stream currentStream;

	private xv ParseStream(Stream input) {
        ItemReader reader = new ItemReader(input);
        return new xv(byp.txi((ItemCollection)reader.xmh()));
    }

	public xv ParseBytes(byte[] data) {
		return ReadObject(new MemoryStream(data, false));
	}

	public System.Collections.ICollection ReadCollection(byte[] data) {
		return ReadAllObjects(new MemoryStream(data, false));
	}

	public xv ReadObject(Stream input) {
		if (input == null) {
			throw new ArgumentNullException(StringTable.qdu(-1703356445));
		}
		if (!input.CanRead) {
			throw new ArgumentException(StringTable.qdu(-1703358409), StringTable.qdu(-1703356424));
		}
		if (this.currentStream == null) {
            this.currentStream = input;
		} else if (this.currentStream != input) {
            this.currentStream = input;
		}
		try {
            PushbackStream dIn = new PushbackStream(input);
			// One byte is read ahead to detect end of input. A negative result returns null;
			// otherwise the byte is pushed back so the parser still sees it.
			int tag = dIn.ReadByte();
			if (tag < 0) {
				return null;
			}
			dIn.SetPushback(tag);
			return ParseStream(dIn);
		}
        catch (System.Exception e) {
            throw new ParseException(e.ToString());
        }
	}

	public System.Collections.ICollection ReadAllObjects(Stream input) {
		IList result = ListFactory.gjr();
		for (xv item; (item = ReadObject(input)) != null;) {
			result.Add(item);
		}
		return result;
	}
}
