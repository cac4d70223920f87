/*
 * Holds an ordered list of CFunction objects in an untyped ArrayList, read and removed by
 * zero-based index.
 */
using System;
using System.Collections;
namespace BraveRel
{
    public class WELLATROUserFunctions
    {
        private ArrayList m_aUserFunctions;

        public WELLATROUserFunctions()
        {
            m_aUserFunctions = new ArrayList(0);
        }

        public int Count
        {
            get
            {
                return m_aUserFunctions.Count;
            }
        }

        public CFunction Item( int Index )
        {
            // The cast holds because Add takes only CFunction; an index outside 0 to Count-1
            // throws.
            return (CFunction)m_aUserFunctions[Index];
        }

        public void Add( CFunction UserFunction )
        {
            m_aUserFunctions.Add( UserFunction );
        }

        public void Remove( int Index )
        {
            // Later items shift down one place, so any index held past this one goes stale.
            m_aUserFunctions.RemoveAt( Index );
        }
    }
}
