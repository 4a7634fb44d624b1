/*
 * Message result of a barcode scan that lists matched object ids.
 */
namespace RnD.Common.Model.BarcodeScanner
{
    using System.Collections.Generic;

    public interface IBarcodeScanResponse : IMessageInformation
    {
        List<decimal?> ObjectIds { get; set; }
    }
}
