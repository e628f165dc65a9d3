/*
 * Wraps a sequence so each element is passed through a selector as it is read, without building a
 * new collection. Each GetEnumerator call opens its own source enumerator, and Dispose and Reset
 * are passed through to it.
 */
using System;
using System.Collections.Generic;
using System.Collections;

namespace MineLor
{
	public sealed class SelectEnumerable<TSource, TResult> : IEnumerable<TResult>, IEnumerable
	{
		private readonly IEnumerable<TSource> source;

		private readonly Func<TSource, TResult> selector;

		public SelectEnumerable(IEnumerable<TSource> source, Func<TSource, TResult> selector)
		{
			this.source = source;
			this.selector = selector;
		}

		public IEnumerator<TResult> GetEnumerator()
		{
			return new Enumerator(this.source, this.selector);
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return this.GetEnumerator();
		}
		
		private sealed class Enumerator : IEnumerator<TResult>, IDisposable, IEnumerator
		{
			private readonly Func<TSource, TResult> selector;
	
			private readonly IEnumerator<TSource> inner;	// core
	
			public Enumerator(IEnumerable<TSource> source, Func<TSource, TResult> selector)
			{
				this.selector = selector;
				// The source enumerator is opened here, when GetEnumerator is called, not on the
				// first MoveNext.
				this.inner = source.GetEnumerator();
			}

			public void Dispose()
			{
				this.inner.Dispose();
			}

			/// <summary>
			/// Mapping is lazy: selector runs on each read of Current, so reading twice calls it
			/// twice.
			/// </summary>
			public bool MoveNext()
			{
				return this.inner.MoveNext();
			}

			public void Reset()
			{
				this.inner.Reset();
			}

			public TResult Current {
                get{
    				return this.selector(this.inner.Current);
    			}
			}

			object IEnumerator.Current {
                get{
    				// The non-generic Current boxes value-type results through the generic getter.
    				return this.Current;
    			}
			}
		}
	}
}
