/*
 * Holds one static, process-wide list of components and looks them up by Number or by CompType;
 * callers need no instance since both lookups are static.
 */
using System;
using System.Collections.Generic;

namespace BralaVia
{
    public class CompMger
    {

//tabla de componentes
        public static List<Component> CompsList = new List<Component>();

//metodos publicos

        public CompMger()
        {
        }

        /// <summary>
        /// Returns the first match, or null when none matches.
        /// </summary>
        public static Component Find(int iNr)
        {
                if (CompsList != null)
                    return CompsList.Find(item => item.Number == iNr);
                else
                    return null;
        }

        public static List<Component> FindAll(CompType iCompType)
        {
                if (CompsList != null)
                    return CompsList.FindAll(item => item.Type == iCompType);
                else
                    return null;
        }
     
    }
}
