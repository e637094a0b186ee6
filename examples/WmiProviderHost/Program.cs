/*
 * Fills one capture queue's statistics through an InstrumentationProvider, writes an event message
 * and sends a workflow agent notification, all from nine command-line arguments. It then prints
 * what it set and revokes the queue.
 */
using System;
using Galtarix.Capture.WmiProviderCOM;

namespace Galtarix.WmiProvider.Host
{
    /// <summary>
    /// A capture service's part for 069's COM classes: publishes a queue's statistics, logs an event
    /// and sends the workflow agent notification, then prints what it published and revokes it.
    /// </summary>
    internal static class Program
    {
        private const string Usage = "Galtarix.WmiProvider.Host <queue id> <user> <batch> <batches completed> <documents completed> <pages completed> <batches rejected> <event> <notification>";

        private static int Main(string[] args)
        {
            // Exactly nine arguments are required. Any other count prints the usage line and exits
            // with code 2 before any COM object is created.
            if (args.Length != 9)
            {
                Console.Error.WriteLine(Usage);
                return 2;
            }
            IInstrumentationProvider oProvider = new InstrumentationProvider();
            // The numeric arguments go through int.Parse and uint.Parse, so text that is not a
            // number, or a negative count, throws before anything is printed.
            IApplication oQueue = oProvider.PublishApplication(int.Parse(args[0]));
            oQueue.CaptureUserName = args[1];
            oQueue.ActiveBatchName = args[2];
            oQueue.BatchesCompleted = uint.Parse(args[3]);
            oQueue.DocumentsCompleted = uint.Parse(args[4]);
            oQueue.PagesCompleted = uint.Parse(args[5]);
            oQueue.BatchesRejected = uint.Parse(args[6]);
            new LogEvent().WriteMessage(args[7]);
            new SnmpNotification().SendWorkflowAgentNotification(args[8]);

            Console.WriteLine("Published queue {0}: user {1}, active batch {2}, {3} batches, {4} documents, {5} pages completed, {6} batches rejected",
                oQueue.QueueId, oQueue.CaptureUserName, oQueue.ActiveBatchName, oQueue.BatchesCompleted, oQueue.DocumentsCompleted,
                oQueue.PagesCompleted, oQueue.BatchesRejected);
            Console.WriteLine("Logged event: " + args[7]);
            Console.WriteLine("Sent workflow agent notification: " + args[8]);
            // Revoke comes after the summary, so the printed values are read while the queue is
            // still published.
            oQueue.Revoke();
            Console.WriteLine("Revoked queue {0}.", oQueue.QueueId);
            return 0;
        }
    }
}
