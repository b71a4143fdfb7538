/*
 * Holds six values and, when written, turns them into named entries of the NamedObjectTable base
 * before the base writes the table out. WriteTo adds a fixed type entry, then the item, text,
 * target, record, number and value entries in that order, and only then calls base.WriteTo. The
 * setters only store values; all checks happen at write time, where a null writer, text, target,
 * record or value raises an exception with the message Invalid block.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Diagnostics;

internal sealed class SerializableRecord : NamedObjectTable
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private CidFontSubtype item;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string text;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private NamedAttribute target;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfElement2 record;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int number;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfArray value;

    public CidFontSubtype GetItem()
    {
        return item;
    }

    public void SetItem(CidFontSubtype newItem)
    {
        if (item != newItem)
        {
            item = newItem;
        }
    }

    public string GetText()
    {
        return text;
    }

    public void SetText(string newText)
    {
        if (text != newText)
        {
            text = newText;
        }
    }

    public NamedAttribute GetTarget()
    {
        return target;
    }

    public void SetTarget(NamedAttribute newTarget)
    {
        // The object casts make this a reference comparison that bypasses any == operator on
        // NamedAttribute, while SetText compares string contents.
        if ((object)target != (object)newTarget)
        {
            target = newTarget;
        }
    }

    public PdfElement2 GetRecord()
    {
        return record;
    }

    public void SetRecord(PdfElement2 newRecord)
    {
        if ((object)record != (object)newRecord)
        {
            record = newRecord;
        }
    }

    public int GetNumber()
    {
        return number;
    }

    public void SetNumber(int newNumber)
    {
        if (number != newNumber)
        {
            number = newNumber;
        }
    }

    public PdfArray GetValue()
    {
        return value;
    }

    public void SetValue(PdfArray newValue)
    {
        if ((object)value != (object)newValue)
        {
            value = newValue;
        }
    }

    public override void WriteTo(CompressingWriter writer)
    {
        // The writer is checked first, so a null writer fails before any entry is added.
        if (writer == null)
        {
            throw new global::System.Exception("Invalid block");
        }
        // Entries are added one at a time, so a null found later leaves earlier entries in place;
        // a null target, for example, throws after the type, item and text entries have already
        // been added.
        WriteType();
        WriteItem(GetItem());
        WriteText(GetText());
        WriteTarget(GetTarget());
        WriteRecord(GetRecord());
        WriteNumber(GetNumber());
        WriteValue(GetValue());
        base.WriteTo(writer);
    }

    private void WriteType()
    {
        ObjectUri uri = ToKey("aggregatoraccumulationprogram");
        AddNamedItem("ELE:Type", uri);
    }

    private void WriteItem(CidFontSubtype subtype)
    {
        // The key is built from the subtype's ToString text.
        ObjectUri uri = ToKey(subtype.ToString());
        AddNamedItem("PDR:Type", uri);
    }

    private void WriteText(string code)
    {
        if (code == null)
        {
            throw new global::System.Exception("Invalid block");
        }
        ObjectUri uri = ToKey(code);
        AddNamedItem("PDG:Cod", uri);
    }

    private void WriteTarget(NamedAttribute attribute)
    {
        if (attribute == null)
        {
            throw new global::System.Exception("Invalid block");
        }
        AddNamedItem("PRD:InformazioniGen", attribute);
    }

    private void WriteRecord(PdfElement2 element)
    {
        if (element == null)
        {
            throw new global::System.Exception("Invalid block");
        }
        // The element is wrapped in a WrappedSource before it is stored, whereas the target and
        // the array are added as they are.
        WrappedSource source = new WrappedSource(element);
        AddNamedItem("PRD:DatiRiepilogo", source);
    }

    private void WriteNumber(int progressive)
    {
        // The int widens to long for FixedValue; every int fits, so no value is lost and -1 stays
        // -1.
        FixedValue fixedValue = new FixedValue((long)progressive);
        AddNamedItem("PIR:Prog", fixedValue);
    }

    private void WriteValue(PdfArray array)
    {
        if (array == null)
        {
            throw new global::System.Exception("Invalid block");
        }
        AddNamedItem("PDR:DatiFatturaBodyDTE", array);
    }
}
