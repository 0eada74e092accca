/*
 * Program holds the entry point Main, along with the nested types the app shares: the Mode enum,
 * the Pair struct and the IRunner interface, which MainForm and Runner implement.
 */
using System;
using System.Runtime.InteropServices;

namespace CsApp
{
    /// <summary>Entry point.</summary>
    [Serializable]
    public class Program
    {
        public const int Limit = 5;
        private int count;
        public delegate void Notify(string message);
        public event Notify Changed;

        [DllImport("kernel32.dll")]
        static extern int GetTickCount();

        /// <summary>Runs the program.</summary>
        /// <param name="args">The arguments.</param>
        public static void Main(string[] args)
        {
        }

        /// <summary>
        /// Read-only view of the private count field; there is no setter, so callers can only read
        /// it.
        /// </summary>
        public int Count
        {
            get { return count; }
        }

        public enum Mode { Fast, Slow }

        public struct Pair
        {
            public int Left;
        }

        public interface IRunner
        {
            void Run();
        }
    }
}
