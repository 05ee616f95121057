// Stand-in for DevExpress WinForms (DevExpress.XtraEditors): each editor is its System.Windows.Forms twin
// (TextEdit -> TextBox, ComboBoxEdit -> ComboBox, ...) with the DevExpress members the VB code calls.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors
{
    public enum ImageLocation { Default, TopCenter, MiddleCenter, MiddleLeft, MiddleRight }
    public enum ImageAlignToText { None, TopCenter }
    public enum Alignment { Default, Center }

    public class FormIconOptions
    {
        private readonly Form _form;
        internal FormIconOptions(Form form) { _form = form; }
        public Icon Icon { get => _form.Icon; set => _form.Icon = value; }
    }

    public class XtraForm : Form
    {
        public XtraForm()
        {
            Appearance = new AppearanceObject(this);
            IconOptions = new FormIconOptions(this);
        }

        public AppearanceObject Appearance { get; }
        public FormIconOptions IconOptions { get; }
        /// <summary>
        /// LookAndFeel here only stores a Style that nothing reads, so the form keeps the Windows
        /// Forms look, whereas DevExpress paints the form by it.
        /// </summary>
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
    }

    public class SimpleButtonImageOptions
    {
        private readonly Button _botao;
        private ImageLocation _location;
        internal SimpleButtonImageOptions(Button botao) { _botao = botao; }

        public Image Image { get => _botao.Image; set => _botao.Image = value; }
        public SvgImageColorizationMode SvgImageColorizationMode { get; set; }

        public ImageLocation Location
        {
            get => _location;
            set
            {
                _location = value;
                switch (value)
                {
                    case ImageLocation.MiddleLeft: _botao.TextImageRelation = TextImageRelation.ImageBeforeText; break;
                    case ImageLocation.MiddleRight: _botao.TextImageRelation = TextImageRelation.TextBeforeImage; break;
                    case ImageLocation.TopCenter: _botao.TextImageRelation = TextImageRelation.ImageAboveText; break;
                    default: _botao.TextImageRelation = TextImageRelation.Overlay; _botao.ImageAlign = ContentAlignment.MiddleCenter; break;
                }
            }
        }
    }

    public class SimpleButton : Button
    {
        public SimpleButton()
        {
            Appearance = new AppearanceObject(this);
            ImageOptions = new SimpleButtonImageOptions(this);
        }

        public AppearanceObject Appearance { get; }
        public SimpleButtonImageOptions ImageOptions { get; }
    }

    public class LabelControl : Label
    {
        public LabelControl()
        {
            AutoSize = true;
            Appearance = new AppearanceObject(this);
        }

        public AppearanceObject Appearance { get; }
        public ImageAlignToText ImageAlignToText { get; set; }
    }

    /// <summary>A label drawn as a link; its Click is the link's.</summary>
    public class HyperlinkLabelControl : LabelControl
    {
        public HyperlinkLabelControl()
        {
            ForeColor = Color.Blue;
            Cursor = Cursors.Hand;
            Font = new Font(Font, FontStyle.Underline);
        }
    }

    public class TextEdit : TextBox
    {
        public TextEdit() { Properties = new RepositoryItemTextEdit(this); }

        public RepositoryItemTextEdit Properties { get; }

        /// <summary>
        /// EditValue here is always the Text string: a number set comes back as its text and null
        /// comes back as an empty string, whereas DevExpress returns the object that was assigned.
        /// </summary>
        public object EditValue { get => Text; set => Text = value?.ToString() ?? string.Empty; }
    }

    public class ComboBoxEdit : ComboBox
    {
        public ComboBoxEdit() { Properties = new RepositoryItemComboBox(this); }

        public RepositoryItemComboBox Properties { get; }

        /// <summary>The selected item, or the typed text when nothing is selected.</summary>
        public object EditValue => SelectedItem ?? (string.IsNullOrEmpty(Text) ? null : Text);
    }

    public class CheckEdit : CheckBox
    {
        public CheckEdit() { Properties = new RepositoryItemCheckEdit(this); }

        public RepositoryItemCheckEdit Properties { get; }
    }

    public class PanelControl : Panel, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class PictureEdit : PictureBox
    {
        public PictureEdit() { Properties = new RepositoryItemPictureEdit(this); }

        public RepositoryItemPictureEdit Properties { get; }

        public object EditValue { get => Image; set => Image = value as Image; }
    }

    public class ProgressBarControl : ProgressBar
    {
        public object EditValue { get => Value; set => Value = Convert.ToInt32(value); }
    }

    /// <summary>A line through the middle of the control, horizontal or vertical.</summary>
    public class SeparatorControl : Control
    {
        public SeparatorControl() { SetStyle(ControlStyles.ResizeRedraw, true); }

        public Orientation LineOrientation { get; set; }
        /// <summary>
        /// LineAlignment is stored, but OnPaint ignores it and always draws through the middle,
        /// whereas DevExpress uses it to place the line.
        /// </summary>
        public Alignment LineAlignment { get; set; }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (LineOrientation == Orientation.Horizontal)
                e.Graphics.DrawLine(SystemPens.ControlDark, 0, Height / 2, Width, Height / 2);
            else
                e.Graphics.DrawLine(SystemPens.ControlDark, Width / 2, 0, Width / 2, Height);
        }
    }
}

