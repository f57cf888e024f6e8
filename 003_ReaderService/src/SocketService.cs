/*
 * An internal class holding no state, with only an empty constructor.
 */
using System.Net.Sockets;
using Fleck;

namespace ReaderService
{
    internal class SocketService
    {
        public SocketService()
        {
        }
    }
}
