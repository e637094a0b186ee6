/*
 * Prints every client name returned by a new Usage, one per console line.
 */
using System;

namespace Galtarix.AscentCapture.License.API.Sample 
{
  class MainProgram 
  {
    /// <summary>
    /// Runs the main thread in a single-threaded COM apartment.
    /// </summary>
    [STAThread]
    private static void Main(string[] args) 
    {
      IUsage usage = new Usage();

      string[] sClients = usage.GetClients();

      foreach (string client in sClients)
      {
        Console.WriteLine("{0}", client);
      }
    }
  }
}
