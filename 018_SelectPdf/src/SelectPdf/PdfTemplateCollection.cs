/*
 * Exposes a PDF document's templates, including its header and footer, as a collection of
 * PdfTemplate objects over a native template store taken from the document's engine. Every member
 * reads or writes that store directly, so nothing is cached here and each access sees the store's
 * current state. Native templates are wrapped with PdfTemplate.FromNative on the way out and
 * unwrapped through NativeHandle on the way in. Failures from the store are rethrown as
 * PdfDocumentException carrying the inner message.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Drawing;

namespace SelectPdf
{
	public class PdfTemplateCollection
	{
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private PdfDocument document;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private TemplateStore templates;

		/// <summary>
		/// Fetches the store once, at construction. If the engine call fails, no collection is
		/// built and the caller gets a PdfDocumentException.
		/// </summary>
		internal PdfTemplateCollection(PdfDocument document)
		{
			try
			{
				this.document = document;
				this.templates = document.Engine.owj();
			}
			catch (Exception ex)
			{
				Exception ex2 = ex;
				throw new PdfDocumentException(String.Format(ErrorMessages.msu(-1997796866), ex2.Message));
			}
		}

		public IEnumerator GetEnumerator()
		{
			return new PdfTemplateCollection.TemplateEnumerator(this);
		}

		/// <summary>
		/// The store enforces the index range, and an out-of-range error surfaces as
		/// PdfDocumentException. A null slot returns null rather than a wrapper.
		/// </summary>
		public PdfTemplate this[int index]
		{
			get
			{
				NativeTemplate template;
				try
				{
					template = this.templates[index];
				}
				catch (Exception ex)
				{
					Exception ex2 = ex;
					throw new PdfDocumentException(String.Format(ErrorMessages.msu(-1997796932), ex2.Message));
				}
				if (template == null)
				{
					return null;
				}
				return PdfTemplate.FromNative(template);
			}
		}

		public int Count
		{
			get
			{
				int num;
				try
				{
					num = this.templates.jkn();
				}
				catch (Exception ex)
				{
					Exception ex2 = ex;
					throw new PdfDocumentException(String.Format(ErrorMessages.msu(-1997796766), ex2.Message));
				}
				return num;
			}
		}

		/// <summary>
		/// The getter has no try block. It returns null when the store or its header is absent, and
		/// it calls jkj() twice: once to test and once to wrap. The setter reads value.NativeHandle
		/// inside the try, so a null value also ends as PdfDocumentException.
		/// </summary>
		public PdfTemplate Header
		{
			get
			{
				if (this.templates != null && this.templates.jkj() != null)
				{
					return PdfTemplate.FromNative(this.templates.jkj());
				}
				return null;
			}
			set
			{
				try
				{
					this.templates.jkj(value.NativeHandle);
				}
				catch (Exception ex)
				{
					Exception ex2 = ex;
					throw new PdfDocumentException(String.Format(ErrorMessages.msu(-1997796769), ex2.Message));
				}
			}
		}

		public PdfTemplate Footer
		{
			get
			{
				if (this.templates != null && this.templates.jkk() != null)
				{
					return PdfTemplate.FromNative(this.templates.jkk());
				}
				return null;
			}
			set
			{
				try
				{
					this.templates.jkk(value.NativeHandle);
				}
				catch (Exception ex)
				{
					Exception ex2 = ex;
					throw new PdfDocumentException(String.Format(ErrorMessages.msu(-1997796860), ex2.Message));
				}
			}
		}

		/// <summary>
		/// Both Add overloads share one error message. This one passes only a size and the other a
		/// full RectangleF. Each returns the template the store gives back, wrapped.
		/// </summary>
		public PdfTemplate Add(float width, float height)
		{
			NativeTemplate template;
			try
			{
				template = this.templates.jkj(new SizeF(width, height));
			}
			catch (Exception ex)
			{
				Exception ex2 = ex;
				throw new PdfDocumentException(String.Format(ErrorMessages.msu(-1997796663), ex2.Message));
			}
			return PdfTemplate.FromNative(template);
		}

		public PdfTemplate Add(RectangleF bounds)
		{
			NativeTemplate template;
			try
			{
				template = this.templates.jkj(bounds);
			}
			catch (Exception ex)
			{
				Exception ex2 = ex;
				throw new PdfDocumentException(String.Format(ErrorMessages.msu(-1997796663), ex2.Message));
			}
			return PdfTemplate.FromNative(template);
		}

		/// <summary>
		/// Adapts the store's jko() sequence and turns each item into a PdfTemplate. These catch
		/// blocks drop the inner exception, so only a fixed message reaches the caller.
		/// </summary>
		private sealed class TemplateEnumerator : IEnumerator
		{
			[DebuggerBrowsable(DebuggerBrowsableState.Never)]
			private PdfTemplateCollection collection;

			[DebuggerBrowsable(DebuggerBrowsableState.Never)]
			private IEnumerator enumerator;

			public TemplateEnumerator(PdfTemplateCollection pdfTemplateCollection)
			{
				this.collection = pdfTemplateCollection;
				try
				{
					this.enumerator = pdfTemplateCollection.templates.jko().GetEnumerator();
				}
				catch
				{
					throw new PdfDocumentException(ErrorMessages.msu(-1997797171));
				}
			}

			public bool MoveNext()
			{
				bool result;
				try
				{
					result = this.enumerator.MoveNext();
				}
				catch
				{
					throw new PdfDocumentException(ErrorMessages.msu(-1997797198));
				}
				return result;
			}

			public void Reset()
			{
				try
				{
					this.enumerator.Reset();
				}
				catch
				{
					throw new PdfDocumentException(ErrorMessages.msu(-1997797008));
				}
			}

			public object Current
			{
				get
				{
					object result;
					try
					{
						result = PdfTemplate.FromNative((NativeTemplate)this.enumerator.Current);
					}
					catch
					{
						throw new PdfDocumentException(ErrorMessages.msu(-1997797081));
					}
					return result;
				}
			}
		}
	}
}
