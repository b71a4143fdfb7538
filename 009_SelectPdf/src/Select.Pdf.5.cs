/*
 * Hands out one shared Pen2 per named KnownColor, building it the first time that color is asked
 * for and returning the same object on every later call. Every public accessor runs the same
 * sequence under a lock on the static dictionary: it tests whether its color key is present,
 * fetches and type-checks the stored value, and falls back to the private creator when nothing
 * usable was found. The creator turns the KnownColor into a Color, converts it to a DeviceColor,
 * constructs the Pen2, stores it under that key and returns it. The dictionary is the only state,
 * and code here only adds to it and never removes or clears entries.
 */
using System.Collections.Generic;
using System.Drawing;

/// <summary>
/// All members are static, so there is one cache per application domain, and it lasts as long as
/// the type is loaded. The public accessors are the only route into the private creator, so only
/// the 141 colors they name ever become keys, even though the creator itself accepts any
/// KnownColor.
/// </summary>
internal sealed class ColorBrushCache2
{
	/// <summary>
	/// Keys are boxed KnownColor values. Boxed enums compare and hash by their underlying value, so
	/// a fresh box of KnownColor.Red finds the entry stored under an earlier box. Values are typed
	/// object, which is why readers cast them with as Pen2. The dictionary is also the lock object
	/// for every accessor, so all colors share one lock. The static initializer makes sure it
	/// exists before any accessor runs. Dictionary does not support a writer running alongside
	/// other access, and every path that touches it runs inside that lock.
	/// </summary>
	private static Dictionary<object, object> brushes = new Dictionary<object, object>();

	/// <summary>
	/// Returns the Pen2 cached under KnownColor.AliceBlue, creating and storing it on the first
	/// call; every later call returns that same reference. The other public accessors repeat this
	/// body with their own key, so what is said here about locking, lookup and fallback holds for
	/// all of them.
	/// </summary>
	public static Pen2 AliceBrueBrush()
	{
		// The lock is held across both the lookup and any creation. Two threads asking for the
		// same color at once therefore cannot both miss and each build a Pen2: the second waits,
		// then finds the entry the first stored. The lock statement releases the monitor even when
		// creation throws.
		lock (brushes)
		{
			Pen2 brush;
			// ContainsKey guards the indexer below, which would throw KeyNotFoundException for a
			// color that has never been requested.
			if (brushes.ContainsKey(KnownColor.AliceBlue))
			{
				// The as operator only applies to reference or nullable types, so Pen2 is a
				// reference type and callers share the stored object itself. If the stored value
				// were not a Pen2, as would yield null rather than throw. CreateBrush is the only
				// writer and always stores a newly constructed Pen2, so a present key always gives
				// a non-null result here.
				brush = brushes[KnownColor.AliceBlue] as Pen2;
			}
			else
			{
				// A miss leaves brush null, and the return statement below treats that the same as
				// an unusable entry.
				brush = null;
			}
			// The null-coalescing operator calls CreateBrush only when brush is null, and the call
			// runs while the lock is still held. CreateBrush depends on that, because it writes to
			// the dictionary without locking. Example: the first call finds no key, so brush is
			// null and CreateBrush builds, stores and returns a Pen2 P. A second call finds the
			// key, the cast gives P, and ?? returns P without building anything.
			return brush ?? CreateBrush(KnownColor.AliceBlue);
		}
	}

