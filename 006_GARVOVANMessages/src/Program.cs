/*
 * Starts the message run, passing the command-line arguments unchanged to DoWork.
 */
using System;

namespace GARVOVANMessages
{
    static class Program
    {
        [STAThread]
        static void Main(string[] args)
        {
            new GARVOVANMessages().DoWork(args);
        }
    }
}
