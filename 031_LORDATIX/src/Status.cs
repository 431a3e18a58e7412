/*
 * Nests a ready flag on a stack seeded with true. Each false pushes a level and each true pops
 * one, but the seed is never popped, so Ready is true again only after every false has been
 * matched by a true.
 */
using System.Collections.Generic;

namespace LORDATIX;

public class Status
{
    private readonly Stack<bool> moReady = new Stack<bool>(new[] { true });

    public bool Ready
    {
        get => moReady.Peek();
        set
        {
            if (value)
            {
                if (moReady.Peek()) return;
                moReady.Pop();
            }
            else
            {
                moReady.Push(false);
            }
        }
    }
}
