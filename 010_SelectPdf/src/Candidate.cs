/// <summary>
/// Mutable record that pairs a kind number and a coded value with three iterators and an optional
/// info object. Only the kind and the first two iterators have setters. WithInfo attaches the info
/// after construction and returns the same instance so calls can be chained.
/// </summary>
internal class Candidate
{
    protected internal int kind;
    protected internal CodedValue code;
    protected internal IIterator firstIterator;
    protected internal IIterator secondIterator;
    /// <summary>
    /// Not set by the constructor, so it stays null until WithInfo is called.
    /// </summary>
    protected internal CandidateInfo info;
    protected internal IIterator thirdIterator;
    public Candidate(int kind,CodedValue code,IIterator firstIterator,IIterator secondIterator,IIterator thirdIterator)
    {
        this.kind=kind;
        this.code=code;
        this.firstIterator=firstIterator;
        this.secondIterator=secondIterator;
        this.thirdIterator=thirdIterator;
    }
    public virtual int GetKind() {
        return kind;
    }
    public virtual void SetKind(int value) {
        kind=value;
    }
    public virtual CodedValue GetCodedValue() {
        return code;
    }
    public virtual IIterator GetFirstIterator() {
        return firstIterator;
    }
    public virtual void SetFirstIterator(IIterator value) {
        firstIterator=value;
    }
    public virtual IIterator GetSecondIterator() {
        return secondIterator;
    }
    public virtual void SetSecondIterator(IIterator value) {
        secondIterator=value;
    }
    public virtual CandidateInfo GetInfo() {
        return info;
    }
    public virtual Candidate WithInfo(CandidateInfo value) {
        info=value;
        return this;
    }
    public virtual IIterator GetThirdIterator() {
        return thirdIterator;
    }
    /// <summary>
    /// Kinds 1, 2 and 3 each get their own label, and any other kind gets a shared default label. A
    /// null info or code adds nothing to the text, because ?. yields null and concatenating null
    /// gives empty text.
    /// </summary>
    public override string ToString() {
        string kindText;
        switch(GetKind())
        {
        case 1:
        kindText=StringTable.Get(-1702893386);
        break;
        case 3:
        kindText=StringTable.Get(-1702893501);
        break;
        case 2:
        kindText=StringTable.Get(-1702893475);
        break;
        default:
        kindText=StringTable.Get(-1702976757);
        break;
        }
        return StringTable.Get(-1702893457) + kindText + StringTable.Get(-1702893453) + info?.ToString() + StringTable.Get(-1702893568) + code?.ToString() + StringTable.Get(-1702983826);
    }
}
