/*
 * Keeps four DashPattern references, named first, current, second and third, and calls any
 * registered handlers each time a setter replaces one. Value reads and writes all four together.
 * Clone keeps the shared-or-separate structure of the patterns.
 */
using System;
using System.Drawing.Drawing2D;

/// <summary>
/// Holds four dash patterns and raises a change notification when any of them is replaced.
/// </summary>
internal sealed class PenSet : ICloneable
{
	#region member variables
	[System.Diagnostics.DebuggerBrowsable( System.Diagnostics.DebuggerBrowsableState.Never )]
	private DashPattern first;
	[System.Diagnostics.DebuggerBrowsable( System.Diagnostics.DebuggerBrowsableState.Never )]
	private DashPattern second;
	[System.Diagnostics.DebuggerBrowsable( System.Diagnostics.DebuggerBrowsableState.Never )]
	private DashPattern third;
	[System.Diagnostics.DebuggerBrowsable( System.Diagnostics.DebuggerBrowsableState.Never )]
	private DashPattern current;
	/// <summary>
	/// Multicast delegate built up by AddChangedHandler and RemoveChangedHandler; it is null when
	/// no handlers are registered.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable( System.Diagnostics.DebuggerBrowsableState.Never )]
	private EventHandler myChange;
	#endregion

	#region constructors

	/// <summary>
	/// creates a PenSet having all four patterns the same
	/// </summary>
	public PenSet( DashPattern uniform )
	{
		first = uniform;
		current = uniform;
		second = uniform;
		third = uniform;
	}

	/// <summary>
	/// Creates a PenSet where each pattern may be any DashPattern object.
	/// </summary>
	public PenSet( DashPattern first, DashPattern current, DashPattern second, DashPattern third )
	{
		this.first = first;
		this.current = current;
		this.second = second;
		this.third = third;
	}
	#endregion

	#region accessors
	internal void AddChangedHandler( EventHandler value )
	{
		myChange = ( EventHandler )Delegate.Combine( myChange, value );
	}

	internal void RemoveChangedHandler( EventHandler value )
	{
		myChange = ( EventHandler )Delegate.Remove( myChange, value );
	}

	public DashPattern First()
	{
		return first;
	}

	/// <summary>
	/// Every setter raises the notification, even when the new value is the same instance as the
	/// old one.
	/// </summary>
	public void First( DashPattern value )
	{
		first = value;
		NotifyChanged( EventArgs.Empty );
	}

	public DashPattern Second()
	{
		return second;
	}

	public void Second( DashPattern value )
	{
		second = value;
		NotifyChanged( EventArgs.Empty );
	}

	public DashPattern Third()
	{
		return third;
	}

	public void Third( DashPattern value )
	{
		third = value;
		NotifyChanged( EventArgs.Empty );
	}

	public DashPattern Current()
	{
		return current;
	}

	public void Current( DashPattern value )
	{
		current = value;
		NotifyChanged( EventArgs.Empty );
	}

	/// <summary>
	/// Returns the common pattern if all patterns are the same instance, or a default pattern if not.
	/// </summary>
	public DashPattern Value()
	{
		// Uniformity is checked by reference, so four equal but separate patterns still give the
		// default pattern.
		if( IsUniform() )
			return current;

		return DashPattern.CreateDefault();
	}

	/// <summary>
	/// Sets all four patterns to the same instance.
	/// </summary>
	public void Value( DashPattern value )
	{
		first = value;
		current = value;
		second = value;
		third = value;
		NotifyChanged( EventArgs.Empty );
	}

	/// <summary>
	/// True when each pattern is the same instance
	/// </summary>
	public bool IsUniform()
	{
		// Compares references only, never pattern contents.
		return Object.ReferenceEquals( first, current )
			&& Object.ReferenceEquals( first, second )
			&& Object.ReferenceEquals( first, third );
	}
	#endregion

	#region public methods

	public static PenSet Default()
	{
		return CreateDefault();
	}

	public static PenSet CreateDefault()
	{
		return new PenSet( DashPattern.CreateFromStyle( DashStyle.Solid, 1f ) );
	}
	#endregion

	#region private methods

	private void NotifyChanged( EventArgs e )
	{
		OnChanged( e );
	}

	private void OnChanged( EventArgs e )
	{
		if( myChange != null )
		{
			// Copies the delegate to a local so the handlers called are the set that was present
			// at the null check.
			EventHandler handler = myChange;
			handler( this, e );
		}
	}
	#endregion

	#region ICloneable Members

	/// <summary>
	/// Creates a copy of the PenSet
	/// </summary>
	/// <returns>a new PenSet with the same property values as this instance</returns>
	public object Clone()
	{
		// MemberwiseClone also copies myChange, so the clone starts with the same handlers as this
		// instance.
		PenSet c = ( PenSet )MemberwiseClone();
		if( !IsUniform() )
		{
			// Each of the four patterns is a clone:
			c.first = this.First().Clone() as DashPattern;
			c.current = this.Current().Clone() as DashPattern;
			c.second = this.Second().Clone() as DashPattern;
			c.third = this.Third().Clone() as DashPattern;
		}
		else // The four patterns all point to the same clone.
		{
			// A uniform set gets one cloned pattern shared by all four fields, so the copy stays
			// uniform.
			c.first = this.First().Clone() as DashPattern;
			c.current = c.first;
			c.second = c.first;
			c.third = c.first;
		}
		return c;
	}

	#endregion
}
