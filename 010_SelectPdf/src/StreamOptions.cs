/// <summary>
/// Holds a set of option bits along with a depth, a verbosity switch, a buffer size and two default
/// texts. Single bits are read and written through the BitFlags base via TestFlag and SetFlag. The
/// two lowest bits are read together as one mode field rather than as separate flags. Every With
/// method changes this same instance and returns it, so calls can chain. GetFlagLabel and
/// DescribeMode turn bits and mode into text from the string table, and Clone copies the state into
/// a new instance.
/// </summary>
public sealed class StreamOptions : BitFlags {
    private int depth;
    private bool verbose;
    private int bufferSize = 2048;
    private string prefix = StringTable.qdu( -1703382927 );
    private string suffix = StringTable.qdu( -1703219441 );

    public StreamOptions() { }

    public StreamOptions( int value ) : base( value ) { }

    public bool HasFlag16() { return TestFlag( 16 ); }

    public StreamOptions WithFlag16( bool value ) { SetFlag( 16, value ); return this; }

    public bool HasFlag4096() { return TestFlag( 4096 ); }

    public StreamOptions WithFlag4096( bool value ) { SetFlag( 4096, value ); return this; }

    public bool HasFlag32() { return TestFlag( 32 ); }

    public StreamOptions WithFlag32( bool value ) { SetFlag( 32, value ); return this; }

    public bool HasFlag64() { return TestFlag( 64 ); }

    public StreamOptions WithFlag64( bool value ) { SetFlag( 64, value ); return this; }

    public bool HasFlag128() { return TestFlag( 128 ); }

    public StreamOptions WithFlag128( bool value ) { SetFlag( 128, value ); return this; }

    public bool HasFlag256() { return TestFlag( 256 ); }

    public StreamOptions WithFlag256( bool value ) { SetFlag( 256, value ); return this; }

    public bool HasFlag512() { return TestFlag( 512 ); }

    public StreamOptions WithFlag512( bool value ) { SetFlag( 512, value ); return this; }

    public bool HasFlag8192() { return TestFlag( 8192 ); }

    public StreamOptions WithFlag8192( bool value ) { SetFlag( 8192, value ); return this; }

    public bool IsModeTwo() { return ( GetValue() & 3 ) == 2; }

    public StreamOptions WithModeTwo( bool value ) { SetFlag( 3, false ); SetFlag( 2, value ); return this; }

    public bool IsModeThree() { return ( GetValue() & 3 ) == 3; }

    public StreamOptions WithModeThree( bool value ) { SetFlag( 3, false ); SetFlag( 3, value ); return this; }

    public int GetDepth() { return depth; }

    public StreamOptions WithDepth( int value ) { depth = value; return this; }

    public string GetSuffix() { return suffix; }

    public StreamOptions WithSuffix( string value ) { suffix = value; return this; }

    public string GetPrefix() { return prefix; }

    public StreamOptions WithPrefix( string value ) { prefix = value; return this; }

    public int GetBufferSize() { return bufferSize; }

    public StreamOptions WithBufferSize( int value ) { bufferSize = value; return this; }

    public bool IsVerbose() { return verbose; }

    public string DescribeMode() {
        if ( IsModeTwo() )                return StringTable.qdu( -1702960167 );
        if ( IsModeThree() )              return StringTable.qdu( -1702953926 );
        return                            StringTable.qdu( -1702956993 );
    }

    public object Clone() {
        try {
            StreamOptions result = new StreamOptions( GetValue() );
            result.WithDepth( depth );
            result.WithSuffix( suffix );
            result.WithPrefix( prefix );
            result.WithBufferSize( bufferSize );

            return result;
        } catch( RecordException ) {
            return null;
        }
    }

    protected internal override string GetFlagLabel( int value ) {
        if( value <= 64 ) {
            if( value == 16 ) {
                return StringTable.qdu( -1702894756 );
            }
            if( value == 32 ) {
                return StringTable.qdu( -1702894726 );
            }
            if( value == 64 ) {
                return StringTable.qdu( -1702894836 );
            }
        } else {
            switch( value ) {
            case 256:
                    return StringTable.qdu( -1702894805 );
            case 512:
                    return StringTable.qdu( -1702894793 );
            case 4096:
                    return StringTable.qdu( -1702894883 );
            case 8192:
                    return StringTable.qdu( -1702894854 );
            }
        }
        return null;
    }

    protected internal override int GetValidMask() {
        return 13168;
    }
}
