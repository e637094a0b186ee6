// Stand-in for the interop assembly of the VBA type library: the VBA Collection interfaces and
// their coclass, as a plain managed class over Visual Basic's Collection.
using System.Collections;
using System.Runtime.InteropServices;

namespace Galtarix.VBA.Interop
{
    public interface _Collection : IEnumerable
    {
        object Item(ref object Index);
        void Add(ref object Item, [Optional, DefaultParameterValue(null)] ref object Key,
                 [Optional, DefaultParameterValue(null)] ref object Before, [Optional, DefaultParameterValue(null)] ref object After);
        int Count();
        void Remove(ref object Index);
        new IEnumerator GetEnumerator();
    }

    [CoClass(typeof(CollectionClass))]
    public interface Collection : _Collection
    {
    }

    public class CollectionClass : Collection
    {
        private readonly Microsoft.VisualBasic.Collection m_oCollection = new Microsoft.VisualBasic.Collection();

        public object Item(ref object Index)
        {
            return m_oCollection[Index];
        }

        /// <summary>Key, Before and After may be null or Missing (left out).</summary>
        public void Add(ref object Item, [Optional, DefaultParameterValue(null)] ref object Key,
                        [Optional, DefaultParameterValue(null)] ref object Before, [Optional, DefaultParameterValue(null)] ref object After)
        {
            m_oCollection.Add(Item, Key is string ? (string)Key : null,
                              Before is System.Reflection.Missing ? null : Before,
                              After is System.Reflection.Missing ? null : After);
        }

        public int Count()
        {
            return m_oCollection.Count;
        }

        public void Remove(ref object Index)
        {
            if (Index is string) m_oCollection.Remove((string)Index);
            else m_oCollection.Remove(System.Convert.ToInt32(Index));
        }

        public IEnumerator GetEnumerator()
        {
            return m_oCollection.GetEnumerator();
        }
    }
}
