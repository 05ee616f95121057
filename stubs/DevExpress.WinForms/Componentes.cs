// Stand-in for DevExpress WinForms (DevExpress.Utils.ImageCollection, DevExpress.Utils.Behaviors,
// DevExpress.XtraSplashScreen): the image list, behaviour manager and splash-screen manager the forms use.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Windows.Forms;

namespace DevExpress.Utils
{
    /// <summary>The images of an ImageCollection as a resource holds them: PNG bytes, base64 in a .resx.</summary>
    [TypeConverter(typeof(ImageCollectionStreamerConverter))]
    public class ImageCollectionStreamer
    {
        public ImageCollectionStreamer(IEnumerable<Image> imagens) { Imagens = new List<Image>(imagens); }
        public List<Image> Imagens { get; }
    }

    /// <summary>Reads an ImageCollectionStreamer from the base64 text of one or more PNG images, separated by ';'.</summary>
    public class ImageCollectionStreamerConverter : TypeConverter
    {
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType) =>
            sourceType == typeof(string) || base.CanConvertFrom(context, sourceType);

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            if (!(value is string texto)) return base.ConvertFrom(context, culture, value);
            var imagens = new List<Image>();
            foreach (var parte in texto.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
                imagens.Add(Image.FromStream(new MemoryStream(Convert.FromBase64String(parte.Trim()))));
            return new ImageCollectionStreamer(imagens);
        }
    }

    public class ImageCollectionImages : List<Image>
    {
        private readonly Dictionary<int, string> _nomes = new Dictionary<int, string>();
        public void SetKeyName(int index, string name) { _nomes[index] = name; }
    }

    public class ImageCollection : Component, ISupportInitialize
    {
        public ImageCollection(IContainer container) { container?.Add(this); }

        public ImageCollectionImages Images { get; } = new ImageCollectionImages();

        public ImageCollectionStreamer ImageStream
        {
            get => new ImageCollectionStreamer(Images);
            set { Images.Clear(); if (value != null) Images.AddRange(value.Imagens); }
        }

        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.Utils.Behaviors
{
    /// <summary>Holds no behaviours: the forms attach none.</summary>
    public class BehaviorManager : Component, ISupportInitialize
    {
        public BehaviorManager(IContainer container) { container?.Add(this); }
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraSplashScreen
{
    /// <summary>Base of a splash form: borderless, centred, not in the taskbar.</summary>
    public class SplashScreen : Form
    {
        public SplashScreen()
        {
            FormBorderStyle = FormBorderStyle.None;
            StartPosition = FormStartPosition.CenterScreen;
            ShowInTaskbar = false;
            TopMost = true;
        }
    }

    /// <summary>Shows one splash form at a time on the UI thread until CloseForm.</summary>
    public static class SplashScreenManager
    {
        private static Form _splash;

        public static void ShowForm(Form parentForm, Type splashFormType)
        {
            CloseForm();
            _splash = (Form)Activator.CreateInstance(splashFormType);
            _splash.Show();
            _splash.Refresh();
            Application.DoEvents();
        }

        public static void CloseForm()
        {
            if (_splash == null) return;
            _splash.Close();
            _splash.Dispose();
            _splash = null;
        }
    }
}
