/// <summary>
/// Text element whose output is a format string filled in from other diagram elements when the text
/// is rendered. When the canvas asks for text, each argument element's own text is fetched for that
/// same canvas and substituted by position, so an argument that renders differently per page gives
/// a different result on each page.
/// </summary>
internal sealed class TemplateText : CachedTextElement
{
    private DiagramElement[] arguments;
    private string text = string.Empty;

    public TemplateText()
    {
    }

    public TemplateText( MeasuredText measured ) : base( measured )
    {
    }

    public TemplateText( MeasuredText measured, CloneableNode parent ) : base( measured, parent )
    {
    }

    public TemplateText( MeasuredText measured, string value ) : base( measured )
    {
        SetText( value );
    }

    public TemplateText( MeasuredText measured, CloneableNode parent, string value ) : base( measured, parent )
    {
        SetText( value );
    }

    public TemplateText( string value, params DiagramElement[] args )
    {
        arguments = args;
        SetText( value );
    }

    public TemplateText( MeasuredText measured, string value, params DiagramElement[] args ) : base( measured )
    {
        SetText( value );
        arguments = args;
    }

    public TemplateText( MeasuredText measured, CloneableNode parent, string value, params DiagramElement[] args ) : base( measured, parent )
    {
        SetText( value );
        arguments = args;
    }

    public string GetText()
    {
        return text;
    }

    public void SetText( string value )
    {
        if ( value == null )
        {
            throw new System.ArgumentNullException( StringResolver.Decode( -75623356 ) );
        }

        text = value;
    }

    public DiagramElement[] GetArguments()
    {
        return arguments;
    }

    public void SetArguments( DiagramElement[] args )
    {
        arguments = args;
    }

    /// <summary>
    /// Example: the template "Page {0} of {1}" with arguments rendering "3" and "10" gives "Page 3
    /// of 10"; a placeholder past the argument count makes string.Format throw FormatException.
    /// </summary>
    protected internal override string GetText( PageCanvas canvas )
    {
        string[] values = null;
        if ( arguments != null )
        {
            if ( arguments.Length != 0 )
            {
                values = new string[arguments.Length];
                int index = 0;
                foreach ( DiagramElement argument in arguments )
                {
                    values[index++] = argument.GetText( canvas );
                }
                return string.Format( text, values );
            }
        }
        // With arguments that are null or empty, the template is returned verbatim, so sequences
        // such as "{{" or "{0}" are left unprocessed.
        return text;
    }
}
