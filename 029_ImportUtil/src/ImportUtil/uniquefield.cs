/*
 * Plain data holder that pairs an id and a name with a column position and a global flag, all set
 * by its single constructor.
 */
using System;

namespace ImportUtil
{
    class UniqueField
    {
        public int ColPos;
        public string Name;
        public int id;
        public bool Global;

        public UniqueField(int _id, String name, int colPos, bool global)
        {
            Name = name;
            ColPos = colPos;
            Global = global;
            id = _id;
        }
    }
}
