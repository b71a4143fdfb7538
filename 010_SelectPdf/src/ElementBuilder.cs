/// <summary>
/// Keyed accessors over the attribute set returned by lqq. Each getter reads one AttributeKey
/// entry, and each setter passes its key and value to fuj and returns the result cast to
/// ElementBuilder. SetAnchorKind and SetAnchor write the same key. The link and container nodes are
/// cached in ParentNode and Container: GetLink resolves the relation target through
/// ElementScope.fui once. GetContainerNode resolves the stored reference, but if it resolves to
/// something other than a CastCall it logs and returns null, leaving the cache empty so a later
/// call tries again. SetContainer also calls tin on the container before storing its reference.
/// </summary>
public abstract class ElementBuilder : ElementScope
{
    protected internal ElementScope ParentNode;
    protected internal CastCall Container;

    public virtual TextValue GetIdentity()
    {
        return lqq().aagy(AttributeKey.afkm);
    }

    public virtual ElementBuilder SetIdentity(TextValue value)
    {
        return (ElementBuilder)fuj(AttributeKey.afkm, (Value)value);
    }

    public virtual NumberValue GetLabel()
    {
        return lqq().aagw(AttributeKey.aena);
    }

    public virtual ElementBuilder SetLabel(NumberValue value)
    {
        return (ElementBuilder)fuj(AttributeKey.aena, (Value)value);
    }

    public virtual Value GetValue()
    {
        return lqq().tja(AttributeKey.affz);
    }

    public virtual ElementBuilder SetValue(Value value)
    {
        return (ElementBuilder)fuj(AttributeKey.affz, value);
    }

    public virtual TextValue GetKey()
    {
        return lqq().aagy(AttributeKey.aepd);
    }

    public virtual ElementBuilder SetKey(TextValue value)
    {
        return (ElementBuilder)fuj(AttributeKey.aepd, (Value)value);
    }

    public virtual AttributeSet GetRelationTarget()
    {
        return lqq().aagu(AttributeKey.aexj);
    }

    public virtual ElementScope GetLink()
    {
        if (ParentNode == null)
        {
            ParentNode = ElementScope.fui(GetRelationTarget());
        }
        return ParentNode;
    }

    public virtual ElementBuilder SetLink(ElementScope scope)
    {
        ParentNode = scope;
        return (ElementBuilder)fuj(AttributeKey.aexj, (Value)scope.lqq());
    }

    public virtual ElementBuilder SetContainer(CastCall container)
    {
        Container = container;
        container.tin(this);
        return (ElementBuilder)fuj(AttributeKey.afes, (Value)container.lqq());
    }

    public virtual AttributeSet GetContainerReference()
    {
        return lqq().aagu(AttributeKey.afes);
    }

    public virtual CastCall GetContainerNode()
    {
        if (Container == null)
        {
            AttributeSet reference = GetContainerReference();
            if (reference != null)
            {
                ElementScope node = ElementScope.fui(reference);
                if (!(node is CastCall))
                {
                    LogFactory.pee(typeof(ElementBuilder)).hgk(StringTable.qdu(-1702977121));
                    return null;
                }
                Container = (CastCall)node;
            }
        }
        return Container;
    }

    public virtual TextValue GetTitle()
    {
        return lqq().aagy(AttributeKey.afkd);
    }

    public virtual ElementBuilder SetTitle(TextValue value)
    {
        return (ElementBuilder)fuj(AttributeKey.afkd, (Value)value);
    }

    public virtual AttributeKey GetKind()
    {
        return lqq().aagx(AttributeKey.afhk);
    }

    public virtual ElementBuilder SetKind(AttributeKey value)
    {
        return (ElementBuilder)fuj(AttributeKey.afhk, (Value)value);
    }

    public virtual AttributeKey GetState()
    {
        return lqq().aagx(AttributeKey.aexm);
    }

    public virtual ElementBuilder SetState(AttributeKey value)
    {
        return (ElementBuilder)fuj(AttributeKey.aexm, (Value)value);
    }

    public virtual AttributeSet GetAnchor()
    {
        return lqq().aagu(AttributeKey.aesp);
    }

    public virtual ElementBuilder SetAnchorKind(AttributeKey value)
    {
        return (ElementBuilder)fuj(AttributeKey.aesp, (Value)value);
    }

    public virtual ElementBuilder SetAnchor(AttributeSet value)
    {
        return (ElementBuilder)fuj(AttributeKey.aesp, (Value)value);
    }
}
