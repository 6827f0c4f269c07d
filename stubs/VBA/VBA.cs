// Stand-in for the VBA type library: Collection, as dCollection.ReturnKeys returns it and VB's For Each
// enumerates it, see README.md.
using System.Collections;

namespace VBA
{
    public class Collection : IEnumerable
    {
        readonly ArrayList items = new ArrayList();
        public void Add(object Item) => items.Add(Item);
        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }
}
