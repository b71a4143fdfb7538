/// <summary>
/// Accepts only byte values 1 through 4; zero and any value above 4 return false.
/// </summary>
internal abstract class ByteRange {
      public static bool IsWithinRange(byte value) {
            switch (value) {
                  case 1:
                  case 2:
                  case 3:
                  case 4:
                        return true;
                  default:
                        return false;
            }
      }
}
