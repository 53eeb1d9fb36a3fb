/*
 * Role of a connected party; the server handshake sets only Host or Viewer.
 */
namespace WebSockets.Common
{
    public enum enumSimonTyp
    {
        Unknown=0,
        Viewer=1,
        Host=2,
        Config=3,
    }
}
