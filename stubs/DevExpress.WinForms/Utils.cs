// Stand-in for DevExpress WinForms (DevExpress.Utils, DevExpress.LookAndFeel): the appearance objects,
// enums and components the VB forms set. Appearance values are forwarded to the System.Windows.Forms
// control that carries them.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.Utils
{
    public enum HorzAlignment { Default, Center }
    public enum VertAlignment { Default, Center }
    public enum DefaultBoolean { True, False }
    public enum SvgImageColorizationMode { Default, Full }

    public class AppearanceOptions
    {
        public bool UseBackColor { get; set; }
        public bool UseForeColor { get; set; }
        public bool UseBorderColor { get; set; }
        public bool UseTextOptions { get; set; }
    }

    public class TextOptions
    {
        private readonly Action _alterado;
        private HorzAlignment _hAlignment;
        private VertAlignment _vAlignment;

        internal TextOptions(Action alterado) { _alterado = alterado; }

        public HorzAlignment HAlignment { get => _hAlignment; set { _hAlignment = value; _alterado(); } }
        public VertAlignment VAlignment { get => _vAlignment; set { _vAlignment = value; _alterado(); } }
    }

    /// <summary>Colours and text alignment of a control; each value set goes to the control it belongs to.</summary>
    public class AppearanceObject
    {
        private readonly Control _dono;
        private Color _backColor = Color.Empty, _foreColor = Color.Empty;

        public AppearanceObject() : this(null) { }

        internal AppearanceObject(Control dono)
        {
            _dono = dono;
            TextOptions = new TextOptions(AplicarAlinhamento);
        }

        public AppearanceOptions Options { get; } = new AppearanceOptions();
        public TextOptions TextOptions { get; }
        public Color BorderColor { get; set; }

        public Color BackColor
        {
            get => _backColor;
            set { _backColor = value; if (_dono != null) _dono.BackColor = value; }
        }

        public Color ForeColor
        {
            get => _foreColor;
            set { _foreColor = value; if (_dono != null) _dono.ForeColor = value; }
        }

        private void AplicarAlinhamento()
        {
            // Only a Label owner gets the alignment; on a SimpleButton or other control the
            // TextOptions are stored but not shown, whereas DevExpress aligns their text too.
            if (!(_dono is Label label)) return;
            int coluna = TextOptions.HAlignment == HorzAlignment.Center ? 1 : 0;
            int linha = TextOptions.VAlignment == VertAlignment.Center ? 1 : 0;
            label.TextAlign = (ContentAlignment)(1 << (linha * 4 + coluna));
        }
    }
}

namespace DevExpress.LookAndFeel
{
    public enum LookAndFeelStyle { Skin, UltraFlat }

    public class UserLookAndFeel
    {
        public LookAndFeelStyle Style { get; set; }
    }
}
