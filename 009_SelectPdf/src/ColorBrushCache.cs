/// <summary>
/// Hands out one shared fill-style object per System.Drawing known colour, building it on the first
/// request and returning that same instance on every later request. Each public getter follows one
/// path: take the monitor on the static dictionary, look up its own KnownColor key, and, if the key
/// is absent or holds something other than a CloneableNode, call CreateStyle, which builds the
/// style and stores it under that key. CreateStyle takes no lock of its own, so it relies on the
/// calling getter holding the dictionary's monitor. Nothing in the class removes entries, so the
/// dictionary holds at most one entry per colour requested.
/// </summary>
internal sealed class ColorBrushCache {
    /// <summary>
    /// Shared by every getter and by CreateStyle. Keys are boxed KnownColor values and values are
    /// the style nodes built for them. Dictionary does not support concurrent writers on its own,
    /// so every read and write of it in this class happens while the monitor on this same object is
    /// held. Boxed enums compare by value, so a freshly boxed AliceBlue finds the entry stored by
    /// an earlier call.
    /// </summary>
    private static global::System.Collections.Generic.Dictionary<object, object> cache = new global::System.Collections.Generic.Dictionary<object, object>();

    /// <summary>
    /// Returns the shared style for AliceBlue. On the first call the cache is empty, so ContainsKey
    /// is false and node stays null; CreateStyle then builds and stores the style, and that object
    /// is returned. Every later call finds the entry and returns the same object without building
    /// anything.
    /// </summary>
    public static CloneableNode GetAliceBlue()
    {
        // The dictionary is copied into a local so the finally block exits exactly the object that
        // was entered, even if the static field were pointed at a different dictionary in between.
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        // Starts false so that, if Monitor.Enter throws before the lock is acquired, the finally
        // block sees false and does not call Exit on a monitor this thread never owned.
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // This overload sets lockTaken to true only once the lock is actually held. While it
            // is held, no other getter can read or write the cache.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.AliceBlue);
            if (found)
            {
                // Runs only after ContainsKey returned true under the same lock, so the key cannot
                // have been removed in between and the indexer cannot throw KeyNotFoundException
                // here.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.AliceBlue] as CloneableNode);
            }
            // True both when the key is absent and when the stored value is null or not a
            // CloneableNode, because the as cast yields null in those cases.
            bool missing = node == null;
            if (missing)
            {
                // CreateStyle writes the new node into the cache itself, so this getter does not
                // add it again. The call happens inside the lock, so two threads cannot each build
                // an AliceBlue style.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.AliceBlue);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Runs whether the body finished or threw, so an exception from CreateStyle still
                // releases the monitor before it propagates to the caller.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // Returned after the lock is released. It is the same instance every caller gets, so a
        // change one caller makes to it is seen by all later callers.
        return result;
    }

    /// <summary>
    /// Same lookup-or-create path as the AliceBlue getter, keyed on AntiqueWhite. The two colours
    /// have separate entries, so requesting one never builds the other.
    /// </summary>
    public static CloneableNode GetAntiqueWhite()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        // Declared before the try so it is definitely assigned when control reaches the return
        // after finally; every path through the try that completes normally sets it.
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // The KnownColor argument is boxed to object to match the dictionary's key type. An
            // equal boxed value hashes and compares the same, so the lookup hits the stored
            // AntiqueWhite entry.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.AntiqueWhite);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.AntiqueWhite] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.AntiqueWhite);
            }
            // Holds either the cached node or the one CreateStyle just built. It is never null,
            // because CreateStyle always returns a newly constructed object.
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Trace for Aqua with two threads: the first takes the lock, misses, and builds and stores the
    /// style. The second blocks in Monitor.Enter, then finds the entry and returns the same object,
    /// so only one Aqua style is built.
    /// </summary>
    public static CloneableNode GetAqua()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Every getter locks the same dictionary, so a call for Aqua also waits behind a call
            // for any other colour. The lock covers the whole cache, not one key.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Aqua);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Aqua] as CloneableNode);
            }
            // A miss is the only route to building a style. After the first successful Aqua call
            // this branch is not taken again, as long as the entry still holds a CloneableNode.
            bool missing = node == null;
            if (missing)
            {
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Aqua);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Returns the cached Aquamarine style, creating it on first use. Callers cannot choose the
    /// colour; the key is fixed in the body.
    /// </summary>
    public static CloneableNode GetAquamarine()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            // Starting at null means a skipped lookup falls through to the creation branch instead
            // of leaving the variable unset.
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Aquamarine);
            if (found)
            {
                // The as cast does not throw when the stored value has another type. It gives
                // null, and the branch below then replaces the entry with a fresh Aquamarine
                // style.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Aquamarine] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Aquamarine);
            }
            result = node;
        }
        finally
        {
            // Copied from lockTaken so the release decision depends only on whether Enter
            // succeeded, not on how the try block ended.
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Azure lookup. After the first call, each further call costs one lock, two dictionary lookups
    /// and a type check, with no allocation.
    /// </summary>
    public static CloneableNode GetAzure()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // ContainsKey guards the indexer below, which would throw KeyNotFoundException for a
            // missing key; both run under the lock, so their answers agree.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Azure);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Azure] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds the Azure style from System.Drawing's predefined colour and leaves it
                // stored, so the next Azure call takes the found branch.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Azure);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // Returned after Monitor.Exit, so the caller uses the object without holding the cache
        // lock.
        return result;
    }

    /// <summary>
    /// Getter for Beige. It shares the cache and the lock with every other colour getter and with
    /// CreateStyle.
    /// </summary>
    public static CloneableNode GetBeige()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        // If Monitor.Enter is interrupted before it takes the lock, this stays false and the
        // finally block attempts no Exit.
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Beige);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Beige] as CloneableNode);
            }
            bool missing = node == null;
            // Example: an earlier Beige call stored a CloneableNode, so node is non-null here,
            // missing is false, and the existing object is reused.
            if (missing)
            {
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Beige);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Releases the lock taken in the try. Enter and Exit run on the same thread, as
                // Monitor requires.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Bisque entry point. The first call pays for creating the style; all later calls return that
    /// instance.
    /// </summary>
    public static CloneableNode GetBisque()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Holding the monitor makes the check, the read and the possible insert a single step
            // as seen by other threads.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Bisque);
            if (found)
            {
                // Reached only when the key exists. The stored object is read while the lock keeps
                // any other thread from writing through CreateStyle.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Bisque] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Bisque);
            }
            // Assigned inside the try so the value survives the finally block, which only releases
            // the lock.
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Returns the shared Black style. The object is built once from System.Drawing's Black and
    /// stays in the cache, because nothing in this class removes entries.
    /// </summary>
    public static CloneableNode GetBlack()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Black is looked up by value, so any boxed KnownColor.Black matches, no matter which
            // call boxed it.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Black);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Black] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Called with the lock held. CreateStyle stores Black under the same key this
                // method just checked, which keeps one entry per colour.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Black);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Skipped when lockTaken is false, because exiting a monitor the thread does not
                // own throws SynchronizationLockException.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// BlanchedAlmond follows the same check, read and create sequence. Its first call adds exactly
    /// one dictionary entry.
    /// </summary>
    public static CloneableNode GetBlanchedAlmond()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // On a first call this is false, so the indexer is skipped and node stays null.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.BlanchedAlmond);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.BlanchedAlmond] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // If constructing the style throws, nothing is stored, the exception passes
                // through the finally, and the next BlanchedAlmond call tries again.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.BlanchedAlmond);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // Non-null on every normal return, and the same reference each time after the first call.
        return result;
    }

    /// <summary>
    /// Blue getter. A hit returns the stored node; a miss or a wrongly typed entry creates and
    /// stores a new one.
    /// </summary>
    public static CloneableNode GetBlue()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // CreateStyle has no locking of its own and depends on this lock being held while it
            // writes to the dictionary.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Blue);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Blue] as CloneableNode);
            }
            // True for Blue on the first call and false afterwards, since CreateStyle always
            // stores a ColorStyle, which the cast accepts as a CloneableNode.
            bool missing = node == null;
            if (missing)
            {
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Blue);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Releasing here lets other threads, including getters for other colours, stop
                // waiting once the Blue decision is finished.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// BlueViolet: when two threads call this at once, one waits in Monitor.Enter until the other
    /// has stored the style, then returns that stored style.
    /// </summary>
    public static CloneableNode GetBlueViolet()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Checked under the lock, so the answer cannot go stale before the indexer or
            // CreateStyle acts on it.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.BlueViolet);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.BlueViolet] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // The only allocating branch. For BlueViolet it runs once, as long as the entry
                // keeps holding a CloneableNode.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.BlueViolet);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // Every BlueViolet caller receives this same object reference.
        return result;
    }

    /// <summary>
    /// Brown style accessor. Styles are built lazily, so a colour that is never requested never
    /// gets a style object or a dictionary entry.
    /// </summary>
    public static CloneableNode GetBrown()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            // Holds the looked-up or newly built node. It starts null so the test below decides
            // whether creation is needed.
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Brown);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Brown] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Brown);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // The unlock targets the exact dictionary reference captured before the try.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The lock is already released here. The returned reference stays valid because the cache
        // keeps its own reference to the same object.
        return result;
    }

    /// <summary>
    /// BurlyWood: on a hit the method returns without allocating; on a miss it creates the style,
    /// stores it and returns it within the same call.
    /// </summary>
    public static CloneableNode GetBurlyWood()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Blocks until no other thread holds the cache's monitor, with no timeout, so a thread
            // that holds the lock for a long time delays every getter.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.BurlyWood);
            if (found)
            {
                // The value type is object, so the stored entry is converted back to CloneableNode
                // here; any other type is treated as absent.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.BurlyWood] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Example: the cache is empty and BurlyWood is requested, so ContainsKey is false
                // and node is null; this call creates and stores the style, and the cache now has
                // one entry.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.BurlyWood);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// CadetBlue getter. Its structure matches the other getters and differs only in the KnownColor
    /// key passed to the lookup and to CreateStyle.
    /// </summary>
    public static CloneableNode GetCadetBlue()
    {
        // Because the lock object is the cache itself, every getter in this class serialises on
        // one monitor.
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.CadetBlue);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.CadetBlue] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // The key passed here must be the one used for the lookup above; otherwise the
                // next CadetBlue call would miss again and build another style.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.CadetBlue);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Paired with the successful Enter above, giving exactly one release for each
                // acquisition.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Returns the Chartreuse style, created on demand by CreateStyle and reused from the cache
    /// afterwards.
    /// </summary>
    public static CloneableNode GetChartreuse()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        // Stays false until Monitor.Enter reports success through the ref parameter.
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Chartreuse);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Chartreuse] as CloneableNode);
            }
            // Treats a null node from either source the same way: no entry at all, or an entry
            // that is not a CloneableNode.
            bool missing = node == null;
            if (missing)
            {
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Chartreuse);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // Trace of a second Chartreuse call: found is true, the cast gives the stored node,
        // missing is false, so this returns the object made by the first call.
        return result;
    }

    /// <summary>
    /// Chocolate accessor that uses the single cache-wide lock. A call for Chocolate and a call for
    /// any other colour run one at a time inside it.
    /// </summary>
    public static CloneableNode GetChocolate()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // The enum value is boxed on each call. The dictionary compares keys with the boxed
            // enum's Equals and GetHashCode, which compare by underlying value.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Chocolate);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Chocolate] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Any exception thrown while constructing the Chocolate style propagates out of
                // this getter once the finally block has released the lock.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Chocolate);
            }
            result = node;
        }
        finally
        {
            // Copy of lockTaken; whether to exit is decided from the flag Monitor.Enter set.
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Coral: one shared style object for this colour, handed to every caller.
    /// </summary>
    public static CloneableNode GetCoral()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        // Left unassigned if the try throws, but then the return is never reached, which satisfies
        // the compiler's definite-assignment rule.
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Coral);
            if (found)
            {
                // Under the lock, the entry found a moment ago is still present, so this read
                // cannot fail on a missing key.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Coral] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Coral);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Once the lock is released, other threads may create or read entries, but the
                // Coral node already stored is not changed by them.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// CornflowerBlue: the first call stores the style under its KnownColor key; later calls are
    /// pure lookups.
    /// </summary>
    public static CloneableNode GetCornflowerBlue()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // The monitor keeps one thread from resizing the dictionary's internal storage while
            // another thread reads it.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.CornflowerBlue);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.CornflowerBlue] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Both the build and the insert happen before the lock is released, so no other
                // thread can observe CornflowerBlue half-created.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.CornflowerBlue);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The reference returned is the one held in the cache, not a copy made by this method.
        return result;
    }

    /// <summary>
    /// Cornsilk getter. It takes no arguments, so there is no input to validate, and a failure
    /// inside CreateStyle surfaces as an exception from this call.
    /// </summary>
    public static CloneableNode GetCornsilk()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // False only before the first successful Cornsilk call, because nothing in this class
            // removes entries.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Cornsilk);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Cornsilk] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Cornsilk);
            }
            // node is not null here: either the cast succeeded or CreateStyle returned its new
            // object.
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Reached whether the try completed or an exception is unwinding.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Crimson: the lock serialises concurrent first calls, so exactly one Crimson style is created
    /// and every caller receives it.
    /// </summary>
    public static CloneableNode GetCrimson()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Crimson);
            if (found)
            {
                // Reads the boxed value and narrows it. For entries written by CreateStyle the
                // cast always succeeds.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Crimson] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // On this path the dictionary gains its Crimson entry inside CreateStyle, because
                // the key was absent or held an unusable value.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Crimson);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // Returns the cached Crimson node. Modifying it changes what every other holder of the
        // reference sees.
        return result;
    }

    /// <summary>
    /// Returns the Cyan style. Cyan and Aqua are distinct KnownColor members, so each gets its own
    /// key and its own style object.
    /// </summary>
    public static CloneableNode GetCyan()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // The first of two hash lookups made on a hit; the second is the indexer read below.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Cyan);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Cyan] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds and stores Cyan in one call. The insert uses the indexer, which adds or
                // replaces without throwing on an existing key.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Cyan);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // The only point in this method where the monitor is released.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// DarkBlue: when no other thread is inside a getter, a call after the first costs one
    /// uncontended lock plus two lookups.
    /// </summary>
    public static CloneableNode GetDarkBlue()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        // Initialised before the try so the finally block can always read it.
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.DarkBlue);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.DarkBlue] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // After this, calls for DarkBlue take the hit path. The entry is keyed by the enum
                // value itself, not by a name string.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.DarkBlue);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // The lock was entered once in this method, so this single Exit fully releases it.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// DarkCyan accessor. The first call allocates a Color-based style; later calls only read.
    /// </summary>
    public static CloneableNode GetDarkCyan()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Threads calling any getter queue here, and Monitor does not guarantee that waiting
            // threads acquire the lock in arrival order.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.DarkCyan);
            if (found)
            {
                // Hit path: returns the object already stored, which for DarkCyan is the
                // ColorStyle that CreateStyle made earlier.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.DarkCyan] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.DarkCyan);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // On the hit path this is the cached DarkCyan style, never a fresh copy.
        return result;
    }

    /// <summary>
    /// DarkGoldenrod getter. The body never inspects the colour; it only passes the key to the
    /// dictionary and to CreateStyle.
    /// </summary>
    public static CloneableNode GetDarkGoldenrod()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Example: the cache holds Black and Blue but not DarkGoldenrod, so this is false and
            // creation follows.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.DarkGoldenrod);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.DarkGoldenrod] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Adds the DarkGoldenrod entry and leaves the entries for other colours untouched.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.DarkGoldenrod);
            }
            result = node;
        }
        finally
        {
            // Read once into a local; the branch below depends on it alone.
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// DarkGray: System.Drawing's DarkGray and Gray are distinct members, and each has its own
    /// getter and entry here.
    /// </summary>
    public static CloneableNode GetDarkGray()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.DarkGray);
            if (found)
            {
                // Narrows from object with as. A mismatched type causes no exception, just a null
                // that triggers a rebuild.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.DarkGray] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creation and insertion for DarkGray happen once, under the lock taken above.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.DarkGray);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // Whether it was just built or found, this is the DarkGray node held by the cache.
        return result;
    }

    /// <summary>
    /// DarkGreen accessor. Once the entry exists, a call touches only the dictionary and not
    /// System.Drawing.
    /// </summary>
    public static CloneableNode GetDarkGreen()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Monitor.Enter and Exit also act as memory barriers, so a thread reading DarkGreen
            // sees the fully constructed style another thread stored.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.DarkGreen);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.DarkGreen] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Miss path: System.Drawing supplies the colour, and the new style is cached under
                // DarkGreen.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.DarkGreen);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Lock released; any thread waiting in a getter may now enter.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// DarkKhaki: the lookup and the creation sit inside one locked region, so they cannot
    /// interleave with another getter's work.
    /// </summary>
    public static CloneableNode GetDarkKhaki()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // found only says the key exists; the cast and the null test below decide whether its
            // value is usable.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.DarkKhaki);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.DarkKhaki] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.DarkKhaki);
            }
            // Carries node past the finally block, where the lock is released.
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The shared DarkKhaki instance, non-null on normal return.
        return result;
    }

    /// <summary>
    /// DarkMagenta getter. Its only state is the static cache, so every thread gets the same result
    /// on every call after the first.
    /// </summary>
    public static CloneableNode GetDarkMagenta()
    {
        // Capturing the reference once makes Enter and Exit act on the same object.
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.DarkMagenta);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.DarkMagenta] as CloneableNode);
            }
            // Cases: no key gives true; a key with a CloneableNode gives false; a key with null or
            // another type gives true.
            bool missing = node == null;
            if (missing)
            {
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.DarkMagenta);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Paired with the Enter above. Without it, every later getter call on any thread
                // would block for good.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// DarkOliveGreen: returns the node the cache holds for this key when it is a CloneableNode,
    /// and otherwise builds one.
    /// </summary>
    public static CloneableNode GetDarkOliveGreen()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // The boxed KnownColor.DarkOliveGreen from this call equals the boxed value
            // CreateStyle used as the key.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.DarkOliveGreen);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.DarkOliveGreen] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // The one argument decides both the colour built and the key it is stored under,
                // so the two cannot disagree.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.DarkOliveGreen);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The same object on every DarkOliveGreen call after the first.
        return result;
    }

    /// <summary>
    /// DarkOrange style accessor. It never returns null, because the miss path always builds a new
    /// object.
    /// </summary>
    public static CloneableNode GetDarkOrange()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // If another thread is inside CreateStyle for a different colour, this call waits for
            // that work to finish.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.DarkOrange);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.DarkOrange] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates DarkOrange and records it. The dictionary's count grows by one when the
                // key was absent and stays the same when an unusable value is replaced.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.DarkOrange);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Runs on the thread that entered, because Monitor ownership belongs to a thread.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// DarkOrchid: after one call, the dictionary maps the boxed DarkOrchid key to the ColorStyle
    /// this method returned.
    /// </summary>
    public static CloneableNode GetDarkOrchid()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // The enum member is passed as object, and its hash comes from the underlying integer,
            // so it is cheap to compute.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.DarkOrchid);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.DarkOrchid] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.DarkOrchid);
            }
            // Either the stored DarkOrchid node or the one just created.
            result = node;
        }
        finally
        {
            // Taken from lockTaken so Exit runs only after a successful Enter.
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// DarkRed: each call acquires the cache lock even on a hit, so reads of different colours are
    /// serialised too.
    /// </summary>
    public static CloneableNode GetDarkRed()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.DarkRed);
            if (found)
            {
                // Reached only when ContainsKey saw the DarkRed key.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.DarkRed] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Once CreateStyle returns, the cache entry and node refer to the same DarkRed
                // object.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.DarkRed);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // Returned after the lock has been released.
        return result;
    }

    /// <summary>
    /// DarkSalmon accessor returning the one shared style for that colour.
    /// </summary>
    public static CloneableNode GetDarkSalmon()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        // Set by Monitor.Enter; it lets the finally block tell a failed acquisition from a
        // successful one.
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.DarkSalmon);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.DarkSalmon] as CloneableNode);
            }
            // True sends control to CreateStyle; false keeps the node read from the cache.
            bool missing = node == null;
            if (missing)
            {
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.DarkSalmon);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Without this unlock, the next getter call on any thread would block
                // indefinitely.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// DarkSeaGreen: an unusable stored value is replaced rather than returned, so callers always
    /// get a CloneableNode.
    /// </summary>
    public static CloneableNode GetDarkSeaGreen()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // The lookup comes before the creation; in the opposite order every call would build a
            // new style and replace the shared one.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.DarkSeaGreen);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.DarkSeaGreen] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // CreateStyle overwrites an existing DarkSeaGreen key through the indexer, so a
                // bad entry is replaced in place.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.DarkSeaGreen);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Releases the cache lock held since the Enter call.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// DarkSlateBlue getter. The object it returns is also kept in the cache, so this class and the
    /// caller both hold references to it.
    /// </summary>
    public static CloneableNode GetDarkSlateBlue()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // A second Enter by the thread that already holds the lock would also succeed, because
            // Monitor locks are reentrant.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.DarkSlateBlue);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.DarkSlateBlue] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Reached when node is still null; afterwards the DarkSlateBlue key maps to the
                // new node.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.DarkSlateBlue);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The same DarkSlateBlue reference on every call once it has been built.
        return result;
    }

    /// <summary>
    /// DarkSlateGray: the usual sequence is a miss on the first call, then hits for the rest of the
    /// process.
    /// </summary>
    public static CloneableNode GetDarkSlateGray()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // No string conversion is involved; the lookup key is the enum value itself, boxed.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.DarkSlateGray);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.DarkSlateGray] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Cache fill for DarkSlateGray, performed only on the miss path.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.DarkSlateGray);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // The monitor is released only if this thread acquired it.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// DarkTurquoise accessor. The style is never built outside the lock, so there is no
    /// double-checked locking pattern to reason about.
    /// </summary>
    public static CloneableNode GetDarkTurquoise()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            // Null here means not yet resolved; the two branches below decide the final value.
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.DarkTurquoise);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.DarkTurquoise] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds DarkTurquoise; the stored object and the returned object are the same.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.DarkTurquoise);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Exit happens before the return, so the caller runs without holding the cache
                // lock.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// DarkViolet getter. Concurrent callers all end up with the same object reference.
    /// </summary>
    public static CloneableNode GetDarkViolet()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // On a hit this is true and the indexer reads the DarkViolet entry a second time.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.DarkViolet);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.DarkViolet] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // The first use of DarkViolet creates and caches its style here.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.DarkViolet);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The returned reference is never null on a normal return.
        return result;
    }

    /// <summary>
    /// DeepPink first-call trace: the lock is taken, ContainsKey is false, node stays null, missing
    /// is true, CreateStyle stores and returns the style, the lock is released, and the style is
    /// returned.
    /// </summary>
    public static CloneableNode GetDeepPink()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.DeepPink);
            if (found)
            {
                // Cast back from object. A non-CloneableNode value for DeepPink would give null
                // and be replaced.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.DeepPink] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.DeepPink);
            }
            result = node;
        }
        finally
        {
            // Copy of the acquisition flag tested below.
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The cached DeepPink object.
        return result;
    }

    /// <summary>
    /// DeepSkyBlue accessor. No per-colour state exists outside the one shared dictionary.
    /// </summary>
    public static CloneableNode GetDeepSkyBlue()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Uses the same monitor as every getter, so only one thread at a time can act on the
            // dictionary.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.DeepSkyBlue);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.DeepSkyBlue] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Stores DeepSkyBlue before returning it, so a concurrent caller waiting on the
                // lock will find it.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.DeepSkyBlue);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Exits the monitor on the captured dictionary reference.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// DimGray getter. DimGray, DarkGray, Gray and LightGray each have their own key, getter and
    /// style object.
    /// </summary>
    public static CloneableNode GetDimGray()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // True once any earlier DimGray call has completed.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.DimGray);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.DimGray] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Runs at most once for DimGray, because CreateStyle only ever stores ColorStyle
                // nodes, which pass the cast.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.DimGray);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The shared DimGray node.
        return result;
    }

    /// <summary>
    /// DodgerBlue: whether the call hits or misses, the lock is held for the whole decision and
    /// released before the return.
    /// </summary>
    public static CloneableNode GetDodgerBlue()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // If this throws before acquiring the lock, lockTaken stays false and the finally
            // block does nothing.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.DodgerBlue);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.DodgerBlue] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Constructs DodgerBlue's style and caches it in a single call.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.DodgerBlue);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Release matching the earlier acquire.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Firebrick accessor returning a cached CloneableNode.
    /// </summary>
    public static CloneableNode GetFirebrick()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // A missing Firebrick key means no earlier call has stored it, since nothing in this
            // class removes keys.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Firebrick);
            if (found)
            {
                // The key is present, so the indexer returns its value; the cast turns anything
                // that is not a CloneableNode into null.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Firebrick] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Firebrick);
            }
            // Keeps the Firebrick node for the return after the lock is released.
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// FloralWhite getter. Its only side effect is the one-time insert on the first call.
    /// </summary>
    public static CloneableNode GetFloralWhite()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // The lock is taken before reading, because a Dictionary read racing a writer could
            // observe a table in the middle of a resize.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.FloralWhite);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.FloralWhite] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Miss branch for FloralWhite: build, store, use.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.FloralWhite);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // Returns the FloralWhite node.
        return result;
    }

    /// <summary>
    /// ForestGreen: every caller gets the identical object, so comparing two ForestGreen results by
    /// reference gives true.
    /// </summary>
    public static CloneableNode GetForestGreen()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Key test for ForestGreen, made while holding the monitor.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.ForestGreen);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.ForestGreen] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates the ForestGreen style. If this throws, the cache is left without a
                // ForestGreen entry.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.ForestGreen);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // The lock is released here.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Fuchsia accessor. Fuchsia and Magenta are distinct KnownColor members and are cached
    /// separately.
    /// </summary>
    public static CloneableNode GetFuchsia()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Fuchsia);
            if (found)
            {
                // Runs only when the Fuchsia key exists.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Fuchsia] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates and stores the Fuchsia style.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Fuchsia);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Monitor exit, reached on both normal and exceptional paths.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Gainsboro getter: built lazily, then reused.
    /// </summary>
    public static CloneableNode GetGainsboro()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // The answer cannot change while this thread holds the lock.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Gainsboro);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Gainsboro] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Fills the Gainsboro slot in the shared cache.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Gainsboro);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The Gainsboro style, the same instance on each call.
        return result;
    }

    /// <summary>
    /// GhostWhite: if threads A and B call this together on an empty cache, A enters, misses,
    /// creates and stores the style, while B blocks until A exits and then finds the entry and
    /// returns A's object.
    /// </summary>
    public static CloneableNode GetGhostWhite()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        // Receives node from inside the try; declared here so it is in scope for the final return.
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Looks for the boxed GhostWhite key.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.GhostWhite);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.GhostWhite] as CloneableNode);
            }
            // Decides whether GhostWhite still needs building.
            bool missing = node == null;
            if (missing)
            {
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.GhostWhite);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Releases the lock once the GhostWhite decision is complete.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Gold accessor. Gold and Goldenrod are separate members with separate entries.
    /// </summary>
    public static CloneableNode GetGold()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Serialises with all other getters, so a caller for Gold can wait behind a caller
            // creating Yellow.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Gold);
            if (found)
            {
                // Returns the stored Gold node after narrowing it from object.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Gold] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // The first Gold request creates the style here.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Gold);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The shared Gold node.
        return result;
    }

    /// <summary>
    /// Goldenrod getter following the lock, check and create sequence.
    /// </summary>
    public static CloneableNode GetGoldenrod()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        // Default false; only Monitor.Enter changes it.
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Goldenrod);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Goldenrod] as CloneableNode);
            }
            // If the cache gave no node, Goldenrod must be built.
            bool missing = node == null;
            if (missing)
            {
                // Stores the new Goldenrod style before returning it.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Goldenrod);
            }
            result = node;
        }
        finally
        {
            // Records whether the monitor was acquired.
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Gray: the result is a style built from System.Drawing's Gray known colour, not from a colour
    /// value written in this class.
    /// </summary>
    public static CloneableNode GetGray()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Checks for an existing Gray entry.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Gray);
            if (found)
            {
                // Narrows the stored Gray value.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Gray] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates the Gray style. The argument is the enum member, and CreateStyle
                // converts it with Color.FromKnownColor.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Gray);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The Gray node reused by every caller.
        return result;
    }

    /// <summary>
    /// Green accessor. Green, Lime, LawnGreen and the other greens are distinct keys with their own
    /// getters.
    /// </summary>
    public static CloneableNode GetGreen()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Takes the cache lock for the Green lookup.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Green);
            if (found)
            {
                // The stored Green value, cast back.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Green] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // The Green style is built and cached.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Green);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Releases the monitor so other getters can proceed.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// GreenYellow: the lookup key and the creation argument are the same enum member, which keeps
    /// the cache consistent.
    /// </summary>
    public static CloneableNode GetGreenYellow()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Present after any successful earlier GreenYellow call.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.GreenYellow);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.GreenYellow] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds GreenYellow on the miss path.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.GreenYellow);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The shared GreenYellow style.
        return result;
    }

    /// <summary>
    /// Honeydew getter: returns the stored node when it is usable, and otherwise builds and stores
    /// one.
    /// </summary>
    public static CloneableNode GetHoneydew()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // The overload with the ref flag distinguishes an interrupted acquire from a
            // successful one.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Honeydew);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Honeydew] as CloneableNode);
            }
            // Covers an absent key and an unusable value alike.
            bool missing = node == null;
            if (missing)
            {
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Honeydew);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Releases the lock held for the Honeydew lookup.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// HotPink hit trace: lock, ContainsKey true, the cast yields the stored node, missing false,
    /// unlock, return the stored node.
    /// </summary>
    public static CloneableNode GetHotPink()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // HotPink key check.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.HotPink);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.HotPink] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Miss path for HotPink.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.HotPink);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The HotPink node.
        return result;
    }

    /// <summary>
    /// IndianRed accessor. A failure in CreateStyle leaves no entry, so the next IndianRed call
    /// starts over.
    /// </summary>
    public static CloneableNode GetIndianRed()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.IndianRed);
            if (found)
            {
                // Reads the stored IndianRed value.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.IndianRed] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates the IndianRed style.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.IndianRed);
            }
            result = node;
        }
        finally
        {
            // Copy of the flag that guards Exit.
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Indigo getter. The returned object outlives the call because the cache keeps a reference to
    /// it.
    /// </summary>
    public static CloneableNode GetIndigo()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Blocks while another thread is inside any getter.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Indigo);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Indigo] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates and caches the Indigo style.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Indigo);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The Indigo node.
        return result;
    }

    /// <summary>
    /// Ivory: one style object for the whole process once it is created.
    /// </summary>
    public static CloneableNode GetIvory()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Tests for an Ivory entry.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Ivory);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Ivory] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Ivory is built on the first call.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Ivory);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Exit matching the Enter above.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Khaki getter. Khaki and DarkKhaki are separate members, so building one leaves the other's
    /// entry absent.
    /// </summary>
    public static CloneableNode GetKhaki()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Takes the monitor before any dictionary access, so the lookup sees a consistent
            // dictionary.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Khaki);
            if (found)
            {
                // The stored Khaki entry narrowed to CloneableNode, or null if it has another
                // type.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Khaki] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates the Khaki style, which CreateStyle stores under the Khaki key.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Khaki);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The cached Khaki node.
        return result;
    }

    /// <summary>
    /// Lavender accessor. The style returned for Lavender is created at most once while the cache
    /// keeps a CloneableNode under that key.
    /// </summary>
    public static CloneableNode GetLavender()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Lookup for Lavender, made under the lock.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Lavender);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Lavender] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Lavender miss path: build and cache.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Lavender);
            }
            result = node;
        }
        finally
        {
            // The release below depends on this flag.
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// LavenderBlush getter, independent of the Lavender entry even though the names overlap; each
    /// member has its own key.
    /// </summary>
    public static CloneableNode GetLavenderBlush()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Checks for the LavenderBlush key.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.LavenderBlush);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.LavenderBlush] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds the LavenderBlush style and stores it.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.LavenderBlush);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The same LavenderBlush object for every caller.
        return result;
    }

    /// <summary>
    /// LawnGreen: on a first call the dictionary's count goes up by one; later calls leave it
    /// unchanged.
    /// </summary>
    public static CloneableNode GetLawnGreen()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Waits for exclusive access to the cache.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.LawnGreen);
            if (found)
            {
                // Narrows the existing LawnGreen value.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.LawnGreen] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates LawnGreen's style.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.LawnGreen);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Releases the monitor for the next waiting thread.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// LemonChiffon getter, built lazily and then shared.
    /// </summary>
    public static CloneableNode GetLemonChiffon()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // LemonChiffon key test.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.LemonChiffon);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.LemonChiffon] as CloneableNode);
            }
            // Null from the cache means the style must be created.
            bool missing = node == null;
            if (missing)
            {
                // First LemonChiffon request creates the style here.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.LemonChiffon);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // Returns the LemonChiffon node.
        return result;
    }

    /// <summary>
    /// LightBlue accessor. A hit costs a lock and two lookups, and a miss adds one style
    /// construction.
    /// </summary>
    public static CloneableNode GetLightBlue()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // The same cache-wide monitor as every other getter.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.LightBlue);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.LightBlue] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds and stores the LightBlue style.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.LightBlue);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Lock released after the LightBlue decision.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// LightCoral getter. The object returned is owned by the cache and shared with every other
    /// LightCoral caller.
    /// </summary>
    public static CloneableNode GetLightCoral()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Looks up LightCoral by its boxed enum key.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.LightCoral);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.LightCoral] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // LightCoral creation on a miss.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.LightCoral);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The shared LightCoral node.
        return result;
    }

    /// <summary>
    /// LightCyan: a style is built only if no CloneableNode is already stored for this key.
    /// </summary>
    public static CloneableNode GetLightCyan()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Entry to the locked region for LightCyan.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.LightCyan);
            if (found)
            {
                // Stored LightCyan value; a different type would read as null here.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.LightCyan] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates LightCyan and caches it.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.LightCyan);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The LightCyan node.
        return result;
    }

    /// <summary>
    /// LightGoldenrodYellow getter. The long member name makes no difference; the key is the enum
    /// value.
    /// </summary>
    public static CloneableNode GetLightGoldenrodYellow()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // LightGoldenrodYellow key check.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.LightGoldenrodYellow);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.LightGoldenrodYellow] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates the LightGoldenrodYellow style.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.LightGoldenrodYellow);
            }
            result = node;
        }
        finally
        {
            // The acquisition flag, tested before Exit.
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The shared LightGoldenrodYellow style.
        return result;
    }

    /// <summary>
    /// LightGray accessor, distinct from Gray, DarkGray and DimGray.
    /// </summary>
    public static CloneableNode GetLightGray()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // True after the first completed LightGray call.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.LightGray);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.LightGray] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds LightGray on first use.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.LightGray);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Releases the cache monitor.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// LightGreen: concurrent callers are serialised and end up sharing one object.
    /// </summary>
    public static CloneableNode GetLightGreen()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Acquires the lock that every getter uses.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.LightGreen);
            if (found)
            {
                // Narrows the stored LightGreen value.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.LightGreen] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Miss path for LightGreen.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.LightGreen);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The LightGreen node.
        return result;
    }

    /// <summary>
    /// LightPink getter. A LightPink call made while another colour is being created waits for that
    /// creation to finish.
    /// </summary>
    public static CloneableNode GetLightPink()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // LightPink lookup.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.LightPink);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.LightPink] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds and stores LightPink.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.LightPink);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The shared LightPink object.
        return result;
    }

    /// <summary>
    /// LightSalmon accessor; when an entry exists and holds a CloneableNode, it is returned as is.
    /// </summary>
    public static CloneableNode GetLightSalmon()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Checks whether LightSalmon has been cached.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.LightSalmon);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.LightSalmon] as CloneableNode);
            }
            // Null from either the missing-key path or the cast sends control to creation.
            bool missing = node == null;
            if (missing)
            {
                // Creates LightSalmon.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.LightSalmon);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Exits the monitor entered for LightSalmon.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// LightSeaGreen getter, one of several sea-green members, each with its own key.
    /// </summary>
    public static CloneableNode GetLightSeaGreen()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // LightSeaGreen key test.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.LightSeaGreen);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.LightSeaGreen] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates and caches LightSeaGreen.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.LightSeaGreen);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The LightSeaGreen node.
        return result;
    }

    /// <summary>
    /// LightSkyBlue: creation runs only on the first call; afterwards the stored object is handed
    /// out.
    /// </summary>
    public static CloneableNode GetLightSkyBlue()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Exclusive access to the cache for the LightSkyBlue lookup.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.LightSkyBlue);
            if (found)
            {
                // The cached LightSkyBlue value, narrowed.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.LightSkyBlue] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Miss path for LightSkyBlue.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.LightSkyBlue);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // Returns the LightSkyBlue node.
        return result;
    }

    /// <summary>
    /// LightSlateGray accessor with its own key, separate from SlateGray and DarkSlateGray.
    /// </summary>
    public static CloneableNode GetLightSlateGray()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Looks up LightSlateGray.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.LightSlateGray);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.LightSlateGray] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds and stores the LightSlateGray style.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.LightSlateGray);
            }
            result = node;
        }
        finally
        {
            // Records whether Enter took the lock.
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// LightSteelBlue getter. The style is built from System.Drawing's LightSteelBlue on first
    /// request.
    /// </summary>
    public static CloneableNode GetLightSteelBlue()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // LightSteelBlue key check.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.LightSteelBlue);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.LightSteelBlue] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates LightSteelBlue.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.LightSteelBlue);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The shared LightSteelBlue node.
        return result;
    }

    /// <summary>
    /// LightYellow: the first call inserts an entry, and later calls read it.
    /// </summary>
    public static CloneableNode GetLightYellow()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Cache lock for LightYellow.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.LightYellow);
            if (found)
            {
                // Narrows the existing LightYellow value.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.LightYellow] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds LightYellow on a miss.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.LightYellow);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Releases the lock.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Lime getter. Lime and LimeGreen are different members, each with its own entry.
    /// </summary>
    public static CloneableNode GetLime()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Tests for the Lime key.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Lime);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Lime] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates and stores the Lime style.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Lime);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The Lime node.
        return result;
    }

    /// <summary>
    /// LimeGreen accessor. Requesting Lime earlier does not satisfy this lookup.
    /// </summary>
    public static CloneableNode GetLimeGreen()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Takes the monitor for the LimeGreen lookup.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.LimeGreen);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.LimeGreen] as CloneableNode);
            }
            // Null means LimeGreen must be built.
            bool missing = node == null;
            if (missing)
            {
                // Creates LimeGreen.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.LimeGreen);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The shared LimeGreen object.
        return result;
    }

    /// <summary>
    /// Linen getter: built on first use, then returned from the cache.
    /// </summary>
    public static CloneableNode GetLinen()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Linen key check.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Linen);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Linen] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Linen miss path.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Linen);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Exits the monitor for Linen.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Magenta accessor. Its entry is separate from Fuchsia's because the two are different enum
    /// members.
    /// </summary>
    public static CloneableNode GetMagenta()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Serialises with every other getter.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Magenta);
            if (found)
            {
                // The stored Magenta node.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Magenta] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates Magenta.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Magenta);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The Magenta node.
        return result;
    }

    /// <summary>
    /// Maroon getter. Once created, the Maroon style stays cached, since nothing in this class
    /// removes entries.
    /// </summary>
    public static CloneableNode GetMaroon()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Looks up Maroon.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Maroon);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Maroon] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds and stores Maroon.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Maroon);
            }
            result = node;
        }
        finally
        {
            // The flag that guards the release.
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// MediumAquamarine accessor, independent of the Aquamarine entry.
    /// </summary>
    public static CloneableNode GetMediumAquamarine()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // MediumAquamarine key test.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.MediumAquamarine);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.MediumAquamarine] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates MediumAquamarine on a miss.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.MediumAquamarine);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The shared MediumAquamarine node.
        return result;
    }

    /// <summary>
    /// MediumBlue: one shared object per process once it is requested.
    /// </summary>
    public static CloneableNode GetMediumBlue()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Acquires the cache lock.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.MediumBlue);
            if (found)
            {
                // Narrows the stored MediumBlue value.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.MediumBlue] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds MediumBlue.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.MediumBlue);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Releases the cache lock.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// MediumOrchid getter, separate from Orchid and DarkOrchid.
    /// </summary>
    public static CloneableNode GetMediumOrchid()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Checks for MediumOrchid.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.MediumOrchid);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.MediumOrchid] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates the MediumOrchid style.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.MediumOrchid);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The MediumOrchid node.
        return result;
    }

    /// <summary>
    /// MediumPurple accessor. A wrongly typed entry would be replaced here, not returned.
    /// </summary>
    public static CloneableNode GetMediumPurple()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // MediumPurple lookup.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.MediumPurple);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.MediumPurple] as CloneableNode);
            }
            // Covers an absent key and a non-CloneableNode value alike.
            bool missing = node == null;
            if (missing)
            {
                // Builds MediumPurple.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.MediumPurple);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The shared MediumPurple object.
        return result;
    }

    /// <summary>
    /// MediumSeaGreen getter with its own key, separate from SeaGreen, DarkSeaGreen and
    /// LightSeaGreen.
    /// </summary>
    public static CloneableNode GetMediumSeaGreen()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // MediumSeaGreen key test.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.MediumSeaGreen);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.MediumSeaGreen] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates and caches MediumSeaGreen.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.MediumSeaGreen);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Exits the monitor.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// MediumSlateBlue accessor, built lazily.
    /// </summary>
    public static CloneableNode GetMediumSlateBlue()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Takes the monitor before touching the dictionary.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.MediumSlateBlue);
            if (found)
            {
                // The stored MediumSlateBlue node.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.MediumSlateBlue] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // MediumSlateBlue miss path.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.MediumSlateBlue);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // Returns the MediumSlateBlue node.
        return result;
    }

    /// <summary>
    /// MediumSpringGreen getter. Each call after the first returns the cached object.
    /// </summary>
    public static CloneableNode GetMediumSpringGreen()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Checks for MediumSpringGreen.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.MediumSpringGreen);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.MediumSpringGreen] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds MediumSpringGreen.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.MediumSpringGreen);
            }
            result = node;
        }
        finally
        {
            // Records whether the lock was taken.
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// MediumTurquoise accessor. Its entry is unaffected by Turquoise, DarkTurquoise or
    /// PaleTurquoise.
    /// </summary>
    public static CloneableNode GetMediumTurquoise()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // MediumTurquoise lookup.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.MediumTurquoise);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.MediumTurquoise] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates MediumTurquoise.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.MediumTurquoise);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The MediumTurquoise node.
        return result;
    }

    /// <summary>
    /// MediumVioletRed getter, separate from PaleVioletRed.
    /// </summary>
    public static CloneableNode GetMediumVioletRed()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Cache lock for MediumVioletRed.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.MediumVioletRed);
            if (found)
            {
                // Narrows the MediumVioletRed value.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.MediumVioletRed] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds MediumVioletRed.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.MediumVioletRed);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Releases the monitor.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// MidnightBlue accessor. The style is constructed once and then shared.
    /// </summary>
    public static CloneableNode GetMidnightBlue()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Tests for MidnightBlue.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.MidnightBlue);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.MidnightBlue] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates and stores MidnightBlue.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.MidnightBlue);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The shared MidnightBlue node.
        return result;
    }

    /// <summary>
    /// MintCream getter following the common lookup-or-create path.
    /// </summary>
    public static CloneableNode GetMintCream()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // MintCream key check.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.MintCream);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.MintCream] as CloneableNode);
            }
            // A null node sends control to creation.
            bool missing = node == null;
            if (missing)
            {
                // Builds MintCream.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.MintCream);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Exits the monitor.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// MistyRose accessor, built on first request.
    /// </summary>
    public static CloneableNode GetMistyRose()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Exclusive access for the MistyRose lookup.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.MistyRose);
            if (found)
            {
                // The stored MistyRose node.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.MistyRose] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates MistyRose.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.MistyRose);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The MistyRose node.
        return result;
    }

    /// <summary>
    /// Moccasin getter. Later calls return the object created by the first.
    /// </summary>
    public static CloneableNode GetMoccasin()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Looks up Moccasin.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Moccasin);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Moccasin] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds and stores Moccasin.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Moccasin);
            }
            result = node;
        }
        finally
        {
            // The flag copy tested before Exit.
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// NavajoWhite accessor. Exceptions during creation leave no entry and propagate to the caller.
    /// </summary>
    public static CloneableNode GetNavajoWhite()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // NavajoWhite key test.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.NavajoWhite);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.NavajoWhite] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates NavajoWhite.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.NavajoWhite);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The shared NavajoWhite object.
        return result;
    }

    /// <summary>
    /// Navy getter, independent of the other blues.
    /// </summary>
    public static CloneableNode GetNavy()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Acquires the cache lock.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Navy);
            if (found)
            {
                // The stored Navy node, narrowed.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Navy] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds Navy on a miss.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Navy);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Releases the lock.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// OldLace accessor, lazily filled.
    /// </summary>
    public static CloneableNode GetOldLace()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Checks for OldLace.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.OldLace);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.OldLace] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates and stores OldLace.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.OldLace);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The OldLace node.
        return result;
    }

    /// <summary>
    /// Olive getter. Olive and OliveDrab are different members with separate entries.
    /// </summary>
    public static CloneableNode GetOlive()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Olive lookup.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Olive);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Olive] as CloneableNode);
            }
            // True when no usable Olive node is cached.
            bool missing = node == null;
            if (missing)
            {
                // Builds the Olive style.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Olive);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The shared Olive node.
        return result;
    }

    /// <summary>
    /// OliveDrab accessor. Caching Olive does not create this entry.
    /// </summary>
    public static CloneableNode GetOliveDrab()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Takes the monitor.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.OliveDrab);
            if (found)
            {
                // The stored OliveDrab value.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.OliveDrab] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates OliveDrab.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.OliveDrab);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Exits the monitor.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Orange getter. Orange, DarkOrange and OrangeRed are three separate entries.
    /// </summary>
    public static CloneableNode GetOrange()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Orange key check.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Orange);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Orange] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds and stores Orange.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Orange);
            }
            result = node;
        }
        finally
        {
            // Records whether Enter succeeded.
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// OrangeRed accessor, built once and shared.
    /// </summary>
    public static CloneableNode GetOrangeRed()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Looks up OrangeRed.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.OrangeRed);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.OrangeRed] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates OrangeRed.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.OrangeRed);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The OrangeRed node.
        return result;
    }

    /// <summary>
    /// Orchid getter. Every caller receives the same Orchid object.
    /// </summary>
    public static CloneableNode GetOrchid()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Cache lock for Orchid.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Orchid);
            if (found)
            {
                // Narrows the stored Orchid value.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Orchid] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Orchid miss path.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Orchid);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Releases the lock.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// PaleGoldenrod accessor with its own entry, apart from Goldenrod and DarkGoldenrod.
    /// </summary>
    public static CloneableNode GetPaleGoldenrod()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // PaleGoldenrod key test.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.PaleGoldenrod);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.PaleGoldenrod] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates PaleGoldenrod.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.PaleGoldenrod);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The shared PaleGoldenrod node.
        return result;
    }

    /// <summary>
    /// PaleGreen getter, lazily created.
    /// </summary>
    public static CloneableNode GetPaleGreen()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Exclusive access to the cache.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.PaleGreen);
            if (found)
            {
                // The stored PaleGreen node.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.PaleGreen] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds and stores PaleGreen.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.PaleGreen);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // Returns the PaleGreen node.
        return result;
    }

    /// <summary>
    /// PaleTurquoise accessor. Later calls skip construction entirely.
    /// </summary>
    public static CloneableNode GetPaleTurquoise()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Checks for PaleTurquoise.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.PaleTurquoise);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.PaleTurquoise] as CloneableNode);
            }
            // Null means the style still has to be built.
            bool missing = node == null;
            if (missing)
            {
                // Creates PaleTurquoise.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.PaleTurquoise);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Exits the monitor.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// PaleVioletRed getter, separate from MediumVioletRed.
    /// </summary>
    public static CloneableNode GetPaleVioletRed()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // PaleVioletRed lookup.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.PaleVioletRed);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.PaleVioletRed] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds PaleVioletRed.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.PaleVioletRed);
            }
            result = node;
        }
        finally
        {
            // Acquisition flag for the release check.
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// PapayaWhip accessor, filled on first request.
    /// </summary>
    public static CloneableNode GetPapayaWhip()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Takes the monitor for PapayaWhip.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.PapayaWhip);
            if (found)
            {
                // The stored PapayaWhip node.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.PapayaWhip] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates and caches PapayaWhip.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.PapayaWhip);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The shared PapayaWhip object.
        return result;
    }

    /// <summary>
    /// PeachPuff getter. Repeated calls return the identical reference.
    /// </summary>
    public static CloneableNode GetPeachPuff()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // PeachPuff key check.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.PeachPuff);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.PeachPuff] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // PeachPuff miss path.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.PeachPuff);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Releases the monitor.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Peru accessor, lazily built from System.Drawing's Peru.
    /// </summary>
    public static CloneableNode GetPeru()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Looks up Peru.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Peru);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Peru] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates Peru.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Peru);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The Peru node.
        return result;
    }

    /// <summary>
    /// Pink getter. Pink, DeepPink, HotPink and LightPink are each cached separately.
    /// </summary>
    public static CloneableNode GetPink()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Cache lock for Pink.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Pink);
            if (found)
            {
                // Narrows the stored Pink value.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Pink] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds and stores Pink.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Pink);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The shared Pink node.
        return result;
    }

    /// <summary>
    /// Plum accessor following the same lookup-or-create path.
    /// </summary>
    public static CloneableNode GetPlum()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Plum key test.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Plum);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Plum] as CloneableNode);
            }
            // True when no usable Plum entry exists.
            bool missing = node == null;
            if (missing)
            {
                // Creates Plum.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Plum);
            }
            result = node;
        }
        finally
        {
            // The flag that decides whether to release.
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// PowderBlue getter, built once.
    /// </summary>
    public static CloneableNode GetPowderBlue()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Acquires the monitor.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.PowderBlue);
            if (found)
            {
                // The stored PowderBlue node.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.PowderBlue] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // PowderBlue miss path.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.PowderBlue);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The PowderBlue node.
        return result;
    }

    /// <summary>
    /// Purple accessor, separate from MediumPurple.
    /// </summary>
    public static CloneableNode GetPurple()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Checks for Purple.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Purple);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Purple] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds and stores Purple.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Purple);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Exits the monitor.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Red getter. Red, DarkRed and IndianRed are independent entries.
    /// </summary>
    public static CloneableNode GetRed()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Red lookup.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Red);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Red] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates Red on first use.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Red);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The shared Red object.
        return result;
    }

    /// <summary>
    /// RosyBrown accessor, lazily created.
    /// </summary>
    public static CloneableNode GetRosyBrown()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Exclusive access for the RosyBrown lookup.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.RosyBrown);
            if (found)
            {
                // The stored RosyBrown node.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.RosyBrown] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates RosyBrown.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.RosyBrown);
            }
            result = node;
        }
        finally
        {
            // Records whether the lock was taken.
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// RoyalBlue getter. The returned style is the one cached under RoyalBlue.
    /// </summary>
    public static CloneableNode GetRoyalBlue()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // RoyalBlue key check.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.RoyalBlue);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.RoyalBlue] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds and stores RoyalBlue.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.RoyalBlue);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The RoyalBlue node.
        return result;
    }

    /// <summary>
    /// SaddleBrown accessor, separate from Brown and SandyBrown.
    /// </summary>
    public static CloneableNode GetSaddleBrown()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Cache lock for SaddleBrown.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.SaddleBrown);
            if (found)
            {
                // Narrows the SaddleBrown value.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.SaddleBrown] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // SaddleBrown miss path.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.SaddleBrown);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Releases the lock.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Salmon getter. Salmon, DarkSalmon and LightSalmon are three entries.
    /// </summary>
    public static CloneableNode GetSalmon()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Salmon lookup.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Salmon);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Salmon] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates Salmon.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Salmon);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The shared Salmon node.
        return result;
    }

    /// <summary>
    /// SandyBrown accessor, built once on demand.
    /// </summary>
    public static CloneableNode GetSandyBrown()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Takes the monitor.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.SandyBrown);
            if (found)
            {
                // The stored SandyBrown node.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.SandyBrown] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds and stores SandyBrown.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.SandyBrown);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The SandyBrown node.
        return result;
    }

    /// <summary>
    /// SeaGreen getter with its own key among the sea-green members.
    /// </summary>
    public static CloneableNode GetSeaGreen()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // SeaGreen key test.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.SeaGreen);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.SeaGreen] as CloneableNode);
            }
            // A null node triggers creation.
            bool missing = node == null;
            if (missing)
            {
                // Creates SeaGreen.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.SeaGreen);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Exits the monitor.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// SeaShell accessor, lazily filled.
    /// </summary>
    public static CloneableNode GetSeaShell()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Checks for SeaShell.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.SeaShell);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.SeaShell] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // SeaShell miss path.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.SeaShell);
            }
            result = node;
        }
        finally
        {
            // Flag copy for the release check.
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Sienna getter. Once built, its style stays in the cache.
    /// </summary>
    public static CloneableNode GetSienna()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Exclusive access for Sienna.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Sienna);
            if (found)
            {
                // The stored Sienna node.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Sienna] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates Sienna.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Sienna);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The shared Sienna object.
        return result;
    }

    /// <summary>
    /// Silver accessor, built once and shared.
    /// </summary>
    public static CloneableNode GetSilver()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Silver lookup.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Silver);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Silver] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds and stores Silver.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Silver);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Releases the lock.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// SkyBlue getter, separate from DeepSkyBlue and LightSkyBlue.
    /// </summary>
    public static CloneableNode GetSkyBlue()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Cache lock for SkyBlue.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.SkyBlue);
            if (found)
            {
                // Narrows the SkyBlue value.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.SkyBlue] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates SkyBlue.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.SkyBlue);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The SkyBlue node.
        return result;
    }

    /// <summary>
    /// SlateBlue accessor. Requesting DarkSlateBlue or MediumSlateBlue does not fill this entry.
    /// </summary>
    public static CloneableNode GetSlateBlue()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // SlateBlue key check.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.SlateBlue);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.SlateBlue] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // SlateBlue miss path.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.SlateBlue);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The shared SlateBlue node.
        return result;
    }

    /// <summary>
    /// SlateGray getter, independent of the other slate grays.
    /// </summary>
    public static CloneableNode GetSlateGray()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Takes the monitor.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.SlateGray);
            if (found)
            {
                // The stored SlateGray node.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.SlateGray] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds and stores SlateGray.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.SlateGray);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Exits the monitor.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Snow accessor, built lazily.
    /// </summary>
    public static CloneableNode GetSnow()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Checks for Snow.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Snow);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Snow] as CloneableNode);
            }
            // True when Snow has no usable entry yet.
            bool missing = node == null;
            if (missing)
            {
                // Creates Snow.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Snow);
            }
            result = node;
        }
        finally
        {
            // Records whether Enter succeeded.
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// SpringGreen getter, separate from MediumSpringGreen.
    /// </summary>
    public static CloneableNode GetSpringGreen()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Exclusive access for SpringGreen.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.SpringGreen);
            if (found)
            {
                // Narrows the stored SpringGreen value.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.SpringGreen] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds and stores SpringGreen.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.SpringGreen);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The SpringGreen node.
        return result;
    }

    /// <summary>
    /// SteelBlue accessor, apart from LightSteelBlue.
    /// </summary>
    public static CloneableNode GetSteelBlue()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // SteelBlue lookup.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.SteelBlue);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.SteelBlue] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates SteelBlue.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.SteelBlue);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Releases the lock.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Tan getter. Every call after the first returns the cached object.
    /// </summary>
    public static CloneableNode GetTan()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Cache lock for Tan.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Tan);
            if (found)
            {
                // The stored Tan node.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Tan] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Tan miss path.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Tan);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The shared Tan node.
        return result;
    }

    /// <summary>
    /// Teal accessor, built on first request.
    /// </summary>
    public static CloneableNode GetTeal()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Teal key test.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Teal);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Teal] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds and stores Teal.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Teal);
            }
            result = node;
        }
        finally
        {
            // Flag copy guarding Exit.
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Thistle getter, lazily created.
    /// </summary>
    public static CloneableNode GetThistle()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Takes the monitor.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Thistle);
            if (found)
            {
                // Narrows the Thistle value.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Thistle] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates Thistle.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Thistle);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The Thistle node.
        return result;
    }

    /// <summary>
    /// Tomato accessor. Concurrent first calls still produce a single Tomato style.
    /// </summary>
    public static CloneableNode GetTomato()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Checks for Tomato.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Tomato);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Tomato] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds and stores Tomato.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Tomato);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Exits the monitor.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Transparent getter. The colour comes from System.Drawing's Transparent known colour, and the
    /// style built from it is cached like any other.
    /// </summary>
    public static CloneableNode GetTransparent()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Exclusive access for the Transparent lookup.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Transparent);
            if (found)
            {
                // The stored Transparent node.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Transparent] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates the Transparent style and stores it under its own key.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Transparent);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The shared Transparent object.
        return result;
    }

    /// <summary>
    /// Turquoise accessor, separate from the other turquoise members.
    /// </summary>
    public static CloneableNode GetTurquoise()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Turquoise lookup.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Turquoise);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Turquoise] as CloneableNode);
            }
            // Null means Turquoise must be built.
            bool missing = node == null;
            if (missing)
            {
                // Creates Turquoise.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Turquoise);
            }
            result = node;
        }
        finally
        {
            // Records whether the lock was taken.
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Violet getter, independent of BlueViolet and DarkViolet.
    /// </summary>
    public static CloneableNode GetViolet()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Cache lock for Violet.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Violet);
            if (found)
            {
                // Narrows the Violet value.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Violet] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds and stores Violet.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Violet);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The Violet node.
        return result;
    }

    /// <summary>
    /// Wheat accessor, built once on demand.
    /// </summary>
    public static CloneableNode GetWheat()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Wheat key check.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Wheat);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Wheat] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Wheat miss path.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Wheat);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Releases the lock.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// White getter. White and WhiteSmoke are separate entries.
    /// </summary>
    public static CloneableNode GetWhite()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Takes the monitor.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.White);
            if (found)
            {
                // The stored White node.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.White] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates White.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.White);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The shared White object.
        return result;
    }

    /// <summary>
    /// WhiteSmoke accessor. Caching White does not satisfy this lookup.
    /// </summary>
    public static CloneableNode GetWhiteSmoke()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // Checks for WhiteSmoke.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.WhiteSmoke);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.WhiteSmoke] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Builds and stores WhiteSmoke.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.WhiteSmoke);
            }
            result = node;
        }
        finally
        {
            // Flag copy for the release check.
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        return result;
    }

    /// <summary>
    /// Yellow getter, separate from LightYellow, GreenYellow and YellowGreen.
    /// </summary>
    public static CloneableNode GetYellow()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            // Exclusive access for Yellow.
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.Yellow);
            if (found)
            {
                // Narrows the Yellow value.
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.Yellow] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Yellow miss path.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.Yellow);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The Yellow node.
        return result;
    }

    /// <summary>
    /// YellowGreen accessor. Despite the similar name, its key differs from GreenYellow's, so each
    /// gets its own style.
    /// </summary>
    public static CloneableNode GetYellowGreen()
    {
        global::System.Collections.Generic.Dictionary<object, object> dictionary = global::ColorBrushCache.cache;
        bool lockTaken = false;
        CloneableNode result;
        try
        {
            global::System.Threading.Monitor.Enter(dictionary, ref lockTaken);
            CloneableNode node = null;
            // YellowGreen lookup.
            bool found = global::ColorBrushCache.cache.ContainsKey(global::System.Drawing.KnownColor.YellowGreen);
            if (found)
            {
                node = (global::ColorBrushCache.cache[global::System.Drawing.KnownColor.YellowGreen] as CloneableNode);
            }
            bool missing = node == null;
            if (missing)
            {
                // Creates and stores YellowGreen.
                node = global::ColorBrushCache.CreateStyle(global::System.Drawing.KnownColor.YellowGreen);
            }
            result = node;
        }
        finally
        {
            bool locked = lockTaken;
            if (locked)
            {
                // Exits the monitor.
                global::System.Threading.Monitor.Exit(dictionary);
            }
        }
        // The shared YellowGreen node.
        return result;
    }

    /// <summary>
    /// Builds the style for one known colour and records it in the cache under that colour's key.
    /// It takes no lock of its own; every caller holds the monitor on the cache while calling it,
    /// and that is what keeps the dictionary write from racing other readers and writers.
    /// </summary>
    private static CloneableNode CreateStyle(global::System.Drawing.KnownColor knownColor)
    {
        // Turns the enum member into a System.Drawing Color for that known colour. The colour's
        // value comes from the library's own definition and is not computed here.
        global::System.Drawing.Color color = global::System.Drawing.Color.FromKnownColor(knownColor);
        // Wraps the Color in a DeviceColor and then a ColorStyle, passing true as the second
        // argument. The result is typed as CloneableNode, so ColorStyle must be assignable to it
        // for this line to compile.
        CloneableNode node = new global::ColorStyle(new global::DeviceColor(color), true);
        // The indexer assignment adds the key or replaces an existing value, so it never throws on
        // a duplicate key; a getter that found an unusable entry has it overwritten here. The key
        // is boxed, matching the boxed keys the getters look up.
        global::ColorBrushCache.cache[knownColor] = node;
        // Returns the object just stored, so the caller's result and the cache entry are the same
        // reference.
        return node;
    }
}