namespace DevExpress.XtraEditors.Controls
{
    public enum ButtonPredefines { Combo }
    public enum BorderStyles { Default, NoBorder }
    public enum CameraMenuItemVisibility { Auto }
    public enum PictureSizeMode { Clip, Stretch }

    /// <summary>The combo's drop-down button, which the ComboBox draws itself.</summary>
    public class EditorButton
    {
        public EditorButton(ButtonPredefines kind) { }
    }

    public class EditorButtonCollection : System.Collections.ObjectModel.Collection<EditorButton>
    {
        public void AddRange(EditorButton[] botoes) { foreach (var botao in botoes) Add(botao); }
    }
}

namespace DevExpress.XtraEditors.Repository
{
    /// <summary>The "Properties" object of an editor.</summary>
    public class RepositoryItem : ISupportInitialize
    {
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class RepositoryItemTextEdit : RepositoryItem
    {
        private readonly TextBox _dono;
        internal RepositoryItemTextEdit(TextBox dono) { _dono = dono; }

        /// <summary>
        /// A length of 0 or less becomes the Windows Forms default of 32767 characters, so such a
        /// field is capped, whereas in DevExpress 0 means no limit.
        /// </summary>
        public int MaxLength { get => _dono.MaxLength; set => _dono.MaxLength = value > 0 ? value : 32767; }
        public bool UseSystemPasswordChar { get => _dono.UseSystemPasswordChar; set => _dono.UseSystemPasswordChar = value; }
    }

    public class RepositoryItemComboBox : RepositoryItem
    {
        private readonly ComboBox _dono;
        internal RepositoryItemComboBox(ComboBox dono) { _dono = dono; }

        public ComboBox.ObjectCollection Items => _dono.Items;
        public EditorButtonCollection Buttons { get; } = new EditorButtonCollection();
    }

    public class RepositoryItemCheckEdit : RepositoryItem
    {
        private readonly CheckBox _dono;
        internal RepositoryItemCheckEdit(CheckBox dono) { _dono = dono; }

        public string Caption { get => _dono.Text; set => _dono.Text = value; }
    }

    public class RepositoryItemPictureEdit : RepositoryItem
    {
        private readonly PictureBox _dono;
        private BorderStyles _borderStyle;
        private PictureSizeMode _sizeMode;

        internal RepositoryItemPictureEdit(PictureBox dono)
        {
            _dono = dono;
            Appearance = new AppearanceObject(dono);
        }

        public AppearanceObject Appearance { get; }
        /// <summary>
        /// These three appearances, the scroll and zoom switches and the camera item are kept but
        /// never applied to the PictureBox, whereas DevExpress uses them when drawing the editor.
        /// </summary>
        public AppearanceObject AppearanceDisabled { get; } = new AppearanceObject();
        public AppearanceObject AppearanceFocused { get; } = new AppearanceObject();
        public AppearanceObject AppearanceReadOnly { get; } = new AppearanceObject();
        public DefaultBoolean AllowScrollOnMouseWheel { get; set; }
        public DefaultBoolean AllowZoom { get; set; }
        public CameraMenuItemVisibility ShowCameraMenuItem { get; set; }

        public BorderStyles BorderStyle
        {
            get => _borderStyle;
            set { _borderStyle = value; _dono.BorderStyle = value == BorderStyles.NoBorder ? System.Windows.Forms.BorderStyle.None : System.Windows.Forms.BorderStyle.FixedSingle; }
        }

        public PictureSizeMode SizeMode
        {
            get => _sizeMode;
            set
            {
                _sizeMode = value;
                _dono.SizeMode = value == PictureSizeMode.Stretch ? PictureBoxSizeMode.StretchImage : PictureBoxSizeMode.Normal;
            }
        }
    }
}
