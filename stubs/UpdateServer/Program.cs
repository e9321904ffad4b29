// Stand-in for the product's update web site (http://updates.example/). Serves files from a folder
// by URL path on 127.0.0.1:<port>. The programs reach it as an HTTP proxy
// (http_proxy=http://127.0.0.1:<port>), so the request line carries the absolute URL; its path
// names the file under the folder (http://updates.example/files/version.txt -> <folder>/files/version.txt).
// Usage: UpdateServer <port> <folder>
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;

namespace UpdateServer
{
    internal static class Program
    {
        private static string root;

        private static int Main(string[] args)
        {
            if (args.Length != 2)
            {
                Console.Error.WriteLine("usage: UpdateServer <port> <folder>");
                return 2;
            }
            int port = int.Parse(args[0]);
            root = Path.GetFullPath(args[1]);

            TcpListener listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine("listening on " + port);
            while (true)
            {
                TcpClient client = listener.AcceptTcpClient();
                Task.Run(() => Serve(client));
            }
        }

        private static void Serve(TcpClient client)
        {
            using (client)
            using (NetworkStream stream = client.GetStream())
            {
                try
                {
                    StreamReader reader = new StreamReader(stream, Encoding.ASCII);
                    string requestLine = reader.ReadLine();
                    // The headers are read and not used.
                    string header;
                    while (!string.IsNullOrEmpty(header = reader.ReadLine()))
                    {
                    }
                    string[] parts = (requestLine ?? string.Empty).Split(' ');
                    if (parts.Length < 2)
                    {
                        Reply(stream, "400 Bad Request", Encoding.ASCII.GetBytes("bad request"));
                        return;
                    }

                    // Absolute URL (proxy form) or plain path: only the path counts.
                    string path = Uri.UnescapeDataString(new Uri(new Uri("http://updates.example/"), parts[1]).AbsolutePath);
                    string file = Path.GetFullPath(Path.Combine(root, path.TrimStart('/')));
                    bool found = file.StartsWith(root.TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar, StringComparison.Ordinal)
                        && File.Exists(file);
                    if (found)
                    {
                        Reply(stream, "200 OK", File.ReadAllBytes(file));
                    }
                    else
                    {
                        Reply(stream, "404 Not Found", Encoding.ASCII.GetBytes("not found"));
                    }
                    Console.WriteLine(parts[0] + " " + parts[1] + " -> " + (found ? "200" : "404"));
                }
                catch (Exception ex) when (ex is IOException || ex is UriFormatException)
                {
                    Console.Error.WriteLine(ex.Message);
                }
            }
        }

        private static void Reply(NetworkStream stream, string status, byte[] body)
        {
            string head = "HTTP/1.1 " + status + "\r\n"
                + "Content-Type: text/plain\r\n"
                + "Content-Length: " + body.Length + "\r\n"
                + "Connection: close\r\n\r\n";
            byte[] headBytes = Encoding.ASCII.GetBytes(head);
            stream.Write(headBytes, 0, headBytes.Length);
            stream.Write(body, 0, body.Length);
        }
    }
}
