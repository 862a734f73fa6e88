// Stands in for Excel's interop assembly: the two interfaces between Excel and a real-time
// data (RTD) server.
using System;

namespace Microsoft.Office.Interop.Excel
{
    public interface IRtdServer
    {
        int ServerStart(IRTDUpdateEvent CallbackObject);

        object ConnectData(int TopicID, ref Array Strings, ref bool GetNewValues);

        /// <summary>
        /// Returns object[2, n]: row 0 the topic ids, row 1 their new values.
        /// </summary>
        Array RefreshData(ref int TopicCount);

        void DisconnectData(int TopicID);

        int Heartbeat();

        void ServerTerminate();
    }

    public interface IRTDUpdateEvent
    {
        void UpdateNotify();

        int HeartbeatInterval { get; set; }

        void Disconnect();
    }
}
