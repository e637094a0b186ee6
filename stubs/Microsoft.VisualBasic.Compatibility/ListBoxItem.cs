// Stand-in for Visual Basic 6's compatibility library (Microsoft.VisualBasic.Compatibility), which
// Mono does not have: only what the suite calls. ListBoxItem is a list or combo box item with the
// text it shows and the number (VB6 ItemData) it carries.
namespace Microsoft.VisualBasic.Compatibility.VB6
{
    public class ListBoxItem
    {
        public ListBoxItem(string ItemString, int ItemData)
        {
            this.ItemString = ItemString;
            this.ItemData = ItemData;
        }

        public string ItemString { get; set; }

        public int ItemData { get; set; }

        public override string ToString()
        {
            return ItemString;
        }
    }
}
