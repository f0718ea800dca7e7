/*
 * Shuffles a list in place by Fisher–Yates: from the end down, each slot swaps with a random index
 * at or below it.
 */
using System.Collections.Generic;

static class MyExtensions
{
    public static void Shuffle<T>(this IList<T> list)
    {
        int n = list.Count;
        while (n > 1)
        {
            n--;
            int k = ThreadSafeRandom.ThisThreadsRandom.Next(n + 1);
            var value = list[k];
            list[k] = list[n];
            list[n] = value;
        }
    }

}
