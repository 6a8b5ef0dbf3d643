/*
 * Runs the server executable under mono in a fresh temporary directory holding a user list, closes
 * its standard input, and checks that it keeps running and answers a TCP logon. The finally block
 * kills the process and removes the directory whatever the asserts do.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net.Sockets;
using System.Threading;
using Xunit;

/// <summary>
/// The feed servers' stand-in started as a script starts it in the background, with its input at an end:
/// it serves until it is stopped.
/// </summary>
public class ServerStartTests
{
	[Fact]
	public void ServerServesAfterItsInputEnds()
	{
		string sDir = Path.Combine(Path.GetTempPath(), "nanexx_" + Guid.NewGuid().ToString("N"));
		Directory.CreateDirectory(sDir);
		File.WriteAllText(Path.Combine(sDir, "users.txt"), "trader secret\n");
		ProcessStartInfo oInfo = new ProcessStartInfo("mono", "NanexxServer.exe \"" + sDir + "\" 0")
			{ UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true, WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory };
		Process oServer = Process.Start(oInfo);
		try
		{
			// Input is closed before the checks, so a server that quit at end of input would
			// already have exited.
			oServer.StandardInput.Close();
			string sServing = oServer.StandardOutput.ReadLine();
			Thread.Sleep(1000);
			Assert.False(oServer.HasExited, sServing);
			// The port is the text after the last colon of the server's first output line.
			using (TcpClient oClient = new TcpClient("127.0.0.1", int.Parse(sServing.Substring(sServing.LastIndexOf(':') + 1))))
			using (StreamReader oIn = new StreamReader(oClient.GetStream()))
			{
				StreamWriter oOut = new StreamWriter(oClient.GetStream()) { AutoFlush = true, NewLine = "\n" };
				oOut.WriteLine("LOGON\ttrader\tsecret");
				Assert.Equal("ADMIN\tNEXX_NXX_READY", oIn.ReadLine());
			}
		}
		finally
		{
			oServer.Kill();
			oServer.WaitForExit();
			Directory.Delete(sDir, true);
		}
	}
}
