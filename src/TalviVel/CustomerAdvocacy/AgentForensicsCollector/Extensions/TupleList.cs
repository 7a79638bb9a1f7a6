/*
 * A List of two-item tuples whose Add(item1, item2) overload lets collection initializers write
 * plain pairs.
 */
using System;
using System.Collections.Generic;

namespace TalviVel.CustomerAdvocacy.AgentForensicsCollector.Extensions
{
    public class TupleList<T1, T2> : List<Tuple<T1, T2>>
    {
        public void Add(T1 item1, T2 item2)
        {
            Add(new Tuple<T1, T2>(item1, item2));
        }

    }
}
