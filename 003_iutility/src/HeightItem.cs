/*
 * Holds one text height entry: its label, value text and custom flag.
 */
namespace iutility
{
    public class HeightItem
    {
        public string DisplayMember { get; set; }
        public string ValueMember { get; set; }
        public bool IsCustom { get; set; }
    }
}
