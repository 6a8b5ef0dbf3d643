// Runs the stand-in for the data vendor's stream and history servers: NanexxServer.exe <folder> <port>
// serves the folder's files (see NanexxServer.cs) on 127.0.0.1 until it is stopped (killed).
using System;

static class Program
{
	static int Main(string[] asArgs)
	{
		if (asArgs.Length != 2)
		{
			Console.Error.WriteLine("usage: NanexxServer.exe <folder> <port>");
			return 2;
		}
		NanexxServer oServer = new NanexxServer(asArgs[0], int.Parse(asArgs[1]));
		oServer.Start();
		Console.WriteLine("Serving {0} on 127.0.0.1:{1}", asArgs[0], oServer.Port);
		System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite);
		return 0;
	}
}
