/*
 * Strips diacritics and spaces from text.
 */
namespace PainelBririLix.Application.Helpers;

public static class TextoUtil
{
    public static string RemoverAcentos(string texto)
    {
        // Null or empty input is returned unchanged.
        if (string.IsNullOrEmpty(texto))
            return texto;

        var resultado = new System.Text.StringBuilder(texto.Length);
        // FormD splits an accented letter into a base letter plus a combining mark, so é becomes e
        // followed by a mark that the loop drops.
        var textoTraduzido = texto.Normalize(System.Text.NormalizationForm.FormD);

        for (int i = 0; i < textoTraduzido.Length; i++)
        {
            char c = textoTraduzido[i];
            var categoria = System.Globalization.CharUnicodeInfo.GetUnicodeCategory(c);

            if (categoria != System.Globalization.UnicodeCategory.NonSpacingMark)
                resultado.Append(c);
        }

        // Recomposes to FormC, then removes ordinary spaces, so "São Paulo" becomes "SaoPaulo".
        return resultado.ToString().Normalize(System.Text.NormalizationForm.FormC).Replace(" ", "");
    }
}
