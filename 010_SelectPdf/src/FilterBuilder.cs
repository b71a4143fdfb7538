/// <summary>
/// Collects terms in a TermCollection through chained Add and Remove calls, each of which ignores
/// null input and returns the builder itself. BigNumber input is wrapped in a Counter first. Build
/// wraps terms.oww() in a QuerySource and then a Query.
/// </summary>
internal sealed class FilterBuilder
{
    private readonly TermCollection terms = new TermCollection();
    public  FilterBuilder()
    {
    }
    public  FilterBuilder Add(Operand expr)
    {
        if (expr != null)
        {
            this.terms.oww(expr);
        }
        return this;
    }
    public  FilterBuilder Add(ObjectIdentifier expr)
    {
        if (expr != null)
        {
            terms.oww(expr);
        }
        return this;
    }
    public  FilterBuilder Add(BigNumber expr)
    {
        if (expr != null)
        {
            terms.oww(new Counter(expr));
        }
        return this;
    }
    public  FilterBuilder Remove(ObjectIdentifier expr)
    {
        if (expr != null)
        {
            terms.owx(expr);
        }
        return this;
    }
    public  Query Build()
    {
        return new Query(new QuerySource(terms.oww()));
    }
}
