/// <summary>
/// Answers whether a code from 0 to 127 is marked in a fixed table filled once by the static
/// constructor.
/// </summary>
internal sealed class CharClassifier2
{
    private static readonly bool[] allowedChars;
    
    static CharClassifier2(){
    allowedChars=new bool[128];allowedChars[82]=true;allowedChars[7]=true;
    allowedChars[8]=true;allowedChars[119]=true;allowedChars[15]=true;
    allowedChars[89]=true;allowedChars[18]=true;allowedChars[20]=true;
    allowedChars[21]=true;allowedChars[22]=true;allowedChars[91]=true;
    allowedChars[98]=true;allowedChars[23]=true;allowedChars[24]=true;
    allowedChars[94]=true;allowedChars[95]=true;allowedChars[26]=true;
    allowedChars[30]=true;allowedChars[31]=true;allowedChars[32]=true;
    allowedChars[33]=true;allowedChars[118]=true;allowedChars[121]=true;
    allowedChars[61]=true;allowedChars[62]=true;allowedChars[63]=true;
    allowedChars[64]=true;allowedChars[70]=true;allowedChars[71]=true;
    allowedChars[72]=true;allowedChars[74]=true;allowedChars[122]=true;
    allowedChars[78]=true;allowedChars[108]=true;allowedChars[117]=true;
    allowedChars[123]=true;allowedChars[124]=true;allowedChars[127]=true;}
    
    public static bool IsAllowedChar(int value)
    {
    // Values outside 0 to 127 return false instead of indexing out of range, so IsAllowedChar(200)
    // and IsAllowedChar(-1) are false, while IsAllowedChar(82) is true because that entry is set.
    if(value<0||value>127){return false;}
    
    return allowedChars[value];}
}
