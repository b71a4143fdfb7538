/*
 * Keeps origin, translation, rotation and matrix arrays and checks their lengths on every set.
 * Each setter ends in Update, which takes the object cached for this instance or builds a new PDF
 * array via BuildObject, then passes it to Connect.
 */
using System;

internal sealed class Transform3 : DevToolsSessionBase, ISource
{
	private double[] origin;

	private double[] translation;

	private double[] rotation;

	private double[] matrix;

	public double[] Translation()
	{
		return this.translation;
	}

	public void Translation(double[] value)
	{
		// Null clears the value, and BuildObject then leaves it out; otherwise exactly 3 elements
		// are required, and Rotation keeps the same rule.
		if (value != null && value.Length != 3)
		{
			throw new ArgumentOutOfRangeException("DiffuseColor", "Diffuse Color requires an RGB value (array with 3 elements)");
		}
		this.translation = value;
		this.Update();
	}

	public double[] Rotation()
	{
		return this.rotation;
	}

	public void Rotation(double[] value)
	{
		if (value != null && value.Length != 3)
		{
			throw new ArgumentOutOfRangeException("AmbientColor", "Ambient Color requires an RGB value (array with 3 elements)");
		}
		this.rotation = value;
		this.Update();
	}

	public double[] Matrix()
	{
		return this.matrix;
	}

	public void Matrix(double[] value)
	{
		// The matrix needs 9 elements instead of 3, while null is still allowed.
		if (value != null && value.Length != 9)
		{
			throw new ArgumentOutOfRangeException("BackgroundColor", "Background Color requires an RGB value (array with 3 elements)");
		}
		this.matrix = value;
		this.Update();
	}

	public double[] Origin()
	{
		return this.origin;
	}

	public void Origin(double[] value)
	{
		// Origin alone rejects null, and BuildObject writes it unconditionally.
		if (value == null)
		{
			throw new ArgumentNullException("SpecularColor", "Specular Color cannot be null.");
		}
		if (value.Length != 3)
		{
			throw new ArgumentOutOfRangeException("SpecularColor", "Specular Color requires an RGB value (array with 3 elements)");
		}
		this.origin = value;
		this.Update();
	}

	private void Update()
	{
		// The lock on the shared DevToolsSessionBase.amnd serializes the cache lookup and Connect
		// across instances; when a cached link exists, its target is connected and BuildObject is
		// not called.
		lock (DevToolsSessionBase.amnd)
		{
			ILink link = PdfDocument2.GetThreadCache().akbm(this);
			PdfObject2 value = ((link != null) ? link.Target() : this.BuildObject());
			this.Connect(value);
		}
	}

	private ObjectArray2 BuildObject()
	{
		ObjectArray2 objectArray = new ObjectArray2();
		if (objectArray != null)
		{
			// The array holds the name 1.0 followed by one dictionary, with origin under
			// SpecularColor and any null arrays left out.
			PdfName value = new PdfName("1.0");
			objectArray.Add(value);
			PropertyBag3 propertyBag = new PropertyBag3();
			propertyBag.SetEntry("SpecularColor", new ObjectArray2(this.origin));
			if (this.rotation != null)
			{
				propertyBag.SetEntry("AmbientColor", new ObjectArray2(this.rotation));
			}
			if (this.translation != null)
			{
				propertyBag.SetEntry("DiffuseColor", new ObjectArray2(this.translation));
			}
			if (this.matrix != null)
			{
				propertyBag.SetEntry("BackgroundColor", new ObjectArray2(this.matrix));
			}
			objectArray.Add(propertyBag);
		}
		return objectArray;
	}
}
