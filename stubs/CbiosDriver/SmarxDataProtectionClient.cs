// Stands in for SmarxDataProtectionClient.dll, the driver's file-encryption filter service, which
// works only with a box attached. With no box every filter call is refused with "no box".
namespace CbiosDriver
{
    public unsafe partial class Driver
    {
        /// <summary>The data-protection "no box" status.</summary>
        public const uint DP_NO_BOX = 0x300;

        public static uint SMRX_DP_StartFilteringW(char* file, uint processId, int signature, char* signatureFile, byte* key, uint* filter, uint timeout) => DP_NO_BOX;
        public static uint SMRX_DP_SuspendFiltering(uint filter, uint timeout) => DP_NO_BOX;
        public static uint SMRX_DP_ResumeFiltering(uint filter) => DP_NO_BOX;
        public static uint SMRX_DP_StopFiltering(uint filter, uint timeout) => DP_NO_BOX;
        public static uint SMRX_DP_SuspendAllFilters(uint processId) => DP_NO_BOX;
        public static uint SMRX_DP_ResumeAllFilters(uint processId) => DP_NO_BOX;
        public static uint SMRX_DP_StopAllFilters(uint processId) => DP_NO_BOX;
    }
}
