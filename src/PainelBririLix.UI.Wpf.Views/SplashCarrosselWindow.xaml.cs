/*
 * Shows a splash window that cycles through the image files found in a "splash" folder next to the
 * application, three seconds each, crossfading between two image elements. A fast timer moves the
 * progress bar from elapsed time, and callers can push a higher floor percentage and a status
 * message through AtualizarProgresso. ConcluirAsync waits until the last image has had its full
 * slot, forces 100%, fades the window out, raises CarrosselConcluido and closes it.
 */
namespace PainelBririLix.UI.Wpf.Views;

using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Media.Animation;
using System.Windows.Threading;

public partial class SplashCarrosselWindow : Window
{
    private readonly List<string> _caminhos;
    private int _imagemAtual;
    private const int SegundosPorImagem = 3;

    /// <summary>
    /// Says which of ImgA and ImgB is the visible one, so each crossfade brings in the other
    /// element.
    /// </summary>
    private bool _imgAAtiva = true;
    private readonly DispatcherTimer _timerCarrossel = new() { Interval = TimeSpan.FromSeconds(SegundosPorImagem) };
    private readonly DispatcherTimer _timerProgresso = new() { Interval = TimeSpan.FromMilliseconds(16) };
    private readonly Stopwatch _stopwatch = new();
    private TimeSpan _duracaoTotal = TimeSpan.FromSeconds(10);
    private int _progressoMinimo;
    private bool _todasImagensExibidas;

    public event EventHandler? CarrosselConcluido;

    public SplashCarrosselWindow()
    {
        InitializeComponent();
        _caminhos = CarregarCaminhos();
        // With no images there is nothing to wait for, so ConcluirAsync can finish at once.
        _todasImagensExibidas = (_caminhos.Count == 0);

        // The expected duration matches the carousel, for example 3 images take 9 s; with no
        // images the 10 s default only paces the bar.
        if (_caminhos.Count > 0)
            _duracaoTotal = TimeSpan.FromSeconds(_caminhos.Count * SegundosPorImagem);

        Loaded += OnLoaded;
        _timerCarrossel.Tick += (_, _) => AvancarImagem();
        _timerProgresso.Tick += (_, _) => AtualizarProgressoAuto();
    }

    private static List<string> CarregarCaminhos()
    {
        string pasta = Path.Combine(AppContext.BaseDirectory, "splash");
        if (!Directory.Exists(pasta))
            return new List<string>();

        var lista = new List<string>();
        foreach (string ext in new[] { "*.png", "*.jpg", "*.jpeg", "*.bmp" })
            lista.AddRange(Directory.GetFiles(pasta, ext));

        // Sorting by name sets the display order across the four extension searches, so file names
        // control the sequence.
        lista.Sort(StringComparer.OrdinalIgnoreCase);
        return lista;
    }

    private void OnLoaded(object sender, RoutedEventArgs e)
    {
        FadeIn();
        BrandMark.Visibility = _caminhos.Count > 0
            ? Visibility.Collapsed
            : Visibility.Visible;

        if (_caminhos.Count > 0)
        {
            ExibirImagem(0);
            _timerCarrossel.Start();
        }

        _stopwatch.Start();
        _timerProgresso.Start();
    }

    public void AtualizarProgresso(int percentual, string mensagem)
    {
        // Callers may report from background threads, so the call is queued onto the window's
        // dispatcher before touching controls.
        if (!Dispatcher.CheckAccess())
        {
            Dispatcher.BeginInvoke(() => AtualizarProgresso(percentual, mensagem));
            return;
        }

        _progressoMinimo = Math.Clamp(percentual, 0, 100);
        TxtProgresso.Text = mensagem;
    }

    /// <summary>
    /// Touches controls and timers directly, so it must run on the window's dispatcher thread.
    /// </summary>
    public async Task ConcluirAsync()
    {
        while (!_todasImagensExibidas)
            await Task.Delay(50);

        _timerProgresso.Stop();
        _timerCarrossel.Stop();

        TxtProgresso.Text = "Pronto!";
        AtualizarBarra(100);

        await Task.Delay(500);
        await FadeOutAsync();

        CarrosselConcluido?.Invoke(this, EventArgs.Empty);
        Close();
    }

    private void AtualizarProgressoAuto()
    {
        // The elapsed-time share is scaled to 99, for example 4.5 s of 9 s gives 49; a reported
        // floor of 70 lifts it to 70, and 100 is only shown by ConcluirAsync.
        int pctCalculado = (int)Math.Min(_stopwatch.Elapsed.TotalSeconds / _duracaoTotal.TotalSeconds * 99, 99);
        int pct = Math.Max(pctCalculado, _progressoMinimo);
        pct = Math.Min(pct, 99);
        AtualizarBarra(pct);
    }

    private void AtualizarBarra(int percentual)
    {
        double fracao = Math.Clamp(percentual, 0, 100) / 100.0;
        // Before layout the parent has no width, so only the text changes.
        if (BarraProgresso.Parent is System.Windows.Controls.Border pai && pai.ActualWidth > 0)
            BarraProgresso.Width = pai.ActualWidth * fracao;

        TxtPorcentagem.Text = $"{percentual}%";
    }

    private void AvancarImagem()
    {
        if (_caminhos.Count == 0)
        {
            _todasImagensExibidas = true;
            return;
        }

        // The flag is set one tick after the last image appears, so it gets its full three
        // seconds: with 3 images, at 9 s.
        if (_imagemAtual >= _caminhos.Count - 1)
        {
            _timerCarrossel.Stop();
            _todasImagensExibidas = true;
            return;
        }

        _imagemAtual++;
        ExibirImagem(_imagemAtual);
    }

    private void ExibirImagem(int indice)
    {
        string caminho = _caminhos[indice];

        // Decoding runs on the thread pool; OnLoad reads the whole file and Freeze lets the bitmap
        // be used from the dispatcher thread.
        Task.Run(() =>
        {
            try
            {
                var bmp = new System.Windows.Media.Imaging.BitmapImage();
                bmp.BeginInit();
                bmp.UriSource = new Uri(caminho, UriKind.Absolute);
                bmp.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad;
                bmp.EndInit();
                bmp.Freeze();

                Dispatcher.BeginInvoke(() => CrossfadeImagem(bmp));
            }
            catch
            {
                // Ignora imagens corrompidas
            }
        });
    }

    private void CrossfadeImagem(System.Windows.Media.ImageSource img)
    {
        var novo = _imgAAtiva ? ImgB : ImgA;
        var atual = _imgAAtiva ? ImgA : ImgB;

        novo.Source = img;

        novo.BeginAnimation(UIElement.OpacityProperty,
            new DoubleAnimation(0, 1, TimeSpan.FromMilliseconds(600)));
        atual.BeginAnimation(UIElement.OpacityProperty,
            new DoubleAnimation(1, 0, TimeSpan.FromMilliseconds(600)));

        _imgAAtiva = !_imgAAtiva;
    }

    private void FadeIn()
    {
        BeginAnimation(UIElement.OpacityProperty,
            new DoubleAnimation(0, 1, TimeSpan.FromMilliseconds(400)));
    }

    private Task FadeOutAsync()
    {
        var tcs = new TaskCompletionSource();
        var anim = new DoubleAnimation(1, 0, TimeSpan.FromMilliseconds(300));
        // The returned task completes only when the fade-out animation ends.
        anim.Completed += (_, _) => tcs.TrySetResult();
        BeginAnimation(UIElement.OpacityProperty, anim);
        return tcs.Task;
    }
}