	/// <summary>
	/// Each accessor reads and writes only its own key, so this call has no effect on whether any
	/// other color is cached. After AliceBrueBrush and then this method, the dictionary holds
	/// exactly two entries.
	/// </summary>
	public static Pen2 AntiqueWhiteBrush()
	{
		lock (brushes)
		{
			// Declared without a value. Both branches below assign it, which meets C# definite
			// assignment before the return reads it.
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.AntiqueWhite))
			{
				brush = brushes[KnownColor.AntiqueWhite] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.AntiqueWhite);
		}
	}

	/// <summary>
	/// KnownColor.Aqua and KnownColor.Cyan have the same ARGB value, but the cache keys on the enum
	/// value. This accessor and CyanBrush therefore build and keep two separate Pen2 objects rather
	/// than sharing one.
	/// </summary>
	public static Pen2 AquaBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Aqua))
			{
				brush = brushes[KnownColor.Aqua] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Aqua);
		}
	}

	public static Pen2 AquamarineBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Aquamarine))
			{
				brush = brushes[KnownColor.Aquamarine] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Aquamarine);
		}
	}

	/// <summary>
	/// The caller receives the shared instance, not its own copy, so it must not treat the object
	/// as private. Anything a caller does to it is visible to every later caller of AzureBrush.
	/// </summary>
	public static Pen2 AzureBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Azure))
			{
				brush = brushes[KnownColor.Azure] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Azure);
		}
	}

	public static Pen2 BeigeBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Beige))
			{
				brush = brushes[KnownColor.Beige] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Beige);
		}
	}

	public static Pen2 BisqueBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Bisque))
			{
				brush = brushes[KnownColor.Bisque] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Bisque);
		}
	}

	/// <summary>
	/// Trace with two threads calling BlackBrush together: thread A takes the lock, misses, builds
	/// P and stores it. Thread B blocks at the lock, then enters, finds the key and returns P, so
	/// both threads end up holding the same reference.
	/// </summary>
	public static Pen2 BlackBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Black))
			{
				brush = brushes[KnownColor.Black] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Black);
		}
	}

	public static Pen2 BlanchedAlmondBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.BlanchedAlmond))
			{
				brush = brushes[KnownColor.BlanchedAlmond] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.BlanchedAlmond);
		}
	}

	/// <summary>
	/// After the first call, ReferenceEquals(BlueBrush(), BlueBrush()) is true, because both calls
	/// return the object stored by that first CreateBrush.
	/// </summary>
	public static Pen2 BlueBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Blue))
			{
				brush = brushes[KnownColor.Blue] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Blue);
		}
	}

	public static Pen2 BlueVioletBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.BlueViolet))
			{
				brush = brushes[KnownColor.BlueViolet] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.BlueViolet);
		}
	}

	/// <summary>
	/// This accessor waits whenever any other accessor holds the lock, even one working on a
	/// different color, because every accessor locks the same dictionary.
	/// </summary>
	public static Pen2 BrownBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Brown))
			{
				brush = brushes[KnownColor.Brown] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Brown);
		}
	}

	public static Pen2 BurlyWoodBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.BurlyWood))
			{
				brush = brushes[KnownColor.BurlyWood] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.BurlyWood);
		}
	}

	public static Pen2 CadetBlueBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.CadetBlue))
			{
				brush = brushes[KnownColor.CadetBlue] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.CadetBlue);
		}
	}

	/// <summary>
	/// Once cached, a call costs one lock acquisition and two hash lookups, ContainsKey and then
	/// the indexer. Only the first call also pays for building the Pen2.
	/// </summary>
	public static Pen2 ChartreuseBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Chartreuse))
			{
				brush = brushes[KnownColor.Chartreuse] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Chartreuse);
		}
	}

	public static Pen2 ChocolateBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Chocolate))
			{
				brush = brushes[KnownColor.Chocolate] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Chocolate);
		}
	}

	public static Pen2 CoralBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Coral))
			{
				brush = brushes[KnownColor.Coral] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Coral);
		}
	}

	/// <summary>
	/// Each use of the enum as an object key boxes it, so even a cache hit allocates two small
	/// boxes, one for ContainsKey and one for the indexer.
	/// </summary>
	public static Pen2 CornflowerBlueBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.CornflowerBlue))
			{
				brush = brushes[KnownColor.CornflowerBlue] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.CornflowerBlue);
		}
	}

	public static Pen2 CornsilkBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Cornsilk))
			{
				brush = brushes[KnownColor.Cornsilk] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Cornsilk);
		}
	}

	public static Pen2 CrimsonBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Crimson))
			{
				brush = brushes[KnownColor.Crimson] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Crimson);
		}
	}

	/// <summary>
	/// This is the counterpart of AquaBrush: the ARGB value is the same, but the enum key differs,
	/// so it gets its own cached Pen2.
	/// </summary>
	public static Pen2 CyanBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Cyan))
			{
				brush = brushes[KnownColor.Cyan] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Cyan);
		}
	}

	public static Pen2 DarkBlueBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.DarkBlue))
			{
				brush = brushes[KnownColor.DarkBlue] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.DarkBlue);
		}
	}

	public static Pen2 DarkCyanBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.DarkCyan))
			{
				brush = brushes[KnownColor.DarkCyan] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.DarkCyan);
		}
	}

	public static Pen2 DarkGoldenrodBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.DarkGoldenrod))
			{
				brush = brushes[KnownColor.DarkGoldenrod] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.DarkGoldenrod);
		}
	}

	public static Pen2 DarkGrayBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.DarkGray))
			{
				brush = brushes[KnownColor.DarkGray] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.DarkGray);
		}
	}

	public static Pen2 DarkGreenBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.DarkGreen))
			{
				brush = brushes[KnownColor.DarkGreen] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.DarkGreen);
		}
	}

	/// <summary>
	/// The dictionary is private and never returned, so only code in this class can take this lock.
	/// Outside code cannot hold it and stall the accessors.
	/// </summary>
	public static Pen2 DarkKhakiBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.DarkKhaki))
			{
				brush = brushes[KnownColor.DarkKhaki] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.DarkKhaki);
		}
	}

	public static Pen2 DarkMagentaBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.DarkMagenta))
			{
				brush = brushes[KnownColor.DarkMagenta] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.DarkMagenta);
		}
	}

	public static Pen2 DarkOliveGreenBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.DarkOliveGreen))
			{
				brush = brushes[KnownColor.DarkOliveGreen] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.DarkOliveGreen);
		}
	}

	/// <summary>
	/// If building the Pen2 throws, the exception leaves this method and nothing is stored under
	/// KnownColor.DarkOrange. The next call then tries to build it again.
	/// </summary>
	public static Pen2 DarkOrangeBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.DarkOrange))
			{
				brush = brushes[KnownColor.DarkOrange] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.DarkOrange);
		}
	}

	public static Pen2 DarkOrchidBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.DarkOrchid))
			{
				brush = brushes[KnownColor.DarkOrchid] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.DarkOrchid);
		}
	}

	public static Pen2 DarkRedBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.DarkRed))
			{
				brush = brushes[KnownColor.DarkRed] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.DarkRed);
		}
	}

	public static Pen2 DarkSalmonBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.DarkSalmon))
			{
				brush = brushes[KnownColor.DarkSalmon] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.DarkSalmon);
		}
	}

	public static Pen2 DarkSeaGreenBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.DarkSeaGreen))
			{
				brush = brushes[KnownColor.DarkSeaGreen] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.DarkSeaGreen);
		}
	}

	public static Pen2 DarkSlateBlueBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.DarkSlateBlue))
			{
				brush = brushes[KnownColor.DarkSlateBlue] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.DarkSlateBlue);
		}
	}

	/// <summary>
	/// The method takes no argument, so there is no null or out-of-range input to handle; the
	/// method fixes its own key.
	/// </summary>
	public static Pen2 DarkSlateGrayBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.DarkSlateGray))
			{
				brush = brushes[KnownColor.DarkSlateGray] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.DarkSlateGray);
		}
	}

	public static Pen2 DarkTurquoiseBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.DarkTurquoise))
			{
				brush = brushes[KnownColor.DarkTurquoise] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.DarkTurquoise);
		}
	}

	public static Pen2 DarkVioletBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.DarkViolet))
			{
				brush = brushes[KnownColor.DarkViolet] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.DarkViolet);
		}
	}

	public static Pen2 DeepPinkBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.DeepPink))
			{
				brush = brushes[KnownColor.DeepPink] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.DeepPink);
		}
	}

	public static Pen2 DeepSkyBlueBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.DeepSkyBlue))
			{
				brush = brushes[KnownColor.DeepSkyBlue] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.DeepSkyBlue);
		}
	}

	public static Pen2 DimGrayBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.DimGray))
			{
				brush = brushes[KnownColor.DimGray] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.DimGray);
		}
	}

	/// <summary>
	/// The caller cannot tell whether this was the first request. Both paths return a Pen2 for the
	/// same color and differ only in whether a new object was made.
	/// </summary>
	public static Pen2 DodgerBlueBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.DodgerBlue))
			{
				brush = brushes[KnownColor.DodgerBlue] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.DodgerBlue);
		}
	}

	public static Pen2 FirebrickBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Firebrick))
			{
				brush = brushes[KnownColor.Firebrick] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Firebrick);
		}
	}

	public static Pen2 FloralWhiteBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.FloralWhite))
			{
				brush = brushes[KnownColor.FloralWhite] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.FloralWhite);
		}
	}

	public static Pen2 ForestGreenBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.ForestGreen))
			{
				brush = brushes[KnownColor.ForestGreen] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.ForestGreen);
		}
	}

	/// <summary>
	/// KnownColor.Fuchsia and KnownColor.Magenta have the same ARGB value, yet they are separate
	/// keys, so each gets and keeps its own Pen2.
	/// </summary>
	public static Pen2 FuchsiaBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Fuchsia))
			{
				brush = brushes[KnownColor.Fuchsia] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Fuchsia);
		}
	}

	public static Pen2 GainsboroBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Gainsboro))
			{
				brush = brushes[KnownColor.Gainsboro] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Gainsboro);
		}
	}

	public static Pen2 GhostWhiteBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.GhostWhite))
			{
				brush = brushes[KnownColor.GhostWhite] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.GhostWhite);
		}
	}

	public static Pen2 GoldBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Gold))
			{
				brush = brushes[KnownColor.Gold] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Gold);
		}
	}

	public static Pen2 GoldenrodBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Goldenrod))
			{
				brush = brushes[KnownColor.Goldenrod] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Goldenrod);
		}
	}

	/// <summary>
	/// The returned Pen2 stays referenced by the static dictionary for the life of the application
	/// domain. It is never collected, even after no caller holds it any more.
	/// </summary>
	public static Pen2 GrayBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Gray))
			{
				brush = brushes[KnownColor.Gray] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Gray);
		}
	}

	public static Pen2 GreenBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Green))
			{
				brush = brushes[KnownColor.Green] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Green);
		}
	}

	public static Pen2 GreenYellowBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.GreenYellow))
			{
				brush = brushes[KnownColor.GreenYellow] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.GreenYellow);
		}
	}

	public static Pen2 HoneydewBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Honeydew))
			{
				brush = brushes[KnownColor.Honeydew] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Honeydew);
		}
	}

	public static Pen2 HotPinkBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.HotPink))
			{
				brush = brushes[KnownColor.HotPink] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.HotPink);
		}
	}

	/// <summary>
	/// Calling this any number of times adds at most one entry: the first call stores under
	/// KnownColor.IndianRed, and every later call hits that entry.
	/// </summary>
	public static Pen2 IndianRedBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.IndianRed))
			{
				brush = brushes[KnownColor.IndianRed] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.IndianRed);
		}
	}

	public static Pen2 IndigoBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Indigo))
			{
				brush = brushes[KnownColor.Indigo] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Indigo);
		}
	}

	public static Pen2 IvoryBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Ivory))
			{
				brush = brushes[KnownColor.Ivory] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Ivory);
		}
	}

	public static Pen2 KhakiBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			// Between this check and the indexer read, no other thread can replace the entry,
			// because both steps run under the same lock.
			if (brushes.ContainsKey(KnownColor.Khaki))
			{
				brush = brushes[KnownColor.Khaki] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Khaki);
		}
	}

	public static Pen2 LavenderBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Lavender))
			{
				brush = brushes[KnownColor.Lavender] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Lavender);
		}
	}

	public static Pen2 LavenderBlushBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.LavenderBlush))
			{
				brush = brushes[KnownColor.LavenderBlush] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.LavenderBlush);
		}
	}

	public static Pen2 LawnGreenBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.LawnGreen))
			{
				brush = brushes[KnownColor.LawnGreen] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.LawnGreen);
		}
	}

	public static Pen2 LemonChiffonBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.LemonChiffon))
			{
				brush = brushes[KnownColor.LemonChiffon] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.LemonChiffon);
		}
	}

	/// <summary>
	/// The monitor behind lock lets the thread that holds it enter again, so code already running
	/// under this lock could call another accessor without deadlocking itself.
	/// </summary>
	public static Pen2 LightBlueBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.LightBlue))
			{
				brush = brushes[KnownColor.LightBlue] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.LightBlue);
		}
	}

	public static Pen2 LightCoralBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.LightCoral))
			{
				brush = brushes[KnownColor.LightCoral] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.LightCoral);
		}
	}

	public static Pen2 LightCyanBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.LightCyan))
			{
				brush = brushes[KnownColor.LightCyan] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.LightCyan);
		}
	}

	public static Pen2 LightGoldenrodYellowBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.LightGoldenrodYellow))
			{
				brush = brushes[KnownColor.LightGoldenrodYellow] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.LightGoldenrodYellow);
		}
	}

	public static Pen2 LightGrayBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.LightGray))
			{
				brush = brushes[KnownColor.LightGray] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.LightGray);
		}
	}

	public static Pen2 LightGreenBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.LightGreen))
			{
				brush = brushes[KnownColor.LightGreen] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.LightGreen);
		}
	}

	public static Pen2 LightPinkBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.LightPink))
			{
				brush = brushes[KnownColor.LightPink] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.LightPink);
		}
	}

	public static Pen2 LightSalmonBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.LightSalmon))
			{
				brush = brushes[KnownColor.LightSalmon] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.LightSalmon);
		}
	}

	public static Pen2 LightSeaGreenBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.LightSeaGreen))
			{
				brush = brushes[KnownColor.LightSeaGreen] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.LightSeaGreen);
		}
	}

	public static Pen2 LightSkyBlueBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.LightSkyBlue))
			{
				brush = brushes[KnownColor.LightSkyBlue] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.LightSkyBlue);
		}
	}

	/// <summary>
	/// Accessors may be called in any order; none depends on another having run first, and their
	/// order in the class has no effect on behavior.
	/// </summary>
	public static Pen2 LightSlateGrayBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.LightSlateGray))
			{
				brush = brushes[KnownColor.LightSlateGray] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.LightSlateGray);
		}
	}

	public static Pen2 LightSteelBlueBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.LightSteelBlue))
			{
				brush = brushes[KnownColor.LightSteelBlue] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.LightSteelBlue);
		}
	}

	public static Pen2 LightYellowBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.LightYellow))
			{
				brush = brushes[KnownColor.LightYellow] as Pen2;
			}
			else
			{
				brush = null;
			}
			// If another thread stored KnownColor.LightYellow while this one waited for the lock,
			// this return yields that stored object. The presence check runs only after the lock
			// is taken.
			return brush ?? CreateBrush(KnownColor.LightYellow);
		}
	}

	public static Pen2 LimeBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Lime))
			{
				brush = brushes[KnownColor.Lime] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Lime);
		}
	}

	public static Pen2 LimeGreenBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.LimeGreen))
			{
				brush = brushes[KnownColor.LimeGreen] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.LimeGreen);
		}
	}

	public static Pen2 LinenBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Linen))
			{
				brush = brushes[KnownColor.Linen] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Linen);
		}
	}

	/// <summary>
	/// This is the counterpart of FuchsiaBrush: the color value is identical, but the key is
	/// separate, so it gets a distinct cached Pen2.
	/// </summary>
	public static Pen2 MagentaBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Magenta))
			{
				brush = brushes[KnownColor.Magenta] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Magenta);
		}
	}

	public static Pen2 MaroonBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Maroon))
			{
				brush = brushes[KnownColor.Maroon] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Maroon);
		}
	}

	public static Pen2 MediumAquamarineBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.MediumAquamarine))
			{
				brush = brushes[KnownColor.MediumAquamarine] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.MediumAquamarine);
		}
	}

	/// <summary>
	/// As long as creation succeeds, the creator runs at most once per key. It stores its result
	/// before returning, and every later call, made under the lock, finds that entry.
	/// </summary>
	public static Pen2 MediumBlueBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.MediumBlue))
			{
				brush = brushes[KnownColor.MediumBlue] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.MediumBlue);
		}
	}

	public static Pen2 MediumOrchidBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.MediumOrchid))
			{
				brush = brushes[KnownColor.MediumOrchid] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.MediumOrchid);
		}
	}

	public static Pen2 MediumPurpleBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.MediumPurple))
			{
				brush = brushes[KnownColor.MediumPurple] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.MediumPurple);
		}
	}

	public static Pen2 MediumSeaGreenBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.MediumSeaGreen))
			{
				brush = brushes[KnownColor.MediumSeaGreen] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.MediumSeaGreen);
		}
	}

	public static Pen2 MediumSlateBlueBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.MediumSlateBlue))
			{
				brush = brushes[KnownColor.MediumSlateBlue] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.MediumSlateBlue);
		}
	}

	public static Pen2 MediumSpringGreenBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.MediumSpringGreen))
			{
				brush = brushes[KnownColor.MediumSpringGreen] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.MediumSpringGreen);
		}
	}

	public static Pen2 MediumTurquoiseBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.MediumTurquoise))
			{
				brush = brushes[KnownColor.MediumTurquoise] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.MediumTurquoise);
		}
	}

	public static Pen2 MediumVioletRedBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.MediumVioletRed))
			{
				brush = brushes[KnownColor.MediumVioletRed] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.MediumVioletRed);
		}
	}

	/// <summary>
	/// Creation happens inside the lock, so a slow Pen2 construction for this color also delays
	/// callers asking for any other color until it finishes.
	/// </summary>
	public static Pen2 MidnightBlueBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.MidnightBlue))
			{
				brush = brushes[KnownColor.MidnightBlue] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.MidnightBlue);
		}
	}

	public static Pen2 MintCreamBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.MintCream))
			{
				brush = brushes[KnownColor.MintCream] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.MintCream);
		}
	}

	public static Pen2 MistyRoseBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.MistyRose))
			{
				brush = brushes[KnownColor.MistyRose] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.MistyRose);
		}
	}

	public static Pen2 MoccasinBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Moccasin))
			{
				brush = brushes[KnownColor.Moccasin] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Moccasin);
		}
	}

	public static Pen2 NavajoWhiteBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.NavajoWhite))
			{
				brush = brushes[KnownColor.NavajoWhite] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.NavajoWhite);
		}
	}

	public static Pen2 NavyBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Navy))
			{
				brush = brushes[KnownColor.Navy] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Navy);
		}
	}

	public static Pen2 OldLaceBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.OldLace))
			{
				brush = brushes[KnownColor.OldLace] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.OldLace);
		}
	}

	public static Pen2 OliveBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Olive))
			{
				brush = brushes[KnownColor.Olive] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Olive);
		}
	}

	public static Pen2 OliveDrabBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.OliveDrab))
			{
				brush = brushes[KnownColor.OliveDrab] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.OliveDrab);
		}
	}

	/// <summary>
	/// Example: OrangeBrush on an empty cache adds KnownColor.Orange. A following OrangeRedBrush
	/// still misses, since its key is KnownColor.OrangeRed, and adds a second entry.
	/// </summary>
	public static Pen2 OrangeBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Orange))
			{
				brush = brushes[KnownColor.Orange] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Orange);
		}
	}

	public static Pen2 OrangeRedBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.OrangeRed))
			{
				brush = brushes[KnownColor.OrangeRed] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.OrangeRed);
		}
	}

	public static Pen2 OrchidBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Orchid))
			{
				brush = brushes[KnownColor.Orchid] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Orchid);
		}
	}

	public static Pen2 PaleGoldenrodBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.PaleGoldenrod))
			{
				brush = brushes[KnownColor.PaleGoldenrod] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.PaleGoldenrod);
		}
	}

	public static Pen2 PaleGreenBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.PaleGreen))
			{
				brush = brushes[KnownColor.PaleGreen] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.PaleGreen);
		}
	}

	public static Pen2 PaleTurquoiseBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.PaleTurquoise))
			{
				brush = brushes[KnownColor.PaleTurquoise] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.PaleTurquoise);
		}
	}

	public static Pen2 PaleVioletRedBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.PaleVioletRed))
			{
				brush = brushes[KnownColor.PaleVioletRed] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.PaleVioletRed);
		}
	}

	public static Pen2 PapayaWhipBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.PapayaWhip))
			{
				brush = brushes[KnownColor.PapayaWhip] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.PapayaWhip);
		}
	}

	public static Pen2 PeachPuffBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.PeachPuff))
			{
				brush = brushes[KnownColor.PeachPuff] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.PeachPuff);
		}
	}

	public static Pen2 PeruBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Peru))
			{
				brush = brushes[KnownColor.Peru] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Peru);
		}
	}

	public static Pen2 PinkBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Pink))
			{
				brush = brushes[KnownColor.Pink] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Pink);
		}
	}

	public static Pen2 PlumBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Plum))
			{
				brush = brushes[KnownColor.Plum] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Plum);
		}
	}

	public static Pen2 PowderBlueBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.PowderBlue))
			{
				brush = brushes[KnownColor.PowderBlue] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.PowderBlue);
		}
	}

	public static Pen2 PurpleBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Purple))
			{
				brush = brushes[KnownColor.Purple] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Purple);
		}
	}

	/// <summary>
	/// On a hit the stored object comes back as it is; the accessor does not reset or reconfigure
	/// it before returning.
	/// </summary>
	public static Pen2 RedBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Red))
			{
				brush = brushes[KnownColor.Red] as Pen2;
			}
			else
			{
				brush = null;
			}
			// Trace: RedBrush, then BlueBrush, then RedBrush again leaves two entries in the
			// dictionary, with CreateBrush having run twice; the third call is served here from
			// the entry made by the first.
			return brush ?? CreateBrush(KnownColor.Red);
		}
	}

	public static Pen2 RosyBrownBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.RosyBrown))
			{
				brush = brushes[KnownColor.RosyBrown] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.RosyBrown);
		}
	}

	public static Pen2 RoyalBlueBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.RoyalBlue))
			{
				brush = brushes[KnownColor.RoyalBlue] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.RoyalBlue);
		}
	}

	public static Pen2 SaddleBrownBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.SaddleBrown))
			{
				brush = brushes[KnownColor.SaddleBrown] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.SaddleBrown);
		}
	}

	public static Pen2 SalmonBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Salmon))
			{
				brush = brushes[KnownColor.Salmon] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Salmon);
		}
	}

	public static Pen2 SandyBrownBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.SandyBrown))
			{
				brush = brushes[KnownColor.SandyBrown] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.SandyBrown);
		}
	}

	public static Pen2 SeaGreenBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.SeaGreen))
			{
				// The value read here is the object that CreateBrush stored on the first
				// SeaGreenBrush call.
				brush = brushes[KnownColor.SeaGreen] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.SeaGreen);
		}
	}

	public static Pen2 SeaShellBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.SeaShell))
			{
				brush = brushes[KnownColor.SeaShell] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.SeaShell);
		}
	}

	public static Pen2 SiennaBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Sienna))
			{
				brush = brushes[KnownColor.Sienna] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Sienna);
		}
	}

	public static Pen2 SilverBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Silver))
			{
				brush = brushes[KnownColor.Silver] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Silver);
		}
	}

	public static Pen2 SkyBlueBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.SkyBlue))
			{
				brush = brushes[KnownColor.SkyBlue] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.SkyBlue);
		}
	}

	public static Pen2 SlateBlueBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.SlateBlue))
			{
				brush = brushes[KnownColor.SlateBlue] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.SlateBlue);
		}
	}

	public static Pen2 SlateGrayBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.SlateGray))
			{
				brush = brushes[KnownColor.SlateGray] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.SlateGray);
		}
	}

	public static Pen2 SnowBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Snow))
			{
				brush = brushes[KnownColor.Snow] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Snow);
		}
	}

	public static Pen2 SpringGreenBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.SpringGreen))
			{
				brush = brushes[KnownColor.SpringGreen] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.SpringGreen);
		}
	}

	public static Pen2 SteelBlueBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.SteelBlue))
			{
				brush = brushes[KnownColor.SteelBlue] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.SteelBlue);
		}
	}

	public static Pen2 TanBrush()
	{
		// Without this lock, this accessor could add an entry while another accessor is reading.
		// Dictionary does not support a writer running alongside other access, so its internal
		// state could be left inconsistent.
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Tan))
			{
				brush = brushes[KnownColor.Tan] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Tan);
		}
	}

	public static Pen2 TealBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Teal))
			{
				brush = brushes[KnownColor.Teal] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Teal);
		}
	}

	public static Pen2 ThistleBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Thistle))
			{
				brush = brushes[KnownColor.Thistle] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Thistle);
		}
	}

	public static Pen2 TomatoBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Tomato))
			{
				brush = brushes[KnownColor.Tomato] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Tomato);
		}
	}

	/// <summary>
	/// Color.FromKnownColor(KnownColor.Transparent) gives a color with zero alpha. The cache stores
	/// and returns its Pen2 exactly as it does for any opaque color.
	/// </summary>
	public static Pen2 TransparentBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Transparent))
			{
				brush = brushes[KnownColor.Transparent] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Transparent);
		}
	}

	public static Pen2 TurquoiseBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Turquoise))
			{
				brush = brushes[KnownColor.Turquoise] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Turquoise);
		}
	}

	public static Pen2 VioletBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Violet))
			{
				brush = brushes[KnownColor.Violet] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Violet);
		}
	}

	public static Pen2 WheatBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Wheat))
			{
				brush = brushes[KnownColor.Wheat] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Wheat);
		}
	}

	public static Pen2 WhiteBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.White))
			{
				brush = brushes[KnownColor.White] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.White);
		}
	}

	public static Pen2 WhiteSmokeBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.WhiteSmoke))
			{
				brush = brushes[KnownColor.WhiteSmoke] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.WhiteSmoke);
		}
	}

	public static Pen2 YellowBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.Yellow))
			{
				brush = brushes[KnownColor.Yellow] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.Yellow);
		}
	}

	/// <summary>
	/// This is the last of the 141 accessors. Once each has been called at least once, the
	/// dictionary holds 141 entries and no further call adds any.
	/// </summary>
	public static Pen2 YellowGreenBrush()
	{
		lock (brushes)
		{
			Pen2 brush;
			if (brushes.ContainsKey(KnownColor.YellowGreen))
			{
				brush = brushes[KnownColor.YellowGreen] as Pen2;
			}
			else
			{
				brush = null;
			}
			return brush ?? CreateBrush(KnownColor.YellowGreen);
		}
	}

	/// <summary>
	/// Precondition: the caller already holds the lock on brushes, because this method writes to
	/// the dictionary without taking the lock itself; every call site shown sits inside an
	/// accessor's lock block. It accepts any KnownColor, but only the fixed keys of the public
	/// accessors ever reach it.
	/// </summary>
	private static Pen2 CreateBrush(KnownColor knownColor)
	{
		// Converts the enum to a System.Drawing Color that carries the ARGB value of that named
		// color.
		Color c = Color.FromKnownColor(knownColor);
		new DeviceColor(c);
		// Color is a System.Drawing struct, so this cast depends on a user-defined conversion
		// declared on DeviceColor. The converted value and true are passed to the Pen2
		// constructor.
		Pen2 d = new Pen2((DeviceColor)c, true);
		// The indexer setter adds the key or replaces an existing value, so, unlike Add, it cannot
		// throw on a duplicate key. It runs only after the constructor has returned, so a
		// constructor that throws leaves the dictionary unchanged.
		brushes[knownColor] = d;
		// Returns the same reference that was just stored, so the first caller and all later
		// callers share one object.
		return d;
	}
}
