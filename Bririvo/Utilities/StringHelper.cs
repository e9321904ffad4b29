namespace Bririvo.Utilities
{
    using System;
    using System.Globalization;
    using System.Text;
    using System.Text.RegularExpressions;
    using System.Threading;

    public sealed class StringHelper
    {
        private StringHelper()
        {
        }

        /// <summary>
        /// Capitaliza string de acordo com a cultura do thread atual
        /// </summary>
        /// <param name="words"></param>
        /// <returns></returns>
        public static string Capitalize(string words)
        {
            return Capitalize(words, Thread.CurrentThread.CurrentCulture);
        }

        /// <summary>
        /// Capitaliza string
        /// </summary>
        /// <param name="words"></param>
        /// <returns></returns>
        public static string Capitalize(string words, CultureInfo ci)
        {
            if (words.Trim().Length == 0)
            {
                return string.Empty;
            }

            StringBuilder result = new StringBuilder(words.Trim().ToLower(ci));
            result[0] = char.ToUpper(result[0], ci);

            for (int i = 1; i < result.Length; i++)
            {
                if (char.IsWhiteSpace(result[i]) || result[i].ToString().Equals("/"))
                {
                    i++;

                    if (i < result.Length && !char.IsWhiteSpace(result[i]) && !result[i].ToString().Equals("/"))
                    {
                        result[i] = char.ToUpper(result[i], ci);
                    }
                }
            }

            return result.ToString();
        }

        /// <summary>
        /// Buscar string em outra
        /// </summary>
        /// <param name="checkValue">valor</param>
        /// <param name="value">string a ser encontrada</param>
        /// <returns></returns>
        public static bool IsInString(string checkValue, string value)
        {
            return (!string.IsNullOrEmpty(value)) && (checkValue.IndexOf(value, StringComparison.CurrentCultureIgnoreCase) >= 0);
        }

        /// <summary>
        /// Determina se o valor é numérico ou não
        /// </summary>
        /// <param name="text">valor</param>
        /// <returns></returns>
        public static bool IsNumeric(object text)
        {
            if (text == null) { text = string.Empty; }
            string separator = Thread.CurrentThread.CurrentUICulture.NumberFormat.NumberDecimalSeparator;

            string Pattern = @"^\d+(\" + separator + @"\d+)?$";
            return System.Text.RegularExpressions.Regex.IsMatch(text.ToString(), Pattern);
        }

        /// <summary>
        /// Retira do valor o tamanho da string nele contido
        /// </summary>
        /// <param name="value"></param>
        /// <param name="length"></param>
        /// <returns></returns>
        public static string ReduceValue(string value, int length)
        {
            if (!string.IsNullOrEmpty(value))
            {
                return value.Substring(0, value.Length - length);
            }

            return string.Empty;
        }

        /// <summary>
        /// Preenche uma string até atingir um tamanho específico para a direita
        /// </summary>
        /// <param name="sourceValue"></param>
        /// <param name="width"></param>
        /// <param name="paddingValue"></param>
        /// <returns></returns>
        public static string AppendToRight(string sourceValue, int width, string paddingValue)
        {
            StringBuilder result = new StringBuilder(sourceValue);
            for (int i = 0; i < width; i++)
            {
                result.Append(paddingValue);
            }

            return result.ToString();
        }

        /// <summary>
        /// Preenche uma string até atingir um tamanho específico para a esquerda
        /// </summary>
        /// <param name="sourceValue"></param>
        /// <param name="width"></param>
        /// <param name="paddingValue"></param>
        /// <returns></returns>
        public static string AppendToLeft(string sourceValue, int width, string paddingValue)
        {
            StringBuilder result = new StringBuilder();
            for (int i = 0; i < width; i++)
            {
                result.Append(paddingValue);
            }

            return result.ToString() + sourceValue;
        }

        /// <summary>
        /// Preenche uma string até atingir um tamanho específico para a esquerda
        /// </summary>
        /// <param name="sourceValue"></param>
        /// <param name="width"></param>
        /// <param name="paddingValue"></param>
        /// <returns></returns>
        public static string PadLeft(string sourceValue, int width, string paddingValue)
        {
            StringBuilder result = new StringBuilder();

            for (int i = 0; i < width - sourceValue.Length; i++)
            {
                result.Append(paddingValue);
            }

            return result.ToString() + sourceValue;
        }

        /// <summary>
        /// Preenche uma string até atingir um tamanho específico para a direita
        /// </summary>
        /// <param name="sourceValue"></param>
        /// <param name="width"></param>
        /// <param name="paddingValue"></param>
        /// <returns></returns>
        public static string PadRight(string sourceValue, int width, string paddingValue)
        {
            StringBuilder result = new StringBuilder(sourceValue);
            for (int i = 0; i < width - sourceValue.Length; i++)
            {
                result.Append(paddingValue);
            }

            return result.ToString();
        }

        /// <summary>
        /// Traduz para html
        /// </summary>
        /// <param name="content"></param>
        /// <returns></returns>
        public static string Translate(string content)
        {
            StringBuilder sb = new StringBuilder();

            for (int i = 0; i < content.Length; i++)
            {
                if (content[i] > 127)
                {
                    sb.Append("&#" + (int)content[i] + ";");
                }
                else
                {
                    sb.Append(content[i]);
                }
            }

            return sb.ToString();
        }

        /// <summary>
        /// Determina se o valor é vazio ou não
        /// </summary>
        /// <param name="val">valor</param>
        /// <returns></returns>
        public static bool isEmpty(object val)
        {
            if (val != null && !val.ToString().Trim().Equals(string.Empty))
            {
                return false;
            }
            return true;
        }
    }
}
