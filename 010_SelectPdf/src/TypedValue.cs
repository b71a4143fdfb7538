/*
 * Describes one typed field of a collection schema, kept in an AttributeSet, and turns text into a
 * value of that field's type. The type is held twice: as the afkg entry of the set and as the
 * cached integer kind. The two constructors keep these consistent, one by reading the entry and
 * the other by writing it. ParseValue then branches on kind alone, and the Set/Get pairs store
 * further entries in the same set, returning this so calls can be chained.
 */
using System;

public sealed class TypedValue : NodeBase3<AttributeSet>
{
  /// <summary>
  /// Type code from 0 to 7, where 0 is the fallback for an absent or unrecognised type entry;
  /// ParseValue handles only 0, 1 and 2.
  /// </summary>
  protected internal int kind;
  
  protected internal TypedValue(AttributeSet dict)
    : base(dict)
  {
    // Dispatches first on length and then on the first character, so only a few candidates are
    // compared in full; a missing entry falls through to kind 0.
    string text = dict.aagx(AttributeKey.afkg).afpk();
    if (text != null)
    {
      switch (text.Length)
      {
        // Single-letter types map directly: D to 1, N to 2 and F to 3, and any other letter ends
        // as 0.
        case 1:
          switch (text[0])
          {
            case 'D':
              kind = 1;
              return;
            case 'N':
              kind = 2;
              return;
            case 'F':
              kind = 3;
              return;
          }
          break;
        // Four-character names are told apart by their first letter before the full string
        // comparison.
        case 4:
          switch (text[0])
          {
            case 'D':
              if (text == StringTable.qdu(-1702931612))
              {
                kind = 4;
                return;
              }
              break;
            case 'S':
              if (text == StringTable.qdu(-1702931599))
              {
                kind = 7;
                return;
              }
              break;
          }
          break;
        case 7:
          if (text == StringTable.qdu(-1702931698))
          {
            kind = 5;
            return;
          }
          break;
        case 12:
          if (text == StringTable.qdu(-1702931688))
          {
            kind = 6;
            return;
          }
          break;
      }
    }
    // Reached for null text and for any name that no case above matched.
    kind = 0;
  }
  
  /// <summary>
  /// Stores the name under afat, keeps type as kind and writes the matching afkg entry; a code
  /// outside 1 to 7 writes afhr, but kind still keeps the code that was given.
  /// </summary>
  public TypedValue(string name, int type)
    : base(new AttributeSet())
  {
    lqq().aagt(AttributeKey.afat, new TextValue(name));
    kind = type;
    
    switch (type)
    {
      case 1:
        lqq().aagt(AttributeKey.afkg, AttributeKey.aepk);
        break;
      case 2:
        lqq().aagt(AttributeKey.afkg, AttributeKey.afat);
        break;
      case 3:
        lqq().aagt(AttributeKey.afkg, AttributeKey.aesz);
        break;
      case 4:
        lqq().aagt(AttributeKey.afkg, AttributeKey.aeqa);
        break;
      case 5:
        lqq().aagt(AttributeKey.afkg, AttributeKey.afao);
        break;
      case 6:
        lqq().aagt(AttributeKey.afkg, AttributeKey.aepd);
        break;
      case 7:
        lqq().aagt(AttributeKey.afkg, AttributeKey.afio);
        break;
      default:
        lqq().aagt(AttributeKey.afkg, AttributeKey.afhr);
        break;
    }
  }
  
  /// <summary>
  /// Each setter overwrites the entry under its key and returns this, so calls can be chained on
  /// one field.
  /// </summary>
  public TypedValue SetIntegerValue(int i)
  {
    lqq().aagt(AttributeKey.afbt, new NumberValue(i));
    return this;
  }
  
  public NumberValue GetIntegerValue()
  {
    return lqq().aagw(AttributeKey.afbt);
  }
  
  public TypedValue SetBooleanValue(bool b)
  {
    lqq().aagt(AttributeKey.afno, BooleanValue.pku(b));
    return this;
  }
  
  public BooleanValue GetBooleanValue()
  {
    return lqq().aagz(AttributeKey.afno);
  }
  
  /// <summary>
  /// Kept under aerq, a key separate from SetBooleanValue's afno, so the two booleans are
  /// independent.
  /// </summary>
  public TypedValue SetBooleanFlag(bool b)
  {
    lqq().aagt(AttributeKey.aerq, BooleanValue.pku(b));
    return this;
  }
  
  public BooleanValue GetBooleanFlag()
  {
    return lqq().aagz(AttributeKey.aerq);
  }

  /// <summary>
  /// Only kinds 0, 1 and 2 can parse; any other kind throws an exception that carries the input
  /// text and the field's name. For kind 2, " 3.5 " is trimmed and parsed with the invariant
  /// culture to 3.5, so a dot is the decimal separator whatever the current culture.
  /// </summary>
  public Value ParseValue(string text)
  {
    switch (kind)
    {
      case 0:
        return new TextValue(text);
      case 1:
        return new Encoder2(Encoder2.aebc(text)).lqq();
      case 2:
        return new NumberValue(Double.Parse(text.Trim(), System.Globalization.CultureInfo.InvariantCulture));
    }
    throw new CryptoException4(StringTable.qdu(-1702931667)).jqt(new object[] { text, lqq().aagy(AttributeKey.afat).lru() });
  }

  /// <summary>
  /// Always reports false, so this node is never treated as a container.
  /// </summary>
  protected internal override bool IsContainer()
  {
    return false;
  }
}
