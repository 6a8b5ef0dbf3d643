/// <summary>
/// Constants used by the COM Guid and ProgId attributes on RTManager.
/// </summary>
internal static class modGUIDs
{

    public const string PROJECT_NAME = "OTRTManager2010";
    public const string ASSEMBLY_GUID = "0B28263B-DF0F-4ACF-A00E-96D2E86BE551";
    public const string RTMANAGER_GUID = "B1CF7929-72C8-49D3-B691-2FED22C731FD";
}
