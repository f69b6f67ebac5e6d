// Replacement for the Janus edit controls, which are not to be had here: the members that the
// plug-in uses, handed on to a WinForms Button and ComboBox.
namespace Janus.Windows.EditControls
{
    using System.Drawing;
    using System.Windows.Forms;

    public enum ComboStyle
    {
        Combo,
        DropDownList
    }

    public class UIButton : Button
    {
        private readonly ToolTip toolTip = new ToolTip();
        private Size imageSize;

        /// <summary>The size at which the button's image is shown.</summary>
        public Size ImageSize
        {
            get { return imageSize; }
            set
            {
                imageSize = value;
                if (Image != null)
                {
                    // Setting ImageSize resamples the current Image once into a new bitmap, so an
                    // Image assigned afterwards keeps its own size; in Janus the size applies to
                    // whatever image the button draws.
                    Image = new Bitmap(Image, value);
                }
            }
        }

        public string ToolTipText
        {
            get { return toolTip.GetToolTip(this); }
            set { toolTip.SetToolTip(this, value); }
        }
    }

    public class UIComboBoxItem
    {
        public UIComboBoxItem(string text)
        {
            Text = text;
        }

        public string Text { get; private set; }

        public override string ToString()
        {
            return Text;
        }
    }

    public class UIComboBoxItemCollection
    {
        private readonly ComboBox.ObjectCollection items;

        internal UIComboBoxItemCollection(ComboBox.ObjectCollection items)
        {
            this.items = items;
        }

        public int Count
        {
            get { return items.Count; }
        }

        public UIComboBoxItem this[int index]
        {
            get { return (UIComboBoxItem)items[index]; }
        }

        public UIComboBoxItem Add(string text)
        {
            UIComboBoxItem item = new UIComboBoxItem(text);
            items.Add(item);
            return item;
        }

        public void Clear()
        {
            items.Clear();
        }
    }

    public class UIComboBox : ComboBox
    {
        public UIComboBox()
        {
            Items = new UIComboBoxItemCollection(base.Items);
        }

        public new UIComboBoxItemCollection Items { get; private set; }

        public new UIComboBoxItem SelectedItem
        {
            get { return (UIComboBoxItem)base.SelectedItem; }
        }

        public ComboStyle ComboStyle
        {
            get { return DropDownStyle == ComboBoxStyle.DropDownList ? ComboStyle.DropDownList : ComboStyle.Combo; }
            set { DropDownStyle = value == ComboStyle.DropDownList ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown; }
        }
    }
}
