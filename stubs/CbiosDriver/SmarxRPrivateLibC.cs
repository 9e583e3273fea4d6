// Stands in for SmarxRPrivateLibC.dll, the driver part that runs data-object operations in an
// opened box and reads the request packets boxes make and builds activation codes for them. With
// no box attached every data-object call is refused with "box not opened", no packet can come
// from a box ("bad data"), and no activation code can be made ("no box").
namespace CbiosDriver
{
    public unsafe partial class Driver
    {
        /// <summary>The RFP statuses (RFPERR_NO_BOX, RFPERR_BAD_DATA).</summary>
        public const uint RFP_NO_BOX = 0x80000020, RFP_BAD_DATA = 0x80000033;

        public static uint TEOS_DoOperation(uint handle, uint action, byte* data, uint size, uint parameter, byte* password) => BOX_NOT_OPENED;
        public static uint TEOS_DoGet(uint handle, byte* data, uint* size, uint parameter, byte* password) => BOX_NOT_OPENED;
        public static uint TEOS_DoVerify(uint handle, byte* data, uint size, uint parameter, byte* password) => BOX_NOT_OPENED;
        public static uint TEOS_DoClear(uint handle, byte* password) => BOX_NOT_OPENED;

        public static uint RFP_LoadRequest(void** request, byte* data, uint size) => RFP_BAD_DATA;
        public static uint RFP_TranslateRequestFromHandle(RequestRec* rec, void* request, byte* userPublicKey, byte* distributorPrivateKey) => RFP_BAD_DATA;
        public static uint RFP_RequestFree(void* request) => OK;

        public static uint RFP_ActSeqCreate(void** sequence, uint transactionMark, byte* map, uint mapSize) => RFP_NO_BOX;
        public static uint RFP_ActSeqRecCreate(void** record, void* sequence, ushort appId) => RFP_NO_BOX;
        public static uint RFP_ActSeqRecCreateEx(void** record, void* sequence, ushort appId, uint mode, uint ram1, uint ram2, uint ram3, uint checkRam1, uint checkRam2, uint checkRam3) => RFP_NO_BOX;
        public static uint RFP_ActSeqAddStep(void* record, uint action, uint handle, byte* data, uint size, uint parameter) => RFP_NO_BOX;
        public static uint RFP_ActSeqAddRec(void* sequence, void* record) => RFP_NO_BOX;
        public static uint RFP_ActSeqUpdateKeySession(void* sequence, byte* key, byte* iv) => RFP_NO_BOX;
        public static uint RFP_ActSeqUpdateKeyPrivate(void* sequence, byte* key, byte* iv) => RFP_NO_BOX;
        public static uint RFP_GenerateActCode(byte** code, uint* size, void* sequence, byte* userPublicKey, byte* distributorPrivateKey) => RFP_NO_BOX;
        public static uint RFP_Free(byte* code) => OK;
        public static uint RFP_ActSeqFree(void* sequence) => OK;
    }

    /// <summary>
    /// What RFP_TranslateRequestFromHandle fills in: which base parameters the packet holds
    /// (RequestEncryptionMask bits), their values, and which of them were sent unencrypted.
    /// </summary>
    public struct RequestRec
    {
        public uint Present, TransactionMark, UserId, ProjectId, UserParameter, NotEncryptedMask;
    }
}
