/*
 * Declares an engine contract in which parts keyed by integer ID are built from XML, edited by
 * property path, drawn onto a device-context handle and deleted.
 */
using System.Drawing.Imaging;

namespace FenriRa
{
    public interface IDrawEngine
    {
        #region Methods

        void Draw(int hDC);
        bool DrawPart(int hDC, int partID);

        bool CreatePartFromXML(int partID, string partNameToLoad, string partXml, string imagePath);
        bool DeletePart(int partID);

        bool PartPropertyChange(int partID, string propertyPath, string value);
        bool DoesPartExist(int partID);

        void ForceMemoryCollection();

        /// <summary>
        /// The path comes back through the out parameter, separate from the bool result.
        /// </summary>
        bool GetPartImagePath(int partID, out string imagePath);
        void SetPartImagePath(int partID, string imagePath);
        #endregion
    }

}
