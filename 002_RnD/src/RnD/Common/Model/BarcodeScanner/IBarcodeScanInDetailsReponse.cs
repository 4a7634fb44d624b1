/*
 * Message result of a barcode scan-in, with a refresh flag.
 */
namespace RnD.Common.Model.BarcodeScanner
{
    public interface IBarcodeScanInDetailsReponse : IMessageInformation
    {
        bool Refresh{ get; set; }
    }
}
