namespace Bririvo.Utilities
{
    using System;
    using Bririvo.Utilities;

    /// <summary>
    /// Helper com funções para formatação de conversões de tipos básicos
    /// </summary>
    public class Format
    {
        /// <summary>
        /// Converte um valor em string
        /// </summary>
        /// <param name="value">valor</param>
        /// <returns></returns>
        public static string ToString(object value)
        {
            return Format.ToString(value, string.Empty);
        }

        /// <summary>
        /// Converte um valor em string
        /// </summary>
        /// <param name="value">valor</param>
        /// <param name="default_value">valor padrão</param>
        /// <returns></returns>
        public static string ToString(object value, string default_value)
        {
            if (!StringHelper.isEmpty(value))
            {
                return value.ToString().Trim();
            }

            return default_value;
        }

        /// <summary>
        /// Converte uma string obtida em documento XML em valor BOOLEANO
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public static bool ToXmlBoolean(object value)
        {
            return Format.ToXmlBoolean(value, false);
        }

        /// <summary>
        /// Converte uma string obtida em documento XML em valor BOOLEANO
        /// </summary>
        /// <param name="value"></param>
        /// <param name="default_value"></param>
        /// <returns></returns>
        public static bool ToXmlBoolean(object value, bool default_value)
        {
            if (!StringHelper.isEmpty(value))
            {
                if (value.ToString().Equals("-1") || value.ToString().Equals("1")) { return true; }
                else if (value.ToString().Equals("0")) { return false; }

                return default_value;
            }

            return default_value;
        }

        /// <summary>
        /// Converte uma string do tipo BIT em BOOLEANO
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public static bool ToBoolean(object value)
        {
            return Format.ToBoolean(value, false);
        }

        /// <summary>
        /// Converte uma string do tipo BIT em BOOLEANO
        /// </summary>
        /// <param name="value"></param>
        /// <param name="default_value"></param>
        /// <returns></returns>
        public static bool ToBoolean(object value, bool default_value)
        {
            if (!StringHelper.isEmpty(value))
            {
                if (value.ToString().Equals("1")) { return true; }
                return false;
            }

            return default_value;
        }

        /// <summary>
        /// Converte um valor para o tipo INT
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public static int ToInt(object value)
        {
            return Format.ToInt(value, 0);
        }

        /// <summary>
        /// Converte um valor para o tipo INT
        /// </summary>
        /// <param name="value"></param>
        /// <param name="default_value"></param>
        /// <returns></returns>
        public static int ToInt(object value, int default_value)
        {
            try
            {
                if (!StringHelper.isEmpty(value))
                {
                    return System.Convert.ToInt32(value);
                }

            }
            catch (Exception)
            {
                return default_value;
            }

            return default_value;
        }

        /// <summary>
        /// Converte uma data em string padrão para utilização em consultas sql
        /// </summary>
        /// <param name="ts">timespan</param>
        /// <returns></returns>
        public static string Time(System.TimeSpan ts)
        {
            return " " + Format.TimeOfDay(ts);
        }

        /// <summary>
        /// Converte uma data em string padrão para utilização em consultas sql
        /// </summary>
        /// <param name="date">datetime</param>
        /// <param name="ignoreTime"></param>
        /// <returns></returns>
        public static string Date(System.DateTime date, bool ignoreTime)
        {
            string strDate = date.Year.ToString() +
                StringHelper.PadLeft(date.Month.ToString(), 2, "0") +
                StringHelper.PadLeft(date.Day.ToString(), 2, "0");

            if (!ignoreTime)
            {
                strDate += " " + Format.TimeOfDay(date.TimeOfDay);
            }

            return strDate;
        }

        public static string DateTimeOffset(System.DateTimeOffset date, bool ignoreTime)
        {
            string strDate = date.Year.ToString() +
                StringHelper.PadLeft(date.Month.ToString(), 2, "0") +
                StringHelper.PadLeft(date.Day.ToString(), 2, "0");

            if (!ignoreTime)
            {
                string sign = date.Offset.TotalHours >= 0 ? "+" : "-";

                strDate += " " + 
                       date.TimeOfDay.ToString() + " " +
                       sign +
                       StringHelper.PadLeft(Math.Abs(date.Offset.Hours).ToString(), 2, "0") + ":" +
                       StringHelper.PadLeft(Math.Abs(date.Offset.Minutes).ToString(), 2, "0");
            }

            return strDate;
        }

        private static string TimeOfDay(TimeSpan time)
        {
            string valor = time.ToString();

            while (valor.Contains(".") && valor.LastIndexOf('0').Equals(valor.Length - 1))
            {
                valor = valor.Substring(0, valor.Length - 1);
            }

            if (!StringHelper.IsNumeric(valor.Substring(valor.Length - 1, 1)))
            {
                valor = valor.Substring(0, valor.Length - 1);
            }

            return valor;
        }
    }
}
