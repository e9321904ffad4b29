/*
 * Unit tests for core helpers that need no database or window: bracketing object names, splitting
 * the output stream into numbered files, formatting script literals, encrypting strings to Base64
 * and back, building connection strings, and capitalising text. Each test checks inputs against
 * exact expected outputs, and the stream test works in its own temporary folder.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Data.SqlClient;
using Bririvo.Core.Sql;
using Bririvo.Utilities;
using SQLDumper.Core;
using SQLDumper.Core.Commons;
using SQLDumper.Core.Flush;
using Xunit;

namespace SQLDumper.Tests
{
    public class CoreTests
    {
        [Fact]
        public void SetBracketsBracketsOnlyNamesThatNeedIt()
        {
            // Brackets go only on name parts that need them (a space or a leading digit); passing
            // true brackets every part, and UnsetBrackets strips them again.
            Assert.Equal("dbo.Orders", Filter.SetBrackets("dbo.Orders", false));
            Assert.Equal("dbo.[Order Lines]", Filter.SetBrackets("dbo.Order Lines", false));
            Assert.Equal("[dbo].[Orders]", Filter.SetBrackets("dbo.Orders", true));
            Assert.Equal("[1st]", Filter.SetBrackets("1st", false));
            Assert.Equal("dbo.Order Lines", Filter.UnsetBrackets("[dbo].[Order Lines]"));
        }

        [Fact]
        public void OutputStreamSplitsIntoNumberedPartsAtTheKilobyteLimit()
        {
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            var stream = new OutputStream { EncodingType = Encoding.UTF8, FileSizeType = Types.SizeType.KiloBytes };
            // A limit of 1 in kilobytes means 1024 characters per file, as the comment below works
            // out.
            stream.MaxFileSize = 1;
            stream.FileNameInUse = Path.Combine(dir, "dump");
            stream.Header = "H\n";
            // Each statement is 340 characters with its newline.
            string statement = new string('x', 339) + "\n";
            for (int i = 0; i < 5; i++)
            {
                stream.Write(statement);
            }
            stream.Close();

            // 2 + 3 * 340 = 1022 characters stay under 1024 in the first file.
            Assert.Equal(new[] { "dump.01.sql", "dump.sql" }, Directory.GetFiles(dir).Select(Path.GetFileName).OrderBy(n => n).ToArray());
            string first = File.ReadAllText(Path.Combine(dir, "dump.sql"));
            Assert.Equal("H\n" + string.Concat(Enumerable.Repeat(statement, 3)), first);
            Assert.Equal(statement + statement, File.ReadAllText(Path.Combine(dir, "dump.01.sql")));

            // Closed twice, then written again: the last part goes on.
            stream.Close();
            stream.Write(statement);
            stream.Close();
            // The first Close leaves the stream reusable; the new statement goes on dump.01.sql,
            // making 1020 characters, still under the limit.
            Assert.Equal(statement + statement + statement, File.ReadAllText(Path.Combine(dir, "dump.01.sql")));
            Directory.Delete(dir, true);
        }

        [Fact]
        public void FormatWritesScriptLiterals()
        {
            var date = new DateTime(2024, 1, 2, 3, 4, 5, 600);
            // 600 ms is written as ".6"; passing true keeps only the date.
            Assert.Equal("20240102 03:04:05.6", Format.Date(date, false));
            Assert.Equal("20240102", Format.Date(date, true));
            // A time literal starts with a space.
            Assert.Equal(" 01:02:03", Format.Time(new TimeSpan(1, 2, 3)));
            // The offset is written with its sign, hours and minutes after the time.
            Assert.Equal("20240102 03:04:05 +05:30", Format.DateTimeOffset(new DateTimeOffset(2024, 1, 2, 3, 4, 5, new TimeSpan(5, 30, 0)), false));
            Assert.Equal("20240102 03:04:05 -02:00", Format.DateTimeOffset(new DateTimeOffset(2024, 1, 2, 3, 4, 5, new TimeSpan(-2, 0, 0)), false));
        }

        [Fact]
        public void Encryption64DecryptsWhatItEncrypted()
        {
            var crypto = new Encryption64();
            // Encrypting changes the text, and decrypting with the same key gives back the
            // original, accents and quote included.
            string secret = crypto.EncryptToBase64String("pässword'1", "k3y-of-eight");
            Assert.NotEqual("pässword'1", secret);
            Assert.Equal("pässword'1", crypto.DecryptFromBase64String(secret, "k3y-of-eight"));
            // Text that is not valid Base64 raises FormatException, and a five-character key
            // raises ArgumentOutOfRangeException.
            Assert.Throws<FormatException>(() => crypto.DecryptFromBase64String("not base64", "k3y-of-eight"));
            Assert.Throws<ArgumentOutOfRangeException>(() => crypto.EncryptToBase64String("pässword'1", "short"));
        }

        [Fact]
        public void BuildConnectionStringKeepsAPasswordWithSeparatorsWhole()
        {
            // Parsing the built string must give back a password holding ';' and '=' whole, so
            // those characters cannot end up splitting it into extra keys.
            var parsed = new SqlConnectionStringBuilder(Connect.BuildConnectionString(Bririvo.Core.Types.AuthenticationMethod.SQLServer, "127.0.0.1,14330", "sa", "pa;ss=1", "Sample"));
            Assert.Equal("pa;ss=1", parsed.Password);
            Assert.Equal("Sample", parsed.InitialCatalog);
        }

        [Fact]
        public void CapitalizeUppercasesEachWordAndLeavesBlankTextEmpty()
        {
            // Each word after a space or slash gets an upper-case first letter and lower-case
            // rest; text that is only blanks becomes empty.
            Assert.Equal("Order Lines/Items", StringHelper.Capitalize("order LINES/items", System.Globalization.CultureInfo.InvariantCulture));
            Assert.Equal(string.Empty, StringHelper.Capitalize("   "));
        }
    }
}
