// Stand-in for the add-in's update server, which can't be had: `UpdateServer FOLDER [PORT]` listens on
// 127.0.0.1:PORT (a free port when 0 or none, printed as "listening 127.0.0.1:PORT") as the HTTP proxy the
// add-in's options name, and answers every GET, whatever host it names, with the file of FOLDER that has the
// request's file name (e.g. http://any.host/v7/latestversion.txt -> FOLDER/latestversion.txt), else 404.
// Each request is printed ("GET URL 200"). Runs until killed.
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;

static class UpdateServer
{
    static int Main(string[] args)
    {
        var folder = args.Length > 0 ? args[0] : ".";
        var listener = new TcpListener(IPAddress.Loopback, args.Length > 1 ? int.Parse(args[1]) : 0);
        listener.Start();
        Console.WriteLine("listening 127.0.0.1:" + ((IPEndPoint)listener.LocalEndpoint).Port);
        Console.Out.Flush();
        while (true)
            using (var client = listener.AcceptTcpClient())
            using (var stream = client.GetStream())
            {
                var reader = new StreamReader(stream, Encoding.ASCII);
                var request = reader.ReadLine() ?? "";
                while (!string.IsNullOrEmpty(reader.ReadLine())) { }
                var parts = request.Split(' ');
                var url = parts.Length > 1 ? parts[1] : "/";
                var file = Path.Combine(folder, Path.GetFileName(url.Split('?')[0]));
                var found = parts[0] == "GET" && Path.GetFileName(file) != "" && File.Exists(file);
                var body = found ? File.ReadAllBytes(file) : Encoding.ASCII.GetBytes("not found");
                var head = Encoding.ASCII.GetBytes((found ? "HTTP/1.1 200 OK" : "HTTP/1.1 404 Not Found") + "\r\nContent-Type: text/plain\r\nContent-Length: " + body.Length + "\r\nConnection: close\r\n\r\n");
                stream.Write(head, 0, head.Length);
                stream.Write(body, 0, body.Length);
                Console.WriteLine(parts[0] + " " + url + " " + (found ? 200 : 404));
                Console.Out.Flush();
            }
    }
}
