// Stands in for cbios.dll, the dongle driver's box interface (scan, open, login, licences, box
// memory references). It answers as a machine with no box attached and no box server on the
// network: scans find nothing, every open is refused with "box not found", and every call that
// needs an opened box is refused with "box not opened".
namespace CbiosDriver
{
    /// <summary>The driver exports, one static method each, under their export names.</summary>
    public unsafe partial class Driver
    {
        /// <summary>Status codes the driver answers with (its CBIOSERR_* numbers).</summary>
        public const uint OK = 0, BOX_NOT_OPENED = 0x21, BOX_NOT_FOUND = 0x24, OUT_OF_RANGE = 0x27,
            CONN_REFUSED = 0x60, NOT_CONNECTED = 0x63;

        public static uint CBIOS_Startup() => OK;
        public static uint CBIOS_Finish() => OK;
        public static int CBIOS_ScanBoxes() => 0;
        public static int CBIOS_ScanNetwork(uint scanTimeMs) => 0;
        public static uint CBIOS_SetScanPort(ushort port) => OK;
        public static uint CBIOS_Connect(sbyte* server, ushort port) => CONN_REFUSED;
        public static uint CBIOS_Disconnect() => NOT_CONNECTED;
        public static uint CBIOS_GetServerInfo(int index, ServerInfoRec* info) => OUT_OF_RANGE;

        public static uint CBIOS_OpenByIndex(int index, ushort appId) => BOX_NOT_FOUND;
        public static uint CBIOS_OpenByName(uint boxName, ushort appId) => BOX_NOT_FOUND;
        public static uint CBIOS_OpenByApp(ushort appId) => BOX_NOT_FOUND;
        public static uint CBIOS_OpenByLabel(byte* label, ushort appId) => BOX_NOT_FOUND;
        public static int CBIOS_IsBoxLockedByOthersI(int index) => 0;
        public static uint CBIOS_GetBoxInfoAdvI(int index, BoxInfoRec* info) => BOX_NOT_FOUND;
        public static uint CBIOS_GetSerialNumI(int index, byte* serial) => BOX_NOT_FOUND;

        public static uint CBIOS_Close() => BOX_NOT_OPENED;
        public static uint CBIOS_CheckBox() => BOX_NOT_OPENED;
        public static int CBIOS_IsBoxLockedByOthers() => 0;
        public static uint CBIOS_GetBoxInfoAdv(BoxInfoRec* info) => BOX_NOT_OPENED;
        public static uint CBIOS_GetSerialNum(byte* serial) => BOX_NOT_OPENED;
        public static uint CBIOS_UPWLogin(byte* password) => BOX_NOT_OPENED;
        public static uint CBIOS_APWLogin(byte* password) => BOX_NOT_OPENED;
        public static uint CBIOS_Logout() => BOX_NOT_OPENED;
        public static uint CBIOS_LockBox() => BOX_NOT_OPENED;
        public static uint CBIOS_UnlockBox() => BOX_NOT_OPENED;
        public static uint CBIOS_LockLicence() => BOX_NOT_OPENED;
        public static uint CBIOS_ReleaseLicence() => BOX_NOT_OPENED;
        public static uint CBIOS_GetAppLicences(ushort appId, uint* local, uint* net) => BOX_NOT_OPENED;
        public static uint CBIOS_CheckAppLicence(ushort appId, uint* local, uint* net) => BOX_NOT_OPENED;
        public static uint CBIOS_ReadRAM1(uint offset, uint size, void* data, byte* password) => BOX_NOT_OPENED;
        public static uint CBIOS_ReadRAM2(uint offset, uint size, void* data, byte* password) => BOX_NOT_OPENED;
        public static uint CBIOS_ReadRAM3(uint offset, uint size, void* data, byte* password) => BOX_NOT_OPENED;
        public static uint CBIOS_WriteRAM1(uint offset, uint size, void* data, byte* password) => BOX_NOT_OPENED;
        public static uint CBIOS_WriteRAM2(uint offset, uint size, void* data, byte* password) => BOX_NOT_OPENED;
        public static uint CBIOS_WriteRAM3(uint offset, uint size, void* data, byte* password) => BOX_NOT_OPENED;
        public static uint CBIOS_SetTransactionMark(uint mark) => BOX_NOT_OPENED;
        public static uint CBIOS_CBU2_LockKeyRSA(uint keyIndex) => BOX_NOT_OPENED;
        public static uint CBIOS_CBU2_LockKeyAES(uint keyIndex) => BOX_NOT_OPENED;

        // Data-object references live in an opened box's application area.
        public static uint TEOS_DoCreateReference(uint handle, uint type, uint ram, uint offset, uint flags) => BOX_NOT_OPENED;
        public static uint TEOS_DoDeleteReference(uint handle) => BOX_NOT_OPENED;
        public static uint TEOS_DoClearReferences() => BOX_NOT_OPENED;
        public static uint TEOS_DoSaveMap(byte* map, uint* size) => BOX_NOT_OPENED;
        public static uint TEOS_DoRefSetParameter(uint handle, uint parameter, byte* data, uint size) => BOX_NOT_OPENED;
    }

    /// <summary>What CBIOS_GetBoxInfoAdv(I) fills in for an attached box.</summary>
    public unsafe struct BoxInfoRec
    {
        public int BoxType, Model, Login, VersionHi, VersionLo, Ram, Ram1, Ram2, Ram3, Ram4, Ram5;
        public ushort CbiosVersion;
        public int DeveloperId, BoxName, Mpi, AppPolicy;
        public fixed byte Label[16];
    }

    /// <summary>What CBIOS_GetServerInfo fills in for a box server found by CBIOS_ScanNetwork.</summary>
    public unsafe struct ServerInfoRec
    {
        public fixed sbyte Name[64];
        public ushort ScanPort;
        public int BoxCount;
    }
}
