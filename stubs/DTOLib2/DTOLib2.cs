// Stand-in for DTOLib2, the Pervasive Distributed Tuning Objects (COM). There is no PSQL server here: Connect answers
// with the error code for an unreachable server, and the collections stay empty.
using System.Collections.Generic;

namespace DTOLib2
{
    public enum dtoResult { DTO_EC_NoError = 0, DTO_EC_Failed = 1, DTO_EC_ServerNotFound = 7039 }

    public class DtoDatabase { public string Name { get; set; } = ""; }
    public class DtoDatabases : List<DtoDatabase> { }

    public class DtoMkdeClientHandle
    {
        public enum enMkdeLock { None = 0, Record = 1, Page = 2, File = 3 }
        public string FileName { get; set; } = "";
        public enMkdeLock LockType { get; set; }
    }
    public class DtoMkdeClientHandles : List<DtoMkdeClientHandle> { }

    public class DtoMkdeClient
    {
        public string UserName { get; set; } = "";
        public int CurrentLocks { get; set; }
        public DtoMkdeClientHandles ClientHandles { get; } = new DtoMkdeClientHandles();
    }
    public class DtoMkdeClients : List<DtoMkdeClient> { }

    public class DtoMonitor { public DtoMkdeClients MkdeClients { get; } = new DtoMkdeClients(); }

    public class DtoSession
    {
        public DtoDatabases Databases { get; } = new DtoDatabases();
        public DtoMonitor Monitor { get; } = new DtoMonitor();
        public bool Connected { get; private set; }
        public dtoResult Connect(string serverName, string userName, string password) => dtoResult.DTO_EC_ServerNotFound;
        public dtoResult Disconnect() { Connected = false; return dtoResult.DTO_EC_NoError; }
    }
}
