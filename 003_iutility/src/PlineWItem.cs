/*
 * Holds one line width entry: label, value text, custom flag and lowercase Id.
 */
namespace iutility
{
    public class PlineWItem
    {
        public string DisplayMember { get; set; }
        public string ValueMember { get; set; }
        public bool IsCustom { get; set; }
        public string Id { get; set; }
    }
}
