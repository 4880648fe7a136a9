// Syncs a backend file with the cloud, step by step as QuadeRia's FormSync does, printing the
// progress of each step. Arguments: user key, backend file, local settings file.
using System;
using System.Threading;
using System.Threading.Tasks;
using SyteLix;

static class Program
{
    /// <summary>
    /// Writes each value on the current line, so a step's progress follows its name on one console
    /// line.
    /// </summary>
    class ConsoleProgress : IProgress<int>
    {
        public void Report(int value) => Console.Write(" " + value);
    }

    static async Task<int> Main(string[] args)
    {
        if (args.Length != 3)
        {
            Console.WriteLine("Usage: SyteLixExample <user key> <backend file> <local settings file>");
            return 1;
        }
        try
        {
            var sync = new Sync(args[0], args[1], args[2]);
            var progress = new ConsoleProgress();
            // The steps run one at a time in this order, with each kind of row ahead of the rows
            // that refer to it: works refer to contacts, documents to works, and plan items to
            // plans and documents. SyncTests' SyncAll uses the same order.
            var steps = new (string, Func<Task>)[]
            {
                ("contacts", () => sync.SyncContactsAsync(progress, CancellationToken.None)),
                ("works", () => sync.SyncWorksAsync(progress, CancellationToken.None)),
                ("documents", () => sync.SyncDocumentsAsync(progress, CancellationToken.None)),
                ("hanging plans", () => sync.SyncHangingPlansAsync(progress, CancellationToken.None)),
                ("hanging plan items", () => sync.SyncHangingPlanItemsAsync(progress, CancellationToken.None)),
            };
            foreach (var (name, step) in steps)
            {
                Console.Write("Sync of " + name + ":");
                await step();
                Console.WriteLine();
            }
            // Reached only when every step has finished; a step that throws skips this, so the
            // last-sync time is not moved on.
            await sync.UpdateLastSync();
            Console.WriteLine("Sync completed! Last sync: " + sync.LastSync);
            return 0;
        }
        catch (Exception ex)
        {
            // Ends the progress line that the failing step left open, before the error is printed.
            Console.WriteLine();
            Console.WriteLine("Error: " + ex.Message);
            return 1;
        }
    }
}
