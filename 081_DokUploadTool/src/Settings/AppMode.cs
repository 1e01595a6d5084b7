/*
 * Internal enum choosing between document upload mode and document removal mode.
 */
namespace DokUploadTool.Settings
{
    enum AppMode
    {
        DocumentUpload,
        DocumentRemoval
    }
}
