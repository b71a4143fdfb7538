/*
 * Wraps a form field dictionary whose afmm entry must be afca, exposing its child widgets under
 * afbz, a kind kept under afdd and a secondary list under afnq. Every setter marks the dictionary
 * through adqm after writing.
 */
using System;
using System.Collections.Generic;
using System.Collections;

internal sealed class ItemListFacade : NodeBase3<AttributeSet>, IItemSource
{
    public ItemListFacade(AttributeSet form) : base(form)
    {
        NodeBase3<AttributeSet>.ujt(form);

        if (!AttributeKey.afca.Equals(form.aagx(AttributeKey.afmm)))
            throw new ArgumentException(StringTable.qdu(-1702931344));
    }

    /// <summary>
    /// afbz may hold one AttributeSet, which gives a one-item list, or a NodeList, which gives one
    /// FormField per element; any other value, including none, yields null. Each item is resolved
    /// against the owning document's context through idk.
    /// </summary>
    public ICollection<FormField> GetItems()
    {
        var items = this.lqq().tja(AttributeKey.afbz);
        if (items is AttributeSet)
        {
            return new List<FormField>
            {
                new FormField((AttributeSet)((AttributeSet)items).idk(this.GetRoot()))
            };
        }
        if (!(items is NodeList))
        {
            return null;
        }
        IList<FormField> list = new List<FormField>();
        var array = (NodeList)items;
        var root = this.GetRoot();
        for (int i = 0; i < array.wlb(); i++)
        {
            list.Add(new FormField(((NodeList)array.idk(root)).wlc(i)));
        }
        return list;
    }

    public void AddItem(FormField widget)
    {
        // The kids list is created and stored on first use, so the first call leaves afbz as a
        // NodeList even if it was absent before.
        NodeList kids = this.lqq().aags(AttributeKey.afbz);
        if (kids == null)
        {
            kids = new NodeList();
            this.lqq().aagt(AttributeKey.afbz, kids);
        }
        kids.piq(widget.lqq());
        kids.adqm();
    }

    /// <summary>
    /// Only aekf, aeke, aeks and aekr are accepted; null or any other key throws ArgumentException.
    /// </summary>
    public void SetKind(AttributeKey ffType)
    {
        if (ffType == null 
            || !AttributeKey.aekf.Equals(ffType) 
            && !AttributeKey.aeke.Equals(ffType) 
            && !AttributeKey.aeks.Equals(ffType) 
            && !AttributeKey.aekr.Equals(ffType))
        {
            throw new ArgumentException(StringTable.qdu(-1702931436));
        }
        this.lqq().aagt(AttributeKey.afdd, ffType);
        this.lqq().adqm();
    }

    public AttributeKey GetKind()
    {
        AttributeKey pdfName = this.lqq().aagx(AttributeKey.afdd);
        // A missing or unrecognized value reads back as aeks, so GetKind never returns null.
        if (pdfName == null || (!pdfName.Equals(AttributeKey.aekf) && !pdfName.Equals(AttributeKey.aeke) && !pdfName.Equals(AttributeKey.aeks) && !pdfName.Equals(AttributeKey.aekr)))
        {
            return AttributeKey.aeks;
        }
        return pdfName;
    }

    public void SetSecondary(SetCollection ffFlagsTracker)
    {
        lqq().aagt(AttributeKey.afnq, ffFlagsTracker.lqq());
        lqq().adqm();
    }

    public SetCollection GetSecondary()
    {
        // Returns null when afnq is absent, not an empty collection.
        NodeList values = this.lqq().aags(AttributeKey.afnq);
        if (values == null)
        {
            return null;
        }
        return new SetCollection(values);
    }

    public OrderedEntry GetDocument()
    {
        return this.lqq().adqh();
    }

    protected internal override bool IsLeaf()
    {
        return true;
    }

    protected internal Context GetRoot()
    {
        return this.lqq().adqh().GetOwner();
    }
}
