/*
 * Attaches imported annotations to a page form list, creating the form when none exists or
 * registering and adjusting an existing one first. Attach drives the steps: the context is
 * prepared, the form is built or fixed up against resources found by the resolver, and then
 * annotations are inserted, with those flagged isXfa also getting a widget through AttachWidget.
 * When a resource does not carry the expected name, a message is logged and work continues.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Collections;

internal sealed class LinkBinder
{
    private ReferenceResolver2 resolver;
    private AttributeList form;
    private Context context;
    internal LinkBinder(ReferenceResolver2 pdfPage, AttributeList newPdfForm, Context pdfReader)
    {
        this.resolver = pdfPage;
        this.form = newPdfForm;
        this.context = pdfReader;
    }

    /// <summary>
    /// The form must exist and be registered through tpt before AddAnnotations runs, because
    /// AddAnnotations reads form.lqq() and inserts into the form.
    /// </summary>
    internal AttributeList Attach(IList<INode2> importedAnnotations)
    {
        this.context.hwg().ujl(context);

        if (this.form == null)
        {
            this.CreateForm();
        }
        else
        {
            this.form.ujl(context);

            this.context.hwg().tpt(this.form);

            this.ApplyResources();
        }

        this.AddAnnotations(importedAnnotations);

        return this.form;
    }

    private void CreateForm()
    {
        var ap = resolver.GetDefaultTarget();
        var metadata = resolver.ResolveWithRetry(StringTable.qdu(-1702921867), ap);
        // Logs when no metadata is found, or when it is a symbolic font under a resource name
        // other than the expected one; the form is created either way.
        if (metadata == null || metadata.IsSymbolicFont() && !StringTable.qdu(-1702921867).Equals(metadata.GetResourceName()))
        {
            ReportResource(ap, metadata);
        }

        this.form = this.context.hwg().tpt(new AttributeList(context, AttributeKey.aeqz));
        if (this.resolver.IsAboveThreshold())
        {
            this.form.ikn(ap);
            this.resolver.aeff(ap);
        }
    }

    private void ApplyResources()
    {
        var flag = false;
        var lhs = this.resolver.CreateEntry(this.form.Owner().afpk(), this.form.ikt());
        // lhs2 and flag are true only for a symbolic font whose resource name is the expected one.
        // If only lhs matches, the mismatch is logged. If neither matches, the contents are
        // wrapped, aeqz is added, and the default target is added too when above threshold. If rhs
        // matches, nothing changes.
        var lhs2 = (lhs != null) && (lhs.IsSymbolicFont() && StringTable.qdu(-1702921867).Equals(lhs.GetResourceName()));
        var rhs = this.resolver.ResolveWithRetry(this.form.Owner().afpk(), this.form.ikt());
        if (rhs != null)
        {
            flag = rhs.IsSymbolicFont() && StringTable.qdu(-1702921867).Equals(rhs.GetResourceName());
        }

        if (lhs2 && !flag)
        {
            this.ReportResource(this.form.ikt(), lhs);
        }
        else if (!flag)
        {
            this.WrapContents(this.form, this.form.Owner(), this.form.ikt());

            this.form.ikn(AttributeKey.aeqz);
            if (this.resolver.IsAboveThreshold())
            {
                this.form.ikn(this.resolver.GetDefaultTarget());
                this.resolver.aeff(this.resolver.GetDefaultTarget());
            }
        }
    }

    private void AddAnnotations(IList<INode2> importedAnnotations)
    {
        // num is the insert position for annotations met before the form's own entry, and pg stays
        // true until that entry is reached and skipped.
        int num = 0;
        var pg = true;
        foreach (AttributeList annotation in importedAnnotations)
        {
            if (annotation.lqq() == this.form.lqq())
            {
                pg = false;
                continue;
            }

            var isXfa = AttributeKey.aeqz.Equals(annotation.Owner());
            if (isXfa && annotation.ikt() != null && this.resolver.IsAboveThreshold())
            {
                var xfaValue = annotation.ikt().GetName();
                isXfa = StringTable.qdu(-1702940007).Equals(xfaValue) || StringTable.qdu(-1702940077).Equals(xfaValue);
            }

            // Before the form's own entry, annotations are inserted in order at num; after it,
            // they are appended. For example, an isXfa annotation with 3 children goes to 0 and
            // moves num to 3, and a plain one then goes to 3 and moves num to 4.
            if (pg)
            {
                this.form.ikn(num, annotation);
                num += isXfa ? annotation.Children().Count : 1;
            }
            else
            {
                this.form.ikn(annotation);
            }

            if (isXfa)
            {
                this.AttachWidget(annotation);
            }
        }
    }

    private void WrapContents(AttributeList form, AttributeKey from, PropertyHolder ap)
    {
        // count is read before any change. pdfForm2 is built before wvc is called, and the loop
        // then adds pdfForm2 under 1 once per original child.
        int count = form.Children().Count;
        Annotation2 pdfForm = new Annotation2(form, this.context);

        pdfForm.wuu(0, from.afpk());

        if (this.resolver.IsAboveThreshold())
        {
            pdfForm.wvg().hkp(ap);
        }

        var pdfForm2 = new Annotation2(pdfForm);
        pdfForm.wvc();
        for (int i = 0; i < count; i++)
        {
            pdfForm.wuu(1, pdfForm2);
        }
    }

    private void AttachWidget(AttributeList widget)
    {
        new Annotation2(this.context).wuu(widget).wuz();
    }

    private void ReportResource(PropertyHolder ap, IMetadata runtime)
    {
        // formName stays empty unless both ap and its name are present.
        var formName = string.Empty;
        if (ap != null)
        {
            if (ap.GetName() != null)
            {
                formName = StringTable.qdu(-1702940530) + ap.GetName() + StringTable.qdu(-1702940518);
            }
        }

        var details = StringTable.qdu(-1703012328);
        if (runtime != null)
        {
            details = details + StringTable.qdu(-1703392167) + runtime.GetResourceName() + StringTable.qdu(-1703392167);
            if (runtime.GetFont() != null && !StringTable.qdu(-1702940007).Equals(runtime.GetFont().GetName()))
            {
                details = details + StringTable.qdu(-1702940530) + runtime.GetFont().GetName() + StringTable.qdu(-1702940518);
            }
        }
        else
        {
            details += StringTable.qdu(-1702940504);
        }

        LogFactory.pee(typeof(LinkBinder)).hgk(string.Format(StringTable.qdu(-1702940496), formName, details));
    }
}
